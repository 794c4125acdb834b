' Updates a solver leg's flow from its pressure balance, checks tank and reservoir results against
' their design alert limits, averages a junction's dynamic pressure, fills per-pipe K and
' temperature-difference arrays, and fetches slurry values for an output row. DispTankDesignAlerts
' does the most work. It walks the selected junctions and turns each attached tank-summary alert
' into output parameter IDs. It then reads the current value, plus the value over time for XTS,
' posts messages to the shared MessageManager and colors the summary grids. When it needs the
' waterhammer transient output file, it opens that file itself and closes it at the end under the
' same condition. The routines share GlobalDeclarations and module-level arrays such as JctObj,
' PipeObj, SolverLegObj, DT_In/DT_Out and KPipe_In/KPipe_Out, and most pass their results through
' ByRef arguments or those arrays.
Option Strict Off
Option Explicit On

Imports DevExpress.XtraPrinting.Native.ExportOptionsPropertiesNames
Imports DevExpress.XtraRichEdit.Model
Imports DevExpress.XtraRichEdit.Export.Rtf.DocumentModelExporters.SectionExporters
Imports DevExpress.XtraSpreadsheet.Model
Imports System.Math
Imports Microsoft.VisualBasic.Compatibility
Imports C1.Win.Barcode
Imports C1.C1Excel
Imports DevExpress.XtraRichEdit.Layout
Imports CodeBase.Workspace_Mod

Partial Module SolveMod

