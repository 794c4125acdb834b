' Fills TempArray with special output values for pipes or junctions, indexed by element number.
' Each routine covers just the element at Index when Index is positive, otherwise every element
' from 1 to MaxPipeIndex or MaxJctIndex. An element the requested OutType does not apply to gets a
' GetSpecialOutputFlags value. Otherwise the value is read from PipeObj or JctObj, or from the
' output file when UseOutputFile is set. Reads are often handed to the general routines
' GetPipeOutputVars, GetJctOutputVars, GetValveSumOutputVars and GetPumpSumOutputVars, and some
' codes combine their results, such as static pressure minus vapor pressure or NPSHA minus NPSHR.
' TempArray must already be large enough for every index in the range.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Math
Imports Microsoft.Office.Interop.Excel
Imports ZedGraph
Imports C1.C1Excel
Imports Microsoft.Win32
Imports DevExpress.Charts.Model
Imports System.Security.Cryptography
Imports C1.Util.Licensing
Imports MatLibFathom13D.Matrix
Imports MatLibFathom13D.Library
Imports AFT.Controls
Imports DevExpress.XtraSpreadsheet.Model
Imports System.Data.SqlClient
Imports Northwoods.Go

Partial Module SolveMod
    'These are variables used by the user to set specific pipe heat transfer output variables

    Friend Sub GetPipeHTOutputVars(ByRef TempArray() As Double, ByRef OutType As Integer, _
                                ByRef Units As String, ByRef Index As Integer, _
                                Optional ByVal UseOutputFile As Boolean = False, Optional ByRef ConvertUnits As Boolean = True)
        ' Per-pipe heat transfer outputs: OutType picks both a wall section and a wall resistance
        ' layer, and the value found there is read from PipeWallHT, the output file, or
        ' GetPipeOutputVars. ResistanceIndex = -1 or FilterIndex = -1 means the output does not
        ' apply.
        Dim PipeIndex1 As Integer
        Dim PipeIndex2 As Integer
        Dim i As Integer
        Dim ResistanceIndex As Integer
        Dim FilterIndex As Integer
        Dim NumSections As Integer
        Dim TempValue As Double
        Dim ValueReturned As Integer
        Dim T_avg As Double

        ' A positive Index limits the loop to that one pipe; zero or a negative Index loops over
        ' every pipe.
        If Index > 0 Then
            PipeIndex1 = Index
            PipeIndex2 = Index
        Else
            PipeIndex1 = 1
            PipeIndex2 = MaxPipeIndex
        End If

        ResistanceIndex = -1
        FilterIndex = -1
        ' FilterIndex picks the section: 0 reads section 0 of PipeWallHT, -2 means use the pipe's
        ' own NumSections. Any OutType not listed keeps FilterIndex at -1, so every pipe gets the
        ' flag 3 value.
        Select Case OutType
            Case 2, 3, 4, 5, 6, 7,
                 14, 15, 16, 17,
                 21,
                 25, 26, 27

                FilterIndex = 0
            Case 8, 9, 10, 11, 12, 13,
                 18, 19, 20,
                 22,
                 28, 29, 30

                FilterIndex = -2
            Case 23, 24

                ' Codes 23 and 24 keep ResistanceIndex at 0 for every pipe, because the inner
                ' Select below has no case for them.
                FilterIndex = 0
                ResistanceIndex = 0
        End Select

        ' ResistanceIndex is not reset per pipe, but every OutType handled in the inner Select
        ' assigns it on each branch.
        For i = PipeIndex1 To PipeIndex2
            With PipeObj(i)
                If .HeatTransferModel = HT.Convection Or .HeatTransferModel = HT.Convection_HeatFlux Or .HeatTransferModel = HT.Convection_HeatTrace Or .HeatTransferModel = HT.BuriedPipe Then
                    ' With FilterIndex -2, NumSections becomes the pipe's own
                    ' PipeWallHT.NumSections, so the section read differs from pipe to pipe.
                    If FilterIndex = -2 Then
                        NumSections = .PipeWallHT.NumSections
                    Else
                        NumSections = FilterIndex
                    End If
                    Select Case OutType
                        Case 2, 8, 21, 22
                            ResistanceIndex = 0
                        Case 3, 9
                            ' Codes 3 and 9 use the position one below HTResistanceOrder(2). Codes
                            ' 4 and 10 use HTResistanceOrder(2) itself.
                            ResistanceIndex = .HTResistanceOrder(2) - 1
                        Case 4, 10
                            ResistanceIndex = .HTResistanceOrder(2)
                        Case 15, 18
                            ' Codes 15 to 20 use the position one below the layer given by
                            ' HTResistanceOrder(3), (4) or (5). They apply only when that layer is
                            ' Applied and its own PipeWallHT value at the chosen section is not
                            ' negative.
                            If .HTResistance(.HTResistanceOrder(3)).Applied Then
                                ResistanceIndex = .HTResistanceOrder(3) - 1
                                ' Example: with HTResistanceOrder(3) = 4 the index becomes 3.
                                ' PipeWallHT(4, NumSections) is checked, and a value of -1 there
                                ' sends the pipe to the flag.
                                If .PipeWallHT(ResistanceIndex + 1, NumSections) < 0 Then ResistanceIndex = -1
                            Else
                                ResistanceIndex = -1
                            End If
                        Case 5, 11, 25, 28
                            ' Codes 5, 11, 25 and 28 use the layer position itself, with no check
                            ' on its PipeWallHT value beyond the general test below.
                            If .HTResistance(.HTResistanceOrder(3)).Applied Then
                                ResistanceIndex = .HTResistanceOrder(3)
                            Else
                                ResistanceIndex = -1
                            End If
                        Case 16, 19
                            If .HTResistance(.HTResistanceOrder(4)).Applied Then
                                ResistanceIndex = .HTResistanceOrder(4) - 1
                                If .PipeWallHT(ResistanceIndex + 1, NumSections) < 0 Then ResistanceIndex = -1
                            Else
                                ResistanceIndex = -1
                            End If
                        Case 6, 12, 26, 29
                            If .HTResistance(.HTResistanceOrder(4)).Applied Then
                                ResistanceIndex = .HTResistanceOrder(4)
                            Else
                                ResistanceIndex = -1
                            End If
                        Case 17, 20
                            If .HTResistance(.HTResistanceOrder(5)).Applied Then
                                ResistanceIndex = .HTResistanceOrder(5) - 1
                                If .PipeWallHT(ResistanceIndex + 1, NumSections) < 0 Then ResistanceIndex = -1
                            Else
                                ResistanceIndex = -1
                            End If
                        Case 7, 13, 27, 30
                            If .HTResistance(.HTResistanceOrder(5)).Applied Then
                                ResistanceIndex = .HTResistanceOrder(5)
                            Else
                                ResistanceIndex = -1
                            End If
                        Case 14
                            ResistanceIndex = .HTResistanceOrder(6)
                    End Select

                    ' Flag 3 is written when either index is unset. Otherwise the solution status
                    ' is checked before any value is read.
                    If ResistanceIndex = -1 Or FilterIndex = -1 Then
                        TempArray(i) = GetSpecialOutputFlags(3, False)
                    Else
                        'Check for erroneous solution status
                        If PipeObj(i).SolutionStatus = 8 Then
                            ' SolutionStatus 8 flags every section choice. Status 10 only flags
                            ' section 0 outputs, and status 9 only flags NumSections outputs.
                            TempArray(i) = GetSpecialOutputFlags(4, False)
                        ElseIf PipeObj(i).SolutionStatus = 10 And FilterIndex = 0 Then
                            TempArray(i) = GetSpecialOutputFlags(4, False)
                        ElseIf PipeObj(i).SolutionStatus = 9 And FilterIndex = -2 Then
                            TempArray(i) = GetSpecialOutputFlags(4, False)
                        Else
                            ' A negative PipeWallHT value at the chosen layer and section means
                            ' nothing is read, and the pipe gets flag 3 instead.
                            If .PipeWallHT(ResistanceIndex, NumSections) >= 0 Then
                                If UseOutputFile Then
                                    ' The output file lookup returns the stored value in
                                    ' TempValue. The unit conversion applied afterwards depends on
                                    ' OutType: Btu/s, Btu/s-ft2, Btu/hr-ft-R, or a temperature.
                                    GetPipeHTIndexOrValueFromOutFile(0, i, OutType, 0, True, ValueReturned, TempValue)
                                    Select Case OutType
                                        Case 23
                                            TempArray(i) = TempValue * Convert_From_Btu_p_s(Units)
                                        Case 24
                                            TempArray(i) = TempValue * Convert_From_Btu_p_s_ft2(Units)
                                        Case 25, 26, 27,
                                             28, 29, 30
                                            TempArray(i) = TempValue * Convert_From_Btu_p_hr_ft_R(Units)
                                        Case Else
                                            TempArray(i) = ConvertTemperature(CSng(TempValue), "", Units)
                                    End Select
                                Else
                                    Select Case OutType
                                        Case 21
                                            ' Codes 21 to 24 in this live path pass UseOutputFile
                                            ' False, since this branch runs only when the output
                                            ' file is not used.
                                            GetPipeOutputVars(TempArray, 35, Units, i, False, ConvertUnits, -1, False)
                                        Case 22
                                            GetPipeOutputVars(TempArray, 36, Units, i, False, ConvertUnits, -1, False)
                                        Case 23
                                            GetPipeOutputVars(TempArray, 69, Units, i, False, ConvertUnits, -1, False)
                                        Case 24
                                            GetPipeOutputVars(TempArray, 70, Units, i, False, ConvertUnits, -1, False)
                                        Case 25, 28
                                            ' Conductivity codes take Avg_D of the temperatures at
                                            ' ResistanceIndex - 1 and ResistanceIndex.
                                            ' WallConductivity is evaluated at that value, with
                                            ' the first argument 3, 4 or 5 matching
                                            ' HTResistanceOrder(3), (4) or (5) above.
                                            T_avg = Avg_D(.PipeWallHT(ResistanceIndex - 1, NumSections), .PipeWallHT(ResistanceIndex, NumSections))
                                            TempArray(i) = .WallConductivity(3, T_avg)
                                            ' Conversion is optional here. With ConvertUnits False
                                            ' the value is left as WallConductivity returned it.
                                            If ConvertUnits Then TempArray(i) = TempArray(i) * Convert_From_Btu_p_hr_ft_R(Units)
                                        Case 26, 29
                                            T_avg = Avg_D(.PipeWallHT(ResistanceIndex - 1, NumSections), .PipeWallHT(ResistanceIndex, NumSections))
                                            TempArray(i) = .WallConductivity(4, T_avg)
                                            If ConvertUnits Then TempArray(i) = TempArray(i) * Convert_From_Btu_p_hr_ft_R(Units)
                                        Case 27, 30
                                            T_avg = Avg_D(.PipeWallHT(ResistanceIndex - 1, NumSections), .PipeWallHT(ResistanceIndex, NumSections))
                                            TempArray(i) = .WallConductivity(5, T_avg)
                                            If ConvertUnits Then TempArray(i) = TempArray(i) * Convert_From_Btu_p_hr_ft_R(Units)
                                        Case Else
                                            ' Remaining codes are wall temperatures read straight
                                            ' from PipeWallHT and converted from the default unit
                                            ' ("") to Units. The CSng narrowing drops precision
                                            ' beyond Single.
                                            TempValue = .PipeWallHT(ResistanceIndex, NumSections)
                                            TempArray(i) = ConvertTemperature(CSng(TempValue), "", Units)
                                    End Select
                                End If
                            Else
                                'blank
                                TempArray(i) = GetSpecialOutputFlags(3, False)
                            End If
                        End If
                    End If
                Else
                    'Not a heated pipe
                    Select Case OutType
                        ' For pipes whose HeatTransferModel is none of the four listed, only codes
                        ' 2, 8, 23 and 24 give a value. They use GetPipeOutputVars codes 35, 36,
                        ' 69 and 70, and UseOutputFile is passed through.
                        Case 2
                            GetPipeOutputVars(TempArray, 35, Units, i, False, ConvertUnits, -1, UseOutputFile)
                        Case 8
                            GetPipeOutputVars(TempArray, 36, Units, i, False, ConvertUnits, -1, UseOutputFile)
                        Case 23
                            GetPipeOutputVars(TempArray, 69, Units, i, False, ConvertUnits, -1, UseOutputFile)
                        Case 24
                            GetPipeOutputVars(TempArray, 70, Units, i, False, ConvertUnits, -1, UseOutputFile)
                        Case Else
                            TempArray(i) = GetSpecialOutputFlags(3, False) 'blank
                    End Select
                End If
            End With
        Next i
    End Sub

    ''' <summary>
    ''' Special pipe outputs. Only OutType 11 is handled: the lower of the two pipe-end values from
    ''' MaxMinPipePress, optionally minus each end's vapor pressure, converted to Units. Every other
    ''' OutType leaves the prefilled flags.
    ''' </summary>
    Friend Sub GetPipeOutputVarsSpecial(ByRef TempArray() As Double, ByRef OutType As Integer, ByRef Units As String, ByRef Index As Integer)
        Dim NumCols As Integer = 0
        Dim PipeIndex1 As Integer
        Dim PipeIndex2 As Integer
        Dim i As Integer
        Dim DP1 As Single
        Dim DP2 As Single
        Dim myMinPress As Single
        Dim myMaxPress As Single

        If Index > 0 Then
            PipeIndex1 = Index
            PipeIndex2 = Index
        Else
            PipeIndex1 = 1
            PipeIndex2 = MaxPipeIndex
        End If

        ' Every pipe in range is preset to flag 3, so any pipe skipped below keeps that value.
        For i = PipeIndex1 To PipeIndex2
            TempArray(i) = GetSpecialOutputFlags(3, False)
        Next i

        myMinPress = -1.0E+30
        myMaxPress = 1.0E+30

        Select Case OutType
            Case 11
                For i = PipeIndex1 To PipeIndex2
                    ' Pipes whose fluid has no vapor data keep the flag, since vp would have
                    ' nothing to draw on.
                    If Not VaporDataExists(PipeObj(i).FluidIndex) Then
                        TempArray(i) = GetSpecialOutputFlags(3, False)
                    Else
                        ' End 1 and end 2 are each read through MaxMinPipePress. The vapor
                        ' pressure vp of the same end is subtracted only when
                        ' GetSpecialOutputFlags(4, True) is nonzero.
                        DP1 = MaxMinPipePress(i, 1, False, False, False)
                        If GetSpecialOutputFlags(4, True) <> 0 Then
                            DP1 = DP1 - PipeObj(i).vp(1)
                        Else
                            TempArray(i) = DP1
                        End If
                        DP2 = MaxMinPipePress(i, 2, False, False, False)
                        If GetSpecialOutputFlags(4, True) <> 0 Then
                            DP2 = DP2 - PipeObj(i).vp(2)
                        End If
                        ' Example: end 1 at 30 with vp 5 gives 25, and end 2 at 20 with vp 6 gives
                        ' 14. The minimum, 14, is converted from the default unit to Units.
                        TempArray(i) = ConvertPressure(Minimum(DP1, DP2), "", Units, -1)
                    End If
                Next i
            Case Else
                Exit Sub
        End Select

    End Sub

    ''' <summary>
    ''' Special junction outputs. A Select on OutType picks the junctions that apply by JctType or
    ''' other settings, and fills only their entries. Every other entry keeps the flag 3 value set
    ''' first.
    ''' </summary>
    Friend Sub GetJctOutputVarsSpecial(ByRef TempArray() As Double, ByRef OutType As Integer, ByRef Units As String,
                                       ByRef Index As Integer, UseOutputFile As Boolean)
        Dim PipeIndex(1) As Integer
        Dim SumOutput(1) As Double
        Dim PipeIndex1 As Integer
        Dim PipeIndex2 As Integer
        Dim idx As Integer
        Dim AdjacentPipeIndex As Integer
        Dim AdjacentEndPointIndex As Integer
        Dim Units_bk As String
        Dim ValveArea As Single
        Dim PumpSpeedP As Single
        Dim VolumeFlowPump As Single
        Dim DP_Pump As Single
        Dim recLimit As Single

        'If the index > 0 then we are only doing one section of pipes
        If Index > 0 Then
            PipeIndex1 = Index
            PipeIndex2 = Index
        Else 'lets do them all
            PipeIndex1 = 1
            PipeIndex2 = MaxJctIndex
        End If
        ' Every junction in range is preset to flag 3, so non-matching junctions end up with that
        ' value unless a case writes something else.
        For idx = PipeIndex1 To PipeIndex2
            TempArray(idx) = GetSpecialOutputFlags(3, False)
        Next

        Select Case OutType
            Case 103, 104
                For idx = PipeIndex1 To PipeIndex2
                    If JctObj(idx).JctType = 9 Then
                        ' Only element 1 of PipeIndex and SumOutput is used. It passes one
                        ' junction index to the summary routine and carries one result back.
                        PipeIndex(1) = idx
                        GetValveSumOutputVars(1, PipeIndex, SumOutput, 9, Units, 1, True, -1, UseOutputFile)
                        TempArray(idx) = SumOutput(1)
                    End If
                Next
            Case 105
                For idx = PipeIndex1 To PipeIndex2
                    If JctObj(idx).JctType = 9 Then
                        ' Code 105 needs vapor data and works in square feet. The area is fetched
                        ' with the literal unit "feet2", so StaticPress receives it in feet
                        ' squared whatever the caller's Units are.
                        If VaporDataExists(JctObj(idx).FluidIndex) Then
                            Units_bk = "feet2"
                            PipeIndex(1) = idx
                            GetValveSumOutputVars(1, PipeIndex, SumOutput, 10, Units_bk, 1, True, -1, UseOutputFile)
                            TempArray(idx) = SumOutput(1)
                            ValveArea = TempArray(idx)

                            ' The area must exceed the GetSpecialOutputFlags(0, True) value before
                            ' it is used.
                            If ValveArea > GetSpecialOutputFlags(0, True) Then
                                ' The adjacent pipe is the first connected pipe unless its
                                ' OutputFlowPipe is negative, in which case the second pipe is
                                ' used. FindPipeEndpoint then gives the end of that pipe touching
                                ' this junction.
                                AdjacentPipeIndex = JctObj(idx).PipeIndex(1)
                                If PipeObj(AdjacentPipeIndex).OutputFlowPipe < 0 Then AdjacentPipeIndex = JctObj(idx).PipeIndex(2)
                                AdjacentEndPointIndex = FindPipeEndpoint(AdjacentPipeIndex, idx)

                                ' StaticPress derives a static pressure from the junction's
                                ' stagnation pressure, the adjacent pipe's flow and density, and
                                ' the area. The vapor pressure at the matching pipe end is
                                ' subtracted, and no unit conversion is applied afterwards.
                                PumpSpeedP = StaticPress(JctObj(idx).OutputPressureStag, PipeObj(AdjacentPipeIndex).OutputFlowPipe, ValveArea, PipeObj(AdjacentPipeIndex).rho)
                                TempArray(idx) = PumpSpeedP - PipeObj(AdjacentPipeIndex).vp(AdjacentEndPointIndex)
                            End If
                        End If
                    End If
                Next
            Case 108, 109
                For idx = PipeIndex1 To PipeIndex2
                    If JctObj(idx).JctType = 9 Then
                        PipeIndex(1) = idx
                        GetValveSumOutputVars(1, PipeIndex, SumOutput, 7, Units, 1, True, -1, UseOutputFile)
                        TempArray(idx) = SumOutput(1)
                    End If
                Next
            Case 203, 204
                For idx = PipeIndex1 To PipeIndex2
                    If JctObj(idx).JctType = 17 Then
                        If JctObj(idx).JPump.PumpType = 0 Then
                            PipeIndex(1) = idx
                            ' The value from GetJctOutputVars code 11 is negated into
                            ' VolumeFlowPump. It is then divided by PumpDP and multiplied by 100.
                            GetJctOutputVars(TempArray, 11, Units, idx, True, _
                                                                -1, UseOutputFile, 3, True)
                            VolumeFlowPump = -TempArray(idx)

                            DP_Pump = PumpDP(idx, 0.0#, False, False, -1, False, False)
                            ' Example: a negated flow of 50 and DP_Pump of 20 give 50 / 20 * 100 =
                            ' 250.
                            TempArray(idx) = VolumeFlowPump / DP_Pump * 100
                        End If
                    End If
                Next
            Case 207
                For idx = PipeIndex1 To PipeIndex2
                    If JctObj(idx).JctType = 17 Then
                        PipeIndex(1) = idx
                        ' NPSHR is read first. NPSHA is fetched only when NPSHR exceeds the flag 0
                        ' threshold, and the difference NPSHA - NPSHR is written only when NPSHA
                        ' also exceeds it. Otherwise the entry holds NPSHR alone.
                        GetPumpSumOutputVars(1, PipeIndex, SumOutput, pumpsumOutputEnum.pumpsumNPSHR, Units, 1, False, True, -1, UseOutputFile)
                        TempArray(idx) = SumOutput(1)
                        If TempArray(idx) > GetSpecialOutputFlags(0, True) Then
                            GetPumpSumOutputVars(1, PipeIndex, SumOutput, pumpsumOutputEnum.pumpsumNPSHA, Units, 1, False, True, -1, UseOutputFile)
                            If SumOutput(1) > GetSpecialOutputFlags(0, True) Then
                                TempArray(idx) = SumOutput(1) - TempArray(idx)
                            End If
                        End If
                    End If
                Next
            Case 208
                For idx = PipeIndex1 To PipeIndex2
                    If JctObj(idx).JctType = 17 Then
                        PipeIndex(1) = idx
                        ' Code 208 fetches both heads in feet so the difference can go through
                        ' HToP using the first connected pipe. The result is then converted from
                        ' the default pressure unit to Units.
                        Units_bk = "feet"
                        GetPumpSumOutputVars(1, PipeIndex, SumOutput, pumpsumOutputEnum.pumpsumNPSHR, Units_bk, 1, False, True, -1, UseOutputFile)
                        TempArray(idx) = SumOutput(1)
                        If TempArray(idx) > GetSpecialOutputFlags(0, True) Then
                            GetPumpSumOutputVars(1, PipeIndex, SumOutput, pumpsumOutputEnum.pumpsumNPSHA, Units_bk, 1, False, True, -1, UseOutputFile)
                            If SumOutput(1) > GetSpecialOutputFlags(0, True) Then
                                ' Example: NPSHA 25 ft and NPSHR 15 ft give a 10 ft margin, which
                                ' HToP then turns into a pressure.
                                TempArray(idx) = SumOutput(1) - TempArray(idx)
                                AdjacentPipeIndex = JctObj(idx).PipeIndex(1)
                                ' When G is zero, 1.0 is passed to HToP instead.
                                If G <> 0 Then
                                    TempArray(idx) = TempArray(idx) * HToP(AdjacentPipeIndex, G, True, False) 'converts head to pressure
                                Else
                                    TempArray(idx) = TempArray(idx) * HToP(AdjacentPipeIndex, 1.0, True, False)
                                End If
                                recLimit = CSng(TempArray(idx))
                                TempArray(idx) = ConvertPressure(recLimit, "", Units, -1)
                            End If
                        End If
                    End If
                Next
            Case 209
                For idx = PipeIndex1 To PipeIndex2
                    If JctObj(idx).JctType = 17 Then
                        PipeIndex(1) = idx
                        GetPumpSumOutputVars(1, PipeIndex, SumOutput, pumpsumOutputEnum.pumpsumNPSHR, Units, 1, False, True, -1, UseOutputFile)
                        TempArray(idx) = SumOutput(1)
                        If TempArray(idx) > GetSpecialOutputFlags(0, True) Then
                            GetPumpSumOutputVars(1, PipeIndex, SumOutput, pumpsumOutputEnum.pumpsumNPSHA, Units, 1, False, True, -1, UseOutputFile)
                            ' A zero NPSHR is skipped to avoid dividing by zero, and the entry
                            ' keeps that zero.
                            If TempArray(idx) = 0 Then
                                Continue For
                            ElseIf SumOutput(1) > TempArray(idx) Then
                                ' The ratio is written as an absolute value with its sign set by
                                ' whether NPSHA exceeds NPSHR. Example: NPSHR 10 and NPSHA 15 give
                                ' 0.5, and NPSHA 8 gives -0.2.
                                TempArray(idx) = System.Math.Abs((SumOutput(1) - TempArray(idx)) / TempArray(idx))
                            Else
                                TempArray(idx) = -System.Math.Abs((SumOutput(1) - TempArray(idx)) / TempArray(idx))
                            End If
                        End If
                    End If
                Next
            Case 212, 213
                For idx = PipeIndex1 To PipeIndex2
                    If JctObj(idx).JctType = 17 Then
                        PipeIndex(1) = idx
                        GetPumpSumOutputVars(1, PipeIndex, SumOutput, pumpsumOutputEnum.pumpsumOverallPower, Units, 1, False, True, -1, UseOutputFile)
                        TempArray(idx) = SumOutput(1)
                    End If
                Next
            Case 218, 219
                For idx = PipeIndex1 To PipeIndex2
                    If JctObj(idx).JctType = 17 Then
                        PipeIndex(1) = idx
                        GetPumpSumOutputVars(1, PipeIndex, SumOutput, pumpsumOutputEnum.pumpsumPctBEP, Units, 1, False, True, -1, UseOutputFile)
                        TempArray(idx) = SumOutput(1)
                    End If
                Next
            Case 222, 223
                For idx = PipeIndex1 To PipeIndex2
                    If JctObj(idx).JctType = 17 Then
                        PipeIndex(1) = idx
                        GetPumpSumOutputVars(1, PipeIndex, SumOutput, pumpsumOutputEnum.pumpsumSpeed, Units, 1, False, True, -1, UseOutputFile)
                        TempArray(idx) = SumOutput(1)
                    End If
                Next
            Case 301
                For idx = PipeIndex1 To PipeIndex2
                    ' Code 301 applies to any junction with vapor data whose JctHasRestrictedArea
                    ' is 2, whatever its JctType. It repeats the code 105
                    ' static-minus-vapor-pressure steps, using RestrictedArea converted to square
                    ' feet.
                    If VaporDataExists(JctObj(idx).FluidIndex) And
                    JctObj(idx).SpecificJunctionType.JctHasRestrictedArea = 2 Then
                        With JctObj(idx).SpecificJunctionType
                            ValveArea = .RestrictedArea * Convert_To_Feet_Squared(.RestrictedAreaUnits)

                            AdjacentPipeIndex = JctObj(idx).PipeIndex(1)
                            If PipeObj(AdjacentPipeIndex).OutputFlowPipe < 0 Then AdjacentPipeIndex = JctObj(idx).PipeIndex(2)
                            AdjacentEndPointIndex = FindPipeEndpoint(AdjacentPipeIndex, idx)

                            PumpSpeedP = StaticPress(JctObj(idx).OutputPressureStag, PipeObj(AdjacentPipeIndex).OutputFlowPipe, ValveArea, PipeObj(AdjacentPipeIndex).rho)
                            TempArray(idx) = PumpSpeedP - PipeObj(AdjacentPipeIndex).vp(AdjacentEndPointIndex)
                        End With
                    End If
                Next
            ' Junctions that don't qualify for codes 302 and 303 get -1.0E+10 rather than the flag
            ' 3 value.
            Case 302
                For idx = PipeIndex1 To PipeIndex2
                    If JctObj(idx).JctType = 8 And
                    JctObj(idx).SpecialConditionSolver = 1 Then
                        GetJctOutputVars(TempArray, 5, Units, idx, True, -1, UseOutputFile, 3, True)
                    Else
                        TempArray(idx) = -10000000000.0
                    End If
                Next
            Case 303
                For idx = PipeIndex1 To PipeIndex2
                    If JctObj(idx).JctType = 8 And
                    JctObj(idx).SpecialConditionSolver = 1 Then
                        GetJctOutputVars(TempArray, 11, Units, idx, True, -1, UseOutputFile, 3, True)
                    Else
                        TempArray(idx) = -10000000000.0
                    End If
                Next
            Case 304, 305
                For idx = PipeIndex1 To PipeIndex2
                    If JctObj(idx).JctType = 16 Then
                        ' For JctType 16, a value from GetJctOutputVars above the flag 0 threshold
                        ' is negated. Values at or below it are kept as returned.
                        GetJctOutputVars(TempArray, 28, Units, idx, True, -1, UseOutputFile, 3, True)
                        If TempArray(idx) > GetSpecialOutputFlags(0, True) Then
                            TempArray(idx) = -TempArray(idx)
                        End If
                    Else
                        ' Non-matching junctions are set to flag 3 again, the same value the
                        ' preset already gave them.
                        TempArray(idx) = GetSpecialOutputFlags(3, False)
                    End If
                Next
            Case 306, 307
                For idx = PipeIndex1 To PipeIndex2
                    If JctObj(idx).JctType = 16 Then
                        GetJctOutputVars(TempArray, 27, Units, idx, True, -1, UseOutputFile, 3, True)
                        If TempArray(idx) > GetSpecialOutputFlags(0, True) Then
                            TempArray(idx) = -TempArray(idx)
                        End If
                    Else
                        TempArray(idx) = GetSpecialOutputFlags(3, False)
                    End If
                Next
            ' These codes have no work here, so their entries keep the flag 3 values from the
            ' preset loop.
            Case 106, 107, 205, 206, 210, 211, 214, 215, 216, 217, 220, 221
            Case Else
                Exit Sub
        End Select
    End Sub
End Module
