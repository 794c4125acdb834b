' Checks each pump junction's pump-summary design alerts against solved results, then reports and
' highlights the limits that are crossed. The single subroutine gathers the junctions with pumps
' and reads each alert parameter's value through GetPumpSumOutputVars. For XTS transients it also
' reads the whole time series through GetPumpOutputVarsTimeRangeSinglePump. It compares each value
' with the alert limit and sends crossed limits to MessageManager and to colored cells in the
' summary grids. In a water-hammer transient run it opens TransOutFile before the loop and closes
' it after, under the same condition, so the file stays open for the whole loop.
Option Strict Off
Option Explicit On

Partial Module SolveMod

#Region " Pump Summary Routines "

    ''' <summary>
    ''' SetupOutput decides whether messages are built and, for XTS, whether the time series and its
    ''' extreme are read; when False, only grid cells can be marked. TimeStep is passed unchanged to
    ''' every GetPumpSumOutputVars call to choose which result step is read; the default of -1 is
    ''' forwarded as is.
    ''' </summary>
    Private Sub DispPumpDesignAlerts(Optional ByRef SetupOutput As Boolean = True, Optional ByRef TimeStep As Integer = -1)

        ' Sized per pump before its alerts are checked; only element 1 is read back, because each
        ' request asks for a single pump.
        Dim BypassPumpQ() As Double
        Dim AlertVar As Double
        Dim VarUnitString As String
        Dim ParamID As Integer
        Dim IsHead As Integer
        Dim IsPressure As Integer
        Dim PumpNum As Integer
        Dim PumpCtrl As MaxMinEnum
        Dim OrderNum As Integer
        Dim Alert As Boolean
        Dim No_DA_Data As Boolean
        Dim DoneMsg As Boolean
        Dim MatchingControlStr As String
        Dim DesignAlertCount As Integer
        ' Receives the XTS time series for one pump; the transient grid loop reads it at every
        ' index from 0 to Times.
        Dim MaxDAFlow(1) As Double
        Dim AtTime As Integer
        Dim MaxFlow As Double
        Dim row As Integer
        Dim Severity As Integer
        Dim TimeAtMax As String
        Dim DAIndex As Integer
        Dim NumAlertsForJct As Integer
        Dim AlertNum As Integer
        Dim NumAlertStrings As Integer
        Dim AlertDA As DesignAlert
        Dim PumpCount As Integer
        Dim TransMaxFlow As Boolean
        Dim TransMinFlow As Boolean
        Dim MinFlow As Double
        Dim AtTimeFmt As String
        ' Filled from index 1 upward by FillJctArray, matching the 1-based OrderNum loop.
        Dim JctIndex(MaxJctIndex) As Integer
        Dim TotalPumpsJunctions As Integer
        Dim StartHeadFound As Boolean
        Dim MessageType As MessageMgr.messageTypeEnum
        Dim ViscCorrectionsExist As Boolean
        Dim iCounter As Integer
        Dim ParamIndex As Integer
        Dim OutputColOffset As Integer
        Dim ColIndex As Integer
        Dim RowIndex As Integer
        Dim AnyTrue As Boolean
        Dim TimeStepsCount As Integer
        ' Set by the time-range read to the last time index in MaxDAFlow; it stays 0 if that read
        ' never runs.
        Dim Times As Integer = 0
        Dim NumPumps As Integer
        Dim strItemOr As String
        Dim strItemAnd As String
        Dim StrItemNone As String

        ' strItemAnd holds the "Upstream" label and strItemOr the "Downstream" label; one of them
        ' is appended to the junction name when IsPressure returns 1 or 2.
        strItemAnd = " " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Upstream", "", "", "", "", "", "") '"Upstream"
        strItemOr = " " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Downstream", "", "", "", "", "", "") '"Downstream"
        StrItemNone = ""
        StartHeadFound = True

        'Get the array of junctions containing pumps:
        Call FillJctArray(ObjSelectEnum.ObjSelectAll, JctIndex, TotalPumpsJunctions, True, -1, 17)
        'If there are no pumps, Then exit this routine:
        If TotalPumpsJunctions = 0 Then Exit Sub

        ' Runs before the viscous-correction check, so that check follows the update; the
        ' resulting flag is passed to every output read below.
        UpdateViscConst(True, 0, -1, False, -1, False)
        ViscCorrectionsExist = ViscousPumpCorrectionsExist(0)

        ' Added only to steady summary grid columns; the transient summary grid uses
        ' DisplayOrderPumpTrans columns without it.
        OutputColOffset = ComponentData.OutputData.ShowResultsDiagCol

        ' Evaluated again at the end with the same terms to close the file. If opening fails, the
        ' routine leaves before any alert is checked.
        If (Not UseOutputFileOnly AndAlso FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH) And TransientSolverError = SolverErrorEnum.NO_ERRORS Then

            '~~> Open the file (if not already open) for Reading, use existing file handle:
            TransOutFile.OpenFile(False, -1, False, False)
            'If the file wasn't opened, Then exit this routine:
            If Not TransOutFile.FileIsOpen Then Exit Sub

        End If

        For OrderNum = 1 To TotalPumpsJunctions

            ' Maps the display order position to the junction index used with JctObj and the
            ' output readers.
            PumpNum = JctIndex(OrderNum)

            'Don't bother setting up the array element if there are no source alerts
            If JctObj(PumpNum).NumDesignAlerts > 0 Then
                ' ReDim discards the previous pump's values. The array is skipped when there are
                ' no alerts, because the alert loop below then runs zero times.
                ReDim BypassPumpQ(PumpNum)
            End If
            NumAlertsForJct = JctObj(PumpNum).NumDesignAlerts

            'Loop thru Alert DA Sets:
            For AlertNum = 1 To NumAlertsForJct
                'Get index to the Alert design alert
                DAIndex = ComponentData.DesignAlertMgr.GetDAIndexFromSetID(JctObj(PumpNum)(AlertNum))

                'If the current type if a pump sum output type
                If ComponentData.DesignAlertMgr.DesignAlertSet(DAIndex).DASetObjType = ComponentData.objtypesEnum.objtypePumpSummary Then
                    'Then, Loop thru Alert DA Set params:
                    NumAlertStrings = ComponentData.DesignAlertMgr.DesignAlertSet(DAIndex).NumDesignAlertParams
                    For iCounter = 1 To NumAlertStrings

                        ' Per-parameter state is reset so nothing from the previous parameter
                        ' leaks into this one's checks or messages.
                        ParamID = 0
                        IsHead = 0
                        AnyTrue = False
                        No_DA_Data = False
                        AlertDA = ComponentData.DesignAlertMgr.DesignAlertSet(DAIndex).DesignAlertParam(iCounter)
                        ' Decides whether the limit is a lower bound (MinFlag) or an upper bound
                        ' (MaxFlag). Any other value raises no alert and builds no message.
                        PumpCtrl = CType(AlertDA.MinMax, MaxMinEnum)
                        TransMinFlow = False
                        TransMaxFlow = False

                        ' Pump index 0 asks only for the count, returned in NumPumps. If it is 0,
                        ' the inner loop is skipped and this parameter is never checked.
                        Call ComponentData.DesignAlertMgr.GetCalcOutputParamIDFromAlertParam(ComponentData.objtypesEnum.objtypePumpSummary,
                                                                                             AlertDA.Parameter, 0, PumpCtrl,
                                                                                             NumPumps, ParamID,
                                                                                             IsPressure, IsHead)

                        For PumpCount = 1 To NumPumps

                            ' Each pump index refreshes ParamID, IsPressure and IsHead; the count
                            ' slot goes to DesignAlertCount, which nothing below reads.
                            Call ComponentData.DesignAlertMgr.GetCalcOutputParamIDFromAlertParam(ComponentData.objtypesEnum.objtypePumpSummary,
                                                                                                 AlertDA.Parameter, PumpCount, PumpCtrl,
                                                                                                 DesignAlertCount, ParamID,
                                                                                                 IsPressure, IsHead)
                            'Determine if the parameter is Head or Pressure type, and assign the display text:
                            Select Case IsPressure
                                ' IsPressure 1 or 2 picks the upstream or downstream label; any
                                ' other value leaves the junction name without a suffix.
                                Case 1
                                    MatchingControlStr = strItemAnd
                                Case 2
                                    MatchingControlStr = strItemOr
                                Case Else
                                    MatchingControlStr = StrItemNone
                            End Select

                            ' ParamID 0 means no output parameter matches the alert, so the whole
                            ' check, message and grid marking are skipped.
                            If ParamID <> 0 And Not TransMinFlow Then

                                VarUnitString = AlertDA.Units
                                'Get the output variables:
                                Select Case FORMMDI.AnalysisType

                                    Case analysisTypeEnum.analysisTypeSteady, analysisTypeEnum.analysisTypeTransientWH
                                        If ParamID >= 0 Then
                                            Dim Vars(1) As Integer
                                            Vars(1) = PumpNum
                                            ' Vars holds one junction in element 1, so
                                            ' GetPumpSumOutputVars writes that pump's value to
                                            ' BypassPumpQ(1). UseOutputFileOnly tells it whether
                                            ' to read only from the output file.
                                            Call GetPumpSumOutputVars(1, Vars, BypassPumpQ, ParamID, VarUnitString, 1, ViscCorrectionsExist, True, TimeStep, UseOutputFileOnly)
                                        End If
                                        AlertVar = BypassPumpQ(1)
                                        ' Setting both extremes to the single value makes the
                                        ' message test below use the same number as the grid test
                                        ' in steady and water-hammer runs.
                                        MaxFlow = AlertVar
                                        MinFlow = AlertVar
                                    Case analysisTypeEnum.analysisTypeTransientXTS
                                        If SetupOutput Then
                                            ' Fills MaxDAFlow with the parameter's value at every
                                            ' stored time and sets Times to the last index.
                                            Call GetPumpOutputVarsTimeRangeSinglePump(MaxDAFlow, Times, ParamID, VarUnitString, PumpNum, True, ViscCorrectionsExist)
                                            Select Case PumpCtrl
                                                Case MaxMinEnum.MinFlag
                                                    ' Finds the smallest value in the series and its
                                                    ' time, formatted into AtTimeFmt, using
                                                    ' AlertDA.Value as the limit. The max branch writes
                                                    ' its time to TimeAtMax instead.
                                                    Call FindMaxMinLimitInArrayD(MaxDAFlow, Times, 0, MaxMinEnum.MinFlag, MinFlow, AtTime, 1, AtTimeFmt, True, AlertDA.Value)
                                                Case MaxMinEnum.MaxFlag
                                                    Call FindMaxMinLimitInArrayD(MaxDAFlow, Times, 0, MaxMinEnum.MaxFlag, MaxFlow, AtTime, 1, TimeAtMax, True, AlertDA.Value)
                                            End Select

                                        End If
                                        Dim Vars(1) As Integer
                                        Vars(1) = PumpNum
                                        ' Unlike the steady read, the last argument is always True
                                        ' here, so the value at TimeStep is always taken from the
                                        ' output file.
                                        Call GetPumpSumOutputVars(1, Vars, BypassPumpQ, ParamID, VarUnitString, 1, ViscCorrectionsExist, True, TimeStep, True)
                                        AlertVar = BypassPumpQ(1)
                                End Select
                                Alert = False
                                'Check for minimum
                                Select Case PumpCtrl
                                    Case MaxMinEnum.MinFlag
                                        ' The second term lets only values above
                                        ' GetSpecialOutputFlags(0, True) raise an alert. With a
                                        ' limit of 10 and a value of 8 above that threshold, a
                                        ' MinFlag alert is set, and a MaxFlag alert needs a value
                                        ' such as 12.
                                        If (AlertVar < AlertDA.Value) And (AlertVar > GetSpecialOutputFlags(0, True)) Then
                                            Alert = True
                                        End If
                                    Case MaxMinEnum.MaxFlag
                                        If (AlertVar > AlertDA.Value) And (AlertVar > GetSpecialOutputFlags(0, True)) Then
                                            Alert = True
                                        End If
                                End Select

                                ' Messages are built only when SetupOutput is True; grid marking
                                ' below does not depend on it, except the XTS grid, which needs
                                ' DoneMsg.
                                If SetupOutput Then
                                    DoneMsg = False
                                    Dim MessageArray As New List(Of String)
                                    Dim SpecialOutput As Boolean = False
                                    Select Case PumpCtrl
                                        Case MaxMinEnum.MinFlag
                                            ' In XTS, MinFlow is the series minimum, so a message
                                            ' can fire when the value at TimeStep is above the
                                            ' limit. With a limit of 10, a series of 12, 9, 11 and
                                            ' TimeStep reading 12, the message fires but Alert
                                            ' stays False.
                                            If (MinFlow < AlertDA.Value) And (MinFlow > GetSpecialOutputFlags(0, True)) Then

                                                ' Water-hammer runs log the "Steady" message type;
                                                ' all other analysis types reaching here log
                                                ' DAPumpMin.
                                                If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH Then 'Transient whole hydraulic system simulation was indicated.

                                                    If AlertDA.Parameter >= 0 Then
                                                        'Setup text for message array:
                                                        MessageArray.Add(StripAvg(ComponentData.PumpSumOutputParams(AlertDA.Parameter).OutputCtrlName))
                                                        ' The limit is always shown with its unit in the
                                                        ' minimum messages, unlike the maximum messages
                                                        ' below.
                                                        MessageArray.Add(ToSTR(AlertDA.Value) & " " & GetCustomDisplayUnit(ComponentData.PumpSumOutputParams(AlertDA.Parameter).UnitType, AlertDA.Units))
                                                        'Add controller text (if exist, null text if not)
                                                        MessageArray.Add(JctObj(PumpNum).NumberAndName(False, 1, True) & MatchingControlStr)

                                                        'Store the type of Message to enter:
                                                        MessageType = MessageMgr.messageTypeEnum.DAPumpMinSteady

                                                    End If

                                                Else 'Transient "Simple Pump Transients" simulation was indicated.

                                                    If AlertDA.Parameter >= 0 Then
                                                        'Setup text for message array:
                                                        MessageArray.Add(StripAvg(ComponentData.PumpSumOutputParams(AlertDA.Parameter).OutputCtrlName))
                                                        MessageArray.Add(ToSTR(AlertDA.Value) & " " & GetCustomDisplayUnit(ComponentData.PumpSumOutputParams(AlertDA.Parameter).UnitType, AlertDA.Units))
                                                        'Add controller text (if exist, null text if not)
                                                        MessageArray.Add(JctObj(PumpNum).NumberAndName(False, 1, True) & MatchingControlStr)

                                                        'Store the type of Message to enter:
                                                        MessageType = MessageMgr.messageTypeEnum.DAPumpMin

                                                    End If

                                                End If

                                                ' In XTS the time of the extreme is appended in the
                                                ' output time format, and SpecialOutput marks the
                                                ' message as carrying that extra entry.
                                                If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                                                    MessageArray.Add(AddParen(AtTimeFmt & " " & GetCustomDisplayUnit(24, ComponentData.OutputData.TimeFormat), False))
                                                    SpecialOutput = True
                                                End If
                                                DoneMsg = True
                                            End If

                                        Case MaxMinEnum.MaxFlag
                                            ' MaxFlow is the series maximum in XTS and the single
                                            ' read value otherwise; the same special-output
                                            ' threshold applies.
                                            If (MaxFlow > AlertDA.Value) And (MaxFlow > GetSpecialOutputFlags(0, True)) Then
                                                If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH Then
                                                    If AlertDA.Parameter >= 0 Then
                                                        'Setup text for message array:
                                                        MessageArray.Add(StripAvg(ComponentData.PumpSumOutputParams(AlertDA.Parameter).OutputCtrlName))
                                                        ' The unit is appended only when UnitsExist accepts
                                                        ' AlertDA.Units; otherwise the bare limit is shown.
                                                        If UnitsExist(AlertDA.Units) Then
                                                            MessageArray.Add(StripAvg(ToSTR(AlertDA.Value) & " " & GetCustomDisplayUnit(ComponentData.PumpSumOutputParams(AlertDA.Parameter).UnitType, AlertDA.Units)))
                                                        Else
                                                            MessageArray.Add(StripAvg(ToSTR(AlertDA.Value)))
                                                        End If
                                                        'Add controller text (if exist, null text if not)
                                                        MessageArray.Add(JctObj(PumpNum).NumberAndName(False, 1, True) & MatchingControlStr)

                                                        'Store the type of Message to enter:
                                                        MessageType = MessageMgr.messageTypeEnum.DAPumpMaxSteady

                                                    End If
                                                Else
                                                    If AlertDA.Parameter >= 0 Then
                                                        'Setup text for message array:
                                                        MessageArray.Add(StripAvg(ComponentData.PumpSumOutputParams(AlertDA.Parameter).OutputCtrlName))
                                                        If UnitsExist(AlertDA.Units) Then
                                                            MessageArray.Add(StripAvg(ToSTR(AlertDA.Value) & " " & GetCustomDisplayUnit(ComponentData.PumpSumOutputParams(AlertDA.Parameter).UnitType, AlertDA.Units)))
                                                        Else
                                                            MessageArray.Add(StripAvg(ToSTR(AlertDA.Value)))
                                                        End If
                                                        'Add controller text (if exist, null text if not)
                                                        MessageArray.Add(JctObj(PumpNum).NumberAndName(False, 1, True) & MatchingControlStr)

                                                        'Store the type of Message to enter:
                                                        MessageType = MessageMgr.messageTypeEnum.DAPumpMax

                                                    End If
                                                End If

                                                If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                                                    MessageArray.Add(AddParen(TimeAtMax & " " & GetCustomDisplayUnit(24, ComponentData.OutputData.TimeFormat), False))
                                                    SpecialOutput = True
                                                End If

                                                DoneMsg = True
                                            End If
                                    End Select

                                    ' A message is queued only when a limit was crossed in this
                                    ' pass; the junction Number goes with it.
                                    If DoneMsg And Not TransMaxFlow Then
                                        MessageManager.addMessage(MessageType, MessageArray, JctObj(PumpNum).Number, SpecialOutput)
                                    End If

                                End If

                                'If conditions are met then mark output grid cell for pump design alerts
                                If Alert And Not TransMinFlow And Not BatchMode Then

                                    If JctObj(PumpNum).ShowInOutput Then
                                        If ParamID >= 0 Then
                                            ' The row is looked up for the current scenario; 0 or
                                            ' less means the pump has no row in the summary grid.
                                            row = GetOutputRowForObjIndex(ComponentData.objtypesEnum.objtypePumpSummary, PumpNum, ComponentData.ScenarioMgr.CurrentNumber)
                                            If row > 0 Then
                                                ' Severity holds the count of pump summary
                                                ' parameters shown, which bounds the column search.
                                                Severity = ComponentData.OutputData.NumPumpSumParamsUsed
                                                For ParamIndex = 1 To Severity
                                                    If ComponentData.OutputData.DisplayOrderPumpSum(ParamIndex).ParamID = ParamID Then
                                                        ' Every displayed column whose parameter matches
                                                        ' ParamID is colored, with the diagnostic column
                                                        ' offset added.
                                                        ColIndex = ComponentData.OutputData.DisplayOrderPumpSum(ParamIndex).GridColumn + OutputColOffset
                                                        ' With reverse colors the cell gets the alert color
                                                        ' and is then inverted; otherwise it only gets the
                                                        ' alert color.
                                                        If ComponentData.OutputData.DesignAlertReverseColors Then
                                                            SetGridCellColor(FORMOutput.GRDLST_Summary(1), ComponentData.OutputData.DesignAlertBackColor, row, ColIndex)
                                                            SetGridCellColorInvert(FORMOutput.GRDLST_Summary(1), True, row, ColIndex)
                                                        Else
                                                            SetGridCellColor(FORMOutput.GRDLST_Summary(1), ComponentData.OutputData.DesignAlertBackColor, row, ColIndex)
                                                        End If
                                                    End If
                                                Next ParamIndex
                                            End If
                                        End If
                                    End If

                                End If

                                'Mark transient summary output grid cell for pump design alerts:
                                If DoneMsg _
                                        And (FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS) Then

                                    If (JctObj(PumpNum).ShowInOutput And
                                                (JctObj(PumpNum).OutputSumTransGridStartRow > 0) And
                                                Not BatchMode) Then

                                        ' Walks every stored time step so each row that breaks the
                                        ' limit is colored, not only the row of the extreme.
                                        For TimeStepsCount = 0 To Times

                                            Alert = False

                                            Select Case PumpCtrl

                                                Case MaxMinEnum.MinFlag
                                                    ' Each step's value is compared with the limit,
                                                    ' while the threshold test uses the series extreme,
                                                    ' so it gives the same result at every step.
                                                    If (MaxDAFlow(TimeStepsCount) < AlertDA.Value) And (MinFlow > GetSpecialOutputFlags(0, True)) Then

                                                        Alert = True
                                                    End If

                                                Case MaxMinEnum.MaxFlag
                                                    If (MaxDAFlow(TimeStepsCount) > AlertDA.Value) And (MaxFlow > GetSpecialOutputFlags(0, True)) Then

                                                        Alert = True
                                                    End If
                                            End Select

                                            If Alert Then

                                                If ParamID >= 0 Then

                                                    For ParamIndex = 1 To ComponentData.OutputData.NumPumpTransSumParamsUsed

                                                        If ComponentData.OutputData.DisplayOrderPumpTrans(ParamIndex).ParamID = ParamID Then

                                                            ' Rows are consecutive from the pump's start row.
                                                            ' With start row 5 and Times 3, the steps map to
                                                            ' rows 5 to 8.
                                                            RowIndex = JctObj(PumpNum).OutputSumTransGridStartRow + TimeStepsCount

                                                            If ComponentData.OutputData.DesignAlertReverseColors Then
                                                                SetGridCellColor(
                                                                    FORMOutput.GRDLST_Summary(2),
                                                                    ComponentData.OutputData.DesignAlertBackColor,
                                                                    RowIndex,
                                                                    ComponentData.OutputData.DisplayOrderPumpTrans(
                                                                        ParamIndex).GridColumn)
                                                                SetGridCellColorInvert(FORMOutput.GRDLST_Summary(2), True, RowIndex, ComponentData.OutputData.DisplayOrderPumpTrans(ParamIndex).GridColumn)
                                                            Else
                                                                SetGridCellColor(
                                                                    FORMOutput.GRDLST_Summary(2),
                                                                    ComponentData.OutputData.DesignAlertBackColor,
                                                                    RowIndex,
                                                                    ComponentData.OutputData.DisplayOrderPumpTrans(ParamIndex).GridColumn)
                                                            End If

                                                        End If

                                                    Next ParamIndex

                                                End If

                                            End If

                                        Next TimeStepsCount

                                    End If

                                End If

                            End If

                        Next PumpCount

                        ' Clears the parameter before the next one is read from the set.
                        AlertDA = Nothing

                    Next iCounter

                End If

            Next AlertNum

        Next OrderNum

        ' Same terms as the open at the start, so the file is closed only when it was opened for
        ' this routine.
        If (Not UseOutputFileOnly AndAlso FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH) And TransientSolverError = SolverErrorEnum.NO_ERRORS Then

            '~~> Close the file, which was opened earlier:
            TransOutFile.CloseFile(False)

        End If

    End Sub
#End Region

End Module