#Region "Legs and Loops"
	''' <summary>
	''' Returns the leg's next flow estimate in NewFlow from a square-law resistance, Q = sign *
	''' Sqrt(|dP / RLeg|). Only supply/pump legs are recomputed. Demand-junction and reservoir legs
	''' are forced to zero flow, and every other leg type keeps its current FlowLeg.
	''' </summary>
	Private Sub CalcFlow_Fathom(ByRef Leg As Integer, ByRef NewFlow As Double)

		Dim DeltaP As Double

		With SolverLegObj(Leg)
			Select Case .LegType
				Case SolverLegObject.legtypeEnum.legtypeSupplyPump 'feeding a supply point, pump or link can vary flow based on pressure
					' Driving pressure is the stagnation pressure at the first junction minus that
					' at the last junction, plus the pump, jet pump, added and hydrostatic
					' pressure terms carried by the leg.
					DeltaP = GlobalDeclarations.JctObj(.FirstJctIndex).OutputPressureStag - GlobalDeclarations.JctObj(.LastJctIndex).OutputPressureStag + .PumpDPArray + .JetPumpDPArray + .AddedTYPressureInLeg + .LegDP_Hydro
					' The negation is cancelled by multiplying by FlowLeg below, so the new flow's
					' sign follows the original DeltaP. Example: pressures 50 and 30, RLeg 5, no
					' pump terms. FlowLeg = 1 gives Sign(20*1) * Sqrt(4) = +2. FlowLeg = -1 gives
					' DeltaP = -20 and Sign(-20*-1) * Sqrt(4) = +2, so the same result.
					If .FlowLeg < 0 Then DeltaP = -DeltaP

					If .FlowLeg <> 0 Then
						NewFlow = Sign(DeltaP * .FlowLeg) * Sqrt(Abs(DeltaP / .RLeg))
					' With zero flow and zero resistance, the formula in the Else branch would be
					' 0/0, so this case returns zero flow instead.
					ElseIf .RLeg = 0 Then
						' DeltaP is divided by zero, so NewFlow = 0/0
						NewFlow = 0
					Else
						' FlowLeg was found to be exactly zero.
						NewFlow = Sign(DeltaP) * Sqrt(Abs(DeltaP / .RLeg))
					End If

				' Demand junction and reservoir legs carry no flow of their own here, so their
				' flow is set to zero.
				Case SolverLegObject.legtypeEnum.legtypeDemJct, SolverLegObject.legtypeEnum.legtypeReservoir
					NewFlow = 0
				Case Else
					NewFlow = .FlowLeg 'no change allowed
			End Select
		End With
	End Sub
#End Region

#Region "Tank Design Alerts (Reservoirs and Tanks)"

    '     *** Set Messagemanager.CollectOnly = True before calling this routine ***
    '     TimeStep should not be specified for setting up the output - only a single time is reported at a time
    '        (i.e. -1 is all that is ever passed).  It is only set when the output is being read for XTS.
    Private Sub DispTankDesignAlerts(Optional ByRef SetupOutput As Boolean = True, Optional ByRef TimeStep As Integer = -1)

        ' Re-dimensioned for each junction that has alerts. Only element 1 is read, because each
        ' output call below asks for a single tank.
        Dim OutputValues() As Double
        ' For steady and waterhammer runs all three hold the same single value. For XTS,
        ' DAValueMin or DAValueMax holds the extreme over the time range, and DAValue holds the
        ' value at TimeStep.
        Dim DAValue, DAValueMax, DAValueMin As Double
        ' Filled by FindMaxMinLimitInArrayD with the time of the extreme, and shown in parentheses
        ' in XTS messages.
        Dim TimeOfMax, TimeOfMin As String
        ' NumOutputParams is how many output parameters one alert parameter expands to. UpDownFlag
        ' 1 or 2 chooses upstream or downstream wording in messages.
        Dim NumJcts, NumOutputParams, UpDownFlag, NumOutputParamsCheck As Integer
        Dim MessageFound As Boolean
        Dim NumTimes, TimeIndex As Integer
        Dim MessageType As MessageMgr.messageTypeEnum
        Dim JctIndex, DAIndex, OutputParamID As Integer
        Dim ExceedsLimit As Boolean
        Dim LocationText, UpstreamText, DownstreamText, NoLocationText As String
        Dim DAUnits As String
        ' Reset to False for each alert parameter. They gate message posting and grid coloring
        ' below.
        Dim SkipParam, SuppressMessage As Boolean
        Dim ParamModifier As Integer
        ' 1-based list of junction indices filled by FillJctArray; only entries 1 to NumJcts are
        ' used.
        Dim JctList(GlobalDeclarations.MaxJctIndex) As Integer
        Dim ColIndex As Integer
        Dim MaxMin As GlobalDeclarations.MaxMinEnum
        Dim DASetIndex, ParamIndex, SubParamIndex, OutputRow, GridCol, ColOffset As Integer
        ' Receives the parameter's values over time from GetTankOutputVarsTimeRangeSingleTank. The
        ' transient grid loop reads indices 0 through NumTimes.
        Dim TimeValues(1) As Double
        Dim JctListIndex As Integer
        Dim MsgParams As List(Of String)
        Dim ShowTime, TimeExceeds As Boolean
        Dim GridRow, TimeIdx As Integer

        ' Localized location words, each with a leading space so they can be appended straight
        ' after the junction number and name.
        UpstreamText = " " & GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Upstream", "", "", "", "", "", "")
        DownstreamText = " " & GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Downstream", "", "", "", "", "", "")
        NoLocationText = ""

        ' Gathers every junction into JctList and sets NumJcts; the loop below visits them in list
        ' order.
        Workspace_Mod.FillJctArray(GlobalDeclarations.ObjSelectEnum.ObjSelectAll, JctList, NumJcts, True, -1, 2)

        ' With no junctions there is nothing to check, and the transient file is never opened.
        If NumJcts = 0 Then Exit Sub

        ColOffset = 0

        ' For a waterhammer run without solver errors, and when not reading only from the output
        ' file, the transient output file is opened once for the whole scan. If it fails to open,
        ' no alerts are checked. The matching close at the end uses the same condition.
        If Not UseOutputFileOnly AndAlso GlobalDeclarations.FORMMDI.AnalysisType = GlobalDeclarations.analysisTypeEnum.analysisTypeTransientWH And TransientSolverError = SolverErrorEnum.NO_ERRORS Then
            GlobalDeclarations.TransOutFile.OpenFile(False, -1, False, False)
            If Not GlobalDeclarations.TransOutFile.FileIsOpen Then Exit Sub
        End If

        For JctListIndex = 1 To NumJcts
            JctIndex = JctList(JctListIndex)
            ' Junctions with no alerts skip the allocation and are not visited by the inner loop.
            If GlobalDeclarations.JctObj(JctIndex).NumDesignAlerts > 0 Then
                ReDim OutputValues(JctIndex)
            End If
            For DAIndex = 1 To GlobalDeclarations.JctObj(JctIndex).NumDesignAlerts
                ' The junction stores alert set IDs, which are mapped to positions in
                ' DesignAlertSet before the set is read.
                DASetIndex = ComponentData.DesignAlertMgr.GetDAIndexFromSetID(GlobalDeclarations.JctObj(JctIndex)(DAIndex))
                ' Only tank-summary alert sets are evaluated here; sets for other object types
                ' attached to the junction are passed over.
                If ComponentData.DesignAlertMgr.DesignAlertSet(DASetIndex).DASetObjType = ComponentData.objtypesEnum.objtypeTankSummary Then
                    For ParamIndex = 1 To ComponentData.DesignAlertMgr.DesignAlertSet(DASetIndex).NumDesignAlertParams
                        OutputParamID = 0
                        ParamModifier = 0
                        With ComponentData.DesignAlertMgr.DesignAlertSet(DASetIndex).DesignAlertParam(ParamIndex)
                            MaxMin = .MinMax
                            SkipParam = False
                            SuppressMessage = False
                            ' The call with sub-index 0 returns the count in NumOutputParams. Each
                            ' call inside the loop then returns the OutputParamID and UpDownFlag
                            ' for one sub-parameter.
                            ComponentData.DesignAlertMgr.GetCalcOutputParamIDFromAlertParam(ComponentData.objtypesEnum.objtypeTankSummary, .Parameter, 0, MaxMin, NumOutputParams, OutputParamID, UpDownFlag, ParamModifier)
                            For SubParamIndex = 1 To NumOutputParams
                                ComponentData.DesignAlertMgr.GetCalcOutputParamIDFromAlertParam(ComponentData.objtypesEnum.objtypeTankSummary, .Parameter, SubParamIndex, MaxMin, NumOutputParamsCheck, OutputParamID, UpDownFlag, ParamModifier)
                                Select Case UpDownFlag
                                    Case 1
                                        LocationText = UpstreamText
                                    Case 2
                                        LocationText = DownstreamText
                                    Case Else
                                        LocationText = NoLocationText
                                End Select

                                ' An OutputParamID of 0 means no output value corresponds to the
                                ' alert, so nothing is read, reported or colored.
                                If OutputParamID <> 0 And Not SkipParam Then
                                    DAUnits = .Units
                                    Select Case GlobalDeclarations.FORMMDI.AnalysisType
                                        Case GlobalDeclarations.analysisTypeEnum.analysisTypeSteady, GlobalDeclarations.analysisTypeEnum.analysisTypeTransientWH
                                            ' Only non-negative IDs are read from the tank summary
                                            ' output, one tank at a time, in the alert's units.
                                            If OutputParamID >= 0 Then
                                                Dim SingleJct(1) As Integer
                                                SingleJct(1) = JctIndex
                                                GetTankSumOutputVars(1, SingleJct, OutputValues, OutputParamID, DAUnits, 1, True, TimeStep, UseOutputFileOnly)
                                            End If
                                            ' Steady and waterhammer checks see a single value, so
                                            ' the message test and the grid test below use the
                                            ' same number.
                                            DAValue = OutputValues(1)
                                            DAValueMax = DAValue
                                            DAValueMin = DAValue
                                        Case GlobalDeclarations.analysisTypeEnum.analysisTypeTransientXTS
                                            ' The full time history is read only on the setup
                                            ' pass. The extreme and its time feed the message, and
                                            ' TimeValues feeds the transient grid coloring.
                                            If SetupOutput Then
                                                GetTankOutputVarsTimeRangeSingleTank(TimeValues, NumTimes, OutputParamID, DAUnits, JctIndex, True)
                                                Select Case MaxMin
                                                    Case GlobalDeclarations.MaxMinEnum.MinFlag
                                                        ' The fourth argument picks the search: 0 with
                                                        ' MinFlag fills DAValueMin, and 1 with MaxFlag fills
                                                        ' DAValueMax. The alert limit .Value is also passed
                                                        ' in.
                                                        CommonNumbers.FindMaxMinLimitInArrayD(TimeValues, NumTimes, 0, 0, DAValueMin, TimeIndex, 1, TimeOfMin, True, .Value)
                                                    Case GlobalDeclarations.MaxMinEnum.MaxFlag
                                                        CommonNumbers.FindMaxMinLimitInArrayD(TimeValues, NumTimes, 0, 1, DAValueMax, TimeIndex, 1, TimeOfMax, True, .Value)
                                                End Select
                                            End If
                                            Dim SingleTank(1) As Integer
                                            SingleTank(1) = JctIndex
                                            ' The value at TimeStep always comes from the output
                                            ' file here, regardless of UseOutputFileOnly.
                                            GetTankSumOutputVars(1, SingleTank, OutputValues, OutputParamID, DAUnits, 1, True, TimeStep, True)
                                            DAValue = OutputValues(1)
                                    End Select

                                    ' ExceedsLimit uses the current value and drives summary grid
                                    ' coloring. Values not above GetSpecialOutputFlags(0, True)
                                    ' never count as exceeding. Example: a Max alert with limit 10
                                    ' and DAValue 12 exceeds, provided 12 is above that flag.
                                    ExceedsLimit = False
                                    Select Case MaxMin
                                        Case GlobalDeclarations.MaxMinEnum.MinFlag
                                            If DAValue < .Value And DAValue > Common_Mod.GetSpecialOutputFlags(0, True) Then
                                                ExceedsLimit = True
                                            End If
                                        Case GlobalDeclarations.MaxMinEnum.MaxFlag
                                            If DAValue > .Value And DAValue > Common_Mod.GetSpecialOutputFlags(0, True) Then
                                                ExceedsLimit = True
                                            End If
                                    End Select

                                    ' Messages are built only on the setup pass, from the extreme
                                    ' (DAValueMin or DAValueMax) rather than the current value.
                                    ' MessageFound is only ever set True here, so the XTS grid
                                    ' coloring further down also runs only on this pass.
                                    If SetupOutput Then
                                        MessageFound = False
                                        MsgParams = New List(Of String)
                                        ShowTime = False
                                        Select Case MaxMin
                                            Case GlobalDeclarations.MaxMinEnum.MinFlag
                                                If DAValueMin < .Value And DAValueMin > Common_Mod.GetSpecialOutputFlags(0, True) Then
                                                    ' Waterhammer runs post the Steady message type.
                                                    ' Steady and XTS runs post the plain DAReservoirMin
                                                    ' type.
                                                    If GlobalDeclarations.FORMMDI.AnalysisType = GlobalDeclarations.analysisTypeEnum.analysisTypeTransientWH Then
                                                        If .Parameter >= 0 Then
                                                            ' The message parameters are, in order: parameter
                                                            ' name with StripAvg applied, limit with display
                                                            ' units, junction number and name with location
                                                            ' text, and for XTS the time in parentheses.
                                                            MsgParams.Add(CommonStrings.StripAvg(ComponentData.TankSumOutputParams(.Parameter).OutputCtrlName))
                                                            MsgParams.Add(CommonStrings.ToSTR(.Value) & " " & Units_Mod.GetCustomDisplayUnit(ComponentData.TankSumOutputParams(.Parameter).UnitType, .Units))
                                                            MsgParams.Add(GlobalDeclarations.JctObj(JctIndex).NumberAndName(False, 1, True) & LocationText)
                                                            MessageType = MessageMgr.messageTypeEnum.DAReservoirMinSteady
                                                        End If
                                                    Else
                                                        If .Parameter >= 0 Then
                                                            MsgParams.Add(CommonStrings.StripAvg(ComponentData.TankSumOutputParams(.Parameter).OutputCtrlName))
                                                            MsgParams.Add(CommonStrings.ToSTR(.Value) & " " & Units_Mod.GetCustomDisplayUnit(ComponentData.TankSumOutputParams(.Parameter).UnitType, .Units))
                                                            MsgParams.Add(GlobalDeclarations.JctObj(JctIndex).NumberAndName(False, 1, True) & LocationText)
                                                            MessageType = MessageMgr.messageTypeEnum.DAReservoirMin
                                                        End If
                                                    End If
                                                    If GlobalDeclarations.FORMMDI.AnalysisType = GlobalDeclarations.analysisTypeEnum.analysisTypeTransientXTS Then
                                                        ' Only XTS messages include the time of the extreme,
                                                        ' and ShowTime tells the message manager to show it.
                                                        MsgParams.Add(CommonStrings.AddParen(TimeOfMin & " " & Units_Mod.GetCustomDisplayUnit(24, ComponentData.OutputData.TimeFormat), False))
                                                        ShowTime = True
                                                    End If
                                                    MessageFound = True
                                                End If
                                            Case GlobalDeclarations.MaxMinEnum.MaxFlag
                                                If DAValueMax > .Value And DAValueMax > Common_Mod.GetSpecialOutputFlags(0, True) Then
                                                    If GlobalDeclarations.FORMMDI.AnalysisType = GlobalDeclarations.analysisTypeEnum.analysisTypeTransientWH Then
                                                        If .Parameter >= 0 Then
                                                            MsgParams.Add(CommonStrings.StripAvg(ComponentData.TankSumOutputParams(.Parameter).OutputCtrlName))
                                                            ' Max messages add a unit only when UnitsExist
                                                            ' confirms one. Min messages always append a unit
                                                            ' string.
                                                            If CommonStrings.UnitsExist(.Units) Then
                                                                MsgParams.Add(CommonStrings.StripAvg(CommonStrings.ToSTR(.Value) & " " & Units_Mod.GetCustomDisplayUnit(ComponentData.TankSumOutputParams(.Parameter).UnitType, .Units)))
                                                            Else
                                                                MsgParams.Add(CommonStrings.StripAvg(CommonStrings.ToSTR(.Value)))
                                                            End If
                                                            MsgParams.Add(GlobalDeclarations.JctObj(JctIndex).NumberAndName(False, 1, True) & LocationText)
                                                            MessageType = MessageMgr.messageTypeEnum.DAReservoirMaxSteady
                                                        End If
                                                    Else
                                                        If .Parameter >= 0 Then
                                                            MsgParams.Add(CommonStrings.StripAvg(ComponentData.TankSumOutputParams(.Parameter).OutputCtrlName))
                                                            If CommonStrings.UnitsExist(.Units) Then
                                                                MsgParams.Add(CommonStrings.StripAvg(CommonStrings.ToSTR(.Value) & " " & Units_Mod.GetCustomDisplayUnit(ComponentData.TankSumOutputParams(.Parameter).UnitType, .Units)))
                                                            Else
                                                                MsgParams.Add(CommonStrings.StripAvg(CommonStrings.ToSTR(.Value)))
                                                            End If
                                                            MsgParams.Add(GlobalDeclarations.JctObj(JctIndex).NumberAndName(False, 1, True) & LocationText)
                                                            MessageType = MessageMgr.messageTypeEnum.DAReservoirMax
                                                        End If
                                                    End If
                                                    If GlobalDeclarations.FORMMDI.AnalysisType = GlobalDeclarations.analysisTypeEnum.analysisTypeTransientXTS Then
                                                        MsgParams.Add(CommonStrings.AddParen(TimeOfMax & " " & Units_Mod.GetCustomDisplayUnit(24, ComponentData.OutputData.TimeFormat), False))
                                                        ShowTime = True
                                                    End If
                                                    MessageFound = True
                                                End If
                                        End Select
                                        ' Each alert that trips adds one message, keyed by the
                                        ' junction number. The header note requires CollectOnly to
                                        ' be set so these messages are gathered.
                                        If MessageFound And Not SuppressMessage Then
                                            GlobalDeclarations.MessageManager.addMessage(MessageType, MsgParams, GlobalDeclarations.JctObj(JctIndex).Number, ShowTime)
                                        End If
                                    End If

                                    ' Summary grid highlighting is skipped in batch mode, for
                                    ' junctions hidden from output, and for negative IDs.
                                    If ExceedsLimit And Not SkipParam And Not GlobalDeclarations.BatchMode Then
                                        If GlobalDeclarations.JctObj(JctIndex).ShowInOutput Then
                                            If OutputParamID >= 0 Then
                                                ' OutputRow is looked up for the current scenario. A
                                                ' row of 0 or less means the tank has no summary
                                                ' row, and no cell is colored.
                                                OutputRow = GetOutputRowForObjIndex(ComponentData.objtypesEnum.objtypeTankSummary, JctIndex, ComponentData.ScenarioMgr.CurrentNumber)
                                                If OutputRow > 0 Then
                                                    For ColIndex = 1 To ComponentData.OutputData.NumTankSumParamsUsed
                                                        ' Each displayed tank-summary column whose ParamID
                                                        ' matches is colored. ColOffset is 0, so the stored
                                                        ' grid column is used as is.
                                                        If ComponentData.OutputData.DisplayOrderTankSum(ColIndex).ParamID = OutputParamID Then
                                                            GridCol = ComponentData.OutputData.DisplayOrderTankSum(ColIndex).GridColumn + ColOffset
                                                            ' With reversed colors, the cell gets the alert
                                                            ' color and then has inversion turned on; otherwise
                                                            ' only the back color is set.
                                                            If ComponentData.OutputData.DesignAlertReverseColors Then
                                                                CommonControls.SetGridCellColor(GlobalDeclarations.FORMOutput.GRDLST_Summary(7), ComponentData.OutputData.DesignAlertBackColor, OutputRow, GridCol)
                                                                CommonControls.SetGridCellColorInvert(GlobalDeclarations.FORMOutput.GRDLST_Summary(7), True, OutputRow, GridCol)
                                                            Else
                                                                CommonControls.SetGridCellColor(GlobalDeclarations.FORMOutput.GRDLST_Summary(7), ComponentData.OutputData.DesignAlertBackColor, OutputRow, GridCol)
                                                            End If
                                                        End If
                                                    Next
                                                End If
                                            End If
                                        End If
                                    End If

                                    ' XTS only: each time row of the tank's transient summary grid
                                    ' is highlighted where that row's value breaks the limit. This
                                    ' requires the tank to have a start row above 0.
                                    If MessageFound And GlobalDeclarations.FORMMDI.AnalysisType = GlobalDeclarations.analysisTypeEnum.analysisTypeTransientXTS Then
                                        If GlobalDeclarations.JctObj(JctIndex).ShowInOutput And GlobalDeclarations.JctObj(JctIndex).OutputSumTransGridStartRow > 0 And Not GlobalDeclarations.BatchMode Then
                                            ' Covers indices 0 through NumTimes inclusive, that is
                                            ' NumTimes + 1 rows.
                                            For TimeIdx = 0 To NumTimes
                                                TimeExceeds = False
                                                Select Case MaxMin
                                                    Case GlobalDeclarations.MaxMinEnum.MinFlag
                                                        ' The per-time value is compared with the limit. The
                                                        ' flag screen reuses the extreme value found for the
                                                        ' message.
                                                        If TimeValues(TimeIdx) < .Value And DAValueMin > Common_Mod.GetSpecialOutputFlags(0, True) Then
                                                            TimeExceeds = True
                                                        End If
                                                    Case GlobalDeclarations.MaxMinEnum.MaxFlag
                                                        If TimeValues(TimeIdx) > .Value And DAValueMax > Common_Mod.GetSpecialOutputFlags(0, True) Then
                                                            TimeExceeds = True
                                                        End If
                                                End Select
                                                If TimeExceeds Then
                                                    If OutputParamID >= 0 Then
                                                        For ColIndex = 1 To ComponentData.OutputData.NumTankTransSumParamsUsed
                                                            If ComponentData.OutputData.DisplayOrderTankTrans(ColIndex).ParamID = OutputParamID Then
                                                                ' Time rows follow the tank's start row. Example:
                                                                ' start row 5 and TimeIdx 3 give grid row 8.
                                                                GridRow = GlobalDeclarations.JctObj(JctIndex).OutputSumTransGridStartRow + TimeIdx
                                                                If ComponentData.OutputData.DesignAlertReverseColors Then
                                                                    CommonControls.SetGridCellColor(GlobalDeclarations.FORMOutput.GRDLST_Summary(8), ComponentData.OutputData.DesignAlertBackColor, GridRow, ComponentData.OutputData.DisplayOrderTankTrans(ColIndex).GridColumn)
                                                                    CommonControls.SetGridCellColorInvert(GlobalDeclarations.FORMOutput.GRDLST_Summary(8), True, GridRow, ComponentData.OutputData.DisplayOrderTankTrans(ColIndex).GridColumn)
                                                                Else
                                                                    CommonControls.SetGridCellColor(GlobalDeclarations.FORMOutput.GRDLST_Summary(8), ComponentData.OutputData.DesignAlertBackColor, GridRow, ComponentData.OutputData.DisplayOrderTankTrans(ColIndex).GridColumn)
                                                                End If
                                                            End If
                                                        Next
                                                    End If
                                                End If
                                            Next
                                        End If
                                    End If
                                End If
                            Next
                        End With
                    Next
                End If
            Next
        Next

        ' Same condition as the open above, so the file is closed only when this routine opened
        ' it.
        If Not UseOutputFileOnly AndAlso GlobalDeclarations.FORMMDI.AnalysisType = GlobalDeclarations.analysisTypeEnum.analysisTypeTransientWH And TransientSolverError = SolverErrorEnum.NO_ERRORS Then
            GlobalDeclarations.TransOutFile.CloseFile(False)
        End If
    End Sub
#End Region

    Private Sub AdjHeadsEqual()
    End Sub

    ''' <summary>
    ''' Returns 0.5 * average density * (average velocity)^2, scaled by the two constants in the
    ''' return expression. JctType 2 junctions always return 0.
    ''' </summary>
    Private Function AvgJctDynPress(ByRef JctIndex As Integer) As Single
        Dim VelSum As Single
        Dim PipeNum As Integer
        Dim RhoSum As Single

        ' Junctions of type 2 report zero dynamic pressure without looking at their pipes.
        If GlobalDeclarations.JctObj(JctIndex).JctType = 2 Then
            Return 0
        Else
            VelSum = 0
            ' Velocity per pipe is |OutputFlowPipe| / (rho * reduced area). Both connection
            ' directions add the same magnitude, and a pipe whose signed index is 0 adds density
            ' but no velocity.
            For PipeNum = 1 To GlobalDeclarations.JctObj(JctIndex).NumberOfPipes
                With GlobalDeclarations.PipeObj(GlobalDeclarations.JctObj(JctIndex).PipeIndex(PipeNum))
                    If GlobalDeclarations.JctObj(JctIndex).PipeIndexSigned(PipeNum) > 0 Then
                        VelSum = VelSum + Abs(.OutputFlowPipe) / (.rho * .Area(GlobalDeclarations.diaChangeEnum.diaSolverReduced))
                    ElseIf GlobalDeclarations.JctObj(JctIndex).PipeIndexSigned(PipeNum) < 0 Then
                        VelSum = VelSum + Abs(.OutputFlowPipe) / (.rho * .Area(GlobalDeclarations.diaChangeEnum.diaSolverReduced))
                    End If
                    RhoSum += .rho
                End With
            Next
            ' Velocity and density are each averaged over NumberOfPipes before the velocity is
            ' squared. Example: one pipe, rho 62.4, velocity 10: 0.5*62.4*100 = 3120, times
            ' 0.0069444 = 21.667, divided by 32.17404 ≈ 0.673.
            Return 0.5 * (RhoSum / GlobalDeclarations.JctObj(JctIndex).NumberOfPipes) * (VelSum / GlobalDeclarations.JctObj(JctIndex).NumberOfPipes) ^ 2 * 0.0069444438888889 / 32.17404
        End If
    End Function

    ''' <summary>
    ''' Acts only when results are being displayed from the output file alone; otherwise KPipe_In
    ''' and KPipe_Out are left as they are.
    ''' </summary>
    Private Sub CalcFinalKPipe(DisplayingResults As Boolean, ByRef TimeStep As Integer)
        If DisplayingResults AndAlso UseOutputFileOnly Then
            Dim KIn(GlobalDeclarations.MaxPipeIndex) As Double
            Dim KOut(GlobalDeclarations.MaxPipeIndex) As Double
            ' Output parameters 193 and 194 are read for every pipe at TimeStep into full-size
            ' temporary arrays, then copied into KPipe_In and KPipe_Out by pipe index.
            GetPipeOutputVars(KIn, 193, "", 0, False, False, TimeStep, True)
            GetPipeOutputVars(KOut, 194, "", 0, False, False, TimeStep, True)
            For J As Integer = 1 To GlobalDeclarations.MaxPipeIndex
                KPipe_In(J) = KIn(J)
                KPipe_Out(J) = KOut(J)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds per-pipe temperature differences between a junction and the pipe end it feeds. Arrays
    ''' are re-dimensioned to MaxPipeIndex and every entry starts at zero.
    ''' </summary>
    Private Sub CalcFinalDT()
        ReDim DT_In(GlobalDeclarations.MaxPipeIndex)
        ReDim DT_Out(GlobalDeclarations.MaxPipeIndex)
        Dim PipeNum, UpJct, DownJct As Integer

        ' Pipes with zero flow, or whose upstream junction has SpecialConditionSolver = 1, keep
        ' both values at zero.
        For PipeNum = 1 To GlobalDeclarations.MaxPipeIndex
            GetPipeUpDownJcts(PipeNum, UpJct, DownJct)
            DT_In(PipeNum) = 0
            DT_Out(PipeNum) = 0
            If GlobalDeclarations.PipeObj(PipeNum).OutputFlowPipe <> 0 Then
                If GlobalDeclarations.JctObj(UpJct).SpecialConditionSolver <> 1 Then
                    ' Forward flow out of a type 17 or type 15 junction sets DT_In to junction
                    ' stagnation temperature minus pipe temperature at index 1. Example: 300 and
                    ' 290 give 10.
                    If (GlobalDeclarations.JctObj(UpJct).JctType = 17 Or GlobalDeclarations.JctObj(UpJct).JctType = 15) And GlobalDeclarations.PipeObj(PipeNum).OutputFlowPipe >= 0 Then
                        DT_In(PipeNum) = GlobalDeclarations.JctObj(UpJct).OutputTemperatureStag - GlobalDeclarations.PipeObj(PipeNum).OutputTemperatureStag(1)
                    ElseIf GlobalDeclarations.JctObj(DownJct).JctType = 15 And GlobalDeclarations.PipeObj(PipeNum).OutputFlowPipe < 0 Then
                        ' Reverse flow into a type 15 downstream junction sets DT_Out using pipe
                        ' temperature index 2. This branch still depends on the upstream
                        ' junction's SpecialConditionSolver check.
                        DT_Out(PipeNum) = GlobalDeclarations.JctObj(DownJct).OutputTemperatureStag - GlobalDeclarations.PipeObj(PipeNum).OutputTemperatureStag(2)
                    End If
                End If
            End If
        Next
    End Sub

#Region "Transient Solver Error"
#End Region

	'       to check only the output file data and then terminate.

    Private Sub GetSlurryPipeIndexOrValueFromOutFile(ByRef Index As Integer, ByRef OutputRow As Integer, ByRef RowPipeIndex() As Integer, ByRef OutType As Integer, ByRef TimeStep As Integer, ByRef GetDataFromTransientFile As Boolean, ByRef PipeIndex As Integer, ByRef TransValue As Double)
        ' FileIndex chooses the data source: above 0 is a multi-scenario transient file, 0 is
        ' GlobalDeclarations.TransOutFile, and -1 means no open file, which returns the special
        ' output flag.
        Dim FileIndex As Integer

        ' Index = -1 means OutputRow refers to the multi-scenario slurry output, so the pipe and
        ' the scenario's transient file come from MSSlurryOutput. Any other Index reads the pipe
        ' from RowPipeIndex.
        If Index = -1 Then
            PipeIndex = MSSlurryOutput(OutputRow)
            FileIndex = MSOutputTransFileIndex(MSSlurryOutput.MSOutScenIndex(OutputRow))
        Else
            PipeIndex = RowPipeIndex(OutputRow)
        End If

        ' A row without a pipe (PipeIndex 0 or less) returns the special flag value and PipeIndex
        ' 0.
        If PipeIndex > 0 Then
            If GetDataFromTransientFile Then
                ' For single-scenario rows, the current scenario's transient file is used if it is
                ' open. Otherwise the global transient file is used if open, or else -1. Example:
                ' scenario file 3 closed and global file open give FileIndex 0.
                If Index >= 0 Then
                    FileIndex = GetCurrentScenarioTransOutFileIndex()
                    If FileIndex > 0 Then
                        If Not MSOutputTransFile(FileIndex).FileIsOpen Then
                            FileIndex = 0
                        End If
                    End If
                    If FileIndex = 0 Then
                        If Not GlobalDeclarations.TransOutFile.FileIsOpen Then
                            FileIndex = -1
                        End If
                    End If
                End If

                ' After reading from a file, PipeIndex is set to 0 so the caller uses TransValue
                ' instead of looking up a pipe.
                If FileIndex = 0 Then
                    TransValue = GlobalDeclarations.TransOutFile.GetSingleValue(GlobalDeclarations.TransObjTypeEnum.TransObjTypeSlurry, PipeIndex, OutType, 0, TimeStep, "None", True, 0)
                ElseIf FileIndex > 0 Then
                    TransValue = MSOutputTransFile(FileIndex).GetSingleValue(GlobalDeclarations.TransObjTypeEnum.TransObjTypeSlurry, PipeIndex, OutType, 0, TimeStep, "None", True, 0)
                Else
                    TransValue = Common_Mod.GetSpecialOutputFlags(3, False)
                End If
                PipeIndex = 0
            Else
                ' Without the transient file, TransValue is 0 and PipeIndex is returned for the
                ' caller to use. Multi-scenario rows switch to the pipe index in the current
                ' scenario.
                TransValue = 0
                If Index = -1 Then
                    PipeIndex = MSSlurryOutput.CurrentScenarioObjIndex(OutputRow)
                    ' Text-only parameters from a scenario other than the current one get
                    ' PipeIndex -1, which marks that row as having no current-scenario pipe.
                    If ComponentData.SlurryOutputParams(OutType).TextOnlyOutput Then
                        If MSSlurryOutput.ScenIndex(OutputRow) <> ComponentData.ScenarioMgr.CurrentNumber Then
                            PipeIndex = -1
                        End If
                    End If
                End If
            End If
        Else
            ' No pipe on this row, so the special flag value is returned.
            TransValue = Common_Mod.GetSpecialOutputFlags(3, False)
            PipeIndex = 0
        End If
    End Sub

End Module
