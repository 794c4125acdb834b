Imports System.Math
Imports FthCurveFit
Imports FTH

Partial Module AFTGraphFunctions

    ''' <summary>
    ''' Builds the system curve for one pump. It runs it as a fixed-flow pump across the flow range
    ''' and solves at each point, reporting the head rise as system head. It then restores the pump,
    ''' the control valves and the solution. The list may be empty if no point solved.
    ''' </summary>
    Public Function BuildPvSSeries_SinglePump_SystemCurve(Instruction As AFTGraphInstruction_PumpvSystem, PumpTag As Integer) As List(Of AFTSeries)

        Dim PointSeriesDataLocal As New List(Of AFTSeries)
        Dim Cancelled As Boolean
        Dim iPump As Integer = JctIndexFromTag(PumpTag) '1. Find the JctIndex for this junction tag
        Dim NumDataPoints As Integer = Instruction.NumberOfPointsPerCurve
        ' Both snapshots are taken before the pump type or the valves are changed. The restore
        ' after the Try copies them back, so this order must stay.
        Dim PumpRestorationPt As JunctionCommon = Instruction.CreatePumpRestorationPoint(iPump)
        Dim ControlValveRestorationPts As Dictionary(Of Integer, JunctionCommon) = Instruction.CreateControlValveRestorationPoints()
        Dim bPlotPipePowerCorrectedEfficiencyCurve As Boolean = False
        Dim bPlotPipePowerCorrectionCurve As Boolean = False
        Dim CurrentSpeed As Single
        Dim PumpSystemCurveDataPoints As AFTSeries
        Dim CorrectPumpCurveDataPoints As AFTSeries, CurvePipePowerCorrectionDataPoints As AFTSeries

        Try
            'pump report data units specified.
            'create curve by setting pump flow and reading system DHT DHL
            Dim psd As AFTGraphInstruction_PumpvSystem.PumpSystemCurveSeriesSet = Instruction.PumpCurveSetByTag(PumpTag)
            Dim EndOfCurveText As String

            EndOfCurveText = PumpTypeText & " curve for " & PumpTypeText & ":" & JctObj(iPump).NumberAndName(True, 1, True)
            Instruction.CurveExplanation.Append(vbCr & EndOfCurveText)

            EndOfCurveText = "Curves shown as:"
            EndOfCurveText &= vbCr & vbTab & Junction_Mod.PressureParameterText(Instruction.PressureType, 0, 0, False) & " in " & Instruction.PressureUnits & " vs."
            EndOfCurveText &= vbCr & vbTab & Junction_Mod.FlowParameterText(Instruction.FlowType, 0) & " in " & Instruction.FlowUnits
            Instruction.CurveExplanation.Append(vbCr & EndOfCurveText)

            Dim PumpInfo As GraphData_Form.JctInfo = Instruction.GetPumpData(PumpTag)
            Dim StationInfo As GlobalDeclarations.PumpStationClass = Instruction.GetPumpStationData(PumpTag)
            Dim bPumpIsVariableSpeed As Boolean = JctObj(iPump).JPump.PumpType <= 0

            CurrentSpeed = GetPumpSpeedLocal(iPump, False) 'used for both variable and constant Hp curves; period during curve generation is different.
            'not absolutely neccessary, but sure keeps the scale factors for Head, Flow and P reasonable.
            Dim Rho As Single, C_Feet_to_PSI As Single
            If SystemData.VariableProperties = 0 Then
                Rho = SystemData.Density * Units_Mod.Convert_To_lbm_ft3(SystemData.DensityUnits)
            Else
                Rho = SolveMod.GetRhoAtJct(iPump, Abs(JctObj(iPump).PipeIndex(1)))
            End If
            ' This factor scales with Rho, so when properties vary it uses the density at the
            ' pump's first pipe rather than the system density.
            C_Feet_to_PSI = Rho * SystemData.Gravity * 0.0069444438888889
            Dim StartPlotFlow As Single = Instruction.FlowRange.Item2
            Dim EndPlotFlow As Single = Instruction.FlowRange.Item3
            ' NumDataPoints must be at least 2; with 1 this divides by zero and Single gives
            ' Infinity or NaN, not an exception. Example: 0 to 100 with 11 points gives a step of
            ' 10.
            Dim Flow_dDesired As Single = (EndPlotFlow - StartPlotFlow) / (NumDataPoints - 1)

            ' A zero start flow is moved off zero. Without MisaVo features it moves up one full
            ' step, which shifts every point up by that step. With them it becomes End*0.0001, for
            ' example 0.01 for an end of 100.
            If StartPlotFlow = 0.0 Then StartPlotFlow = If(Not EnableMisaVoFeatures, Flow_dDesired, EndPlotFlow * 0.0001) 'assume they are building this curve for graph purposes
            'end of adjusting range for 0 flow and constant Hp.

            'MisaVo additional curve types allow for efficiency reporting and plotting against system curve
            Dim PumpEndOfCurveReached As Boolean = False
            Dim bMisaVoCurve As Boolean = False
            Dim EndOfCurve As Single
            If EnableMisaVoFeatures Then
                bPlotPipePowerCorrectedEfficiencyCurve = psd.ShowCorrected
                bPlotPipePowerCorrectionCurve = psd.ShowCorrection
                bMisaVoCurve = bPlotPipePowerCorrectedEfficiencyCurve Or bPlotPipePowerCorrectionCurve
                EndOfCurve = PumpInfo.FlowEndOfCurve
            End If

            'generalize variables from head to pressure
            Dim flowcf As Single
            Select Case Instruction.FlowType
                Case GlobalDeclarations.FlowTypeEnum.TYPE_VOLFLOW
                    flowcf = Units_Mod.Convert_To_CFS(Instruction.FlowUnits) * Rho
                Case GlobalDeclarations.FlowTypeEnum.TYPE_MASSFLOW
                    flowcf = Units_Mod.Convert_To_lbm_s(Instruction.FlowUnits, -1)
            End Select
            'code for pressure type change
            'conversion to feet for pressure is depreciated. We now report everything in psi
            Dim HeadFtof1ft As Single
            Dim Press_F As Single
            Select Case Instruction.PressureType
                Case GlobalDeclarations.PressureTypeEnum.TYPE_HGL
                    HeadFtof1ft = Units_Mod.Convert_From_Feet(Instruction.PressureUnits) / C_Feet_to_PSI
                    Press_F = Units_Mod.Convert_From_Feet(Instruction.PressureUnits)
                Case GlobalDeclarations.PressureTypeEnum.TYPE_PRESSURE
                    HeadFtof1ft = Units_Mod.ConvertPressure(1, "", Instruction.PressureUnits, -1)
                    ' For pressure output, Press_F includes C_Feet_to_PSI, so multiplying a head
                    ' in feet by it gives report pressure units.
                    Press_F = Units_Mod.ConvertPressure(1, "", Instruction.PressureUnits, -1) * C_Feet_to_PSI
            End Select
            'end conversions for pressure type change
            Dim jctout(MaxJctIndex) As Double 'not supporting master subnets with pumps in this version.

            'code to get initial pressure and flow before changing types
            Select Case Instruction.FlowType
                Case GlobalDeclarations.FlowTypeEnum.TYPE_VOLFLOW
                    SolveMod.GetJctOutputVars(jctout, 30, Instruction.FlowUnits, 0, True, -1, False, 3, True)
                Case GlobalDeclarations.FlowTypeEnum.TYPE_MASSFLOW
                    SolveMod.GetJctOutputVars(jctout, 29, Instruction.FlowUnits, 0, True, -1, False, 3, True)
            End Select

            ' The operating point is read from the existing solution before the pump is switched
            ' to fixed flow. Moving this below the switch would report a sweep point instead.
            Dim howPumpCurveFlow As Double = jctout(iPump)

            Dim howPumpCurvePressure As Double
            Select Case Instruction.PressureType
                Case GlobalDeclarations.PressureTypeEnum.TYPE_HGL
                    SolveMod.GetJctOutputVars(jctout, 11, Instruction.PressureUnits, 0, True, -1, False, 3, True)
                Case GlobalDeclarations.PressureTypeEnum.TYPE_PRESSURE
                    SolveMod.GetJctOutputVars(jctout, 6, Instruction.PressureUnits, 0, True, -1, False, 3, True)
            End Select
            'end initial operating point computation and storage

            howPumpCurvePressure = -jctout(iPump) 'sign change- pressure is negative of head now.

            'the pump curve flow data point generated in the solver is in pump design flow location.
            'For the report, we want to show that in terms of the total flow in the gradually varied flow.
            'for the plot, it needs to be total flow.
            'so do some conversions after the report data derived from the original pump curve made above.

            'send operating point data into the report
            EndOfCurveText = PumpTypeText & " operating point:" & vbTab & FormattedNumber(howPumpCurveFlow, howPumpCurveFlow, howPumpCurveFlow, -1) & " " & Instruction.FlowUnits
            EndOfCurveText &= vbTab & FormattedNumber(howPumpCurvePressure, howPumpCurvePressure, howPumpCurvePressure, -1) & " " & Instruction.PressureUnits
            Instruction.CurveExplanation.Append(vbCr & EndOfCurveText & vbCr)

            'solution, and thus the graph, is if the pump is run as a fixed head design point with a gradually varied flow solve.
            With GlobalDeclarations.JctObj(iPump).JPump
                'switch pump to fixed flow/d_head pump to derive and plot the system curve
                Select Case Instruction.FlowType
                    Case GlobalDeclarations.FlowTypeEnum.TYPE_VOLFLOW
                        ' Switching to a fixed-flow type makes the solver hold DesignFlowHead as
                        ' the flow. The head rise it returns is then the system curve head at that
                        ' flow. DesignFlowHeadUnits makes the flows below be read in the report
                        ' flow units.
                        .PumpType = PumpTypes.TYPE_FLOW_PUMP
                    Case GlobalDeclarations.FlowTypeEnum.TYPE_MASSFLOW
                        .PumpType = PumpTypes.TYPE_MASSFLOW_PUMP
                End Select
                .DesignFlowHeadUnits = Instruction.FlowUnits
            End With

            Instruction.CurveExplanation.AppendLine()
            Instruction.CurveExplanation.AppendLine(vbCr & "PLOTTING SYSTEM CURVE")
            Instruction.CurveExplanation.Append(vbCr & "Note that the " & PumpTypeText & " is set to Fixed Flow at the flow rate reported below.")
            Instruction.CurveExplanation.Append(vbCr & "The resulting Head Rise across the " & PumpTypeText & " at the Fixed Flow is also reported below.")
            Instruction.CurveExplanation.AppendLine(vbCr & "The Head Rise across the " & PumpTypeText & " equals the system curve Head Loss at that flowrate.")

            'to approach setting the system curve, we need to remove the effect of the control valves. Either shut it off or put it in never fail condition.
            For Each CntrlValveTag As Integer In Instruction.IgnoreControlValveByTag.Keys
                Dim iCntrlValve As Integer = JctIndexFromTag(CntrlValveTag)
                'if IgnoreControlValveByTag(CntrlValveTag) = True then we want to shut it down for the graph.
                'we also want to do the reverse at the very end automatically.
                Dim IgnoreValue As Boolean = Instruction.IgnoreControlValveByTag(CntrlValveTag)
                ' True forces the valve full open and not controlling. False keeps it controlling
                ' but unable to close. Either way the valve is restored from its snapshot after
                ' the Try.
                If IgnoreValue Then
                    With JctObj(iCntrlValve)
                        .JControlValve.ClosedType = ControlValveClosedType.TYPE_NOT_CLOSED
                        .SpecialCondition = SpecialConditionTypeEnum.ALWAYS_FULL_OPEN
                    End With
                    EndOfCurveText = "Control valve " & JctObj(iCntrlValve).NumberAndName(True, 1, True)
                    EndOfCurveText &= " treated as not controlling and in Full Open state."
                    Instruction.CurveExplanation.Append(vbCr & EndOfCurveText)
                Else
                    With JctObj(iCntrlValve)
                        .JControlValve.ClosedType = ControlValveClosedType.TYPE_NEVER_CLOSES
                        .SpecialCondition = SpecialConditionTypeEnum.NO_SPECIAL_CONDITION
                    End With
                    EndOfCurveText = "Control valve " & JctObj(iCntrlValve).NumberAndName(True, 1, True)
                    EndOfCurveText &= " treated as controlling and in Never Fail state (will add pressure if necessary)."
                    Instruction.CurveExplanation.Append(vbCr & EndOfCurveText)
                End If
            Next

            Dim LastStep As Integer = NumDataPoints - 1
            If EnableMisaVoFeatures And bMisaVoCurve Then
                'extend the number of points plotted on the curve when operating past the design point
                Dim ExtendGraphedCurve As Integer = CInt((EndOfCurve * JctObj(iPump).JPump.NumberParallelPumps - StartPlotFlow) / Flow_dDesired + 1)
                If ExtendGraphedCurve > LastStep Then LastStep = ExtendGraphedCurve
            End If

            'fill the pump station structure with curves and header data
            'first station has no piping...dPiping = 0...
            If EnableMisaVoFeatures And bMisaVoCurve Then
                For Each Station As GlobalDeclarations.PumpStationClass In Instruction.PumpStationInfo
                    With Station
                        .NumFlowPoints = LastStep + 1
                        ' These arrays are indexed by iPlotStep, from 1 to LastStep+1, so index 0
                        ' stays unused. ReDim without Preserve clears data from any earlier pump.
                        ReDim .FlowPoint(LastStep + 1)
                        ReDim .PipingdH(LastStep + 1)
                        ReDim .dEGL(LastStep + 1)
                        ReDim .PumpdH(LastStep + 1)
                        ReDim .SystemdH(LastStep + 1)
                        .PumpStationPipingdP = New RawDataSet
                        ' The (0,0) seed anchors the piping dP interpolation at zero flow below
                        ' the first solved point.
                        .PumpStationPipingdP.AddXYData(0, 0, 1, 0, False)
                    End With
                Next
            End If

            Dim ProgressMessage As String = "Please wait. Generating " & PumpTypeText & " curve vs. system curve. " & vbCr
            Graph.FormGraphCancel.DisplayStatus(ProgressMessage, True)

            'operate pump in fixed head range and record flowrate. 
            'compute record pressure with changed props to account for density variation in DHT.
            PumpSystemCurveDataPoints = New AFTSeries
            If EnableMisaVoFeatures Then
                If bPlotPipePowerCorrectedEfficiencyCurve Then
                    CorrectPumpCurveDataPoints = New AFTSeries
                End If
                If bPlotPipePowerCorrectionCurve Then
                    CurvePipePowerCorrectionDataPoints = New AFTSeries
                End If
            End If

            ' The loop runs LastStep+1 solves. Flow is (iPlotStep-1)*Flow_dDesired+StartPlotFlow,
            ' so with StartPlotFlow 10, step 10 and 11 points it solves 10 through 110. The first
            ' NumDataPoints of these are plotted, or NumDataPoints-1 when a zero start was moved
            ' off zero; the rest feed the station data and the report.
            For iPlotStep As Integer = 1 To LastStep + 1
                'for each plot step, alter flow setting and solve once for the fixed head result. A gradually varied flow solve.
                'establish the flow for this run
                Dim NewPumpCurveFixedFlow As Single = (iPlotStep - 1) * Flow_dDesired + StartPlotFlow

                'set the flow in the junctions object variable - dht makes type adjustment in junction
                JctObj(iPump).JPump.DesignFlowHead = NewPumpCurveFixedFlow / JctObj(iPump).JPump.NumberParallelPumps

                'solve for this pump operational point
                Dim NewPump As String = " " & PumpTypeText & " vs. System Curve, Plot Point # = " & ToSTR(iPlotStep) & ", Flow = " & ToSTR(NewPumpCurveFixedFlow) & " " & Instruction.FlowUnits
                Graph.FormGraphCancel.DisplayStatus(ProgressMessage & " Point " & ToSTR(iPlotStep) & " of " & ToSTR(LastStep + 1) & ", Flow = " & ToSTR(NewPumpCurveFixedFlow) & " " & Instruction.FlowUnits, True)
                Application.DoEvents()
                ' DoEvents lets the cancel button be processed. The throw is swallowed by the
                ' empty Catch, so the Finally still builds series from the points solved so far,
                ' and the model restore below still runs.
                If Graph.FormGraphCancel.DisplayStatusCancel Then
                    Cancelled = True
                    Throw New Exception("Graph cancelled.")
                End If

                ' The solver sets Cancelled on failure, and this ends the sweep without throwing.
                ' Points gathered so far are kept.
                SolveMod.RunSolver(SolveMod.runsolverEnum.runsolverGraph, Cancelled, NewPump)
                If Cancelled Then
                    'probably an error occured in the solver
                    Exit For
                Else
                    'data point was successfully derived from the solver.
                    '4. Store the data and add it to the graph series
                    ReDim jctout(MaxJctIndex)

                    Dim SPressure As Single

                    'code for pressure type change
                    Select Case Instruction.PressureType
                        Case GlobalDeclarations.PressureTypeEnum.TYPE_HGL
                            SolveMod.GetJctOutputVars(jctout, 11, Instruction.PressureUnits, iPump, True, -1, False, 3, True)
                        Case GlobalDeclarations.PressureTypeEnum.TYPE_PRESSURE
                            SolveMod.GetJctOutputVars(jctout, 6, Instruction.PressureUnits, iPump, True, -1, False, 3, True)
                    End Select
                    'code for pressure type change
                    SPressure = -jctout(iPump) 'sign change- pressure is negative of head now.

                    Dim FixedFlowForThisPointOnThePlottedPumpCurve As Double = GlobalDeclarations.JctObj(iPump).JPump.DesignFlowHead * GlobalDeclarations.JctObj(iPump).JPump.NumberParallelPumps
                    Dim PressureForThisPointOnThePlottedPumpCurve As Double = SPressure

                    'store the newely computed data into the report accessible array
                    'desired report units have a conversion of * 1.0 (no conversion)
                    EndOfCurveText = "Graphed Data Point #" & iPlotStep & ": Flow = " & FormattedNumber(FixedFlowForThisPointOnThePlottedPumpCurve, FixedFlowForThisPointOnThePlottedPumpCurve, FixedFlowForThisPointOnThePlottedPumpCurve, -1) & " " & Instruction.FlowUnits
                    EndOfCurveText &= ", Pressure/Head = " & FormattedNumber(PressureForThisPointOnThePlottedPumpCurve, PressureForThisPointOnThePlottedPumpCurve, PressureForThisPointOnThePlottedPumpCurve, -1) & " " & Instruction.PressureUnits
                    Instruction.CurveExplanation.Append(vbCr & EndOfCurveText)

                    Dim newSysPressure As Double

                    If EnableMisaVoFeatures And bMisaVoCurve Then
                        '1. System curve at this flow of interest.
                        SolveMod.GetJctOutputVars(jctout, 11, "", 0, False, -1, False, 3, True)
                        With StationInfo
                            .FlowPoint(iPlotStep) = GlobalDeclarations.JctObj(iPump).JPump.DesignFlowHead * GlobalDeclarations.JctObj(iPump).JPump.NumberParallelPumps
                            .SystemdH(iPlotStep) = -jctout(iPump) 'sign change- pressure is negative of head now.

                            '3. Augmentation dP from Inlet to outlet - allow for suction junction outlet to pressure development above junction inlet
                            If .InletJctIndex = iPump Then
                                SolveMod.GetJctOutputVars(jctout, 9, "", .InletJctIndex, False, -1, False, 3, True)
                            Else
                                SolveMod.GetJctOutputVars(jctout, 10, "", .InletJctIndex, False, -1, False, 3, True)
                            End If
                            Dim InletEGL As Double = jctout(.InletJctIndex)
                            SolveMod.GetJctOutputVars(jctout, 9, "", .OutletJctIndex, False, -1, False, 3, True)
                            .dEGL(iPlotStep) = jctout(.OutletJctIndex) - InletEGL
                            .PipingdH(iPlotStep) = .SystemdH(iPlotStep) - .dEGL(iPlotStep)
                            'override for single pump stations.
                            If (.InletJctIndex = .OutletJctIndex) And (.InletJctIndex = iPump) Then
                                .dEGL(iPlotStep) = .SystemdH(iPlotStep)
                                .PipingdH(iPlotStep) = 0.0F
                            End If
                            ' newSysPressure is only assigned on this path. It is only read when
                            ' the corrected efficiency curve is enabled, which needs this path.
                            newSysPressure = .dEGL(iPlotStep) * Press_F
                            .PumpStationPipingdP.AddXYData(.FlowPoint(iPlotStep) * flowcf, .PipingdH(iPlotStep) * C_Feet_to_PSI, 1, 0, False)

                            ' The 0.01 allows for Single rounding when comparing against the last
                            ' plotted flow. Points inside both the plotted range and the end of
                            ' curve are stored directly; the first point past them takes the
                            ' ElseIf branch.
                            If (.FlowPoint(iPlotStep) <= Flow_dDesired * (NumDataPoints - 1) + 0.01) And (.FlowPoint(iPlotStep) <= EndOfCurve) Then
                                'recording the preliminary correction curve data - to be updated below.
                                If bPlotPipePowerCorrectionCurve Then
                                    CurvePipePowerCorrectionDataPoints.XData.Add(.FlowPoint(iPlotStep))
                                    CurvePipePowerCorrectionDataPoints.YData.Add(.PipingdH(iPlotStep) * Press_F)
                                End If

                                'recording the corrected pump curve, we can do it again until we reach end of curve and then just do them once.
                                'write output at the end of curve point.

                                If (NewPumpCurveFixedFlow = EndOfCurve) Then PumpEndOfCurveReached = True

                            ElseIf Not PumpEndOfCurveReached Then
                                'once we have gone past the end of curve point, there will only be one storage of the end of curve point, since all points beyond will be "flat"
                                Dim newDHT As Double = .PumpStationPipingdP.GetInterpolatedValue(EndOfCurve * flowcf, 1, True, False, 0) * Press_F / C_Feet_to_PSI
                                If bPlotPipePowerCorrectionCurve Then
                                    CurvePipePowerCorrectionDataPoints.XData.Add(EndOfCurve)
                                    CurvePipePowerCorrectionDataPoints.YData.Add(newDHT)
                                End If
                                PumpEndOfCurveReached = True
                            End If

                            EndOfCurveText = "  " & PumpTypeText & " piping dH = " & FormattedNumber(.PipingdH(iPlotStep), .PipingdH(iPlotStep), .PipingdH(iPlotStep), -1) & " feet"
                            EndOfCurveText &= ", System piping dH = " & FormattedNumber(.dEGL(iPlotStep), .dEGL(iPlotStep), .dEGL(iPlotStep), -1) & " feet"
                            Instruction.CurveExplanation.Append(vbCr & EndOfCurveText)

                            If bMisaVoCurve Then
                                EndOfCurveText = "  Corrected Data Point #" & iPlotStep & " System Pressure/Head = " & FormattedNumber(newSysPressure, newSysPressure, newSysPressure, -1) & " " & Instruction.PressureUnits
                                Instruction.CurveExplanation.Append(vbCr & EndOfCurveText)
                                EndOfCurveText = "  (" & PumpTypeText & " correction Pressure/Head = " & FormattedNumber(.PipingdH(iPlotStep) * Press_F, .PipingdH(iPlotStep) * Press_F, .PipingdH(iPlotStep) * Press_F, -1) & " " & Instruction.PressureUnits
                                EndOfCurveText &= " at flow = " & FormattedNumber(.FlowPoint(iPlotStep), .FlowPoint(iPlotStep), .FlowPoint(iPlotStep), -1) & " " & Instruction.FlowUnits & ")"
                                Instruction.CurveExplanation.Append(vbCr & EndOfCurveText)
                            End If

                        End With
                    End If

                    'newline addition to write to report
                    Instruction.CurveExplanation.AppendLine()

                    ' This keeps the plotted series to the first NumDataPoints solves (NumDataPoints-1
                    ' when a zero start was moved off zero), so extra steps added for the end of
                    ' curve never reach the system curve series.
                    If iPlotStep <= NumDataPoints - 1 OrElse (iPlotStep = NumDataPoints AndAlso Instruction.FlowRange.Item2 <> 0.0) Then
                        PumpSystemCurveDataPoints.XData.Add(NewPumpCurveFixedFlow)
                        PumpSystemCurveDataPoints.YData.Add(SPressure)
                        If bPlotPipePowerCorrectedEfficiencyCurve Then
                            CorrectPumpCurveDataPoints.XData.Add(NewPumpCurveFixedFlow)
                            CorrectPumpCurveDataPoints.YData.Add(newSysPressure)
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
        Finally
            ' When the corrected curve is requested it takes the place of the plain system curve
            ' under the same name, so only one system curve series is returned. An empty series is
            ' never added.
            If Not bPlotPipePowerCorrectedEfficiencyCurve AndAlso PumpSystemCurveDataPoints IsNot Nothing Then
                PumpSystemCurveDataPoints.Name = GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGRAPH_INFO, "System Curve", "", "", "", "", "", "")
                If PumpSystemCurveDataPoints.XData.Count > 0 Then PointSeriesDataLocal.Add(PumpSystemCurveDataPoints)
            End If

            'output pump v system curve to report
            If bPlotPipePowerCorrectedEfficiencyCurve AndAlso CorrectPumpCurveDataPoints IsNot Nothing Then
                CorrectPumpCurveDataPoints.Name = GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGRAPH_INFO, "System Curve", "", "", "", "", "", "")
                If CorrectPumpCurveDataPoints.XData.Count > 0 Then PointSeriesDataLocal.Add(CorrectPumpCurveDataPoints)
            End If

            'output pump v system curve to report
            If bPlotPipePowerCorrectionCurve AndAlso CurvePipePowerCorrectionDataPoints IsNot Nothing Then
                ' CurrentSpeed is a fraction, so 0.85 labels as "@ 85%". Full speed adds no
                ' suffix.
                CurvePipePowerCorrectionDataPoints.Name = PumpTypeText & " Correction " & AddParen("J" & JctObj(iPump).Number.ToString & If(CurrentSpeed <> 1.0F, " @ " & CurrentSpeed * 100.0F & "%", ""), False)
                If CurvePipePowerCorrectionDataPoints.XData.Count > 0 Then PointSeriesDataLocal.Add(CurvePipePowerCorrectionDataPoints)
            End If

            Graph.FormGraphCancel.DisplayStatus("", True)
        End Try

        'reset pump junction to original form stored at beginning of routine
        JctObj(iPump).CopyMeFrom(PumpRestorationPt, 5)

        ' Each tag in IgnoreControlValveByTag needs an entry in ControlValveRestorationPts, or the
        ' dictionary lookup throws after the pump is already restored.
        For Each CntrlValveTag As Integer In Instruction.IgnoreControlValveByTag.Keys
            Dim CntrlValve As Integer = JctIndexFromTag(CntrlValveTag)
            'if the control valve was set to never close, we want to put it back.
            'if the control valve was enforced as always closed, we want to put it open for the graph.

            JctObj(CntrlValve).CopyMeFrom(ControlValveRestorationPts(CntrlValveTag), 5)
        Next

        ' The error state is cleared and the solver re-run with the restored pump and valves, so
        ' the model does not keep the last sweep point's state.
        SolveMod.SolverError = SolveMod.SolverErrorEnum.NO_ERRORS
        SolveMod.RunSolver(3, Cancelled, "")

        ' The archived output is put back so displayed results match the original solution rather
        ' than the re-run.
        ComponentData.ScenarioMgr.UnarchiveOutput(1, False) 'reset the solution to original answer.
        SolveMod.SortOutputByTag()

        Return PointSeriesDataLocal
    End Function

End Module
