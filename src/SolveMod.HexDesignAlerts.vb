' Checks every heat exchanger's summary design alerts against its computed results and reports the
' ones that are breached. Junctions are gathered into HexList; for each one, every design alert
' set of heat-exchanger-summary type is walked parameter by parameter. Each alert parameter is
' resolved to one or more output IDs, and the matching value is read according to the analysis
' type and compared with the alert limit. Breaches become entries in the message manager when
' SetupOutput is set, and they color cells in the summary grid and, for XTS runs, in the transient
' summary grid. In the waterhammer case the transient output file is opened before the loop and
' closed after it under the same condition, so the reads inside happen while it is open.
Imports FTD

Partial Module SolveMod

    '========================================================================================
    Private Sub DispHexDesignAlerts(Optional ByRef SetupOutput As Boolean = True, Optional ByRef TimeStep As Integer = -1)
        '		 Modification history:
        '
        '		 Date      Reason
        '		 4/14/17   Seperate out Alert messages/table update by current vs max, min, and avg.
        '       7/20/17   Fix amibugious function

        Dim NumAlerts As Integer
        Dim DesignAlertIndex As Integer
        Dim J As Integer
        Dim I As Integer
        Dim Index As Integer
        Dim NJ As Integer
        Dim IsValue As Boolean
        Dim ExceedsLimit As Boolean
        Dim UpstreamAppString As String
        Dim DownstreamAppString As String
        Dim AppString As String
        Dim AppLessThanString As String
        Dim StripMaxAndMin As Boolean
        Dim UnitName As String
        Dim OutVar As Double
        Dim MaxVar As Double
        Dim MinVar As Double
        Dim MaxTime As String
        Dim MinTime As String
        Dim UseComma As Boolean
        Dim ValFound As Boolean
        Dim NumParams As Integer
        ' Filled by FillJctArray and read from index 1 up to NumHexes; sized by MaxJctIndex so it
        ' can hold every junction.
        Dim HexList(MaxJctIndex) As Integer
        Dim NumHexes As Integer
        Dim WhichHex As Integer
        Dim K As Integer
        Dim ParamType As MaxMinEnum
        Dim ActualParamValue As Integer
        Dim ActualParamID As Integer
        Dim ActualOutType As Integer
        Dim NumParamValues As Integer
        Dim AlertInThisCase As Boolean
        Dim HexOutputValues() As Double
        Dim DesignAlert As DesignAlert
        Dim rc As MessageMgr.messageTypeEnum
        Dim obs As List(Of String)
        Dim MessExists As Boolean
        Dim NumHexOutParams As Integer
        Dim ValFoundForIsValue As Boolean
        Dim TS As Integer
        Dim NumTS As Integer
        ' Declared with two slots, but the XTS path later indexes it from 0 to NumTS, so it relies
        ' on GetHexOutputVarsTimeRangeSingleHex (which receives it ByRef) to supply at least
        ' NumTS+1 entries.
        Dim MaxMinAvgList(1) As Double
        Dim RowCounter As Integer
        Dim HxReceiverType As Integer
        Dim NeedsAnotherMark As Boolean

        ' The leading space lets the label be appended directly after the junction number and name
        ' in a message, for example the name followed by " Upstream".
        UpstreamAppString = " " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Upstream", "", "", "", "", "", "")
        DownstreamAppString = " " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Downstream", "", "", "", "", "", "")
        AppLessThanString = ""
        StripMaxAndMin = True
        ' Collects the heat exchanger junctions and their count; when there are none the routine
        ' returns before the transient file is opened, so no close is needed.
        Call FillJctArray(ObjSelectEnum.ObjSelectAll, HexList, NumHexes, True, -1, 15)
        If (NumHexes = 0) Then Exit Sub
        NumHexOutParams = 0
        ' This open is paired with the close at the end of the routine, which tests the same three
        ' conditions, so the file is never left open by this routine when the loop completes.
        If (Not UseOutputFileOnly) AndAlso FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH And TransientSolverError = SolverErrorEnum.NO_ERRORS Then Call TransOutFile.OpenFile(False, -1, False, False)

        For WhichHex = 1 To NumHexes
            K = HexList(WhichHex)
            ' The array is only resized when this heat exchanger has alerts; its size follows the
            ' junction index K, while values are always read back from slot 1.
            If (JctObj(K).NumDesignAlerts > 0) Then ReDim HexOutputValues(K)
            For J = 1 To JctObj(K).NumDesignAlerts
                ' The junction stores design alert set IDs; these have to be translated into
                ' positions in DesignAlertSet before the set can be read.
                DesignAlertIndex = ComponentData.DesignAlertMgr.GetDAIndexFromSetID(JctObj(K)(J))
                ' Sets attached to other object types are skipped, so only heat-exchanger-summary
                ' alerts are evaluated here.
                If (ComponentData.DesignAlertMgr.DesignAlertSet(DesignAlertIndex).DASetObjType = ComponentData.objtypesEnum.objtypeHexSummary) Then

                    NumAlerts = ComponentData.DesignAlertMgr.DesignAlertSet(DesignAlertIndex).NumDesignAlertParams
                    For I = 1 To NumAlerts
                        ActualOutType = 0
                        ActualParamID = 0
                        ValFound = False
                        ValFoundForIsValue = False
                        ' The per-alert flags above are reset before each parameter so that values
                        ' from the previous alert cannot carry over.
                        DesignAlert = ComponentData.DesignAlertMgr.DesignAlertSet(DesignAlertIndex).DesignAlertParam(I)
                        ParamType = CType(DesignAlert.MinMax, MaxMinEnum)
                        IsValue = False
                        AlertInThisCase = False
                        ' Called with index 0, the fifth argument receives the number of output
                        ' values this alert parameter maps to; the loop below then calls again
                        ' with 1 to that count to get each ID.
                        Call ComponentData.DesignAlertMgr.GetCalcOutputParamIDFromAlertParam(ComponentData.objtypesEnum.objtypeHexSummary, DesignAlert.Parameter, 0, ParamType, _
                           NumParamValues, ActualParamID, HxReceiverType, ActualOutType)

                        ' When the count is 0 the loop body never runs, so that alert produces
                        ' neither a message nor a grid mark.
                        For Index = 1 To NumParamValues
                            Call ComponentData.DesignAlertMgr.GetCalcOutputParamIDFromAlertParam(ComponentData.objtypesEnum.objtypeHexSummary, DesignAlert.Parameter, Index, ParamType, _
                               ActualParamValue, ActualParamID, HxReceiverType, ActualOutType)
                            ' A receiver type of 1 marks the upstream side and 2 the downstream
                            ' side; any other value adds no suffix to the junction text.
                            Select Case HxReceiverType
                                Case 1
                                    AppString = UpstreamAppString
                                Case 2
                                    AppString = DownstreamAppString
                                Case Else
                                    AppString = AppLessThanString
                            End Select
                            ' An ActualParamID of 0 means no output matches this index. IsValue
                            ' stays False throughout, so in practice only the ID decides whether
                            ' the value is checked.
                            If (ActualParamID <> 0) And (Not IsValue) Then
                                UnitName = DesignAlert.Units

                                Select Case FORMMDI.AnalysisType
                                    Case analysisTypeEnum.analysisTypeSteady, analysisTypeEnum.analysisTypeTransientWH
                                        ' Only non-negative IDs are fetched; otherwise OutVar
                                        ' takes whatever HexOutputValues(1) already holds.
                                        If ActualParamID >= 0 Then Call GetHexSumOutputVars(1, New Integer() {0, K}, _
                                                                                            HexOutputValues, ActualParamID, _
                                                                                            UnitName, 1, True, TimeStep, UseOutputFileOnly)
                                        OutVar = HexOutputValues(1)
                                        ' Steady and waterhammer results give one value, so it
                                        ' stands in as current, maximum and minimum at once. The
                                        ' message test and the grid test therefore agree in these
                                        ' modes.
                                        MaxVar = OutVar
                                        MinVar = OutVar

                                    Case analysisTypeEnum.analysisTypeTransientXTS
                                        If SetupOutput Then
                                            ' With SetupOutput, the whole time series is loaded
                                            ' first so the extreme and the time it occurs can be
                                            ' found for the message. Only MinVar or MaxVar is
                                            ' refreshed, depending on ParamType.
                                            Call GetHexOutputVarsTimeRangeSingleHex(MaxMinAvgList, NumTS, ActualParamID, UnitName, K, True)
                                            Select Case ParamType
                                                Case MaxMinEnum.MinFlag
                                                    Call FindMaxMinLimitInArrayD(MaxMinAvgList, NumTS, 0, MaxMinEnum.MinFlag, MinVar, NJ, 1, MinTime, True, DesignAlert.Value)
                                                Case MaxMinEnum.MaxFlag
                                                    Call FindMaxMinLimitInArrayD(MaxMinAvgList, NumTS, 0, MaxMinEnum.MaxFlag, MaxVar, NJ, 1, MaxTime, True, DesignAlert.Value)
                                            End Select
                                        End If
                                        ' The current time step value is read separately for the
                                        ' grid test. True is passed in the last position where the
                                        ' steady path passes UseOutputFileOnly.
                                        Call GetHexSumOutputVars(1, New Integer() {0, K}, HexOutputValues, ActualParamID, UnitName, 1, True, TimeStep, True)
                                        OutVar = HexOutputValues(1)

                                End Select
                                ' ExceedsLimit drives the summary grid coloring and uses the
                                ' current value OutVar. Values not above GetSpecialOutputFlags(0,
                                ' True) never count as breaches.
                                ExceedsLimit = False
                                Select Case ParamType
                                    Case MaxMinEnum.MinFlag
                                        ' For example, a minimum alert with limit 50 and OutVar 40
                                        ' is flagged as long as 40 is above the special flag
                                        ' value; OutVar 60 is not flagged.
                                        If ((OutVar < DesignAlert.Value) And (OutVar > GetSpecialOutputFlags(0, True))) Then ExceedsLimit = True
                                    Case MaxMinEnum.MaxFlag
                                        If ((OutVar > DesignAlert.Value) And (OutVar > GetSpecialOutputFlags(0, True))) Then ExceedsLimit = True
                                End Select
                                ' Messages compare the extreme MinVar or MaxVar rather than
                                ' OutVar. In XTS runs a message can therefore appear even when the
                                ' current step is inside the limit.
                                If SetupOutput Then
                                    MessExists = False
                                    obs = New List(Of String)
                                    UseComma = False
                                    Select Case ParamType
                                        Case MaxMinEnum.MinFlag
                                            If ((MinVar < DesignAlert.Value) And (MinVar > GetSpecialOutputFlags(0, True))) Then
                                                ' Waterhammer runs use the Steady message variants,
                                                ' while steady and XTS runs use the plain ones. The
                                                ' observation order is parameter name, limit with
                                                ' unit, then junction and side.
                                                If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH Then
                                                    ' Parameter indexes HexSumOutputParams directly, so
                                                    ' the name and unit text are only built for
                                                    ' non-negative values.
                                                    If DesignAlert.Parameter >= 0 Then
                                                        obs.Add(StripAvg(ComponentData.HexSumOutputParams(DesignAlert.Parameter).OutputCtrlName))
                                                        obs.Add(ToSTR(DesignAlert.Value) & " " & GetCustomDisplayUnit(ComponentData.HexSumOutputParams(DesignAlert.Parameter).UnitType, DesignAlert.Units))
                                                        obs.Add(JctObj(K).NumberAndName(False, 1, True) & AppString)
                                                        rc = MessageMgr.messageTypeEnum.DAHeatExMinSteady
                                                    End If
                                                Else
                                                    If DesignAlert.Parameter >= 0 Then
                                                        obs.Add(StripAvg(ComponentData.HexSumOutputParams(DesignAlert.Parameter).OutputCtrlName))
                                                        obs.Add(ToSTR(DesignAlert.Value) & " " & GetCustomDisplayUnit(ComponentData.HexSumOutputParams(DesignAlert.Parameter).UnitType, DesignAlert.Units))
                                                        obs.Add(JctObj(K).NumberAndName(False, 1, True) & AppString)
                                                        rc = MessageMgr.messageTypeEnum.DAHeatExMin
                                                    End If
                                                End If
                                                If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                                                    ' For XTS runs the time of the extreme is appended
                                                    ' in parentheses, and UseComma is passed on to
                                                    ' addMessage to match.
                                                    obs.Add(AddParen(MinTime & " " & GetCustomDisplayUnit(24, ComponentData.OutputData.TimeFormat), False))
                                                    UseComma = True
                                                End If
                                                MessExists = True
                                            End If

                                        Case MaxMinEnum.MaxFlag
                                            If ((MaxVar > DesignAlert.Value) And (MaxVar > GetSpecialOutputFlags(0, True))) Then
                                                If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH Then
                                                    If DesignAlert.Parameter >= 0 Then
                                                        obs.Add(StripAvg(ComponentData.HexSumOutputParams(DesignAlert.Parameter).OutputCtrlName))
                                                        ' Unlike the minimum branch, the maximum branch
                                                        ' leaves out the unit text when UnitsExist reports
                                                        ' no units for the alert.
                                                        If UnitsExist(DesignAlert.Units) Then
                                                            obs.Add(StripAvg(ToSTR(DesignAlert.Value) & " " & GetCustomDisplayUnit(ComponentData.HexSumOutputParams(DesignAlert.Parameter).UnitType, DesignAlert.Units)))
                                                        Else
                                                            obs.Add(StripAvg(ToSTR(DesignAlert.Value)))
                                                        End If
                                                        obs.Add(JctObj(K).NumberAndName(False, 1, True) & AppString)
                                                        rc = MessageMgr.messageTypeEnum.DAHeatExMaxSteady
                                                    End If
                                                Else
                                                    If DesignAlert.Parameter >= 0 Then
                                                        obs.Add(StripAvg(ComponentData.HexSumOutputParams(DesignAlert.Parameter).OutputCtrlName))
                                                        If UnitsExist(DesignAlert.Units) Then
                                                            obs.Add(StripAvg(ToSTR(DesignAlert.Value) & " " & GetCustomDisplayUnit(ComponentData.HexSumOutputParams(DesignAlert.Parameter).UnitType, DesignAlert.Units)))
                                                        Else
                                                            obs.Add(StripAvg(ToSTR(DesignAlert.Value)))
                                                        End If
                                                        obs.Add(JctObj(K).NumberAndName(False, 1, True) & AppString)
                                                        rc = MessageMgr.messageTypeEnum.DAHeatExMax
                                                    End If
                                                End If
                                                If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                                                    obs.Add(AddParen(MaxTime & " " & GetCustomDisplayUnit(24, ComponentData.OutputData.TimeFormat), False))
                                                    UseComma = True
                                                End If
                                                MessExists = True
                                            End If
                                    End Select
                                    ' AlertInThisCase is reset to False for every alert and not
                                    ' set again, so a message is added whenever MessExists is
                                    ' True. The junction number ties the message to the heat
                                    ' exchanger.
                                    If (MessExists And (Not AlertInThisCase)) Then Call MessageManager.addMessage(rc, obs, JctObj(K).Number, UseComma)
                                End If
                                'End of code block to create messages in messages/Notes Tab of Analysis Dialog
                                '========================================================================================
                                '========================================================================================
                                'BEGIN code block to update rows of design alerts on Results Tab summary
                                If (ExceedsLimit) And (Not IsValue) And (Not BatchMode) Then
                                    ' Cells are only colored outside batch mode, for a
                                    ' current-value breach, and for heat exchangers that are shown
                                    ' in the output.
                                    If (JctObj(K).ShowInOutput <> 0) Then
                                        If ActualParamID >= 0 Then
                                            ' The row is looked up for the current scenario; a
                                            ' result of 0 or less means the heat exchanger has no
                                            ' row, and nothing is colored.
                                            RowCounter = GetOutputRowForObjIndex(ComponentData.objtypesEnum.objtypeHexSummary, K, ComponentData.ScenarioMgr.CurrentNumber)
                                            If (RowCounter > 0) Then
                                                ' Every display column whose ParamID matches is
                                                ' colored, so a parameter shown more than once is
                                                ' marked each time. NumHexOutParams stays 0 here, so
                                                ' ColIndex equals GridColumn.
                                                For TS = 1 To ComponentData.OutputData.NumHexSumParamsUsed
                                                    If ComponentData.OutputData.DisplayOrderHexSum(TS).ParamID = ActualParamID Then
                                                        Dim ColIndex As Integer = ComponentData.OutputData.DisplayOrderHexSum(TS).GridColumn + NumHexOutParams
                                                        ' With reversed colors the back color is set and
                                                        ' then inverted; otherwise only the back color is
                                                        ' applied.
                                                        If ComponentData.OutputData.DesignAlertReverseColors Then
                                                            SetGridCellColor(FORMOutput.GRDLST_Summary(5), ComponentData.OutputData.DesignAlertBackColor, RowCounter, ColIndex)
                                                            SetGridCellColorInvert(FORMOutput.GRDLST_Summary(5), True, RowCounter, ColIndex)
                                                        Else
                                                            SetGridCellColor(FORMOutput.GRDLST_Summary(5), ComponentData.OutputData.DesignAlertBackColor, RowCounter, ColIndex)
                                                        End If
                                                    End If
                                                Next TS
                                            End If
                                        End If
                                    End If
                                End If

                                'Code block to update overall hex summary table design alert values on results Tab
                                If MessExists And FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                                    ' Here ShowInOutput is tested as a Boolean rather than with <>
                                    ' 0. A start row of 0 or less means the heat exchanger has no
                                    ' block in the transient summary grid.
                                    If JctObj(K).ShowInOutput And (JctObj(K).OutputSumTransGridStartRow > 0) And (Not BatchMode) Then
                                        ' Each time step has its own row, counted from the heat
                                        ' exchanger's start row; with a start row of 10, step ibc
                                        ' = 3 lands on row 13.
                                        For ibc As Integer = 0 To NumTS
                                            NeedsAnotherMark = False
                                            Select Case ParamType
                                                Case MaxMinEnum.MinFlag
                                                    ' Each step's value is compared with the limit, but
                                                    ' the special-flag test uses the overall MinVar or
                                                    ' MaxVar rather than this step's value.
                                                    If ((MaxMinAvgList(ibc) < DesignAlert.Value) And (MinVar > GetSpecialOutputFlags(0, True))) Then NeedsAnotherMark = True
                                                Case MaxMinEnum.MaxFlag
                                                    If ((MaxMinAvgList(ibc) > DesignAlert.Value) And (MaxVar > GetSpecialOutputFlags(0, True))) Then NeedsAnotherMark = True
                                            End Select
                                            If NeedsAnotherMark Then
                                                If ActualParamID >= 0 Then
                                                    ' Columns are matched by ParamID in the transient
                                                    ' display order, which is separate from the steady
                                                    ' summary order used above.
                                                    For TS = 1 To ComponentData.OutputData.NumHexTransSumParamsUsed
                                                        If ComponentData.OutputData.DisplayOrderHexTrans(TS).ParamID = ActualParamID Then
                                                            Dim RowIndex As Integer = JctObj(K).OutputSumTransGridStartRow + ibc
                                                            If ComponentData.OutputData.DesignAlertReverseColors Then
                                                                SetGridCellColor(FORMOutput.GRDLST_Summary(6), ComponentData.OutputData.DesignAlertBackColor, RowIndex, ComponentData.OutputData.DisplayOrderHexTrans(TS).GridColumn)
                                                                SetGridCellColorInvert(FORMOutput.GRDLST_Summary(6), True, RowIndex, ComponentData.OutputData.DisplayOrderHexTrans(TS).GridColumn)
                                                            Else
                                                                SetGridCellColor(FORMOutput.GRDLST_Summary(6), ComponentData.OutputData.DesignAlertBackColor, RowIndex, ComponentData.OutputData.DisplayOrderHexTrans(TS).GridColumn)
                                                            End If
                                                        End If
                                                    Next TS
                                                End If
                                            End If
                                        Next ibc
                                    End If
                                End If
                            End If
                        Next Index
                        ' Cleared after all of this parameter's output values are handled, before
                        ' the next alert parameter is read.
                        DesignAlert = Nothing
                    Next I
                End If
            Next J
        Next WhichHex
        ' Closes the transient file opened before the loop, under the same condition. Because of
        ' the early exit when no heat exchangers are found, this point is only reached after the
        ' loop runs.
        If (Not UseOutputFileOnly) AndAlso FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH And TransientSolverError = SolverErrorEnum.NO_ERRORS Then Call TransOutFile.CloseFile(False)

    End Sub

End Module
