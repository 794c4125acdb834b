' Checks every junction's design alerts against solver results and reports any that are violated.
' For each junction, it walks the junction's alert sets, then each alert parameter, then each
' output variable that parameter maps to, and compares the result with the parameter's limit. In
' the setup pass it posts one message per violated parameter to MessageManager. When the limit is
' met and batch mode is off, it highlights the matching cells in the junction output grids, and
' for XTS transients also in the transient grid. For water hammer runs, the transient output file
' is opened before the loop and closed after it under the same condition.
Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Collections.Generic
Partial Module SolveMod
#Region "Variables"
#End Region
#Region "Design Alerts"
    ''' <summary>
    ''' Called once with SetupOutput True to build messages and colour grids; called again during
    ''' calculations with SetupOutput False, which skips message building and only refreshes
    ''' colouring for the given TimeStep. TimeStep is only used for the XTS per-step fetch; -1 is
    ''' passed through unchanged otherwise.
    ''' </summary>
    Private Sub DispJctDesignAlerts(Optional ByRef SetupOutput As Boolean = True, _
                     Optional ByRef TimeStep As Integer = -1)
        'Displays junction design alerts in output
        'SetupOutput -> True indicates function is called to setup output
        'SetupOutput -> False indicates function is called during calculations
        '               and does not need to be done for every time step

        Dim JxnIndex As Integer
        Dim i As Integer
        Dim DesignAlertIndex As Integer
        Dim VarID As Integer
        Dim ParamIsMet As Boolean
        Dim AlertFound As Boolean
        Dim FoundOutputDA As Boolean
        Dim AlertString As String
        Dim BlankLabel As String
        Dim ShowError As Boolean
        Dim Units As String
        Dim OutputDA As Boolean
        Dim SkipMessageSet As Boolean
        Dim MessageSet As Boolean
        Dim MinParam As Integer
        ' Sized MaxJctIndex + 1 so FillJctArray can fill indices up to MaxJctIndex.
        Dim JctOutputIndex(GlobalDeclarations.MaxJctIndex) As Integer
        Dim NumJcts As Integer
        Dim k As Integer
        Dim MaxMin As MaxMinEnum
        Dim RowIndex As Integer
        Dim AlertIndex As Integer
        Dim ParamIndex As Integer
        Dim j As Integer
        Dim GridID As Integer
        ' Receives the per-time-step history of one variable for one junction; index jx runs from
        ' 0 to NumTimeSteps in the transient grid loop below.
        Dim PropertyValue(1) As Double
        ' Resized per junction at the top of the junction loop so that index i, the junction's own
        ' index, is always in range when output is read.
        Dim JctOutput() As Double
        Dim OptParam As Double
        Dim MaxValue As Double
        Dim MinValue As Double
        Dim MaxTimeString As String
        Dim MinTimeString As String
        Dim OutputParamID As Integer
        Dim UserOutputParamID As Integer
        Dim CalcOutputParamID As Integer
        Dim DispWarning As Boolean
        Dim NumTimeSteps As Integer
        Dim LimitIndex As Integer
        Dim MsgTypeID As MessageMgr.messageTypeEnum
        Dim AlertStrings As List(Of String)
        Dim TimeString As Boolean
        Dim Found As Boolean
        Dim Row As Integer
        Dim jx As Integer

        'Initialize here so language call not made during calculations
        Dim StrJctUS As String = " " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Upstream", "", "", "", "", "", "")
        ' The leading space lets the label be appended directly after the junction number and
        ' name.
        Dim StrJctSI As String = " " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Downstream", "", "", "", "", "", "")
        BlankLabel = ""
        ShowError = True 'Show the error message
        MessageSet = False
        ' NumJcts starts at the full junction count and is handed ByRef to FillJctArray together
        ' with the index array.
        NumJcts = MaxJctIndex
        FillJctArray(ObjSelectEnum.ObjSelectAll, JctOutputIndex, NumJcts, False, -1, 0)
        'Creates list of junctions to display in output

        'Open the transient output file; leave if it cannot be opened
        If Not UseOutputFileOnly AndAlso FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH And _
           TransientSolverError = SolverErrorEnum.NO_ERRORS Then
            ' Water hammer output is read from the transient file, so it must be open before
            ' GetJctOutputVars is called in the loop. If the open fails, the sub returns before
            ' any alert is checked, and the close at the end is skipped as well.
            TransOutFile.OpenFile(False, -1, False, False)
            If Not TransOutFile.FileIsOpen Then
                Exit Sub
            End If
        End If

        'Loop through all junctions to find design alerts
        For JxnIndex = 1 To MaxJctIndex
            ' JxnIndex counts rows, and JctIndexFromRow turns each row into the junction index
            ' used by JctObj and JctOutput.
            i = JctIndexFromRow(JxnIndex)
            If JctObj(i).NumDesignAlerts > 0 Then
                ' ReDim discards earlier contents, so JctOutput(i) only holds what
                ' GetJctOutputVars writes for this junction.
                ReDim JctOutput(i)
            End If
            For DesignAlertIndex = 1 To JctObj(i).NumDesignAlerts
                'Need to get Design Alert Index
                AlertIndex = DesignAlertMgr.GetDAIndexFromSetID(JctObj(i)(DesignAlertIndex))
                ' A junction can reference sets of other object types, and only junction-type sets
                ' are evaluated here.
                If DesignAlertMgr.DesignAlertSet(AlertIndex).DASetObjType = objtypesEnum.objtypeJct Then
                    'Design Alert can have multiple params
                    For ParamIndex = 1 To DesignAlertMgr.DesignAlertSet(AlertIndex).NumDesignAlertParams
                        ' These are reset per parameter so values from the previous parameter
                        ' cannot leak into the VarID <> 0 test below.
                        VarID = 0
                        MinParam = 0
                        AlertFound = False
                        FoundOutputDA = False
                        With DesignAlertMgr.DesignAlertSet(AlertIndex).DesignAlertParam(ParamIndex)
                            ' MaxMin decides both the comparison direction (below or above the
                            ' limit) and which extreme is searched over time steps.
                            MaxMin = (.MinMax)
                            ' OutputDA and SkipMessageSet stay False in this routine, so the
                            ' guards that test them always pass.
                            OutputDA = False
                            SkipMessageSet = False
                            'Need to look at output variables
                            'Jct will have 1 output if custom can have more
                            DesignAlertMgr.GetCalcOutputParamIDFromAlertParam(objtypesEnum.objtypeJct, .Parameter, 0, MaxMin, OutputParamID, VarID, UserOutputParamID, MinParam)
                            ' Each pass fetches the j-th variable's VarID and UserOutputParamID.
                            ' VarID selects the value to read, and UserOutputParamID picks the
                            ' side label.
                            For j = 1 To OutputParamID
                                DesignAlertMgr.GetCalcOutputParamIDFromAlertParam(objtypesEnum.objtypeJct, _
                                    .Parameter, j, MaxMin, CalcOutputParamID, VarID, UserOutputParamID, MinParam)
                                ' UserOutputParamID 1 appends the Upstream label and 2 appends the
                                ' Downstream label to the junction name. Any other value appends
                                ' nothing, e.g. a one-sided variable shows just the number and
                                ' name.
                                Select Case UserOutputParamID
                                    Case 1
                                        AlertString = StrJctUS
                                    Case 2
                                        AlertString = StrJctSI
                                    Case Else
                                        AlertString = BlankLabel
                                End Select
                                ' A VarID of 0 means this sub-index has no output variable, so
                                ' nothing is read, compared or coloured for it.
                                If VarID <> 0 And Not OutputDA Then
                                    ' The alert's own units are passed so the fetched value is in
                                    ' the same units as .Value before comparing.
                                    Units = .Units
                                    Select Case FORMMDI.AnalysisType
                                        Case analysisTypeEnum.analysisTypeSteady, analysisTypeEnum.analysisTypeTransientWH
                                            ' Only a non-negative VarID triggers a fetch; the grid
                                            ' colouring below also requires VarID >= 0.
                                            If VarID >= 0 Then
                                                Call GetJctOutputVars(JctOutput, VarID, _
                                                    Units, i, True, _
                                                    -1, UseOutputFileOnly, 3, True)
                                            End If
                                            ' Steady and water hammer runs yield a single value,
                                            ' so it stands as the current value and as both
                                            ' extremes. The setup check and the ParamIsMet check
                                            ' then agree.
                                            OptParam = JctOutput(i)
                                            MaxValue = OptParam
                                            MinValue = OptParam

                                        Case analysisTypeEnum.analysisTypeTransientXTS
                                            ' The full time history is read only during setup. In
                                            ' calculation passes MinValue and MaxValue are not
                                            ' recomputed here, and NumTimeSteps and PropertyValue
                                            ' are not refilled.
                                            If SetupOutput Then 'Need to find min and max values across time steps
                                                Call GetJctOutputVarsTimeRangeSingleJunction(PropertyValue, _
                                                    NumTimeSteps, VarID, Units, i, True)
                                                Select Case MaxMin
                                                    Case MaxMinEnum.MinFlag
                                                        ' Mode 0 searches for the minimum. It writes the
                                                        ' smallest value into MinValue, its position into
                                                        ' LimitIndex and its formatted time into
                                                        ' MinTimeString, with the alert limit .Value also
                                                        ' passed in.
                                                        FindMaxMinLimitInArrayD(PropertyValue, _
                                                            NumTimeSteps, _
                                                            0, 0, MinValue, LimitIndex, _
                                                            1, MinTimeString, True, .Value)
                                                    Case MaxMinEnum.MaxFlag
                                                        ' Mode 1 is the maximum search, writing MaxValue and
                                                        ' MaxTimeString the same way as the minimum branch.
                                                        FindMaxMinLimitInArrayD(PropertyValue, _
                                                            NumTimeSteps, _
                                                            0, 1, MaxValue, LimitIndex, _
                                                            1, MaxTimeString, True, .Value)
                                                End Select
                                            End If
                                            'Get output at this time step
                                            Call GetJctOutputVars(JctOutput, VarID, _
                                                Units, i, True, _
                                                TimeStep, True, 3, True)
                                            ' OptParam is the value at the requested TimeStep,
                                            ' which drives ParamIsMet, while the extremes drive
                                            ' the setup message.
                                            OptParam = JctOutput(i)
                                    End Select
                                    'Special Values
                                    ParamIsMet = False
                                    ' Limits are strict. With a limit of 10, a minimum alert fires
                                    ' at 9.9 but not at 10, and a maximum alert fires at 10.1 but
                                    ' not at 10.
                                    Select Case MaxMin
                                        Case MaxMinEnum.MinFlag
                                            ' The second test requires the value to be above
                                            ' GetSpecialOutputFlags(0, True), so flagged special
                                            ' results never count as a violation, even though they
                                            ' may be very low numbers.
                                            If OptParam < .Value And OptParam > GetSpecialOutputFlags(0, True) Then
                                                'Alert parameter is met
                                                ParamIsMet = True
                                            End If
                                        Case MaxMinEnum.MaxFlag
                                            If OptParam > .Value And OptParam > GetSpecialOutputFlags(0, True) Then
                                                'Alert parameter is met
                                                ParamIsMet = True
                                            End If
                                    End Select
                                    ' Messages are built only in the setup pass, so each violated
                                    ' parameter produces one message per run, not one per time
                                    ' step.
                                    If SetupOutput Then 'Only need to do these once when output is setup
                                        DispWarning = False
                                        'For min and max flags
                                        AlertStrings = New List(Of String)
                                        ' Only the XTS maximum branch sets TimeString, which tells
                                        ' addMessage that an extra time entry was appended.
                                        TimeString = False
                                        Select Case MaxMin
                                            Case MaxMinEnum.MinFlag
                                                ' The minimum test uses MinValue, the extreme over
                                                ' all time steps in XTS, so a message appears even
                                                ' when the current step is within the limit.
                                                If MinValue < .Value And MinValue > GetSpecialOutputFlags(0, True) Then
                                                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH Then
                                                        '*************************************************************
                                                        'There is a design alert is for transient WH
                                                        '*************************************************************
                                                        'Variable
                                                        If .Parameter >= 0 Then
                                                            ' The parameter's output control name, with StripAvg
                                                            ' applied, is the first message string.
                                                            AlertStrings.Add(StripAvg( _
                                                                JctOutputParams(.Parameter).OutputCtrlName))
                                                            'Units
                                                            If UnitsExist(.Units) Then
                                                                AlertStrings.Add( _
                                                                    StripAvg(ToSTR((.Value)) & " " & GetCustomDisplayUnit(JctOutputParams(.Parameter).UnitType, .Units)))
                                                            Else
                                                                ' With no units, only the formatted limit value is
                                                                ' added.
                                                                AlertStrings.Add(StripAvg(ToSTR(.Value)))
                                                            End If
                                                            'Jct Name
                                                            AlertStrings.Add(JctObj(i).NumberAndName(False, 1, True) & AlertString)
                                                        End If
                                                        ' Water hammer alerts are reported with the Steady
                                                        ' minimum message type rather than DAJctMin.
                                                        MsgTypeID = MessageMgr.messageTypeEnum.DAJctMinSteady
                                                    Else
                                                        '*************************************************************
                                                        'There is a design alert and is not for transient WH
                                                        '*************************************************************
                                                        'Variable
                                                        If .Parameter >= 0 Then
                                                            ' Same message layout as the water hammer branch;
                                                            ' only the junction entry and message type differ.
                                                            AlertStrings.Add(StripAvg( _
                                                                JctOutputParams(.Parameter).OutputCtrlName))
                                                            'Units
                                                            If UnitsExist(.Units) Then
                                                                ' The limit string is built the same way as in the
                                                                ' water hammer branch.
                                                                AlertStrings.Add( _
                                                                    StripAvg(ToSTR((.Value)) & " " & GetCustomDisplayUnit(JctOutputParams(.Parameter).UnitType, .Units)))
                                                            Else
                                                                ' With no units, only the formatted limit value is
                                                                ' added.
                                                                AlertStrings.Add(StripAvg(ToSTR(.Value)))
                                                            End If
                                                            'Jct Name
                                                            If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                                                                'Alert string, add number and min time
                                                                AlertStrings.Add( _
                                                                    JctObj(i).NumberAndName(False, 1, True) _
                                                                     & AlertString & " " _
                                                                     & AddParen(MinTimeString & " " & GetCustomDisplayUnit(24, OutputData.TimeFormat), False))
                                                            Else
                                                                ' Steady runs have no time, so the entry is just the
                                                                ' number, name and side label.
                                                                AlertStrings.Add(JctObj(i).NumberAndName(False, 1, True) & AlertString)
                                                            End If
                                                        End If
                                                        ' Non water hammer minimum violations use the
                                                        ' DAJctMin message type.
                                                        MsgTypeID = MessageMgr.messageTypeEnum.DAJctMin
                                                    End If
                                                    ' DispWarning is only assigned inside this setup
                                                    ' block; the XTS transient grid colouring further
                                                    ' down checks it.
                                                    DispWarning = True
                                                End If
                                            Case MaxMinEnum.MaxFlag
                                                ' Mirrors the minimum test using MaxValue, again
                                                ' with the special-flag floor.
                                                If MaxValue > .Value And MaxValue > GetSpecialOutputFlags(0, True) Then
                                                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH Then
                                                        '*************************************************************
                                                        'There is a design alert is for transient WH
                                                        '*************************************************************
                                                        'Variable
                                                        If .Parameter >= 0 Then
                                                            ' Same message layout as the minimum branch, built
                                                            ' for a maximum violation.
                                                            AlertStrings.Add(StripAvg( _
                                                                JctOutputParams(.Parameter).OutputCtrlName))
                                                            ' With units set, the limit is shown as value plus
                                                            ' display unit; otherwise only the number is added.
                                                            If UnitsExist(.Units) Then
                                                                AlertStrings.Add( _
                                                                    StripAvg(ToSTR((.Value)) & " " & GetCustomDisplayUnit(JctOutputParams(.Parameter).UnitType, .Units)))
                                                            Else
                                                                ' With no units, only the formatted limit value is
                                                                ' added.
                                                                AlertStrings.Add(StripAvg(ToSTR(.Value)))
                                                            End If
                                                            'Jct Name
                                                            AlertStrings.Add(JctObj(i).NumberAndName(False, 1, True) & AlertString)
                                                        End If
                                                        ' Water hammer maximum alerts use the Steady maximum
                                                        ' message type.
                                                        MsgTypeID = MessageMgr.messageTypeEnum.DAJctMaxSteady
                                                    Else
                                                        '*************************************************************
                                                        'There is a design alert and is not for transient WH
                                                        '*************************************************************
                                                        'Variable
                                                        If .Parameter >= 0 Then
                                                            ' The variable name is added first, as in every
                                                            ' branch.
                                                            AlertStrings.Add(StripAvg( _
                                                                JctOutputParams(.Parameter).OutputCtrlName))
                                                            If UnitsExist(.Units) Then
                                                                ' Same value-plus-unit text as the other branches.
                                                                AlertStrings.Add(StripAvg(ToSTR(.Value) & " " & GetCustomDisplayUnit(JctOutputParams(.Parameter).UnitType, .Units)))
                                                            Else
                                                                ' With no units, only the formatted limit value is
                                                                ' added.
                                                                AlertStrings.Add(StripAvg(ToSTR(.Value)))
                                                            End If
                                                            'Jct Name
                                                            AlertStrings.Add(JctObj(i).NumberAndName(False, 1, True) & AlertString)
                                                        End If
                                                        ' Non water hammer maximum violations use the
                                                        ' DAJctMax message type.
                                                        MsgTypeID = MessageMgr.messageTypeEnum.DAJctMax
                                                    End If
                                                    ' For an XTS maximum, the time of the peak becomes a
                                                    ' separate final string, and TimeString tells
                                                    ' addMessage it is there.
                                                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                                                        'add time at max to variable and name
                                                        AlertStrings.Add( _
                                                            AddParen(MaxTimeString & " " & GetCustomDisplayUnit(24, OutputData.TimeFormat), False))
                                                        ' addMessage receives this flag so it knows the last
                                                        ' string is the time of the peak.
                                                        TimeString = True
                                                    End If
                                                    ' Set after any maximum violation so the message is
                                                    ' posted and XTS grid colouring can run.
                                                    DispWarning = True
                                                End If
                                        End Select
                                        ' One message per violated parameter variable, keyed to
                                        ' the junction number so it can be linked back to the
                                        ' junction.
                                        If DispWarning And Not SkipMessageSet Then
                                            ' The message type chosen above, the ordered strings,
                                            ' the junction number and the time flag are handed to
                                            ' the message manager.
                                            MessageManager.addMessage(MsgTypeID, AlertStrings, JctObj(i).Number, TimeString)
                                        End If

                                    End If 'SetupOutput
                                    'Only once condition was met
                                    If ParamIsMet And Not OutputDA And Not BatchMode Then
                                        'SETTING FOR JUNCTION OUTPUT GRID
                                        If JctObj(i).ShowInOutput And JctObj(i).OutputGridRow > 0 Then
                                            ' Only real output variables (VarID >= 0) have grid
                                            ' columns to colour.
                                            If VarID >= 0 Then
                                                ' DisplayOrderJct lists the displayed junction
                                                ' columns; every column whose ParamID equals VarID
                                                ' is coloured, in the combined grid and in the type
                                                ' grid.
                                                For k = 1 To OutputData.NumJctParamsUsed
                                                    If OutputData.DisplayOrderJct(k).ParamID = VarID Then
                                                        ' With reverse colours, the cell gets the alert back
                                                        ' colour and is then inverted; otherwise only the
                                                        ' back colour is set.
                                                        If OutputData.DesignAlertReverseColors Then
                                                            ' Index 0 is the combined junction grid, where the
                                                            ' junction's row is stored directly in
                                                            ' OutputGridRow.
                                                            SetGridCellColor(FORMOutput.GRDLST_JunctionOutput(0), _
                                                                            OutputData.DesignAlertBackColor, _
                                                                            JctObj(i).OutputGridRow, _
                                                                            OutputData.DisplayOrderJct(k).GridColumn)
                                                            SetGridCellColorInvert(FORMOutput.GRDLST_JunctionOutput(0), _
                                                                                    True, _
                                                                                    JctObj(i).OutputGridRow, _
                                                                                    OutputData.DisplayOrderJct(k).GridColumn)
                                                        Else 'Regular colors do not change
                                                            SetGridCellColor(FORMOutput.GRDLST_JunctionOutput(0), _
                                                                            OutputData.DesignAlertBackColor, _
                                                                            JctObj(i).OutputGridRow, _
                                                                            OutputData.DisplayOrderJct(k).GridColumn)
                                                        End If
                                                        'Find the row of this junction in the grid of its junction type
                                                        GridID = JctObj(i).JctType
                                                        ' CalcOutputParamID is reused here to hold the row
                                                        ' found in the type grid. It stays 0 if no row's
                                                        ' RowData equals the junction index.
                                                        CalcOutputParamID = 0
                                                        ' Rows start at 1 to skip the header row, and
                                                        ' RowData holds the junction index each row shows.
                                                        For RowIndex = 1 To FORMOutput.GRDLST_JunctionOutput(GridID).Rows - 1
                                                            ' A match means this row displays junction i, so the
                                                            ' search stops at the first one.
                                                            If FORMOutput.GRDLST_JunctionOutput(GridID).RowData(RowIndex) = i Then
                                                                CalcOutputParamID = RowIndex
                                                                Exit For
                                                            End If
                                                        Next
                                                        ' The same colouring rule is applied in the grid for
                                                        ' this junction type.
                                                        If OutputData.DesignAlertReverseColors Then
                                                            SetGridCellColor(FORMOutput.GRDLST_JunctionOutput(GridID), _
                                                                            OutputData.DesignAlertBackColor, _
                                                                            CalcOutputParamID, _
                                                                            OutputData.DisplayOrderJct(k).GridColumn)
                                                            SetGridCellColorInvert(FORMOutput.GRDLST_JunctionOutput(GridID), _
                                                                                    True, _
                                                                                    CalcOutputParamID, _
                                                                                    OutputData.DisplayOrderJct(k).GridColumn)
                                                        Else 'Regular colors do not change
                                                            SetGridCellColor(FORMOutput.GRDLST_JunctionOutput(GridID), _
                                                                            OutputData.DesignAlertBackColor, _
                                                                            CalcOutputParamID, _
                                                                            OutputData.DisplayOrderJct(k).GridColumn)
                                                        End If
                                                    End If
                                                Next
                                            End If
                                        End If
                                        ' Transient grid colouring is done only for XTS runs,
                                        ' where each junction has a block of rows, one per time
                                        ' step.
                                        If DispWarning And FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                                            ' OutputTransGridStartRow is the first row of the
                                            ' junction's block, and a value of 0 or less means the
                                            ' junction has no block.
                                            If JctObj(i).ShowInOutput And JctObj(i).OutputTransGridStartRow > 0 _
                                                And Not BatchMode Then
                                                'Setting for junction transient output grid
                                                For jx = 0 To NumTimeSteps
                                                    ' Found is cleared at each step, so a violation at
                                                    ' one step does not mark the next.
                                                    Found = False
                                                    Select Case MaxMin
                                                        Case MaxMinEnum.MinFlag
                                                            ' The per-step value is compared with the limit, but
                                                            ' the special-flag test uses the overall MinValue,
                                                            ' not the value at step jx.
                                                            If PropertyValue(jx) < .Value And MinValue > GetSpecialOutputFlags(0, True) Then
                                                                Found = True
                                                            End If
                                                        Case MaxMinEnum.MaxFlag
                                                            ' Same as the minimum case, using the overall
                                                            ' MaxValue for the special-flag test.
                                                            If PropertyValue(jx) > .Value And MaxValue > GetSpecialOutputFlags(0, True) Then
                                                                Found = True
                                                            End If
                                                    End Select
                                                    If Found Then
                                                        ' As in the steady grid, only real output variables
                                                        ' have a column to colour.
                                                        If VarID >= 0 Then 'Output variable
                                                            For k = 1 To OutputData.NumJctTransParamsUsed
                                                                If OutputData.DisplayOrderJctTrans(k).ParamID = VarID Then
                                                                    ' The row is the block start plus the step offset,
                                                                    ' e.g. a start row of 12 and step jx = 3 gives row
                                                                    ' 15.
                                                                    Row = JctObj(i).OutputTransGridStartRow + jx
                                                                    If OutputData.DesignAlertReverseColors Then
                                                                        ' With reverse colours the cell gets the alert back
                                                                        ' colour and is then inverted.
                                                                        SetGridCellColor(FORMOutput.GRD_JunctionTransient, OutputData.DesignAlertBackColor, Row, OutputData.DisplayOrderJctTrans(k).GridColumn)
                                                                        SetGridCellColorInvert(FORMOutput.GRD_JunctionTransient, True, Row, OutputData.DisplayOrderJctTrans(k).GridColumn)
                                                                    Else 'Regular colors do not change
                                                                        ' Without reverse colours only the back colour is
                                                                        ' applied.
                                                                        SetGridCellColor(FORMOutput.GRD_JunctionTransient, OutputData.DesignAlertBackColor, Row, OutputData.DisplayOrderJctTrans(k).GridColumn)
                                                                    End If
                                                                End If
                                                            Next
                                                        End If
                                                    End If
                                                Next
                                            End If
                                        End If
                                    End If 'Condition was met and should display
                                End If 'VarID <> 0
                            Next j
                        End With
                    Next ParamIndex
                End If
            Next DesignAlertIndex
        Next JxnIndex
        '*************************************************************
        'Done with design alerts
        '*************************************************************
        If Not UseOutputFileOnly AndAlso FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH And _
           TransientSolverError = SolverErrorEnum.NO_ERRORS Then
            'Close transient output file
            Call TransOutFile.CloseFile(False)
        End If
    End Sub
    ''' <summary>
    ''' Takes the same optional arguments as DispJctDesignAlerts, but its body is empty, so calling
    ''' it changes nothing.
    ''' </summary>
    Private Sub DispForceSetsDesignAlerts(Optional ByRef SetupOutput As Boolean = True, _
                 Optional ByRef TimeStep As Integer = -1)

    End Sub

#End Region
End Module
