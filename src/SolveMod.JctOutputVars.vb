' Fills a caller-supplied array with one junction output quantity, picked by a numeric output
' type, for a single entry or for a range of entries. For each entry,
' GetJctIndexOrValueFromOutFile returns either a positive Jct, so the value is computed from
' JctObj, PipeObj and the solver helpers, or a value read from the output file in Temp1. Values
' above the GetSpecialOutputFlags(0, True) threshold count as real numbers and are scaled into
' Units by a per-case factor. Values at or below it are flags and are usually copied through
' unchanged. The analysis type and the current step of the output or visual form decide which time
' step is read, and the cost case also writes display units back into the shared output settings.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Partial Module SolveMod

    ''' <summary>
    ''' TempArray must already be sized for the highest slot filled, which is Index,
    ''' MSJctOutput.NumItems or MaxJctIndex; only slots in that range are written. ConvertUnits
    ''' False leaves results in the internal units the helpers return, such as psi, feet, Rankine
    ''' and lbm/s. PrimaryWindow 5 takes the step from the visual form. TimeStep and UseOutputFile
    ''' are ByVal, so the changes made to them below stay inside this routine.
    ''' </summary>
    Friend Sub GetJctOutputVars(ByRef TempArray() As Double, ByRef OutType As Integer, ByRef Units As String, ByRef Index As Integer, Optional ByRef ConvertUnits As Boolean = True, Optional ByVal TimeStep As Integer = -1, Optional ByVal UseOutputFile As Boolean = False, Optional ByRef PrimaryWindow As Integer = 3, Optional ByVal CallFromRun As Boolean = True)
        'USED TO GET JUNCTION OUTPUT VARIABLES FROM
        'SOLUTION VARIABLES STORED IN DATA STRUCTURES

        Dim PresAbs As Single

        Dim Temp1 As Double
        Dim Temp2 As Double
        ' Factor from internal units to Units. Each case sets it once before its loop, or it is
        ' held at 1 when ConvertUnits is False, and it normally multiplies only non-flag values.
        Dim Konv As Single
        Dim ZType As Integer
        Dim T As Double
        ' Set for each entry by GetJctIndexOrValueFromOutFile. A positive value is taken as a live
        ' junction index, and anything else means Temp1 holds the value to use.
        Dim Jct As Integer
        Dim Pipe As Integer
        Dim I As Integer
        Dim K As Integer
        Dim theTemperature As Double
        Dim TempPres As Single
        Dim Rho As Single
        Dim V1 As Double
        Dim GravConst As Single
        Dim dirFromRef As Integer
        Dim EndPoint As Integer
        Dim Temp As Double = 0.0#
        Dim Temp4 As Double = 0.0#

        Dim theArea As Single

        Dim TempPressure As Double
        Dim PMid As Single
        Dim TempAve1 As Single
        Dim TempAve2 As Single
        Dim f As Single
        ' First and last slot the loops visit; every case walks the same inclusive range.
        Dim JRegionBoundA As Integer, JRegionBoundB As Integer
        Dim OrderIndex As Integer
        Dim ObjCategory As Optimization_Mod.optobjCategoryEnum
        Dim ObjCostType As optobjCostTypeEnum

        'Indicator of whether or not to pull from output file
        Dim bUseOutputFile As Boolean = UseOutputFile

        ' For steady and analysisTypeTransientWH runs, reading the whole multi-scenario list
        ' (Index -1) from the file uses step 0, and every other call uses -1; bUseOutputFile keeps
        ' the value passed in.
        If (FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Or FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH) Then
            If (Index = -1) AndAlso UseOutputFile Then
                TimeStep = 0
            Else
                TimeStep = -1
            End If
        Else
            ' For the other analysis types, a caller that asks for file data without naming a step
            ' gets the step currently shown: from the visual form when PrimaryWindow is 5, and
            ' from the output form otherwise.
            If (TimeStep = -1) And (bUseOutputFile) Then
                If (PrimaryWindow = 5) Then
                    TimeStep = FORMVisual.CurrentStep
                Else
                    TimeStep = FORMOutput.CurrentStep
                End If
            End If

            ' Any non-negative step, passed in or picked above, forces file reading. For example,
            ' TimeStep 12 with UseOutputFile False still reads step 12 from the file.
            If TimeStep >= 0 Then
                bUseOutputFile = True
            End If

        End If

        ' A positive Index fills only TempArray(Index). Index -1 walks the multi-scenario output
        ' items, and 0 or any value below -1 walks 1 to MaxJctIndex.
        If (Index > 0) Then
            JRegionBoundA = Index
            JRegionBoundB = Index
        ElseIf (Index = -1) Then
            JRegionBoundA = 1
            JRegionBoundB = MSJctOutput.NumItems
        Else
            JRegionBoundA = 1
            JRegionBoundB = MaxJctIndex
        End If


        ' With conversion off, Konv is 1 for every case, so the Konv products below leave internal
        ' units alone; with conversion on, each case sets Konv itself before using it.
        If ConvertUnits = False Then
            Konv = 1.0

        End If

        ' Most cases follow one pattern: fetch Jct or Temp1, compute the quantity from live data
        ' or take the file value, then convert it only when it lies above the flag threshold.
        Select Case OutType
            ' Cases 1 to 4 share one body and differ only in the ZType passed to InOutJctPress and
            ' in which junction elevation sets the ambient pressure: 1 and 3 use elevation 1, and
            ' 2 and 4 use elevation 2.
            Case 1
                For I = JRegionBoundA To JRegionBoundB

                    ' Called once per entry in nearly every case, ahead of any live computation,
                    ' so Jct and Temp1 always refer to the current I.
                    GetJctIndexOrValueFromOutFile(Index, I, OutType, TimeStep, bUseOutputFile, Jct, Temp1)

                    If Jct > 0 Then
                        ZType = 1
                        T = InOutJctPress(Jct, ZType) 'JCT STATIC PRESS PSIA
                    Else
                        T = Temp1
                    End If

                    ' Only real values are converted. Flags below the threshold are copied through
                    ' so callers can still recognise them.
                    If T > GetSpecialOutputFlags(0, True) And ConvertUnits = True Then 'USE UNITS DEFINED BEFORE

                        ' Non-absolute pressure units need the local ambient pressure for
                        ' ConvertPressure. From live data it is computed at the junction
                        ' elevation; from the file it is read as output type 64, the same quantity
                        ' case 64 produces for elevation 1.
                        If Not IsPressAbsolute(Units) Then
                            'GET THE PRESSURE SO THAT IT CAN BE ADDED BACK IN GETPRESSUREUNITS
                            If Jct > 0 Then
                                PresAbs = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(Jct).JctElevation(1), 0)
                            Else
                                GetJctIndexOrValueFromOutFile(Index, I, 64, TimeStep, bUseOutputFile, Jct, PresAbs)
                            End If
                        Else
                            ' Absolute units need no ambient offset, so zero is passed.
                            PresAbs = 0.0#
                        End If
                        ' ConvertPressure takes a Single, hence CSng on the Double T, which holds
                        ' psia from either source.
                        TempArray(I) = ConvertPressure(CSng(T), , Units, PresAbs) 'CONVERT PSI TO USED UNITS
                    Else

                        TempArray(I) = T
                    End If
                Next I
            ' Same as case 1 but with ZType 2, and the ambient pressure comes from elevation 2,
            ' read back from the file as output type 65.
            Case 2
                For I = JRegionBoundA To JRegionBoundB

                    GetJctIndexOrValueFromOutFile(Index, I, OutType, TimeStep, bUseOutputFile, Jct, Temp1)

                    If Jct > 0 Then
                        ZType = 2
                        T = InOutJctPress(Jct, ZType)
                    Else
                        T = Temp1
                    End If

                    If T > GetSpecialOutputFlags(0, True) And ConvertUnits = True Then 'USE UNITS DEFINED BEFORE

                        If Not IsPressAbsolute(Units) Then
                            'GET THE PRESSURE SO THAT IT CAN BE ADDED BACK IN GETPRESSUREUNITS
                            If Jct > 0 Then
                                PresAbs = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(Jct).JctElevation(2), 0)
                            Else
                                GetJctIndexOrValueFromOutFile(Index, I, 65, TimeStep, bUseOutputFile, Jct, PresAbs)
                            End If
                        Else
                            PresAbs = 0.0#
                        End If
                        TempArray(I) = ConvertPressure(CSng(T), , Units, PresAbs) 'CONVERT PSI TO USED UNITS
                    Else

                        TempArray(I) = T
                    End If
                Next I
            ' Same as case 1 with ZType 3; the ambient pressure again comes from elevation 1 or
            ' output type 64.
            Case 3
                For I = JRegionBoundA To JRegionBoundB

                    GetJctIndexOrValueFromOutFile(Index, I, OutType, TimeStep, bUseOutputFile, Jct, Temp1)

                    If Jct > 0 Then
                        ZType = 3
                        T = InOutJctPress(Jct, ZType)
                    Else
                        T = Temp1
                    End If

                    If T > GetSpecialOutputFlags(0, True) And ConvertUnits = True Then 'USE UNITS DEFINED BEFORE

                        If Not IsPressAbsolute(Units) Then
                            'GET THE PRESSURE SO THAT IT CAN BE ADDED BACK IN GETPRESSUREUNITS
                            If Jct > 0 Then
                                PresAbs = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(Jct).JctElevation(1), 0)
                            Else
                                GetJctIndexOrValueFromOutFile(Index, I, 64, TimeStep, bUseOutputFile, Jct, PresAbs)
                            End If
                        Else
                            PresAbs = 0.0#
                        End If
                        TempArray(I) = ConvertPressure(CSng(T), , Units, PresAbs) 'CONVERT PSI TO USED UNITS
                    Else

                        TempArray(I) = T
                    End If
                Next I
            ' Same as case 2 with ZType 4, paired with elevation 2 or output type 65.
            Case 4
                For I = JRegionBoundA To JRegionBoundB

                    GetJctIndexOrValueFromOutFile(Index, I, OutType, TimeStep, bUseOutputFile, Jct, Temp1)

                    If Jct > 0 Then
                        ZType = 4
                        T = InOutJctPress(Jct, ZType)
                    Else
                        T = Temp1
                    End If

                    If T > GetSpecialOutputFlags(0, True) And ConvertUnits = True Then 'USE UNITS DEFINED BEFORE

                        If Not IsPressAbsolute(Units) Then
                            'GET THE PRESSURE SO THAT IT CAN BE ADDED BACK IN GETPRESSUREUNITS
                            If Jct > 0 Then
                                PresAbs = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(Jct).JctElevation(2), 0)
                            Else
                                GetJctIndexOrValueFromOutFile(Index, I, 65, TimeStep, bUseOutputFile, Jct, PresAbs)
                            End If
                        Else
                            PresAbs = 0.0#
                        End If
                        TempArray(I) = ConvertPressure(CSng(T), , Units, PresAbs) 'CONVERT PSI TO USED UNITS
                    Else

                        TempArray(I) = T
                    End If
                Next I
            ' Case 5 starts from the junction pressure difference. For a junction with exactly two
            ' pipes, it removes each pipe's dynamic pressure weighted by Sign of that pipe's
            ' signed index, so the connection direction sets the sign. Other pipe counts keep
            ' DP_Jct as is.
            Case 5
                For I = JRegionBoundA To JRegionBoundB

                    GetJctIndexOrValueFromOutFile(Index, I, OutType, TimeStep, bUseOutputFile, Jct, Temp1)

                    If Jct > 0 Then
                        TempPres = DP_Jct(Jct)
                    Else
                        ' Temp1 is a Double narrowed into the Single TempPres, which Option Strict
                        ' Off allows without a cast.
                        TempPres = Temp1
                    End If

                    ' There are three outcomes: a real value is corrected and converted, a flag
                    ' above the GetSpecialOutputFlags(2, True) threshold becomes the N/A value,
                    ' and any lower flag is kept.
                    If TempPres > GetSpecialOutputFlags(0, True) Then
                        If Jct > 0 Then
                            With JctObj(Jct)
                                If .NumberOfPipes = 2 Then
                                    Pipe = JctObj(Jct).PipeIndex(1)
                                    ' Example: DP_Jct of 10, a dynamic pressure of 2 in the first
                                    ' pipe whose Sign gives 1, and 1.5 in the second whose Sign
                                    ' gives -1, give 10 - 2 + 1.5 = 9.5 before conversion.
                                    TempPres = TempPres - DynPressureInPipe_Fathom(PipeObj(Pipe).OutputFlowPipe, Pipe) * Sign(JctObj(Jct).PipeIndexSigned(1), True)

                                    Pipe = JctObj(Jct).PipeIndex(2)
                                    TempPres = TempPres - DynPressureInPipe_Fathom(PipeObj(Pipe).OutputFlowPipe, Pipe) * Sign(JctObj(Jct).PipeIndexSigned(2), True)
                                End If
                            End With
                        End If
                        If ConvertUnits = True Then
                            ' Here -1 goes in the ambient argument, as in the other difference and
                            ' ambient cases, instead of a computed PresAbs as in cases 1 to 4.
                            TempArray(I) = ConvertPressure(TempPres, , Units, -1) 'CONVERT PSI TO USED UNITS
                        Else
                            TempArray(I) = TempPres
                        End If
                    ElseIf TempPres > GetSpecialOutputFlags(2, True) Then
                        TempArray(I) = GetSpecialOutputFlags(3, False)
                    Else
                        TempArray(I) = TempPres 'USE OTHER FLAGS
                    End If
                Next I

            ' Case 6 reports DP_Jct without the dynamic-pressure correction of case 5 and converts
            ' only real values.
            Case 6
                For I = JRegionBoundA To JRegionBoundB

                    GetJctIndexOrValueFromOutFile(Index, I, OutType, TimeStep, bUseOutputFile, Jct, Temp1)

                    If Jct > 0 Then
                        TempPres = DP_Jct(Jct)
                    Else
                        TempPres = Temp1
                    End If

                    If TempPres > GetSpecialOutputFlags(0, True) And ConvertUnits = True Then 'USE UNITS DEFINED BEFORE
                        TempArray(I) = ConvertPressure(TempPres, , Units, -1) 'CONVERT PSI TO USED UNITS
                    Else
                        TempArray(I) = TempPres 'USE OTHER FLAGS
                    End If
                Next I
            ' Cases 7 to 10 pass OutType itself to GetJctGradeLine to choose the grade-line
            ' variant. Results are in feet, so a 100 ft value becomes 30.48 if Convert_From_Feet
            ' returned 0.3048.
            Case 7, 8, 9, 10
                If ConvertUnits = True Then
                    Konv = Convert_From_Feet(Units)
                End If
                For I = JRegionBoundA To JRegionBoundB

                    GetJctIndexOrValueFromOutFile(Index, I, OutType, TimeStep, bUseOutputFile, Jct, Temp1)

                    If Jct > 0 Then
                        Temp2 = GetJctGradeLine(Jct, OutType)
                        If Temp2 > GetSpecialOutputFlags(0, True) Then
                            TempArray(I) = Konv * Temp2
                        Else
                            TempArray(I) = Temp2
                        End If
                    Else
                        If Temp1 > GetSpecialOutputFlags(0, True) Then
                            TempArray(I) = Konv * Temp1
                        Else
                            TempArray(I) = Temp1
                        End If
                    End If
                Next I
            Case 11
                ' Gravity feeds the pressure-to-head factor. If G is zero, standard gravity of
                ' 32.17404 ft/s² is used so PToH still gets a non-zero constant.
                GravConst = G
                If GravConst = 0.0# Then GravConst = 32.17404F
                If ConvertUnits = True Then Konv = Convert_From_Feet(Units) 'result is in feet
                For I = JRegionBoundA To JRegionBoundB

                    GetJctIndexOrValueFromOutFile(Index, I, OutType, TimeStep, bUseOutputFile, Jct, Temp1)

                    If Jct > 0 Then
                        ' Subtracting DP_JctHydro removes the hydrostatic part. PToH, evaluated
                        ' with the first connected pipe, turns the remaining psid into feet of
                        ' fluid, and Konv then converts the feet to Units.
                        TempPres = DP_Jct(Jct) - DP_JctHydro(Jct) 'result is in psid
                        If TempPres > GetSpecialOutputFlags(0, True) Then
                            'Modify the pressure with fluid weight to get the correct height.
                            TempArray(I) = Konv * TempPres * PToH(JctObj(Jct).PipeIndex(1), GravConst)
                        Else
                            TempArray(I) = TempPres
                        End If
                    Else
                        ' File values skip the PToH step and are only scaled by Konv when they are
                        ' real and conversion is on.
                        If Temp1 > GetSpecialOutputFlags(0, True) And ConvertUnits = True Then
                            TempArray(I) = Konv * Temp1
                        Else
                            TempArray(I) = Temp1
                        End If
                    End If
                Next I

            Case 12

            Case 13

            ' Case 14 reports inlet temperature. Calls from a run always use InOutJctTemp.
            ' Otherwise, types 2, 3 and 4 with a pipe count other than one take the solver
            ' temperature of their type-specific object, and all other junctions still use
            ' InOutJctTemp.
            Case 14
                For I = JRegionBoundA To JRegionBoundB

                    GetJctIndexOrValueFromOutFile(Index, I, OutType, TimeStep, bUseOutputFile, Jct, Temp1)

                    If Jct > 0 Then
                        If CallFromRun Then
                            theTemperature = InOutJctTemp(Jct, "Inlet", False)
                        Else
                            Select Case JctObj(Jct).JctType
                                Case 4
                                    If JctObj(Jct).NumberOfPipes = 1 Then
                                        theTemperature = InOutJctTemp(Jct, "Inlet", False)
                                    Else
                                        theTemperature = JctObj(Jct).JPresKnown.TemperatureSolver
                                    End If
                                Case 3
                                    If JctObj(Jct).NumberOfPipes = 1 Then
                                        theTemperature = InOutJctTemp(Jct, "Inlet", False)
                                    Else
                                        theTemperature = JctObj(Jct).JFlowKnown.TemperatureSolver
                                    End If
                                Case 2
                                    If JctObj(Jct).NumberOfPipes = 1 Then
                                        theTemperature = InOutJctTemp(Jct, "Inlet", False)
                                    Else
                                        theTemperature = JctObj(Jct).JTank.TemperatureSolver
                                    End If
                                Case Else
                                    theTemperature = InOutJctTemp(Jct, "Inlet", False)
                            End Select
                        End If
                    Else
                        theTemperature = Temp1
                    End If

                    If theTemperature > GetSpecialOutputFlags(0, True) And ConvertUnits = True Then
                        ' ConvertTemperature takes a Single, hence CSng; flags keep their raw
                        ' value.
                        TempArray(I) = ConvertTemperature(CSng(theTemperature), "", Units)
                    Else
                        TempArray(I) = theTemperature
                    End If
                Next I

            ' Case 15 reports outlet temperature. Unlike case 14, types 2, 3 and 4 use their
            ' solver temperature whatever the pipe count when not called from a run.
            Case 15
                For I = JRegionBoundA To JRegionBoundB

                    GetJctIndexOrValueFromOutFile(Index, I, OutType, TimeStep, bUseOutputFile, Jct, Temp1)

                    If Jct > 0 Then
                        If CallFromRun Then
                            theTemperature = InOutJctTemp(Jct, "Outlet", False)
                        Else
                            Select Case JctObj(Jct).JctType
                                Case 4
                                    theTemperature = JctObj(Jct).JPresKnown.TemperatureSolver
                                Case 3
                                    theTemperature = JctObj(Jct).JFlowKnown.TemperatureSolver
                                Case 2
                                    theTemperature = JctObj(Jct).JTank.TemperatureSolver
                                Case Else
                                    theTemperature = InOutJctTemp(Jct, "Outlet", False)
                            End Select
                        End If
                    Else
                        theTemperature = Temp1
                    End If

                    If theTemperature > GetSpecialOutputFlags(0, True) And ConvertUnits = True Then
                        TempArray(I) = ConvertTemperature(CSng(theTemperature), "", Units)
                    Else
                        TempArray(I) = theTemperature
                    End If
                Next I

            ' Case 16 gives inlet minus outlet temperature. Each live value is converted before
            ' the subtraction, so any offset between scales cancels: 600 R in and 590 R out become
            ' about 140.33 °F and 130.33 °F, still 10 apart. If either temperature is a flag, the
            ' entry gets flag 4.
            Case 16
                For I = JRegionBoundA To JRegionBoundB

                    GetJctIndexOrValueFromOutFile(Index, I, OutType, TimeStep, bUseOutputFile, Jct, Temp1)

                    If Jct > 0 Then
                        theTemperature = InOutJctTemp(Jct, "Inlet", False)
                        If theTemperature > GetSpecialOutputFlags(0, True) Then
                            If ConvertUnits = True Then theTemperature = ConvertTemperature(CSng(theTemperature), "", Units)
                            TempArray(I) = theTemperature
                            theTemperature = InOutJctTemp(Jct, "Outlet", False)
                            If theTemperature > GetSpecialOutputFlags(0, True) Then
                                If ConvertUnits = True Then theTemperature = ConvertTemperature(CSng(theTemperature), "", Units)
                                TempArray(I) = TempArray(I) - theTemperature
                            Else
                                TempArray(I) = GetSpecialOutputFlags(4, False)
                            End If
                        Else
                            TempArray(I) = GetSpecialOutputFlags(4, False)
                        End If
                    Else
                        If Temp1 > GetSpecialOutputFlags(0, True) Then
                            ' File values are already differences, so they take the delta-Rankine
                            ' factor instead of an absolute temperature conversion, and Konv stays
                            ' 1 when conversion is off.
                            If ConvertUnits = True Then Konv = Convert_From_DeltaRankine(Units)
                            TempArray(I) = Konv * Temp1
                        Else
                            TempArray(I) = Temp1
                        End If
                    End If
                Next I

            Case 17

            Case 18

            Case 19

            Case 20

            Case 21

            ' K tells FlowImbalance what to return: 0 for volume flow, scaled from cubic feet per
            ' second, and 1 for mass flow, scaled from lbm/s. The stored result is negated,
            ' reversing the sign FlowImbalance gives.
            Case 27, 28
                Select Case OutType
                    Case 28
                        If ConvertUnits = True Then Konv = Convert_From_CFS(Units)
                        K = 0
                    Case 27
                        If ConvertUnits = True Then Konv = Convert_from_lbm_s(Units)
                        K = 1
                End Select
                For I = JRegionBoundA To JRegionBoundB

                    GetJctIndexOrValueFromOutFile(Index, I, OutType, TimeStep, bUseOutputFile, Jct, Temp1)

                    If Jct > 0 Then
                        TempArray(I) = -Konv * FlowImbalance(Jct, K, False)
                    Else
                        ' In multi-scenario display mode, a mass-flow file entry whose scenario,
                        ' looked up through MSOutScenIndex, differs from the current one is shown
                        ' as N/A when IsStdNormFlow accepts Units.
                        If (OutType = 27) AndAlso (ComponentData.OutputData.MultiScenDisplay = 1) AndAlso (MSOutputScenarioIndex(MSJctOutput.MSOutScenIndex(I)) <> ComponentData.ScenarioMgr.CurrentNumber) AndAlso IsStdNormFlow(Units) Then
                            TempArray(I) = GetSpecialOutputFlags(3, False)
                        Else
                            TempArray(I) = Konv * Temp1
                        End If
                    End If
                Next I

            ' Cases 29 and 30 report flow through the junction, 29 as mass and 30 as volume, with
            ' the same K convention as cases 27 and 28.
            Case 29, 30
                If OutType = 30 Then
                    If ConvertUnits = True Then Konv = Convert_From_CFS(Units)
                    K = 0
                Else
                    If ConvertUnits = True Then Konv = Convert_from_lbm_s(Units)
                    K = 1
                End If
                For I = JRegionBoundA To JRegionBoundB

                    GetJctIndexOrValueFromOutFile(Index, I, OutType, TimeStep, bUseOutputFile, Jct, Temp1)

                    If Jct > 0 Then
                        With JctObj(Jct)
                            ' Through-flow is taken from a single pipe. N/A goes to junctions with
                            ' more than two pipes, and to types 2 and 4 with two pipes, type 16
                            ' with an equation number, type 1 with two pipes and a non-zero
                            ' FlowJct, and relief valve type 3.
                            If Not (.NumberOfPipes > 2) Then
                                If (.JctType = 2 Or .JctType = 4) And .NumberOfPipes = 2 Then
                                    TempArray(I) = GetSpecialOutputFlags(3, False)
                                ElseIf .JctType = 16 And .JctEqnNumber > 0 Then
                                    TempArray(I) = GetSpecialOutputFlags(3, False)
                                ElseIf .JctType = 1 And .NumberOfPipes = 2 And JctObj(Jct).FlowJct <> 0.0# Then
                                    TempArray(I) = GetSpecialOutputFlags(3, False)
                                ElseIf ReliefValveType(Jct) = 3 Then
                                    TempArray(I) = GetSpecialOutputFlags(3, False)
                                Else
                                    Pipe = JctObj(Jct).PipeIndex(1)
                                    ' For type 16, the second pipe replaces the first when the
                                    ' first has a special condition or lies in a closed solver
                                    ' leg, provided the second exists and has no special
                                    ' condition. dirFromRef follows the sign of the signed index
                                    ' chosen, while other types use the first pipe with direction
                                    ' 1.
                                    If .JctType = 16 Then
                                        dirFromRef = Math.Sign(JctObj(Jct).PipeIndexSigned(1))
                                        If PipeObj(Pipe).SpecialConditionSolver <> 0 OrElse SolverLegObj(PipeObj(Pipe).PipeInWhichLeg).LegType = SolverLegObject.legtypeEnum.legtypeClosed Then
                                            If JctObj(Jct).PipeIndex(2) > 0 Then
                                                If PipeObj(JctObj(Jct).PipeIndex(2)).SpecialConditionSolver = 0 Then
                                                    Pipe = JctObj(Jct).PipeIndex(2)
                                                    dirFromRef = Math.Sign(JctObj(Jct).PipeIndexSigned(2))
                                                End If
                                            End If
                                        End If
                                    Else
                                        dirFromRef = 1
                                    End If
                                    If K = 0 Then
                                        ' Dividing the pipe's mass flow by its density gives
                                        ' volume flow: 10 lbm/s over 62.4 lbm/ft³ is about 0.16
                                        ' ft³/s before Konv.
                                        TempArray(I) = Konv * PipeObj(Pipe).OutputFlowPipe / PipeObj(Pipe).rho * dirFromRef
                                    Else
                                        TempArray(I) = Konv * PipeObj(Pipe).OutputFlowPipe * dirFromRef
                                    End If
                                End If
                            Else
                                TempArray(I) = GetSpecialOutputFlags(3, False)
                            End If
                        End With
                    Else
                        ' File values are scaled only when real and conversion is on, and the
                        ' multi-scenario N/A rule of case 27 applies again to mass flow, output
                        ' type 29.
                        If Temp1 > GetSpecialOutputFlags(0, True) And ConvertUnits = True Then
                            If (OutType = 29) AndAlso (ComponentData.OutputData.MultiScenDisplay = 1) AndAlso (MSOutputScenarioIndex(MSJctOutput.MSOutScenIndex(I)) <> ComponentData.ScenarioMgr.CurrentNumber) AndAlso IsStdNormFlow(Units) Then
                                TempArray(I) = GetSpecialOutputFlags(3, False)
                            Else
                                TempArray(I) = Konv * Temp1
                            End If
                        Else
                            TempArray(I) = Temp1
                        End If
                    End If
                Next I

            ' Case 35 computes heat added as the temperature rise across the junction, times the
            ' CP_Fathom result, times the first pipe's flow. N/A is written when heat transfer is
            ' not modelled or either temperature is a flag.
            Case 35 'Energy Added to Jct (btu/sec)
                If ConvertUnits = True Then
                    Konv = Convert_From_Btu_p_s(Units)
                End If
                For I = JRegionBoundA To JRegionBoundB

                    'GET INDEX OF JUNCTION
                    GetJctIndexOrValueFromOutFile(Index, I, OutType, TimeStep, bUseOutputFile, Jct, Temp1)

                    If Jct > 0 Then
                        If IsHeatTransferModeled() = False Then
                            TempArray(I) = GetSpecialOutputFlags(3, False)

                        Else
                            TempAve1 = InOutJctTemp(Jct, "Inlet", False)
                            TempAve2 = InOutJctTemp(Jct, "Outlet", False)
                            If TempAve1 > GetSpecialOutputFlags(0, True) And TempAve2 > GetSpecialOutputFlags(0, True) Then
                                Pipe = JctObj(Jct).PipeIndex(1)
                                ' PMid holds the mean of the inlet and outlet temperatures, which
                                ' CP_Fathom takes together with the first pipe's average pressure
                                ' and fluid.
                                PMid = Avg_D(TempAve1, TempAve2)
                                TempPressure = PipeObj(Pipe).OutputPipePressureAverage(-1)
                                Rho = CP_Fathom(PMid, TempPressure, PipeObj(Pipe).FluidIndex)

                                ' Example: inlet 500, outlet 510, a CP_Fathom result of 1.0 and
                                ' flow 2 give 10 × 1.0 × 2 = 20 before Konv; a falling temperature
                                ' yields a negative value.
                                TempArray(I) = Konv * (TempAve2 - TempAve1) * Rho * PipeObj(Pipe).OutputFlowPipe
                            Else
                                TempArray(I) = GetSpecialOutputFlags(3, False)

                            End If

                        End If
                    Else
                        If Temp1 > GetSpecialOutputFlags(0, True) Then
                            TempArray(I) = Konv * Temp1
                        Else
                            TempArray(I) = Temp1
                        End If
                    End If
                Next I

            Case 34

            ' Case 36 reports junction elevation 1, except that type 2 junctions use the initial
            ' liquid elevation held in JTank. File values are scaled without a flag check.
            Case 36 'Elevation relative to datum baseline
                If ConvertUnits = True Then
                    Konv = Convert_From_Feet(Units) 'RESULT IS IN FEET
                End If
                For I = JRegionBoundA To JRegionBoundB

                    GetJctIndexOrValueFromOutFile(Index, I, OutType, TimeStep, bUseOutputFile, Jct, Temp1)

                    If Jct > 0 Then
                        With JctObj(Jct)
                            If .JctType = 2 Then
                                TempArray(I) = Konv * .JTank.LiquidElevationFt(LiqLevelEnum.LiqLevelInitial) 'CONVERT FEET TO USED UNITS
                            Else

                                TempArray(I) = Konv * .JctElevation(1) 'CONVERT FEET TO USED UNITS
                            End If
                        End With
                    Else
                        TempArray(I) = Konv * Temp1

                    End If

                Next I

            Case 38
                For I = JRegionBoundA To JRegionBoundB

                    GetJctIndexOrValueFromOutFile(Index, I, OutType, TimeStep, bUseOutputFile, Jct, Temp1)

                    If Jct > 0 Then
                        ' The K factor is dimensionless, so no conversion is applied. Negative
                        ' values for types 9 and 28, and type 17 junctions whose pump category is
                        ' 4, are shown as N/A.
                        TempArray(I) = FinalKFactor(Jct, False)

                        If TempArray(I) < 0.0# AndAlso (JctObj(Jct).JctType = 9 Or JctObj(Jct).JctType = 28) Then
                            TempArray(I) = GetSpecialOutputFlags(3, False) 'Use N/A Value
                        ElseIf JctObj(Jct).JctType = 17 AndAlso JctObj(Jct).JPump.PumpCategory = 4 Then
                            TempArray(I) = GetSpecialOutputFlags(3, False) 'Use N/A Value
                        End If
                    Else
                        TempArray(I) = Temp1
                    End If
                Next I

            ' Case 43 reports junction cost. The category and first cost type come from the
            ' optimization settings when automated sizing is used anywhere, and from the cost
            ' settings otherwise. Engineering costs use the optimization module's factor for
            ' Units, and monetary costs convert from US dollars.
            Case 43
                If ConvertUnits = True Then Konv = 1.0
                If IsAutomatedSizingUsedAny() Then
                    ObjCategory = Optimization_Mod.OptimizationData.ObjectiveCategory
                    ObjCostType = Optimization_Mod.OptimizationData.ObjectiveCostType(1)
                Else
                    ObjCategory = Optimization_Mod.CostSettings.CostDataType
                    ObjCostType = Optimization_Mod.CostSettings.CostType(1)
                End If
                If ObjCategory = Optimization_Mod.optobjCategoryEnum.optobjCatEngineering Then
                    If ConvertUnits = True Then Konv = Optimization_Mod.GetEngUnitConversionFactor(ObjCostType, Units)
                ElseIf ObjCategory = Optimization_Mod.optobjCategoryEnum.optobjCatMonetary Then
                    ' If Units is not in family 20, the preferred family-20 unit is used for
                    ' conversion and is stored as the display unit of junction output 43, changing
                    ' the shared display settings. The Units argument itself is left as passed.
                    If Not IsUnitsInFamily(20, Units) Then
                        If ConvertUnits = True Then Konv = Convert_From_USDollars(ComponentData.ParameterData.PreferredUnits(20))
                        OrderIndex = Output_Mod.GetOutputParameterOrder(ComponentData.objtypesEnum.objtypeJct, 43)
                        ComponentData.OutputData.DisplayOrderJct(OrderIndex).OutputDisplayUnits = ComponentData.ParameterData.PreferredUnits(20)
                    Else
                        If ConvertUnits = True Then Konv = Convert_From_USDollars(Units)
                    End If
                End If
                For I = JRegionBoundA To JRegionBoundB

                    GetJctIndexOrValueFromOutFile(Index, I, OutType, TimeStep, bUseOutputFile, Jct, Temp1)

                    If Jct > 0 Then
                        ' Only junctions with an optimization level of 1 or more carry a cost,
                        ' read from CostTypeAmount(0); the rest are N/A.
                        If JctObj(Jct).JctOptimizationLevel >= 1 Then
                            TempArray(I) = Konv * JctObj(Jct).CostTypeAmount(0)
                        Else
                            TempArray(I) = GetSpecialOutputFlags(3, False)
                        End If
                    Else
                        If Temp1 > GetSpecialOutputFlags(0, True) Then
                            TempArray(I) = Konv * Temp1
                        Else
                            TempArray(I) = Temp1
                        End If
                    End If
                Next I

            ' Case 45 gives static pressure at the junction's restricted area. It takes the
            ' stagnation pressure at the end of the first pipe that touches this junction, then
            ' reduces it for that pipe's flow and density through theArea.
            Case 45
                For I = JRegionBoundA To JRegionBoundB

                    GetJctIndexOrValueFromOutFile(Index, I, OutType, TimeStep, bUseOutputFile, Jct, Temp1)

                    If Jct > 0 Then
                        Pipe = JctObj(Jct).PipeIndex(1)
                        EndPoint = FindPipeEndpoint(Pipe, Jct)
                        theArea = GetJctRestrictedArea(Jct)
                        With PipeObj(Pipe)
                            V1 = Velocity(.OutputFlowPipe, .rho, theArea)
                            If theArea > 0 Then T = StaticPress(.OutputPressureStag(EndPoint), .OutputFlowPipe, theArea, .rho)
                        End With
                        ' A velocity above the flag threshold marks the result as valid; otherwise
                        ' the entry is N/A.
                        If V1 > GetSpecialOutputFlags(0, True) Then
                            If ConvertUnits = True Then
                                TempArray(I) = ConvertPressure(CSng(T), , Units, -1)
                            Else
                                TempArray(I) = T
                            End If
                        Else
                            TempArray(I) = GetSpecialOutputFlags(3, False)
                        End If
                    Else
                        If Temp1 > GetSpecialOutputFlags(0, True) And ConvertUnits = True Then
                            TempArray(I) = ConvertPressure(CSng(Temp1), , Units, -1)
                        Else
                            TempArray(I) = Temp1
                        End If
                    End If
                Next I

            Case 46

            Case 47

            Case 48

            ' Case 49 reports velocity through the restricted area, using the first pipe's flow
            ' and density, scaled from feet per second by Konv.
            Case 49
                If ConvertUnits = True Then Konv = Convert_From_FPS(Units)
                For I = JRegionBoundA To JRegionBoundB

                    GetJctIndexOrValueFromOutFile(Index, I, OutType, TimeStep, bUseOutputFile, Jct, Temp1)

                    If Jct > 0 Then
                        Pipe = JctObj(Jct).PipeIndex(1)
                        theArea = GetJctRestrictedArea(Jct)
                        With PipeObj(Pipe)
                            V1 = Velocity(.OutputFlowPipe, .rho, theArea)
                        End With
                        If V1 > GetSpecialOutputFlags(0, True) Then
                            TempArray(I) = Konv * V1
                        Else
                            TempArray(I) = GetSpecialOutputFlags(3, False)
                        End If
                    Else
                        If Temp1 > GetSpecialOutputFlags(0, True) And ConvertUnits = True Then
                            TempArray(I) = Konv * Temp1
                        Else
                            TempArray(I) = Temp1
                        End If
                    End If
                Next I

            Case 50

            ' Same as case 36 except that non-tank junctions use elevation 2.
            Case 51
                If ConvertUnits = True Then Konv = Convert_From_Feet(Units) 'result is in feet
                For I = JRegionBoundA To JRegionBoundB

                    GetJctIndexOrValueFromOutFile(Index, I, OutType, TimeStep, bUseOutputFile, Jct, Temp1)

                    If Jct > 0 Then
                        With JctObj(Jct)
                            If .JctType = 2 Then
                                TempArray(I) = Konv * .JTank.LiquidElevationFt(LiqLevelEnum.LiqLevelInitial)
                            Else
                                TempArray(I) = Konv * .JctElevation(2)
                            End If
                        End With
                    Else
                        TempArray(I) = Konv * Temp1 'CONVERT FEET TO USED UNITS
                    End If
                Next I

            ' Case 52 subtracts DP_JctHydro only when DP_Jct is real, so a flag value is never
            ' shifted.
            Case 52
                For I = JRegionBoundA To JRegionBoundB

                    GetJctIndexOrValueFromOutFile(Index, I, OutType, TimeStep, bUseOutputFile, Jct, Temp1)

                    If Jct > 0 Then
                        TempPres = DP_Jct(Jct)
                        If TempPres > GetSpecialOutputFlags(0, True) Then
                            TempPres = TempPres - DP_JctHydro(Jct)
                            If ConvertUnits = True Then
                                TempArray(I) = ConvertPressure(TempPres, , Units, -1)
                            Else
                                TempArray(I) = TempPres
                            End If
                        Else
                            TempArray(I) = TempPres
                        End If
                    Else
                        If Temp1 > GetSpecialOutputFlags(0, True) And ConvertUnits = True Then
                            TempArray(I) = ConvertPressure(CSng(Temp1), , Units, -1)
                        Else
                            TempArray(I) = Temp1
                        End If
                    End If
                Next I

            ' Konv is the converted value of 1 psi, so the hydrostatic difference is scaled
            ' linearly. No flag check is made before the product, for live or file values.
            Case 53
                If ConvertUnits = True Then
                    Konv = ConvertPressure(1.0!, , Units, -1)
                End If
                For I = JRegionBoundA To JRegionBoundB

                    GetJctIndexOrValueFromOutFile(Index, I, OutType, TimeStep, bUseOutputFile, Jct, Temp1)

                    If Jct > 0 Then
                        TempArray(I) = Konv * (DP_JctHydro(Jct))
                    Else
                        TempArray(I) = Konv * Temp1
                    End If
                Next I

            ' The design factor is copied with no conversion.
            Case 54
                For I = JRegionBoundA To JRegionBoundB

                    GetJctIndexOrValueFromOutFile(Index, I, OutType, TimeStep, bUseOutputFile, Jct, Temp1)

                    If Jct > 0 Then
                        TempArray(I) = JctObj(Jct).DesignFactor
                    Else
                        TempArray(I) = Temp1
                    End If
                Next I

            ' Cases 55 to 58 report accumulated amounts: 55 mass and 56 volume, with 57 and 58 as
            ' the through-flow variants. Steady runs get N/A and step 0 gets zero, while later
            ' steps take the junction field or the file value.
            Case 55
                If ConvertUnits = True Then
                    Konv = Convert_From_lbm(Units)
                End If
                For I = JRegionBoundA To JRegionBoundB

                    GetJctIndexOrValueFromOutFile(Index, I, OutType, TimeStep, bUseOutputFile, Jct, Temp1)


                    ' The steady test comes first, so a steady run gets N/A even when TimeStep is
                    ' 0.
                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                        TempArray(I) = GetSpecialOutputFlags(3, False)
                    Else

                        If TimeStep = 0 Then
                            'Set flow into this to zero mass accumulated flow IS ZERO
                            TempArray(I) = 0.0#
                        ElseIf Jct > 0 Then
                            ' A live accumulation at or below the flag threshold leaves
                            ' TempArray(I) holding whatever it had before the call.
                            If JctObj(Jct).OutputMassFlowAcc > GetSpecialOutputFlags(0, True) Then
                                TempArray(I) = JctObj(Jct).OutputMassFlowAcc
                                TempArray(I) = Konv * TempArray(I)
                            End If
                        Else
                            If Temp1 > GetSpecialOutputFlags(0, True) Then
                                TempArray(I) = Konv * Temp1
                            Else
                                TempArray(I) = Temp1
                            End If
                        End If

                    End If
                Next I


            Case 56
                If ConvertUnits = True Then
                    Konv = Convert_From_Feet_Cubed(Units)
                End If
                For I = JRegionBoundA To JRegionBoundB

                    GetJctIndexOrValueFromOutFile(Index, I, OutType, TimeStep, bUseOutputFile, Jct, Temp1)

                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                        TempArray(I) = GetSpecialOutputFlags(3, False)
                    Else
                        If TimeStep = 0 Then
                            TempArray(I) = 0.0#
                        ElseIf Jct > 0 Then
                            If JctObj(Jct).OutputVolFlowAcc > GetSpecialOutputFlags(0, True) Then

                                TempArray(I) = JctObj(Jct).OutputVolFlowAcc
                                TempArray(I) = Konv * TempArray(I)
                            End If
                        Else
                            If Temp1 > GetSpecialOutputFlags(0, True) Then
                                TempArray(I) = Konv * Temp1
                            Else
                                TempArray(I) = Temp1
                            End If
                        End If
                    End If
                Next I

            Case 57
                If ConvertUnits = True Then
                    Konv = Convert_From_lbm(Units)
                End If
                For I = JRegionBoundA To JRegionBoundB

                    GetJctIndexOrValueFromOutFile(Index, I, OutType, TimeStep, bUseOutputFile, Jct, Temp1)
                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                        TempArray(I) = GetSpecialOutputFlags(3, False)
                    Else
                        If TimeStep = 0 Then
                            'Set flow into this to zero mass accumulated flow IS ZERO
                            TempArray(I) = 0.0#
                        ElseIf Jct > 0 Then
                            If JctObj(Jct).OutputMassFlowThruAcc > GetSpecialOutputFlags(0, True) Then
                                TempArray(I) = JctObj(Jct).OutputMassFlowThruAcc
                                TempArray(I) = Konv * TempArray(I)
                            End If
                        Else
                            If Temp1 > GetSpecialOutputFlags(0, True) Then
                                TempArray(I) = Konv * Temp1
                            Else
                                TempArray(I) = Temp1
                            End If
                        End If
                    End If
                Next I

            Case 58
                If ConvertUnits = True Then
                    Konv = Convert_From_Feet_Cubed(Units)
                End If
                For I = JRegionBoundA To JRegionBoundB

                    GetJctIndexOrValueFromOutFile(Index, I, OutType, TimeStep, bUseOutputFile, Jct, Temp1)
                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                        TempArray(I) = GetSpecialOutputFlags(3, False)
                    Else
                        If TimeStep = 0 Then
                            TempArray(I) = 0.0#
                        ElseIf Jct > 0 Then
                            If JctObj(Jct).OutputVolFlowThruAcc > GetSpecialOutputFlags(0, True) Then
                                TempArray(I) = JctObj(Jct).OutputVolFlowThruAcc
                                TempArray(I) = Konv * TempArray(I)
                            End If
                        Else
                            If Temp1 > GetSpecialOutputFlags(0, True) Then
                                TempArray(I) = Konv * Temp1
                            Else
                                TempArray(I) = Temp1
                            End If
                        End If
                    End If
                Next I

            ' Cases 59 to 63 copy integer status or type codes into the array as plain numbers,
            ' with no conversion.
            Case 59
                For I = JRegionBoundA To JRegionBoundB

                    GetJctIndexOrValueFromOutFile(Index, I, OutType, TimeStep, bUseOutputFile, Jct, Temp1)

                    If Jct > 0 Then

                        TempArray(I) = JctObj(Jct).ModelStatus
                    Else
                        TempArray(I) = Temp1
                    End If
                Next I

            Case 60
                For I = JRegionBoundA To JRegionBoundB

                    GetJctIndexOrValueFromOutFile(Index, I, OutType, TimeStep, bUseOutputFile, Jct, Temp1)

                    If Jct > 0 Then
                        TempArray(I) = JctObj(Jct).SolutionStatus
                    Else
                        TempArray(I) = Temp1
                    End If
                Next I

            Case 61 'SPECIAL CONDITION TYPE AT THIS JCT
                For I = JRegionBoundA To JRegionBoundB

                    GetJctIndexOrValueFromOutFile(Index, I, OutType, TimeStep, bUseOutputFile, Jct, Temp1)

                    If Jct > 0 Then
                        TempArray(I) = JctObj(Jct).SpecialConditionSolver
                    Else
                        TempArray(I) = Temp1
                    End If
                Next I

            Case 62
                For I = JRegionBoundA To JRegionBoundB

                    GetJctIndexOrValueFromOutFile(Index, I, OutType, TimeStep, bUseOutputFile, Jct, Temp1)

                    If Jct > 0 Then
                        TempArray(I) = JctObj(Jct).GetJctState
                    Else
                        TempArray(I) = Temp1
                    End If
                Next I

            Case 63 'VALVE TYPE AT THIS JCT
                For I = JRegionBoundA To JRegionBoundB

                    GetJctIndexOrValueFromOutFile(Index, I, OutType, TimeStep, bUseOutputFile, Jct, Temp1)

                    If Jct > 0 Then
                        ' Only junction type 9 reports a valve type, from JControlValve, and every
                        ' other type reports 0.
                        Select Case JctObj(Jct).JctType
                            Case 9
                                TempArray(I) = JctObj(Jct).JControlValve.ValveType

                            Case Else
                                TempArray(I) = 0.0#
                        End Select
                    Else
                        TempArray(I) = Temp1
                    End If
                Next I

            ' Cases 64 and 65 give the ambient pressure at junction elevation 1 and 2, the output
            ' types cases 1 to 4 read back from the file. Here flags are converted like real
            ' values.
            Case 64
                For I = JRegionBoundA To JRegionBoundB

                    GetJctIndexOrValueFromOutFile(Index, I, OutType, TimeStep, bUseOutputFile, Jct, Temp1)

                    If Jct > 0 Then
                        T = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(Jct).JctElevation(1), 0)
                    Else
                        T = Temp1
                    End If
                    If ConvertUnits = True Then
                        TempArray(I) = ConvertPressure(CSng(T), , Units, -1)
                    Else
                        TempArray(I) = T
                    End If
                Next I
            Case 65
                For I = JRegionBoundA To JRegionBoundB

                    GetJctIndexOrValueFromOutFile(Index, I, OutType, TimeStep, bUseOutputFile, Jct, Temp1)

                    If Jct > 0 Then
                        T = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(Jct).JctElevation(2), 0)
                    Else
                        T = Temp1
                    End If
                    If ConvertUnits = True Then
                        TempArray(I) = ConvertPressure(CSng(T), , Units, -1)
                    Else
                        TempArray(I) = T
                    End If
                Next I

            ' Case 66 gives equivalent length in feet as K·D/f, using FinalKFactor, the first
            ' pipe's reduced solver diameter and its friction factor at the current flow. For
            ' example, K 0.5, D 0.5 ft and f 0.02 give 12.5 ft before Konv.
            Case 66
                If ConvertUnits = True Then
                    Konv = Convert_From_Feet(Units)
                End If
                For I = JRegionBoundA To JRegionBoundB

                    GetJctIndexOrValueFromOutFile(Index, I, OutType, TimeStep, bUseOutputFile, Jct, Temp1)

                    If Jct > 0 Then
                        Pipe = JctObj(Jct).PipeIndex(1)

                        If Pipe > 0 Then
                            f = f_factor(Pipe, PipeObj(Pipe).OutputFlowPipe)
                        End If
                        ' Type 9 is N/A, and valves with loss type 10 and elbows of type 5 report
                        ' their stored equivalent length directly. Every K-based branch requires
                        ' non-zero f and flow so the division by f is defined.
                        If JctObj(Jct).JctType = 9 Then
                            TempArray(I) = GetSpecialOutputFlags(3, False)
                        ElseIf JctObj(Jct).JctType = 8 Then
                            If JctObj(Jct).JValve.LossType = 10 Then
                                TempArray(I) = JctObj(Jct).JValve.EquivLengthSolver * Konv
                            Else
                                With PipeObj(Pipe)
                                    If f <> 0.0# And .OutputFlowPipe <> 0.0# Then
                                        TempArray(I) = JctConstant(Jct, 0) * PipeObj(Pipe).IDFeet(diaChangeEnum.diaSolverReduced) / f * Konv

                                        TempArray(I) = (FinalKFactor(Jct, False) * PipeObj(Pipe).IDFeet(diaChangeEnum.diaSolverReduced) / f * Konv)
                                    Else
                                        TempArray(I) = GetSpecialOutputFlags(3, False)
                                    End If
                                End With
                            End If

                        ElseIf JctObj(Jct).JctType = 6 Then
                            If JctObj(Jct).JElbow.ElbowType = 5 Then
                                TempArray(I) = JctObj(Jct).JElbow.EquivLengthSolver * Konv
                            ElseIf JctObj(Jct).JElbow.ElbowType = 4 Then
                                If f <> 0.0# And PipeObj(Pipe).OutputFlowPipe <> 0.0# Then
                                    TempArray(I) = FinalKFactor(Jct, False) * PipeObj(Pipe).IDFeet(diaChangeEnum.diaSolverReduced) / f * Konv

                                Else
                                    TempArray(I) = GetSpecialOutputFlags(3, False)
                                End If
                            Else
                                With PipeObj(Pipe)
                                    If f <> 0.0# And .OutputFlowPipe <> 0.0# Then
                                        TempArray(I) = JctConstant(Jct, 0) * PipeObj(Pipe).IDFeet(diaChangeEnum.diaSolverReduced) / f * Konv
                                        TempArray(I) = (FinalKFactor(Jct, False) * PipeObj(Pipe).IDFeet(diaChangeEnum.diaSolverReduced) / f * Konv)
                                    Else
                                        TempArray(I) = GetSpecialOutputFlags(3, False)
                                    End If
                                End With
                            End If
                        Else
                            With PipeObj(Pipe)
                                If f <> 0.0# And .OutputFlowPipe <> 0.0# Then
                                    TempArray(I) = JctConstant(Jct, 0) * PipeObj(Pipe).IDFeet(diaChangeEnum.diaSolverReduced) / f * Konv
                                    TempArray(I) = (FinalKFactor(Jct, False) * PipeObj(Pipe).IDFeet(diaChangeEnum.diaSolverReduced) / f * Konv)
                                Else
                                    TempArray(I) = GetSpecialOutputFlags(3, False)
                                End If
                            End With
                        End If

                    Else
                        ' File equivalent lengths are scaled with no flag check.
                        TempArray(I) = Temp1 * Konv
                    End If
                Next I
            Case 67
                For I = JRegionBoundA To JRegionBoundB

                    GetJctIndexOrValueFromOutFile(Index, I, OutType, TimeStep, bUseOutputFile, Jct, Temp1)

                    If Jct > 0 Then

                        ' The correction value is copied with no conversion.
                        TempArray(I) = JctObj(Jct).LaminarOrNonNewtonianCorrectionValue
                    Else
                        TempArray(I) = Temp1
                    End If
                Next I

            Case 69
                For I = JRegionBoundA To JRegionBoundB

                    GetJctIndexOrValueFromOutFile(Index, I, OutType, TimeStep, bUseOutputFile, Jct, Temp1)

                    If Jct > 0 Then
                        ' The sound power level is copied as stored, with no conversion.
                        TempArray(I) = JctObj(Jct).SoundPowerLevel
                    Else
                        TempArray(I) = Temp1
                    End If
                Next I

            ' Any output type not listed above fills the whole range with the N/A value.
            Case Else
                For I = JRegionBoundA To JRegionBoundB
                    TempArray(I) = GetSpecialOutputFlags(3, False)
                Next I
        End Select 'OUTTYPE

    End Sub
End Module
