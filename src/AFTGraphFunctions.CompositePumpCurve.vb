Imports DevExpress.Data.Linq.Helpers
Imports DevExpress.Utils.Text
Imports FthCOM

Partial Module AFTGraphFunctions

#Region "Pump versus System Curve - Multiple Pumps in Parallel"
    'This graph function creates a composite pump-curve for N-pumps in parallel.
    '   This routine is only used when 2 or more pump's performance curves are 
    '   completelty specified by the user.  Results angainst the results of the 
    '   mathematic-curve function above, which is always used for 2 pumps in series/parallel 
    '   because pump curves are not available for more than 1 pump in series or in parallel.
    Public Function BuildPvSSeries_MultiPump_CompositePumpCurve(Instruction As AFTGraphInstruction_PumpvSystem,
                                                                ShowCatalog As Boolean, ShowCorrected As Boolean) As List(Of AFTSeries)
        ' One entry per selected pump tag. This count is the N used below to split and rescale
        ' flows. An empty selection returns an empty list with nothing explained.
        Dim TotalNumberOfDataPoints As Integer = Instruction.PumpCurveSetByTag.Count
        Dim ReturnList As New List(Of AFTSeries)
        If TotalNumberOfDataPoints = 0 Then Return ReturnList

        Dim NumberOfGraphedPoints = Instruction.NumberOfPointsPerCurve
        Dim text As String = ""
        Dim PumpSysCurveType As Integer
        ' Any relationship other than Parallel is treated as series (0).
        If Instruction.PumpSysCurveType = AFTGraphInstruction_PumpvSystem.PumpSystemCurveTypeEnum.Parallel Then
            PumpSysCurveType = 1
            text = "Parallel"
        Else
            PumpSysCurveType = 0
            text = "Series"
        End If
        ' Explanation lines are written before validation, so an early return still leaves these
        ' lines in CurveExplanation.
        Instruction.CurveExplanation.Append(vbCr & "Number of " & PumpTypeText & "s in Composite Curve = " & TotalNumberOfDataPoints)
        Instruction.CurveExplanation.Append(vbCr & PumpTypeText & " Relationship: " & text)
        Instruction.CurveExplanation.Append(vbCr & PumpTypeText + "s included in curve:")
        '-----------------------------------------------------------------------------------------------------
        'Determine Pump and Pipe data for each pump that has a curve specified.
        '   Store in a dictionary of PvS Pump-working dataStore all working data in classes.
        Dim PvS_WorkingDataDict = New Dictionary(Of Integer, PvS_PumpWorkingData)(), PumpTag As Integer, PvSItem As PvS_PumpWorkingData
        For Each PumpTag In Instruction.PumpCurveSetByTag.Keys
            PvSItem = New PvS_PumpWorkingData()
            With PvSItem
                .PumpIndex = JctIndexFromTag(PumpTag)
                If EnableMisaVoFeatures Then
                    .PumpStationInfo = Instruction.GetPumpStationData(PumpTag)
                End If
            End With
            Instruction.CurveExplanation.Append(vbCr & vbTab & JctObj(PvSItem.PumpIndex).NumberAndName(True, 1, True))
            PvS_WorkingDataDict.Add(PumpTag, PvSItem)
        Next
        'Make sure that all pumps have pump curves
        Dim NumberPumpsWithCurves = 0
        For Each I In PvS_WorkingDataDict.Keys
            ' A pump counts only if it has a nonzero index, its PumpType equals PumpCurve, and its
            ' CurrentConfig is above 0.
            If PvS_WorkingDataDict(I).PumpIndex = 0 OrElse
               JctObj(PvS_WorkingDataDict(I).PumpIndex).JPump.PumpType <> PumpDefParamEnum.PumpCurve OrElse
               JctObj(PvS_WorkingDataDict(I).PumpIndex).JPump.CurrentConfig <= 0 Then
                'Another condition which may have not been checked elsewhere.
            Else
                NumberPumpsWithCurves += 1
            End If
        Next
        ' With no qualifying pump, the empty list is returned without an error message. With some
        ' but not all qualifying, the message below is added.
        If NumberPumpsWithCurves = 0 Then Return ReturnList
        If NumberPumpsWithCurves <> TotalNumberOfDataPoints Then
            FORMGraph.ErrorMessages.Add("Not all selected " & PumpTypeText & "s have " & PumpTypeText & " curves so a graph can not be generated")
            Return ReturnList
        End If

        text = ""
        'Sum up the output flows in all the pumps so we have a sum and splitt it evenly
        Dim SumOutflows As Single = 0
        ' RHO is overwritten for each pump. Each pump's density is kept in RhoByTag and passed to
        ' GetPumpConversionFactors for that pump below.
        Dim RHO As Single
        Dim RhoByTag As New Dictionary(Of Integer, Single)
        For Each I In PvS_WorkingDataDict.Keys
            Dim pumpdata = PvS_WorkingDataDict(I)
            ' Abs drops the sign so the value can index PipeObj. This pipe supplies both the
            ' density and the flow used for the Enhanced split.
            Dim pipeIndex As Integer = Math.Abs(JctObj(pumpdata.PumpIndex).PipeIndex(1))  'get the first pipe after the pump
            If ComponentData.SystemData.VariableProperties = CodeBase.ComponentDataStructure.SystemDataStruct.GlobalEnum.PROPERTIES_CONSTANT Then
                'Need to get density at the pipe attached to pump when user input uses constant fluid properties.
                RHO = ComponentData.SystemData.Density * Convert_To_lbm_ft3(ComponentData.SystemData.DensityUnits)
            Else
                RHO = GetRhoAtJct(pumpdata.PumpIndex, pipeIndex)  'get the density at the pump when variable properties
            End If
            pumpdata.HToP = RHO * ComponentData.SystemData.Gravity * 0.0069444438888889  'computed once for all the data in one pump's curve
            RhoByTag.Add(I, RHO)

            pumpdata.Speed = GetPumpSpeedLocal(pumpdata.PumpIndex, False)
            SumOutflows += PipeObj(pipeIndex).OutputFlowPipe
        Next
        'Determine "Flow Split Factor" for each pump.  
        '   "Flow Split Factor" = what fractional amount of the total flow in the system is
        '    coming through each pump.
        text = "Generation Method Flow Split: "
        If Instruction.CurveGenerationType = AFTGraphInstruction_PumpvSystem.PumpSystemCurveGenerationEnum.Enhanced Then
            'Enhanced method of assigning the split of the total flow to each pump.
            '   This applies to parallel pumps only since in series pumps, the flow
            '   split is always 100% to each pump.
            text += "Enhanced (Proportional to Operating Point Flows)"
        Else
            text += "Traditional (Equal)"
        End If
        ' The label follows CurveGenerationType alone. The proportional split below is applied
        ' only to parallel pumps, so series curves use equal shares even when this line reads
        ' Enhanced.
        Instruction.CurveExplanation.Append(vbCr & text)
        For Each I In PvS_WorkingDataDict.Keys
            If Instruction.CurveGenerationType = AFTGraphInstruction_PumpvSystem.PumpSystemCurveGenerationEnum.Enhanced And PumpSysCurveType = 1 Then
                'Enhanced method of assigning the split of the total flow to each pump.
                '   This applies to parallel pumps only since in series pumps, the flow
                '   split is always 100% to each pump.
                Dim pipeIndex As Integer = Math.Abs(JctObj(PvS_WorkingDataDict(I).PumpIndex).PipeIndex(1))  'get the first pipe after the pump
                ' The Enhanced share is this pump's outlet pipe flow divided by the sum of all
                ' such flows, so the shares total 1. Example: flows of 60 and 40 give 0.6 and 0.4.
                PvS_WorkingDataDict(I).FlowSplitFactor = PipeObj(pipeIndex).OutputFlowPipe / SumOutflows  'get the flow rate from the pipe
            Else
                ' The equal 1/N share also applies to series pumps. Because each pump's flow is
                ' later multiplied by N, a series pump always carries the full graph flow.
                PvS_WorkingDataDict(I).FlowSplitFactor = 1 / PvS_WorkingDataDict.Count
            End If
        Next


        ' This flag gates every plotting branch below. When it stays False, no series is returned
        ' and no PLOTTING header is written.
        Dim PumpCurvesParamsAreIdentical As Boolean
        'determine if all pump curves are identical
        If PvS_WorkingDataDict.Count > 0 Then
            PumpCurvesParamsAreIdentical = True
            For Each PumpTag In Instruction.PumpCurveSetByTag.Keys
                'Define pump-curve conversion factors now that we know the parameters needed for the composite curve
                If JctObj(PvS_WorkingDataDict(PumpTag).PumpIndex).JPump.PumpType > PumpDefParamEnum.PumpCurve Then
                    PumpCurvesParamsAreIdentical = False
                End If
            Next
        End If
        'As default, show numbers of the pumps that are in parallel
        text = "Curves shown as:"
        text += vbCr + vbTab + PressureParameterText(Instruction.PressureType, 0, 0, False) & " in " & Instruction.PressureUnits & " vs."
        text += vbCr + vbTab + FlowParameterText(Instruction.FlowType, 0) & " in " & Instruction.FlowUnits
        Instruction.CurveExplanation.Append(vbCr & text)

        '   Get Flow Off-set information.
        Dim FlowDisplayGain As Single 
        Dim FlowOffset As Single 
        Dim MaxFlowForGraph_Each As Single 
        Select Case PumpSysCurveType
            Case 0  'Series Pumps
                'Change display from % to actual flow range since pump curves can vary significantly.
                FlowOffset = Instruction.FlowRange.Item2 
                MaxFlowForGraph_Each = Instruction.FlowRange.Item3 
            Case Else  'Parallel Pumps
                'Change display from % to actual flow range since pump curves can vary significantly.
                FlowOffset = Instruction.FlowRange.Item2 / TotalNumberOfDataPoints
                MaxFlowForGraph_Each = Instruction.FlowRange.Item3 / TotalNumberOfDataPoints
        End Select
        ' NumberOfGraphedPoints must be at least 2, or this divides by zero.
        FlowDisplayGain = (MaxFlowForGraph_Each - FlowOffset) / (NumberOfGraphedPoints - 1)
        ' Outside MisaVo mode, a zero lower bound is moved up one step so that no point is
        ' computed at zero flow. Example: a range of 0 to 100 with 11 points gives a gain of 10,
        ' so the points run 10, 19, ..., 100; the gain is not recomputed after the shift.
        If FlowOffset = 0 And Not EnableMisaVoFeatures Then FlowOffset = FlowDisplayGain

        'Define the pump-curve conversion factors now that we know the parameters needed for the composite curve
        For Each PumpTag In Instruction.PumpCurveSetByTag.Keys
            ' These factors must be set before the descent check and the point loop, which both
            ' read FactorFlowToMDot and FactorDPFromPSID.
            GetPumpConversionFactors(Instruction, PvS_WorkingDataDict(PumpTag), RhoByTag(PumpTag))
        Next
        'check all pumps have the same pump curve param set and then all can gen pump curves
        Dim PumpCurvesAreIdentical = CheckPumpCurvesIdentical(Instruction)

        'check all pumps have curves that are strictly decending before using the Enhanced technique
        If Instruction.CurveGenerationType = AFTGraphInstruction_PumpvSystem.PumpSystemCurveGenerationEnum.Enhanced And
                PumpSysCurveType = 1 And PumpCurvesAreIdentical = False Then
            'Check to see that all pumps have curves that always decent
            For Each PumpTag In Instruction.PumpCurveSetByTag.Keys
                Dim pumpdata = PvS_WorkingDataDict(PumpTag)
                ' The test flow is this pump's share at the top of the graphed range, in mass
                ' flow. Example: share 0.6, two pumps, per-pump maximum 150: the curve is checked
                ' up to 180 in display flow units.
                Dim TestFlow = pumpdata.FlowSplitFactor * TotalNumberOfDataPoints * MaxFlowForGraph_Each * pumpdata.FactorFlowToMDot
                ' One pump whose curve rises and then falls rejects the whole graph; the code does
                ' not fall back to the Traditional method.
                If Not JctObj(pumpdata.PumpIndex).JPump.DoesPumpCurveAlwaysDecend(TestFlow, pumpdata.Speed, 0.01F) Then
                    text = "Pump " & JctObj(pumpdata.PumpIndex).NumberAndName(True, 1, True) & " has a pump curve that increases then decreases with increasing flow."
                    Instruction.CurveExplanation.Append(vbCr & text)
                    text = "  The traditional method must be used."
                    Instruction.CurveExplanation.Append(vbCr & text)
                    Dim Msg As String = "One or more pumps have a pump curve showing increasing and then decreasing head rise with increasing flow." & vbCrLf & vbCrLf
                    Msg += "The 'Traditional' generation method must be used."
                    FORMGraph.ErrorMessages.Add(Msg)
                    ReturnList.Clear()
                    Return ReturnList
                End If
            Next
        End If

        text = "Operating point for each pump:"
        For Each PumpTag In Instruction.PumpCurveSetByTag.Keys
            Dim pumpdata = PvS_WorkingDataDict(PumpTag)
            '       Display operating point for each pump
            text += vbCr + vbTab + JctObj(pumpdata.PumpIndex).NumberAndName(True, 1, True)
            Dim JunctionData(MaxJctIndex) As Double
            ' If FlowType matches neither case, the array stays zeroed and a flow of 0 is
            ' reported.
            Select Case Instruction.FlowType
                Case GlobalDeclarations.FlowTypeEnum.TYPE_VOLFLOW
                    GetJctOutputVars(JunctionData, 30, Instruction.FlowUnits, 0, True, -1, False, 3, True)

                Case GlobalDeclarations.FlowTypeEnum.TYPE_MASSFLOW
                    GetJctOutputVars(JunctionData, 29, Instruction.FlowUnits, 0, True, -1, False, 3, True)

            End Select
            Dim Flow As Single = CSng(JunctionData(pumpdata.PumpIndex))
            text += vbTab + FormattedNumber(Flow, Flow, Flow, -1) + " " + Instruction.FlowUnits
            ' If PressureType matches neither case, the array still holds the flow values read
            ' above.
            Select Case Instruction.PressureType
                Case PressureTypeEnum.TYPE_HGL
                    GetJctOutputVars(JunctionData, 11, Instruction.PressureUnits, 0, True, -1, False, 3, True)

                Case PressureTypeEnum.TYPE_PRESSURE
                    GetJctOutputVars(JunctionData, 6, Instruction.PressureUnits, 0, True, -1, False, 3, True)

            End Select
            Dim DP As Single = CSng(-JunctionData(pumpdata.PumpIndex))
            text += vbTab + FormattedNumber(DP, DP, DP, -1) + " " + Instruction.PressureUnits

            Dim PercentFlow As Single = pumpdata.FlowSplitFactor * 100
            text += vbTab + "Percent of total flow = " + FormattedNumber(PercentFlow, PercentFlow, PercentFlow, -1)
            Instruction.CurveExplanation.Append(vbCr & text)
        Next
        Instruction.CurveExplanation.AppendLine()

        If PumpCurvesParamsAreIdentical Then
            'left this blank if no curves can be generated as thse lines looek bad
            Instruction.CurveExplanation.AppendLine()
            Instruction.CurveExplanation.Append(vbCr & "PLOTTING " & PumpTypeText.ToUpper & " CURVE")
            Instruction.CurveExplanation.AppendLine()
        End If

        ' And binds tighter than Or, so this branch runs for series pumps, for parallel pumps
        ' using the Traditional method, or whenever CheckPumpCurvesIdentical reports identical
        ' curves. Only Enhanced parallel with dissimilar curves falls to the Else, which reads a
        ' prebuilt composite curve instead of summing the pumps point by point.
        If PumpSysCurveType = 0 Or PumpSysCurveType = 1 And
            Instruction.CurveGenerationType = AFTGraphInstruction_PumpvSystem.PumpSystemCurveGenerationEnum.Traditional Or
            PumpCurvesAreIdentical Then
            Dim MaxHeadRise As Single = 0
            'flow and pressure/head of each pump curve is known for parallel and series
            '   Run th pumps at slightly different flows so that the solver can always find a solution
            '   Flow offset is included so a rediculously low flow is not done and the curve is at least slightly off the y-axis
            If PumpCurvesParamsAreIdentical Then
                Dim FlowList As New List(Of Single)
                Dim BasePressureList As New List(Of Single)
                Dim CorrectedPressuredList As New List(Of Single)
                For CurveStep = 1 To NumberOfGraphedPoints
                    Dim SingleGraphFlowPoint As Single = ((CurveStep - 1) / (NumberOfGraphedPoints - 1)) * (MaxFlowForGraph_Each - FlowOffset) + FlowOffset
                    'loop through all pumps, compute the DP, Flow and Pressure Rise and plot the point using the description at the top of this code
                    Dim TotalDataPointPressureRise As Single = 0
                    Dim SingleDataPointCorrectedPressureRise As Single = 0
                    For Each PumpTag In PvS_WorkingDataDict.Keys
                        Dim pumpdata = PvS_WorkingDataDict(PumpTag)
                        ' Each pump runs at FlowSplitFactor times the pump count times the graph
                        ' point. Example: two parallel pumps, Enhanced split 0.6 and 0.4, graph
                        ' point 50: the pumps are evaluated at 60 and 40, which totals the graphed
                        ' 100. With an equal split, or in series, the multiplier is 1, so each
                        ' pump sees the graph point itself. Flow goes to PumpDP as mass flow, and
                        ' the result is converted from psid to display units.
                        pumpdata.DP = PumpDP(pumpdata.PumpIndex, pumpdata.FlowSplitFactor * TotalNumberOfDataPoints * SingleGraphFlowPoint * pumpdata.FactorFlowToMDot, True, False, pumpdata.Speed, False, False) * pumpdata.FactorDPFromPSID
                        If pumpdata.DP < 0 Then pumpdata.DP = 0  'negative flow in the pump, nothing is coming from this pump, do not lower total piping loss by claiming a negative gain
                        TotalDataPointPressureRise += pumpdata.DP
                        ' CInt rounds to the nearest whole number, with ties going to even.
                        ' FlowRate feeds only the explanation text, including the lbm/s figure
                        ' below.
                        Dim FlowRate As Integer = CInt(pumpdata.FlowSplitFactor * TotalNumberOfDataPoints * SingleGraphFlowPoint)
                        text = $"{PumpTypeText} {JctObj(pumpdata.PumpIndex).NumberAndName(True, 1, True)}, Flow =" & FormattedNumber(FlowRate, FlowRate, FlowRate, -1) & " " & Instruction.FlowUnits
                        text += ", Pressure/Head =" & FormattedNumber(pumpdata.DP, pumpdata.DP, pumpdata.DP, -1) & " " & Instruction.PressureUnits
                        Instruction.CurveExplanation.Append(vbCr & text)
                        If EnableMisaVoFeatures And ShowCorrected Then
                            ' The loss is looked up at this pump's own mass flow, and the table
                            ' value is in psid, hence the FactorDPFromPSID conversion here and in
                            ' the text below.
                            Dim PipingLoss_FromTotalFlow As Single = Instruction.GetPumpStationData(PumpTag).PumpStationPipingdP.GetInterpolatedValue(pumpdata.FlowSplitFactor * TotalNumberOfDataPoints * SingleGraphFlowPoint * pumpdata.FactorFlowToMDot, 1, True, False, 0)
                            ' DP is reduced only after it was added to TotalDataPointPressureRise,
                            ' so the base curve keeps the uncorrected rise and only the corrected
                            ' total includes the piping loss.
                            pumpdata.DP -= PipingLoss_FromTotalFlow * pumpdata.FactorDPFromPSID
                            'remove piping loss from total at this flow rate (user data is not corrected and is said to include piping)
                            SingleDataPointCorrectedPressureRise += pumpdata.DP
                            Dim ValueText = FormattedNumber(PipingLoss_FromTotalFlow, PipingLoss_FromTotalFlow, PipingLoss_FromTotalFlow, -1)
                            text = "  " & PumpTypeText + " Station Piping Loss = " & ValueText & " psid (" & FormattedNumber(PipingLoss_FromTotalFlow * pumpdata.FactorDPFromPSID, PipingLoss_FromTotalFlow * pumpdata.FactorDPFromPSID, PipingLoss_FromTotalFlow * pumpdata.FactorDPFromPSID, -1) & " " & Instruction.PressureUnits
                            ValueText = FormattedNumber(FlowRate * pumpdata.FactorFlowToMDot, FlowRate * pumpdata.FactorFlowToMDot, FlowRate * pumpdata.FactorFlowToMDot, -1)
                            text += ") @ " & ValueText & " lbm/s (" & FormattedNumber(FlowRate, FlowRate, FlowRate, -1) & " " & Instruction.FlowUnits & ")"
                            Instruction.CurveExplanation.Append(vbCr & text)
                        End If
                    Next
                    'Correct flow and pressure for parallel pumps and output both flow and pressure/head vectors to the GO chart
                    Dim graphedFlow, graphedPressureRise, CorrectedFlow As Single
                    Select Case PumpSysCurveType
                        Case 0  'Series Pumps
                            TotalDataPointPressureRise = TotalDataPointPressureRise
                            CorrectedFlow = SingleGraphFlowPoint
                            SingleDataPointCorrectedPressureRise = SingleDataPointCorrectedPressureRise
                            graphedFlow = SingleGraphFlowPoint
                            graphedPressureRise = TotalDataPointPressureRise

                        Case 1  'Parallel Pumps
                            ' Parallel pumps share one pressure rise, so the summed rises are
                            ' averaged and the flow is scaled up by the pump count. Series pumps
                            ' share one flow, so their rises stay summed. Example: rises of 80 and
                            ' 60 give 70 in parallel and 140 in series.
                            TotalDataPointPressureRise = TotalDataPointPressureRise / TotalNumberOfDataPoints
                            CorrectedFlow = SingleGraphFlowPoint * TotalNumberOfDataPoints
                            SingleDataPointCorrectedPressureRise = SingleDataPointCorrectedPressureRise / TotalNumberOfDataPoints
                            graphedFlow = TotalNumberOfDataPoints * SingleGraphFlowPoint
                            graphedPressureRise = TotalDataPointPressureRise
                    End Select

                    text = "Graphed Data Point #" & CurveStep & " Composite " & PumpTypeText &
                            " Flow = " & FormattedNumber(graphedFlow, graphedFlow, graphedFlow, -1)
                    text += vbCr & "Graphed Data Point #" & CurveStep & " Composite " & PumpTypeText &
                        " Pressure/Head = " & FormattedNumber(graphedPressureRise, graphedPressureRise, graphedPressureRise, -1)
                    Instruction.CurveExplanation.Append(vbCr & text)
                    If ShowCorrected Then   'New feature
                        text = "  Corrected Data Point #" & CurveStep & " Composite " & PumpTypeText &
                        " Flow = " & FormattedNumber(CorrectedFlow, CorrectedFlow, CorrectedFlow, -1) & " " &
                        Instruction.FlowUnits
                        text += ", " & PumpTypeText & " Pressure/Head = " & FormattedNumber(SingleDataPointCorrectedPressureRise, SingleDataPointCorrectedPressureRise, SingleDataPointCorrectedPressureRise, -1) & " " &
                        Instruction.PressureUnits
                        Instruction.CurveExplanation.Append(vbCr & text)
                    End If
                    Instruction.CurveExplanation.AppendLine()
                    ' CorrectedFlow equals graphedFlow in both cases, so one flow list serves both
                    ' the base and the corrected series.
                    FlowList.Add(CorrectedFlow)
                    BasePressureList.Add(TotalDataPointPressureRise)
                    MaxHeadRise = CommonNumbers.Maximum(TotalDataPointPressureRise, MaxHeadRise)
                    If ShowCorrected Then
                        CorrectedPressuredList.Add(SingleDataPointCorrectedPressureRise)
                    End If
                Next
                ' The catalog series is added only without ShowCorrected; with ShowCorrected, only
                ' the corrected series is added.
                If ShowCatalog And Not ShowCorrected Then
                    Dim ser = New AFTSeries("", FlowList, BasePressureList, Nothing, GlobalDeclarations.GraphTypeEnum.PumpVsSystemCurve, 1)
                    ser.Name = "Composite " + PumpTypeText + " Curve (All)"
                    ReturnList.Add(ser)
                End If
                If ShowCorrected Then   'New feature
                    Dim ser = New AFTSeries("", FlowList, CorrectedPressuredList, Nothing, GlobalDeclarations.GraphTypeEnum.PumpVsSystemCurve, 1)
                    ser.Name = "Composite " + PumpTypeText + " Curve Corrected (All)"
                    ReturnList.Add(ser)
                End If
            End If
        Else
            'flow and pressure/head of each pump curve is known for parallel and series
            '   Run th pumps at slightly different flows so that the solver can always find a solution
            '   Flow offset is included so a rediculously low flow is not done and the curve is at least slightly off the y-axis
            Dim FlowList As New List(Of Single)
            Dim BasePressureList As New List(Of Single)
            Dim CorrectedPressuredList As New List(Of Single)
            If ShowCatalog Then
                Dim CorrectedCurveDesire As Boolean = False   'Do not get corrected curve since multiple pumps, we do not know piping 
                ' CorrectedCurveDesire starts False. If it is True after the call, no composite
                ' curve exists and the still-empty list is returned.
                Dim CompositePumpCurve = GetCompositeCurveRawData(PvS_WorkingDataDict, Instruction, CorrectedCurveDesire, False)
                If CorrectedCurveDesire Then Return ReturnList 'Composite curve could not be made. Do not add this pump composite to the series to graph
                If PumpCurvesParamsAreIdentical Then
                    For CurveStep = 1 To NumberOfGraphedPoints
                        Dim SinglePumpFlow_Corrected As Single = (CurveStep - 1) / (NumberOfGraphedPoints - 1) * (MaxFlowForGraph_Each - FlowOffset) + FlowOffset
                        If PumpSysCurveType = 1 Then
                            ' The parallel composite curve is read at total flow, which is the
                            ' per-pump point times the pump count.
                            SinglePumpFlow_Corrected = SinglePumpFlow_Corrected * TotalNumberOfDataPoints
                        End If
                        Dim pressure_rise = CompositePumpCurve.GetInterpolatedValue(SinglePumpFlow_Corrected, 1, True, False, 0)
                        FlowList.Add(SinglePumpFlow_Corrected)
                        BasePressureList.Add(pressure_rise)
                        If CurveStep = 1 Then
                            text = "Composite pump pressure/head curve created for dissimilar pumps."
                            Instruction.CurveExplanation.Append(vbCr & text)
                        End If
                        text = "Graphed Data Point #" & CurveStep & " Composite Pump Flow = " &
                                    FormattedNumber(SinglePumpFlow_Corrected, SinglePumpFlow_Corrected, SinglePumpFlow_Corrected, -1)
                        text += vbCr & "Graphed Data Point #" & CurveStep & " Composite Pump Pressure/Head = " &
                            FormattedNumber(pressure_rise, pressure_rise, pressure_rise, -1)
                        Instruction.CurveExplanation.Append(vbCr & text)
                        Instruction.CurveExplanation.AppendLine()
                    Next
                    If ShowCatalog And Not ShowCorrected Then
                        Dim ser = New AFTSeries("", FlowList, BasePressureList, Nothing, GlobalDeclarations.GraphTypeEnum.PumpVsSystemCurve, 1)
                        ser.Name = "Composite Pump Curve (All)"
                        ReturnList.Add(ser)
                    End If
                End If
            End If
            If EnableMisaVoFeatures And ShowCorrected Then
                If PumpCurvesParamsAreIdentical Then
                    Dim CorrectedCurveDesire As Boolean = False
                    Dim CompositePumpCorrectedCurve = GetCompositeCurveRawData(PvS_WorkingDataDict, Instruction, CorrectedCurveDesire, ShowCorrected)
                    If CorrectedCurveDesire Then Return ReturnList 'Composite curve could not be made. Do not add this pump composite to the series to graph
                    ' This loop makes NumberOfGraphedPoints + 1 points at steps of
                    ' 1/NumberOfGraphedPoints, over the same offset-to-maximum span. Example: 10
                    ' gives 11 points at tenths of the range.
                    FlowList.Clear()
                    For CurveStep = 1 To NumberOfGraphedPoints + 1
                        Dim SinglePumpFlow_Corrected As Single = (CurveStep - 1) / NumberOfGraphedPoints * (MaxFlowForGraph_Each - FlowOffset) + FlowOffset
                        If PumpSysCurveType = 1 Then
                            SinglePumpFlow_Corrected = SinglePumpFlow_Corrected * TotalNumberOfDataPoints
                        End If
                        Dim pressure_rise = CompositePumpCorrectedCurve.GetInterpolatedValue(SinglePumpFlow_Corrected, 1, True, False, 0)  'Corrected Curve does NOT include piping (uses a pump-station loss to correct.)
                        FlowList.Add(SinglePumpFlow_Corrected)
                        CorrectedPressuredList.Add(pressure_rise)
                        If CurveStep = 1 Then
                            text = "Composite pump pressure/head curve created for dissimilar pumps."
                            Instruction.CurveExplanation.Append(vbCr & text)
                        End If
                        text = "Graphed Data Point #" & CurveStep & " Composite Pump Flow = " & FormattedNumber(SinglePumpFlow_Corrected, SinglePumpFlow_Corrected, SinglePumpFlow_Corrected, -1)
                        text += vbCr & "Graphed Data Point #" & CurveStep & " Composite Pump Pressure/Head = " & FormattedNumber(pressure_rise, pressure_rise, pressure_rise, -1)
                        Instruction.CurveExplanation.Append(vbCr & text)
                        Instruction.CurveExplanation.AppendLine()
                    Next
                    If ShowCorrected Then   'New feature
                        Dim ser = New AFTSeries("", FlowList, CorrectedPressuredList, Nothing, GlobalDeclarations.GraphTypeEnum.PumpVsSystemCurve, 1)
                        ser.Name = "Composite Pump Curve Corrected (All)"
                        ReturnList.Add(ser)
                    End If
                End If
            End If
        End If
        ' Reached only when no early return was taken; those returns leave the status untouched.
        Graph.FormGraphCancel.DisplayStatus("", True)
        Return ReturnList

    End Function

#End Region

End Module
