Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Text.RegularExpressions
Imports FormatResourcesCollection
Imports CodeBase.Break_Mod

Partial Module SolveMod

    ''' <summary>
    ''' Fills TempStrArray from StartIndex to StopIndex, so the array must reach StopIndex; entries
    ''' outside that range are untouched. An entry whose lookup finds no junction (ErrJctIndex &lt;=
    ''' 0) gets the N/A text.
    ''' </summary>
    Friend Sub GetPumpSumTextOnlyVars(ByRef NumDataObjs As Integer, ByRef RowPumpIndex() As Integer, ByRef TempStrArray() As String, ByRef OutType As pumpsumOutputEnum, ByRef Index As Integer)
        'get text strings
        '****************************Arguments
        'NumDataObjs:   number of junctions or branches in array
        'RowPumpIndex: array which converts data obj number to pump index
        'TempStrArray: string array to return text values
        'OutType:    output type
        '**************************END Arguments

        Dim StartIndex As Integer
        Dim StopIndex As Integer

        ' Index > 0 fills one scenario slot, and -1 fills one slot per scenario in
        ' MSPumpSumOutput. Zero or any other negative value fills one slot per data object.
        If Index > 0 Then
            'one scenario index
            StartIndex = Index
            StopIndex = Index
        ElseIf Index = -1 Then
            'all scenario indexes
            StartIndex = 1
            StopIndex = MSPumpSumOutput.NumItems
        Else
            StartIndex = 1
            StopIndex = NumDataObjs
        End If

        'dim the variables before the select case statements
        Dim ErrJctIndex As Integer
        Dim ErrValue As Double
        Dim J As Integer

        Select Case OutType
            Case pumpsumOutputEnum.pumpsumName
                For J = StartIndex To StopIndex
                    ' OutType goes through CStr and CInteger to pass its integer value to the
                    ' lookup.
                    GetPumpSumJctIndexOrValueFromOutFile(Index, J, RowPumpIndex, CInteger(CStr(OutType), False), 0, False, ErrJctIndex, ErrValue)
                    If ErrJctIndex > 0 Then
                        'write name
                        TempStrArray(J) = JctObj(ErrJctIndex).Name
                    Else
                        TempStrArray(J) = GetSpecialOutputTextNA()
                    End If
                Next J

            Case pumpsumOutputEnum.pumpsumNumPumps
                For J = StartIndex To StopIndex
                    GetPumpSumJctIndexOrValueFromOutFile(Index, J, RowPumpIndex, CInteger(CStr(OutType), False), 0, False, ErrJctIndex, ErrValue)
                    If ErrJctIndex > 0 Then
                        'get number pumps
                        With JctObj(ErrJctIndex).JPump
                            ' The parallel count is checked first, so a pump with both counts
                            ' above 1 reports only the parallel count.
                            If .NumberParallelPumps > 1 Then
                                TempStrArray(J) = ToSTR(.NumberParallelPumps) & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "parallel", "", "", "", "", "", "")
                            ElseIf .NumberSeriesPumps > 1 Then
                                TempStrArray(J) = ToSTR(.NumberSeriesPumps) & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "series", "", "", "", "", "", "")
                            Else
                                TempStrArray(J) = "1"
                            End If
                        End With
                    Else
                        TempStrArray(J) = GetSpecialOutputTextNA()
                    End If
                Next J

            Case pumpsumOutputEnum.pumpsumImpellerInfo
                'diameter, ratio, size
                For J = StartIndex To StopIndex
                    GetPumpSumJctIndexOrValueFromOutFile(Index, J, RowPumpIndex, CInteger(CStr(OutType), False), 0, False, ErrJctIndex, ErrValue)
                    If ErrJctIndex > 0 Then
                        With JctObj(ErrJctIndex).JPump
                            ' Non-curve pumps and pumps as turbines are ruled out before the
                            ' impeller variation type is read. A variation type other than the
                            ' three below leaves the entry unchanged.
                            If .PumpType <> CurveConstants.CurveType.pumpHead Then
                                'no impeller unless modeled with a pump curve
                                TempStrArray(J) = GetSpecialOutputText(GetSpecialOutputFlags(3, False))

                            ElseIf .PumpCategory = CurveConstants.PumpCategoryType.PumpAsTurbine Then
                                'don't show ratio and size for pump as turbine
                                TempStrArray(J) = GetSpecialOutputText(GetSpecialOutputFlags(3, False))

                            ElseIf .ImpellerVariationType = CurveConstants.VariationType.Continuous Then
                                'Auto Calculate Diameter checked
                                'runs as varibale steady device, so only use information in the output file
                                'fixed or variable and adjusts based on the variable type setting for the corresponding head, flow, or pressure data
                                'may have a fixed impeller size (as opposed to continuous Auto Calculate option)
                                'continuous is a curve that covers all impeller sizes
                                'fixed is a curve that covers just one impeller size
                                If .NumConfigs >= 1 And .CurrentConfig >= 1 Then
                                    If UnitsExist(.PumpConfig(.CurrentConfig).ImpellerDiaUnits) = True Then
                                        TempStrArray(J) = ToSTR(.PumpConfig(.CurrentConfig).ImpellerDia) & " " & .PumpConfig(.CurrentConfig).ImpellerDiaUnits
                                    Else
                                        TempStrArray(J) = GetSpecialOutputText(GetSpecialOutputFlags(3, False))
                                    End If
                                Else
                                    TempStrArray(J) = GetSpecialOutputText(GetSpecialOutputFlags(3, False))
                                End If
                            ElseIf .ImpellerVariationType = CurveConstants.VariationType.Fixed Then
                                'report the same as the continuous based on what is on the GSC
                                If .NumConfigs >= 1 And .CurrentConfig >= 1 Then
                                    'write the size (as lookup from the output file)
                                    If UnitsExist(.PumpConfig(.CurrentConfig).ImpellerDiaUnits) = True Then
                                        TempStrArray(J) = ToSTR(.PumpConfig(.CurrentConfig).ImpellerDia) & " " & .PumpConfig(.CurrentConfig).ImpellerDiaUnits
                                        If JctObj(ErrJctIndex).IsGSCVariableTypeUsed(3) = True Then
                                            'write the ratio information (for GSC).  Use the Impeller Size solver variable for the ratio calc
                                            TempStrArray(J) = Format(.ImpellerRatioSolver * 100.0F, "####.#") & "% of " & TempStrArray(J)
                                        Else
                                            'if not under GSC control, then use ratio from data / lookup
                                            If .ImpellerRatioSolver <> 1 Then
                                                TempStrArray(J) = Format(.ImpellerRatio * 100.0F, "####.#") & "% of " & TempStrArray(J)
                                            End If
                                        End If
                                    Else
                                        ' With no diameter units, only the percentage is shown.
                                        TempStrArray(J) = Format(.ImpellerRatioSolver * 100.0F, "####.#") & "%"
                                    End If
                                Else
                                    TempStrArray(J) = GetSpecialOutputText(GetSpecialOutputFlags(3, False))
                                End If
                            ElseIf .ImpellerVariationType = CurveConstants.VariationType.Ratio Then
                                'linked, not shown in output file, so just use the information in the array, but look at the GSC
                                If JctObj(ErrJctIndex).IsGSCVariableTypeUsed(3) = True Then
                                    'GSC controlled but linked, use the current solver variable
                                    TempStrArray(J) = FormatStandard(.ImpellerSizeSolver * Convert_From_Feet(.PumpConfig(.CurrentConfig).ImpellerDiaUnits), True) & " " & .PumpConfig(.CurrentConfig).ImpellerDiaUnits
                                Else
                                    TempStrArray(J) = ToSTR(.ImpellerSize) & " " & .PumpConfig(.CurrentConfig).ImpellerDiaUnits & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "interpolated", "", "", "", "", "", "")
                                End If

                            End If
                        End With
                    Else
                        TempStrArray(J) = GetSpecialOutputTextNA()
                    End If
                Next J

            Case pumpsumOutputEnum.pumpsumModel
                For J = StartIndex To StopIndex
                    GetPumpSumJctIndexOrValueFromOutFile(Index, J, RowPumpIndex, CInteger(CStr(OutType), False), 0, False, ErrJctIndex, ErrValue)
                    If ErrJctIndex > 0 Then
                        ' Pump types not listed here leave the entry unchanged.
                        Select Case JctObj(ErrJctIndex).JPump.PumpType
                            Case CurveConstants.CurveType.pumpHead
                                If JctObj(ErrJctIndex).JPump.PumpCategory = CurveConstants.PumpCategoryType.PumpAsTurbine Then
                                    TempStrArray(J) = LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Pump As Turbine Curve", "", "", "", "", "", "")
                                Else
                                    TempStrArray(J) = LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Pump Curve", "", "", "", "", "", "")
                                End If
                            Case CurveConstants.CurveType.pumpFixed_Vol
                                TempStrArray(J) = LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Fixed Vol. Flow", "", "", "", "", "", "")
                            Case CurveConstants.CurveType.pumpFixed_Mass
                                TempStrArray(J) = LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Fixed Mass Flow", "", "", "", "", "", "")
                            Case CurveConstants.CurveType.pumpFixed_Head_Rise
                                TempStrArray(J) = LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Fixed Head Rise", "", "", "", "", "", "")
                            Case CurveConstants.CurveType.pumpFixed_Pressure_Rise
                                TempStrArray(J) = LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Fixed Pressure Rise", "", "", "", "", "", "")
                            Case CurveConstants.CurveType.pumpFixed_Compression_Ratio
                                TempStrArray(J) = LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Fixed Compression Ratio", "", "", "", "", "", "")
                            Case CurveConstants.CurveType.pumpCompressor
                                TempStrArray(J) = LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Reciprocating Compressor", "", "", "", "", "", "")
                        End Select
                    Else
                        TempStrArray(J) = GetSpecialOutputTextNA()
                    End If
                Next J

            Case pumpsumOutputEnum.pumpsumSteadyCurveType
                '-----------NOT USED NOW
                For J = StartIndex To StopIndex
                    TempStrArray(J) = GetSpecialOutputTextNA()
                Next J


            Case Else
                For J = StartIndex To StopIndex
                    TempStrArray(J) = GetSpecialOutputTextNA()
                Next

        End Select

    End Sub
    '
    '
    Friend Sub GetHexSumTextOnlyVars(ByRef NumDataObjs As Integer, ByRef RowHexIndex() As Integer, ByRef TempStrArray() As String, ByRef OutType As Integer, ByRef Index As Integer)
        'get text strings
        '****************************Arguments
        ' NumDataObjs: number of junctions or branches in array
        ' RowHexIndex: array which converts data obj number to hex index
        ' TempStrArray: string array to return text values
        ' OutType:    output type
        '**************************END Arguments

        Dim StartIndex As Integer
        Dim StopIndex As Integer

        ' Same index rules as the pump summary: > 0 fills one scenario, -1 fills every scenario in
        ' MSHexSumOutput, and anything else fills every data object.
        If Index > 0 Then
            'one scenario index
            StartIndex = Index
            StopIndex = Index
        ElseIf Index = -1 Then
            'all scenario indexes
            StartIndex = 1
            StopIndex = MSHexSumOutput.NumItems
        Else
            StartIndex = 1
            StopIndex = NumDataObjs
        End If

        'dim variables before select case statements
        Dim ErrJctIndex As Integer
        Dim ErrValue As Double
        Dim J As Integer

        Select Case OutType
            'only a few output types use the text only call now
            Case hexsumOutputEnum.hexsumName
                For J = StartIndex To StopIndex
                    GetHexSumJctIndexOrValueFromOutFile(Index, J, RowHexIndex, OutType, 0, False, ErrJctIndex, ErrValue)
                    If ErrJctIndex > 0 Then
                        TempStrArray(J) = JctObj(ErrJctIndex).Name
                    Else
                        TempStrArray(J) = GetSpecialOutputTextNA()
                    End If
                    '
                Next J
                '
            Case hexsumOutputEnum.hexsumFluid
                For J = StartIndex To StopIndex
                    GetHexSumJctIndexOrValueFromOutFile(Index, J, RowHexIndex, OutType, 0, False, ErrJctIndex, ErrValue)
                    ' The lookup runs before this check, but when heat transfer is not modeled
                    ' every entry is N/A, whatever junction was found.
                    If Not IsHeatTransferModeled() Then
                        TempStrArray(J) = GetSpecialOutputTextNA()
                    Else
                        If ErrJctIndex > 0 Then
                            ' The linked exchanger is shown only when a link number is set and
                            ' SpecialCondition is 0. Its name is read through
                            ' LinkThermalToHexIndex.
                            If JctObj(ErrJctIndex).JHeatExch.LinkThermalToHexNumber > 0 And JctObj(ErrJctIndex).SpecialCondition = 0 Then
                                TempStrArray(J) = JctObj(JctObj(ErrJctIndex).JHeatExch.LinkThermalToHexIndex).NumberAndName(True, 1, True)
                            Else
                                TempStrArray(J) = GetSpecialOutputText(GetSpecialOutputFlags(3, False))
                            End If
                        Else
                            TempStrArray(J) = GetSpecialOutputTextNA()
                        End If
                    End If
                    '
                Next J
            '
            Case hexsumOutputEnum.hexsumHexType
                For J = StartIndex To StopIndex
                    GetHexSumJctIndexOrValueFromOutFile(Index, J, RowHexIndex, OutType, 0, False, ErrJctIndex, ErrValue)
                    If ErrJctIndex > 0 Then
                        If IsHeatTransferModeled() Then
                            TempStrArray(J) = HeatExchTypeText(JctObj(ErrJctIndex).JHeatExch.HexType)
                        Else
                            ' Unlike the fluid column, a found junction without heat transfer gets
                            ' the GetSpecialOutputFlags(3, False) text rather than N/A.
                            TempStrArray(J) = GetSpecialOutputText(GetSpecialOutputFlags(3, False))
                        End If
                    Else
                        TempStrArray(J) = GetSpecialOutputTextNA()
                    End If
                    '
                Next J
                '
                '
            Case Else
                For J = StartIndex To StopIndex
                    TempStrArray(J) = GetSpecialOutputTextNA()
                Next J
                '
        End Select
    End Sub

    '
    Friend Function GetToppingArrIndex(ByRef JctIndex As Integer, ByRef ActualOrDownstream As Integer) As Integer
        'returns the topping jct index into the topping jct array given the topping jct index
        'ActualOrDownstream 1 = actual, 2 = downstream (usually set topping jct)
        '----------------- END Arguments
        'search for jct in array of topping jcts
        'if non-zero, the value is the first index in the array
        Dim i As Integer

        GetToppingArrIndex = 0
        If ActualOrDownstream = 1 Then
            For i = 1 To NumToppingJcts
                If ToppingJctIndex(i) = JctIndex Then
                    GetToppingArrIndex = i
                    Exit For
                End If
            Next i
        ElseIf ActualOrDownstream = 2 Then
            For i = 1 To NumToppingJcts
                If SetToppingJctIndex(i) = JctIndex Then
                    GetToppingArrIndex = i
                    Exit For
                End If
            Next i
        End If
    End Function

    ''' <summary>
    ''' Each leg is marked closed before its far junction is examined, so loops in the network end
    ''' the recursion instead of revisiting legs. Closed marks stay set on return, and an early
    ''' False leaves the remaining legs unvisited, so LegDoneStatus must be back to isOpen before a
    ''' fresh check. Recursion depth grows with the length of the chain.
    ''' </summary>
    Private Function IsPresJctIsolated(ByRef JctIndex As Integer, ByRef LegIndex As Integer) As Boolean
        'checks to see if the jct is isolated to the rest of the network by traveling from jct to jct
        'the network is isolated when one jct in the chain is a
        'boundary condition or special pressure control jct

        'this routine is recursive

        'return value is true if all connected jcts are isolated
        'return value is false if any of the jcts in the chain are control jcts (boundary, set pressure, toppping)
        '-------------Arguments
        ' JctIndex:  index of jct at one end of leg
        ' LegIndex:  index of leg being checked
        '----------------------END Arguments

        Dim OtherJctIndex As Integer
        Dim NextLegIndex As Integer
        Dim Isolated As Boolean
        Dim i As Integer

        'set the leg as closed
        SolverLegObj(LegIndex).LegDoneStatus = IndexEnum.isClosed

        'get the other jct index
        OtherJctIndex = SolverLegObj(LegIndex).GetOtherJctIndex(JctIndex)

        'if jct is a control jct, then the network is NOT isolated
        If IsJctABoundary(OtherJctIndex) = True Then
            ' The walk does not continue past a boundary junction.
            JctObj(OtherJctIndex).JctDoneStatus = IndexEnum.isClosed
            IsPresJctIsolated = False
        Else
            'not a control jct, so move to the next legs connected to the other jct
            For i = 1 To JctObj(OtherJctIndex).NumLegsAtJct
                NextLegIndex = JctObj(OtherJctIndex).LegsAtJct(i)
                'don't go back on the same leg OR on the closed legs
                If SolverLegObj(NextLegIndex).LegDoneStatus = IndexEnum.isOpen Then
                    'gets the isolated status of the next leg, and returns false once one leg is determined to be
                    Isolated = IsPresJctIsolated(OtherJctIndex, NextLegIndex)
                    If Isolated = False Then
                        ' The walk stops at the first leg that reaches a boundary, and later legs
                        ' at this junction stay unmarked.
                        Return False
                    End If
                End If
            Next i

            'gets to this point only if none of the jcts in the chain are boundaries
            Return True

        End If

    End Function

    ''' <summary>
    ''' JctIndex is an Object compared with Integer entries under Option Strict Off, so the
    ''' comparison is resolved at run time. Returns False when NumToppingJcts is 0.
    ''' </summary>
    Private Function IsSetToppingJct(ByRef JctIndex As Object) As Boolean
        ' Returns function value equal to TRUE if the jct is a topping jct, false otherwise
        '--------------Arguments
        '
        'IsToppingJct: return logical value
        'JctIndex:  index of junction to check
        '--------------End Arguments

        Dim j As Integer

        IsSetToppingJct = False
        For j = 1 To NumToppingJcts
            If SetToppingJctIndex(j) = JctIndex Then
                IsSetToppingJct = True
                Exit For
            End If
        Next j
    End Function

    ''' <summary>
    ''' LegNumber 0 prints legs 1 to NumSolverLegObjs. Any other value prints that one leg and must
    ''' lie in the same range.
    ''' </summary>
    Friend Sub DbgPrintAllLegObjs(Optional ByRef LegNumber As Integer = 0)
        'prints all data of SolverLegObj to form1.debug
        'in the correct order of the hydraulic solution
        '------------------ Arguments
        'LegNumber: which leg to print.  If 0, print all legs
        '----------------- END Arguments

        Dim StartLeg As Integer
        Dim StopLeg As Integer
        Dim LegIndex As Integer

        If LegNumber = 0 Then
            StartLeg = 1
            StopLeg = NumSolverLegObjs
        Else
            StartLeg = LegNumber
            StopLeg = LegNumber
        End If

        For LegIndex = StartLeg To StopLeg
            SolverLegObj(LegIndex).dbgPrintObjsInLeg()
        Next
    End Sub

    Private Sub DbgPrintClosedLegs()
        'goes through the closed legs

        Dim LegIndex As Integer

        For LegIndex = 1 To NumSolverLegObjs
            If SolverLegObj(LegIndex).LegType = SolverLegObject.legtypeEnum.legtypeClosed Then
                'dbg
            End If
        Next LegIndex

    End Sub

    ''' <summary>
    ''' If a fluid error is found, SolverError stays set and nothing after the fluid checks runs.
    ''' Events, tanks, junctions and pipes then keep their previous setup.
    ''' </summary>
    Private Sub SetupInitialSolverData(ByRef SolverType As analysisTypeEnum, Optional ByRef ClearMessagesFlag As Boolean = True)
        ' dimensions object variables to area data
        ' refinement configures object relationships to set areas
        '******************************************Arguments
        'SolverType: what kind of solve is called, diameter control or not, and steady, transient, or
        'backdate / backdate transient
        '******************************************END Arguments

        Dim PipeIndex As Integer
        Dim JctIndex As Integer
        Dim TankIndex As Integer

        'check the user fluid data and flash lookup table first since used in several elements
        'if any errors occured, (string values do not match)
        Call RefProp.ConfigureProjectFluidCompositionArrays(SolverError)
        ' The composition arrays are configured first because several elements use them. The water
        ' mole percent error returns at once, with its message already set.
        If SolverError = SolverErrorEnum.REFPROP_MIXTURE_MOLE_PERCENT_WATER Then
            'message already set within the ConfigureProjectFluidCompositionArrays procedure
            Exit Sub
        End If
        'check to see if any fluids were not found
        If RefProp.SystemFluidIRsNotFound.Count > 0 Then
            ' Only the first not-found group is reported, in the order system, mixture,
            ' convection.
            SolverError = SolverErrorEnum.REFPROP_FLUID_NOT_FOUND_INTERNAL
        ElseIf RefProp.MixtureFluidIRsNotFound.Count > 0 Then
            SolverError = SolverErrorEnum.REFPROP_MIXTURE_COMPONENT_NOT_FOUND
        ElseIf RefProp.ConvectionFluidsNotFound.Count > 0 Then
            SolverError = SolverErrorEnum.REFPROP_FLUID_NOT_FOUND_EXTERNAL
        Else
            'setup the events
            Call TransientEventMod.SetupMultiEventsForSolver()

            Call SetupTPLimits()

            'count the number of finite tanks
            NumFiniteTanks = 0
            For TankIndex = 1 To ComponentData.NumberOfComponentTypes(2)
                With JctTank(TankIndex).JTank
                    ' A TankType of 0 or below is not counted as finite.
                    If .TankType >= 1 Then
                        'don't count reservoirs or crash tanks
                        NumFiniteTanks = NumFiniteTanks + 1
                    End If
                End With
            Next TankIndex


            ' This block runs only for transient setup. TankOverflowDict is replaced with an empty
            ' dictionary each time, while other solve types leave it as it was.
            If SolverType = analysisTypeEnum.analysisTypeTransientXTS Then
                'reset for top of transient run, currently zeroes
                TransientSolverError = SolverErrorEnum.NO_ERRORS

                DeltaTime = ComponentData.TransientControl.TimeStepSeconds
                With ComponentData.TransientControl
                    TransientStartTimeSeconds = .StartTimeSeconds
                    TransientStopTimeSeconds = .StopTimeSeconds

                    'set the absolute tolerance in feet
                    If .DifferenceMethod = 1 Then
                        ' Only DifferenceMethod 1 refreshes AbsoluteToleranceFt; other methods
                        ' keep whatever value it had.
                        .AbsoluteToleranceFt = .AbsoluteTolerance * Convert_To_Feet(.AbsoluteToleranceUnits)
                    End If

                End With
                AllowExtrapolation = (ComponentData.GeneralPref.ExtrapolateData)

                'clear the messages
                If ClearMessagesFlag = True Then
                    Call ClearTransientMessagesByTime()
                End If

                'set time formatting is not already set
                If EmptyString(ComponentData.OutputData.TimeFormat) Then
                    'needs setup only after some change to DeltaTimeSeconds
                    'for this run or on first time through, need to setup TimeFormat
                    'User Right Click Option Remembers TimeFormat so it won't be blank either
                    If UnitsExist(ComponentData.TransientControl.TimeStepUnits) Then
                        ' TimeFormat is filled only when blank, and falls back to TimeUnits when
                        ' the time step has no units. A format already chosen is kept.
                        ComponentData.OutputData.TimeFormat = ComponentData.TransientControl.TimeStepUnits
                    Else
                        ComponentData.OutputData.TimeFormat = ComponentData.TransientControl.TimeUnits
                    End If
                End If

                Call UpdateTimeIndex()

                Call UpdateTimeLabelTooltip(3)
                Call UpdateTimeFormatting()
                Call UpdateTimeLabelSize(3)

                'start up the tank overflow dictionary, which is used at every time step
                TankOverflowDict = New Dictionary(Of Integer, Integer)
            End If

            If FORMMDI.gscAccess = gscAccessEnum.gscAccessUse Then
                Call GSCManager.SetupBoundsSolver()
            End If

            ' Junctions are set up after the GSC bounds and before the pipes.
            For JctIndex = 1 To MaxJctIndex
                Call JctObj(JctIndex).SetupInitialSolverData(SolverType, ClearMessagesFlag)
            Next JctIndex

            For PipeIndex = 1 To MaxPipeIndex
                Call PipeObj(PipeIndex).SetupInitialSolverData(SolverType)
            Next PipeIndex

            If SolverType = analysisTypeEnum.analysisTypeTransientXTS Then
                'add code to handle tanks initial levels and set flags
                EventsExist = CheckEventsExist()
            Else
                ' EventsExist is checked only for transient runs; every other solve type clears
                ' it.
                EventsExist = False
            End If
        End If


    End Sub


    ''' <summary>
    ''' Only pipes with custom solver roughness get cached constants. The dictionary keeps the first
    ''' pipe seen for each MST. A later pipe copies from that pipe only when RoughnessType and
    ''' Roughness both match exactly. Otherwise it is computed and not added, so a third pipe that
    ''' matches only the second is computed again.
    ''' </summary>
    Private Sub SetupCachedFrictionConstants()
        'for each pipe object that has a unique sizing spread, calcualte and store the friction factor constants

        Dim PipeSizingDictionary As New Dictionary(Of String, Integer)
        Dim CopyFromPipeIndex As Integer
        Dim PipeIndex As Integer

        For PipeIndex = 1 To MaxPipeIndex
            If PipeObj(PipeIndex).RoughnessTypeSelect(diaChangeEnum.diaSolver) = Pipe_Cls.RoughnessEnum.roughnessCustom Then
                'only need to lookup or calculate Colebrook constants for custom roughness
                If PipeSizingDictionary.ContainsKey(PipeObj(PipeIndex).MST) Then
                    CopyFromPipeIndex = PipeSizingDictionary(PipeObj(PipeIndex).MST)

                    'compare the roughness type and roughness
                    If PipeObj(PipeIndex).RoughnessType = PipeObj(CopyFromPipeIndex).RoughnessType AndAlso PipeObj(PipeIndex).Roughness = PipeObj(CopyFromPipeIndex).Roughness Then
                        'copy friction constants from the other pipe, we only need to calculate it once for the sizing spread
                        Call CalcFrictionFactorConstants(PipeIndex, CopyFromPipeIndex)
                    Else
                        Call CalcFrictionFactorConstants(PipeIndex)
                    End If
                Else
                    'first of its kind
                    Call CalcFrictionFactorConstants(PipeIndex)
                    PipeSizingDictionary.Add(PipeObj(PipeIndex).MST, PipeIndex)
                End If
            End If
        Next PipeIndex
    End Sub

    ''' <summary>
    ''' The local PipeObj hides the global array, so the copy source is read through
    ''' GlobalDeclarations.PipeObj. CopyFromPipeIndex = 0 computes the constants; any other value
    ''' copies them unchanged from that pipe.
    ''' </summary>
    Private Sub CalcFrictionFactorConstants(ByVal PipeIndex As Integer, Optional CopyFromPipeIndex As Integer = 0)
        'calcualtes the constants that are used in fricfact
        'PipeIndex = object to set the constants for
        'CopyFromPipeIndex = the index of a pipe that has the same diameter and roughness spread(sizing tables)
        '
        'need to call calculate these values every time through SolderUpdate if diameter range exists

        Dim PipeObj As Pipe_Cls

        'set reference to keep the code uniform to the rest of the procedure
        PipeObj = GlobalDeclarations.PipeObj(PipeIndex)

        'if copy from index = 0, then we are calculating constants and not copying them
        If CopyFromPipeIndex = 0 Then

            ' ReynoldsConstant is mu*Area/ID, so Re = mass flow / ReynoldsConstant. The constants
            ' below use this form so the solver can work in mass flow instead of Reynolds number.
            PipeObj.ReynoldsConstant = PipeObj.mu * PipeObj.Area(diaChangeEnum.diaSolverReduced) / PipeObj.IDFeet(diaChangeEnum.diaSolverReduced)
            ' The roughness is taken at diaSolver, but it is divided by the diaSolverReduced
            ' diameter, the same diameter used for Re.
            PipeObj.RelativeRoughness = PipeObj.eps(diaChangeEnum.diaSolver) / PipeObj.IDFeet(diaChangeEnum.diaSolverReduced)

            'these are solver variables throught SolveUpdate even if the crossover velocities do not change
            '(decided that the rounding differences with Output_Mod.GetVelocity is within the tolerance of solver)
            PipeObj.TransLaminar_MassFlow = ComponentData.SystemData.ReTransLam * PipeObj.ReynoldsConstant
            ' This line and the one above give the mass flows at which Re reaches ReTransTurb and
            ' ReTransLam. For example, ReTransLam = 2300 gives TransLaminar_MassFlow = 2300 *
            ' ReynoldsConstant.
            PipeObj.TransTurbulent_MassFlow = ComponentData.SystemData.ReTransTurb * PipeObj.ReynoldsConstant

            'use ReTransLam for laminar, assume full ReTransTurb for turbulent.
            PipeObj.SwameeConstant_A = 0.5
            ' B is the relative-roughness term eps/(3.7 D). C stands in for the Re term, so
            ' 5.74/Re^0.9 becomes SwameeConstant_C / mass flow^0.9.
            PipeObj.SwameeConstant_B = PipeObj.RelativeRoughness / 3.7
            PipeObj.SwameeConstant_C = 5.74 * PipeObj.ReynoldsConstant ^ 0.9
            ' 5/9 is 1/1.8, the reciprocal of the log10 multiplier in Haaland. The 0.5 values are
            ' 1/2 for Swamee-Jain and Colebrook.
            PipeObj.HaalandConstant_A = 5.0 / 9.0
            PipeObj.HaalandConstant_B = (PipeObj.RelativeRoughness / 3.7) ^ 1.11
            ' 6.9/Re becomes HaalandConstant_C / mass flow.
            PipeObj.HaalandConstant_C = 6.9 * PipeObj.ReynoldsConstant
            PipeObj.ColebrookConstant_A = 0.5
            PipeObj.ColebrookConstant_B = PipeObj.RelativeRoughness / 3.7
            ' 2.51/Re becomes ColebrookConstant_C / mass flow.
            PipeObj.ColebrookConstant_C = 2.51 * PipeObj.ReynoldsConstant

            'calculate the transition constants using ReTransTurb and floor of ReTransLam for icnrementation variables
            Dim fl As Single = 64.0F / ComponentData.SystemData.ReTransLam
            ' fl above is the laminar 64/Re at ReTransLam; for example 2300 gives about 0.0278,
            ' and ReTransLam must be nonzero. ft is the turbulent factor at
            ' TransTurbulent_MassFlow, and it is taken only after every constant above is stored
            ' on this pipe.
            Dim ft As Single = f_factor(PipeObj.PipeIndex, PipeObj.TransTurbulent_MassFlow, -1.0R, False, -1.0F, True, -1.0F)
            If PipeObj.DesignFactor <> 0.0! Then ft = ft / PipeObj.DesignFactor
            ' The transition is a straight line through (TransLaminar_MassFlow, fl) and
            ' (TransTurbulent_MassFlow, ft). ReTransTurb must differ from ReTransLam or this
            ' divides by zero.
            PipeObj.Colebrook_Trans_Slope = (ft - fl) / (PipeObj.TransTurbulent_MassFlow - PipeObj.TransLaminar_MassFlow)
            PipeObj.Colebrook_Trans_Intercept = fl - PipeObj.Colebrook_Trans_Slope * PipeObj.TransLaminar_MassFlow
        Else
            'copy values
            PipeObj.ReynoldsConstant = GlobalDeclarations.PipeObj(CopyFromPipeIndex).ReynoldsConstant
            ' Every value set in the calculate branch must also be copied here, or copied pipes
            ' keep their previous values.
            PipeObj.RelativeRoughness = GlobalDeclarations.PipeObj(CopyFromPipeIndex).RelativeRoughness
            PipeObj.TransLaminar_MassFlow = GlobalDeclarations.PipeObj(CopyFromPipeIndex).TransLaminar_MassFlow
            PipeObj.TransTurbulent_MassFlow = GlobalDeclarations.PipeObj(CopyFromPipeIndex).TransTurbulent_MassFlow
            PipeObj.SwameeConstant_A = GlobalDeclarations.PipeObj(CopyFromPipeIndex).SwameeConstant_A
            PipeObj.SwameeConstant_B = GlobalDeclarations.PipeObj(CopyFromPipeIndex).SwameeConstant_B
            PipeObj.SwameeConstant_C = GlobalDeclarations.PipeObj(CopyFromPipeIndex).SwameeConstant_C
            PipeObj.HaalandConstant_A = GlobalDeclarations.PipeObj(CopyFromPipeIndex).HaalandConstant_A
            PipeObj.HaalandConstant_B = GlobalDeclarations.PipeObj(CopyFromPipeIndex).HaalandConstant_B
            PipeObj.HaalandConstant_C = GlobalDeclarations.PipeObj(CopyFromPipeIndex).HaalandConstant_C
            PipeObj.ColebrookConstant_A = GlobalDeclarations.PipeObj(CopyFromPipeIndex).ColebrookConstant_A
            PipeObj.ColebrookConstant_B = GlobalDeclarations.PipeObj(CopyFromPipeIndex).ColebrookConstant_B
            PipeObj.ColebrookConstant_C = GlobalDeclarations.PipeObj(CopyFromPipeIndex).ColebrookConstant_C
            PipeObj.Colebrook_Trans_Slope = GlobalDeclarations.PipeObj(CopyFromPipeIndex).Colebrook_Trans_Slope
            PipeObj.Colebrook_Trans_Intercept = GlobalDeclarations.PipeObj(CopyFromPipeIndex).Colebrook_Trans_Intercept
        End If

        'clear the pointer
        PipeObj = Nothing
    End Sub



End Module
