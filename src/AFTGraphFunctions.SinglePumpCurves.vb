Partial Module AFTGraphFunctions

#Region "Series Building"

    ''' <summary>
    ''' Builds one set of curves (each individual series generated will have curve points for the full/at-speed curve; and will be separated based on systems using differing speeds.  So at high flows (above runout) some systems will have capped flow at pump runout flow... the others that don't intersect to the left of the runout point will not be capped...
    ''' </summary>
    Function BuildPvSSeries_SinglePump_PumpCurve(Instruction As AFTGraphInstruction_PumpvSystem, PumpTag As Integer) As List(Of AFTSeries)
        Dim ThisSeriesSet As New List(Of AFTSeries)

        Dim JctIndex As Integer = JctIndexFromTag(PumpTag)
        ' When this is false, no curves are built and an empty list is returned.
        Dim PumpIsInStraightPipe As Boolean = (JctObj(JctIndex).JPump.PumpType <= 0)

        ' Parameters from instruction.
        Dim PumpCurveSet As AFTGraphInstruction_PumpvSystem.PumpSystemCurveSeriesSet = Instruction.PumpCurveSetByTag(PumpTag)
        Dim Data As GraphData_Form.JctInfo = Instruction.GetPumpData(PumpTag)

        ' Caluclate values for just one calculation; these values may change between components and others will not; just calculate them once for clarity/efficiency
        Dim Rho As Single
        If ComponentData.SystemData.VariableProperties = SystemCharacteristicsData.GlobalOrLocalProperty.CurrentGlobal Then
            Rho = ComponentData.SystemData.Density * Convert_To_lbm_ft3(ComponentData.SystemData.DensityUnits)
        Else ' local properties
            ' The sign of the stored pipe index is dropped before the local density lookup.
            Dim pipeindex As Integer = Math.Abs(JctObj(JctIndex).PipeIndex(1))
            Rho = GetRhoAtJct(JctIndex, pipeindex)
        End If
        Dim H2OCol As Integer = 0
        ' MaxHead converts between pressure and head: HGL divides by it below. For example, Rho
        ' 62.4 with Gravity 1 gives about 0.433.
        Dim MaxHead As Single = Rho * ComponentData.SystemData.Gravity * 0.0069444438888889
        Dim MinFlow As Single = Instruction.FlowRange.Item2
        Dim MaxFlow As Single = Instruction.FlowRange.Item3
        ' This needs at least two points per curve. With one point the step divides by zero and
        ' yields a non-finite value rather than throwing.
        Dim FlowDelta As Single = (MaxFlow - MinFlow) / (Instruction.NumberOfPointsPerCurve - 1)
        ' Zero minimum flow is shifted up one step, but the points are recomputed from the new
        ' minimum. For example, 0 to 100 with 11 points gives FlowDelta 10 and points 10, 19, 28
        ' ... 100.
        If MinFlow = 0 And (Not EnableMisaVoFeatures) Then MinFlow = FlowDelta

        ' Account for Flow Units w/r/t Mass Flow vs. Volume Flow
        Dim RunoutFactor As Single
        ' RunoutFactor stays zero when the pump's flow units are "none" or no case matches.
        ' Dividing the runout by it then gives a non-finite value, so no point is ever capped.
        With JctObj(JctIndex).JPump
            If .FlowUnits = "none" Then
                RunoutFactor = 0.0
            ElseIf .FlowType = 0 Then ' also includes not set
                Select Case Instruction.FlowType
                    Case GlobalDeclarations.FlowTypeEnum.TYPE_VOLFLOW
                        RunoutFactor = Convert_From_CFS(.FlowUnits) * Convert_To_CFS(Instruction.FlowUnits)
                    Case GlobalDeclarations.FlowTypeEnum.TYPE_MASSFLOW
                        RunoutFactor = Convert_From_CFS(.FlowUnits) * (Units_Mod.Convert_To_lbm_s(Instruction.FlowUnits, -1) / Rho)
                End Select
            ElseIf .FlowType = 1 Then ' mass
                Select Case Instruction.FlowType
                    Case GlobalDeclarations.FlowTypeEnum.TYPE_VOLFLOW
                        RunoutFactor = Convert_from_lbm_s(.FlowUnits, -1, -1, -1) * (Convert_To_CFS(Instruction.FlowUnits) * Rho)
                    Case GlobalDeclarations.FlowTypeEnum.TYPE_MASSFLOW
                        RunoutFactor = Convert_from_lbm_s(.FlowUnits, -1, -1, -1) * Units_Mod.Convert_To_lbm_s(Instruction.FlowUnits, -1)
                End Select
            End If
        End With

        ' Account for Flow Units w/r/t Mass Flow vs. Volume Flow
        Dim FlowUnitFactor As Single
        ' This converts graph flow to lbm/s for PumpDP and the station piping lookup. Volume flow
        ' is multiplied by density, mass flow is converted directly.
        Select Case Instruction.FlowType
            Case GlobalDeclarations.FlowTypeEnum.TYPE_VOLFLOW
                FlowUnitFactor = Convert_To_CFS(Instruction.FlowUnits) * Rho
            Case GlobalDeclarations.FlowTypeEnum.TYPE_MASSFLOW
                FlowUnitFactor = Units_Mod.Convert_To_lbm_s(Instruction.FlowUnits, -1)
        End Select

        ' Account for Pressure/Head on Vertical Axis
        Dim HeadFactor As Single, HeadAddend As Single
        Select Case Instruction.PressureType
            Case GlobalDeclarations.PressureTypeEnum.TYPE_HGL
                ' Dividing by MaxHead turns the pump's pressure into head before converting from
                ' feet to the chosen units.
                HeadFactor = Convert_From_Feet(Instruction.PressureUnits) / MaxHead
                HeadAddend = Convert_From_Feet(Instruction.PressureUnits)
            Case GlobalDeclarations.PressureTypeEnum.TYPE_PRESSURE
                HeadFactor = ConvertPressure(1.0, "", Instruction.PressureUnits, -1)
                HeadAddend = ConvertPressure(1.0, "", Instruction.PressureUnits, -1) * MaxHead
        End Select

        ' loop for number of dynamic pump based on loop multiplier (custom loop type).  If non-parellel pump, then there should only be a single loop and a single pass thu this loop
        If PumpIsInStraightPipe Then
            Dim PlotSetByLoopMult As Dictionary(Of Integer, List(Of AFTGraphInstruction_PumpvSystem.PlotType)) = PumpCurveSet.GetCurvesToPlotByLoop(JctIndex)
            ' Each loop multiplier produces one pump series, plus a corrected series when
            ' Corrected is requested.
            For Each loopmultiplier In PlotSetByLoopMult.Keys
                Dim IsPlotCurveAOR As Boolean = PlotSetByLoopMult(loopmultiplier).Contains(AFTGraphInstruction_PumpvSystem.PlotType.AOR)
                Dim IsPlotCurvePOR As Boolean = PlotSetByLoopMult(loopmultiplier).Contains(AFTGraphInstruction_PumpvSystem.PlotType.POR)
                ' The first plot type in the list picks the speed for this pass. A key with an
                ' empty list throws here.
                Dim CurveSetIndicator As AFTGraphInstruction_PumpvSystem.PlotType = PlotSetByLoopMult(loopmultiplier)(0)
                Dim PumpCurveFlow As New List(Of Single), PumpCurveHead As New List(Of Single)
                Dim PumpCurveFlowCor As New List(Of Single), PumpCurveHeadCor As New List(Of Single)
                Dim PumpSpeed As Single, RunoutFlowAdj As Single
                Dim thisPumpSpeed As Graph.AORPORProcessor.PumpSpeedEnum = Graph.AORPORProcessor.PumpSpeedEnum.FullSpeed

                Select Case CurveSetIndicator
                    Case AFTGraphInstruction_PumpvSystem.PlotType.CurveAt100
                        PumpSpeed = 1
                        thisPumpSpeed = Graph.AORPORProcessor.PumpSpeedEnum.FullSpeed
                        ' Runout scales linearly with speed and impeller ratio. For example,
                        ' runout 500 with factor 1, speed 0.8 and impeller ratio 0.9 gives 360.
                        RunoutFlowAdj =
                                ((JctObj(JctIndex).JPump.PumpConfig(JctObj(JctIndex).JPump.CurrentConfig).RunoutFlow / RunoutFactor) * PumpSpeed) *
                                JctObj(JctIndex).JPump.ImpellerRatio
                    Case AFTGraphInstruction_PumpvSystem.PlotType.CurveAtMin
                        ' A minimum speed outside (0, 1) falls back to full speed. The series is
                        ' still tracked and named as the minimum-speed curve.
                        If JctObj(JctIndex).JPump.MinPumpSpeed > 0.0 And JctObj(JctIndex).JPump.MinPumpSpeed < 1 Then
                            PumpSpeed = JctObj(JctIndex).JPump.MinPumpSpeed
                        Else
                            PumpSpeed = 1
                        End If
                        thisPumpSpeed = Graph.AORPORProcessor.PumpSpeedEnum.MinSpeed
                        RunoutFlowAdj =
                                ((JctObj(JctIndex).JPump.PumpConfig(JctObj(JctIndex).JPump.CurrentConfig).RunoutFlow / RunoutFactor) * PumpSpeed) *
                                JctObj(JctIndex).JPump.ImpellerRatio
                    Case Else
                        Dim UsingGlobal As Boolean = False
                        PumpSpeed = GetPumpSpeedLocal(JctIndex, UsingGlobal)
                        thisPumpSpeed = Graph.AORPORProcessor.PumpSpeedEnum.None
                        ' A stored pump Speed other than 1 scales the runout. The curve itself is
                        ' still evaluated at PumpSpeed from GetPumpSpeedLocal.
                        If JctObj(JctIndex).JPump.Speed <> 1 Then
                            RunoutFlowAdj =
                                    ((JctObj(JctIndex).JPump.PumpConfig(JctObj(JctIndex).JPump.CurrentConfig).RunoutFlow / RunoutFactor) * JctObj(JctIndex).JPump.Speed) *
                                    JctObj(JctIndex).JPump.ImpellerRatio
                        Else
                            RunoutFlowAdj =
                                    ((JctObj(JctIndex).JPump.PumpConfig(JctObj(JctIndex).JPump.CurrentConfig).RunoutFlow / RunoutFactor) * PumpSpeed) *
                                    JctObj(JctIndex).JPump.ImpellerRatio
                        End If
                End Select

                Dim IsAutoRunActive As Boolean = False
                Dim runoutrequested As Single = 0
                ' Pumps must be registered with the AOR/POR processor before ProcessPoints and
                ' FinalizePoints are called for them below.
                If IsPlotCurveAOR Or IsPlotCurvePOR Then Instruction.AORPORProc.AddPump(JctIndex, thisPumpSpeed, False, Instruction.FlowUnits, Instruction.FlowType, PumpSpeed)
                If PlotSetByLoopMult(loopmultiplier).Contains(AFTGraphInstruction_PumpvSystem.PlotType.Corrected) And (IsPlotCurveAOR Or IsPlotCurvePOR) Then
                    Instruction.AORPORProc.AddPump(JctIndex, thisPumpSpeed, True, Instruction.FlowUnits, Instruction.FlowType, PumpSpeed)
                End If

                ' PumpTypeText must be set before this runs; if it is Nothing, ToUpper throws.
                If PumpIsInStraightPipe Then Instruction.CurveExplanation.Append(vbCr + vbCr + "PLOTTING " + PumpTypeText.ToUpper + " CURVE" + vbCr)

                Dim SaveValue As Single, SaveRate As Single
                Dim SaveValueOfDP As Single, SaveFlowOfDP As Single, SaveCorValue As Single

                ' Loop across flows for this Pump to build this curve
                For i As Integer = 1 To Instruction.NumberOfPointsPerCurve
                    ' Calculate PumpFlow (x variable) for this point
                    Dim CalcFlow As Single = (((i - 1) / (Instruction.NumberOfPointsPerCurve - 1)) * (MaxFlow - MinFlow)) + MinFlow
                    ' Only the first point at or past runout is pulled back to the runout flow.
                    ' Later points keep their larger flow and are replaced by that saved runout
                    ' point further down. This keeps every list at NumberOfPointsPerCurve entries.
                    If CalcFlow >= RunoutFlowAdj And RunoutFlowAdj > 0 And Not IsAutoRunActive Then
                        CalcFlow = RunoutFlowAdj
                        IsAutoRunActive = True ' no longer calc values...
                    End If

                    ' compute DP for this flow for this pump
                    Dim CalcDP As Single
                    ' A negative DP means this flow is past the end of the curve, so the point
                    ' repeats the last non-negative flow and DP. These saved values have no
                    ' initializer, so they carry over from the previous loop multiplier pass. On
                    ' the very first pass they start at zero, which plots a negative first point
                    ' at (0, 0).
                    CalcDP = PumpDP(JctIndex, (CalcFlow * FlowUnitFactor), True, False, PumpSpeed, True, False) * HeadFactor
                    If CalcDP < 0 Then
                        CalcDP = SaveValue
                        CalcFlow = SaveRate
                    Else
                        SaveValue = CalcDP
                        SaveRate = CalcFlow
                    End If
                    Dim newmsg As String = "Graphed Data Point #" & i & " " & PumpTypeText & " Flow = " & FormattedNumber(CalcFlow, CalcFlow, CalcFlow, -1) & " " & Instruction.FlowUnits
                    newmsg += ", " & PumpTypeText & " Pressure/Head = " & FormattedNumber(CalcDP, CalcDP, CalcDP, -1) & " " & Instruction.PressureUnits
                    Instruction.CurveExplanation.Append(vbCr & newmsg)

                    ' compute DP w/r/t piping to get correction for this flow in straight pipe
                    Dim CorCalcDP As Single
                    If PlotSetByLoopMult(loopmultiplier).Contains(AFTGraphInstruction_PumpvSystem.PlotType.Corrected) Then
                        Dim StPipeDeltaP As Single = 0
                        Try
                            ' This always reads the first station entry, since H2OCol stays 0. A
                            ' failed lookup leaves StPipeDeltaP at zero for this point and is
                            ' noted in the curve explanation.
                            StPipeDeltaP = Instruction.PumpStationInfo(H2OCol).PumpStationPipingdP.GetInterpolatedValue(CalcFlow * FlowUnitFactor, 1, True, False, 0)
                        Catch ex As Exception
                            Instruction.CurveExplanation.Append(vbCr & "  WARNING: " & PumpTypeText & " Station Piping Loss could not be determined for Data Point #" & i & "; zero loss used (" & ex.Message & ")")
                        End Try

                        ' The station loss is scaled by the same HeadFactor as the pump DP, so
                        ' both are subtracted in the graph's pressure or head units.
                        CorCalcDP = CalcDP - (StPipeDeltaP * HeadFactor)
                        newmsg = "  " & PumpTypeText & " Station Piping Loss = " & FormattedNumber(StPipeDeltaP, StPipeDeltaP, StPipeDeltaP, -1) & " psid" & " (" & FormattedNumber(StPipeDeltaP * HeadFactor, StPipeDeltaP * HeadFactor, StPipeDeltaP * HeadFactor, -1) & " " & Instruction.PressureUnits & ")" & " @ " & FormattedNumber(CalcFlow * FlowUnitFactor, CalcFlow * FlowUnitFactor, CalcFlow * FlowUnitFactor, -1) & " lbm/s" & " (" & FormattedNumber(CalcFlow, CalcFlow, CalcFlow, -1) & " " & Instruction.FlowUnits & ")"
                        Instruction.CurveExplanation.Append(vbCr & newmsg)
                        newmsg = "  Corrected Data Point #" & i & " " & PumpTypeText & " Flow = " & FormattedNumber(CalcFlow, CalcFlow, CalcFlow, -1) & " " & Instruction.FlowUnits
                        newmsg += ", " & PumpTypeText & " Pressure/Head = " & FormattedNumber(CorCalcDP, CorCalcDP, CorCalcDP, -1) & " " & Instruction.PressureUnits
                        Instruction.CurveExplanation.Append(vbCr & newmsg)
                    End If

                    Instruction.CurveExplanation.AppendLine()

                    runoutrequested = CommonNumbers.Maximum(CalcDP, runoutrequested)

                    ' Store data for this point
                    Dim plotdp As Single, plotflow As Single
                    Dim plotdpcor As Single
                    ' Past the cap, CalcFlow exceeds RunoutFlowAdj, so the tail repeats the runout
                    ' point and the curve ends flat there. A non-positive or undefined runout
                    ' disables the cap and plots every point as computed.
                    If (CalcFlow <= RunoutFlowAdj) Or Not (RunoutFlowAdj > 0) Then
                        plotdp = CalcDP
                        plotflow = CalcFlow
                        SaveFlowOfDP = CalcFlow
                        SaveValueOfDP = CalcDP
                        plotdpcor = CorCalcDP
                        SaveCorValue = CorCalcDP
                    Else
                        plotdp = SaveValueOfDP
                        plotflow = SaveFlowOfDP
                        plotdpcor = SaveCorValue
                    End If
                    PumpCurveFlow.Add(plotflow)
                    PumpCurveHead.Add(plotdp)
                    ' The whole list built so far is passed on every point, so the processor sees
                    ' the curve grow one point at a time.
                    Instruction.AORPORProc.ProcessPoints(JctIndex, PumpCurveFlow, PumpCurveHead, thisPumpSpeed, False)

                    If PlotSetByLoopMult(loopmultiplier).Contains(AFTGraphInstruction_PumpvSystem.PlotType.Corrected) Then
                        PumpCurveFlowCor.Add(plotflow)
                        PumpCurveHeadCor.Add(plotdpcor)
                        Instruction.AORPORProc.ProcessPoints(JctIndex, PumpCurveFlowCor, PumpCurveHeadCor, thisPumpSpeed, True)
                    End If

                Next

                Instruction.AORPORProc.FinalizePoints(JctIndex, thisPumpSpeed, False)

                Dim PumpSeriesName As String
                Select Case CurveSetIndicator
                    Case AFTGraphInstruction_PumpvSystem.PlotType.CurveAt100
                        PumpSeriesName = PumpTypeText & " Curve " + AddParen("J" & JctObj(JctIndex).Number.ToString & " @ 100%", False)
                    Case AFTGraphInstruction_PumpvSystem.PlotType.CurveAtMin
                        PumpSeriesName = LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, PumpTypeText & " Curve", "", "", "", "", "", "") + " " + AddParen("J" & JctObj(JctIndex).Number.ToString & " Min @ " & JctObj(JctIndex).JPump.MinPumpSpeed * 100, False)
                    Case Else
                        If PumpSpeed <> 1 Then
                            PumpSeriesName = LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, PumpTypeText & " Curve", "", "", "", "", "", "") + " " + AddParen("J" & JctObj(JctIndex).Number.ToString & " @ " & (PumpSpeed * 100) & "%", False)
                        Else
                            PumpSeriesName = LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, PumpTypeText & " Curve", "", "", "", "", "", "") + " " + AddParen("J" & JctObj(JctIndex).Number.ToString, False)
                        End If
                End Select

                ' now create a series object and append it to the series List
                Dim S As New AFTSeries(PumpSeriesName, PumpCurveFlow, PumpCurveHead, Nothing, Instruction.GraphType, 1)
                ThisSeriesSet.Add(S)
                ' Maybe create an additional corrected series object and append it to the series List
                If PlotSetByLoopMult(loopmultiplier).Contains(AFTGraphInstruction_PumpvSystem.PlotType.Corrected) Then
                    Select Case thisPumpSpeed
                        Case Graph.AORPORProcessor.PumpSpeedEnum.FullSpeed
                            PumpSeriesName = PumpTypeText & " Curve Corrected " + AddParen("J" & JctObj(JctIndex).Number.ToString & " @ 100%", False)
                        Case Graph.AORPORProcessor.PumpSpeedEnum.MinSpeed
                            PumpSeriesName = PumpTypeText & " Curve Corrected " + AddParen("J" & JctObj(JctIndex).Number.ToString & " Min @ " & JctObj(JctIndex).JPump.MinPumpSpeed * 100, False)
                        Case Else
                            If PumpSpeed <> 1 Then
                                PumpSeriesName = PumpTypeText & " Curve Corrected " + AddParen("J" & JctObj(JctIndex).Number.ToString & " @ " & (PumpSpeed * 100) & "%", False)
                            Else
                                PumpSeriesName = PumpTypeText & " Curve Corrected " + AddParen("J" & JctObj(JctIndex).Number.ToString, False)
                            End If
                    End Select

                    Dim S2 As New AFTSeries(PumpSeriesName, PumpCurveFlowCor, PumpCurveHeadCor, Nothing, Instruction.GraphType, 1)
                    ThisSeriesSet.Add(S2)
                End If

            Next loopmultiplier
        End If

        Return ThisSeriesSet

    End Function

    ''' <summary>
    ''' Builds one curve (series) for the efficiency for the PumpTag given (there is only one possible pump speed; so this routine does not necessarily need to be within a loop (of different speeds)...; just the care is given to make sure the efficiency is for the fixed speed, not any individual speed on a curve (with a loop of speeds)...
    ''' </summary>
    Function BuildPvSSeries_SinglePump_PumpEfficiencyCurve(Instruction As AFTGraphInstruction_PumpvSystem, PumpTag As Integer) As List(Of AFTSeries)
        Dim ThisSeriesSet As New List(Of AFTSeries)

        Dim JctIndex As Integer = JctIndexFromTag(PumpTag)
        Dim NumPoints As Integer = Instruction.NumberOfPointsPerCurve

        ' Caluclate values for just one calculation; these values may change between components and others will not; just calculate them once for clarity/efficiency
        Dim Rho As Single
        If ComponentData.SystemData.VariableProperties = SystemCharacteristicsData.GlobalOrLocalProperty.CurrentGlobal Then
            Rho = ComponentData.SystemData.Density * Convert_To_lbm_ft3(ComponentData.SystemData.DensityUnits)
        Else ' local properties
            Dim pipeindex As Integer = Math.Abs(JctObj(JctIndex).PipeIndex(1))
            Rho = GetRhoAtJct(JctIndex, pipeindex)
        End If
        Dim MaxHead As Single = Rho * ComponentData.SystemData.Gravity * 0.0069444438888889

        ' Account for Pump Non-Parallel loop
        Dim PumpSpeed As Single = GetPumpSpeedLocal(JctIndex, False)

        Dim MinFlow As Single = Instruction.FlowRange.Item2
        Dim MaxFlow As Single = Instruction.FlowRange.Item3
        Dim FlowDelta As Single = (MaxFlow - MinFlow) / (NumPoints - 1)
        ' The same zero-minimum shift applies here, so this curve's flows match the pump curve's
        ' flows.
        If MinFlow = 0 And (Not EnableMisaVoFeatures) Then MinFlow = FlowDelta

        ' Account for Flow Units
        Dim FlowUnitFactor As Single
        Select Case Instruction.FlowType
            Case GlobalDeclarations.FlowTypeEnum.TYPE_VOLFLOW
                FlowUnitFactor = Convert_To_CFS(Instruction.FlowUnits) * Rho
            Case GlobalDeclarations.FlowTypeEnum.TYPE_MASSFLOW
                FlowUnitFactor = Units_Mod.Convert_To_lbm_s(Instruction.FlowUnits, -1)
        End Select

        ' Account for Pressure/Head on Vertical Axis
        Dim HeadFactor As Single
        Select Case Instruction.PressureType
            Case GlobalDeclarations.PressureTypeEnum.TYPE_HGL
                HeadFactor = Convert_From_Feet(Instruction.PressureUnits) / MaxHead
            Case GlobalDeclarations.PressureTypeEnum.TYPE_PRESSURE
                HeadFactor = ConvertPressure(1.0, "", Instruction.PressureUnits, -1)
        End Select

        Dim PumpCurveFlow As New List(Of Single), PumpCurveEff As New List(Of Single)

        ' Loop across flows for this Pump to build this curve
        For i As Integer = 1 To NumPoints

            ' Calculate PumpFlow (x variable) for this point
            Dim CalcFlow As Single = ((i - 1) / (NumPoints - 1)) * (MaxFlow - MinFlow) + MinFlow

            Dim Efficiency As Single
            ' The efficiency fraction is scaled to percent, and negative results are clamped to
            ' zero. This curve has no runout cap and spans the whole flow range.
            Efficiency = JctObj(JctIndex).JPump.GetPumpEfficiency(CalcFlow * FlowUnitFactor, True) * 100
            If Efficiency < 0 Then Efficiency = 0

            PumpCurveFlow.Add(CalcFlow)
            PumpCurveEff.Add(Efficiency)
        Next

        Dim S As New AFTSeries(LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, "Efficiency", "", "", "", "", "", "") + " " + AddParen("J" & JctObj(JctIndex).Number.ToString, False), PumpCurveFlow, PumpCurveEff, Nothing, GlobalDeclarations.GraphTypeEnum.PumpVsSystemCurve, 2)
        ThisSeriesSet.Add(S)

        Return ThisSeriesSet
    End Function


#End Region


End Module
