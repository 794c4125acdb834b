' Fills the output form's GSC goals grid with one row per applied goal after a solve, and on
' first-time setup places the grid on a new tab page. DispGenGSCGoals first decides whether actual
' values come from the transient output file for the current scenario or from each goal's stored
' actual value. It then walks the goal manager in order and builds one tab-delimited StringBuilder
' per applied goal. Those strings are pasted row by row into the grid through its Clip property.
' Columns that no applied goal needs are then dropped, and header labels are written to match the
' surviving column positions.
Imports FTGlobals
Imports AppGlobals
Imports CoreUtils
Imports FTGlobalFunctions
Imports FTGlobalFunctions2
Imports CodeBase.Optimization_Mod
Imports System.Text
Imports DevExpress.XtraBars
Imports DevExpress.XtraNavBar
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTab
Imports DevExpress.Utils
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Classic
Partial Module SolveMod

#Region "TRANSIENT OPERATIONS IN OPTMIZATION"

    ''' <summary>
    ''' SetupOutput chooses between first-time setup and a refresh. Setup hides the grid while it
    ''' fills and creates a tab page for it; a refresh only suspends redraw. TimeStep is ByRef, so
    ''' the caller's variable is overwritten: it becomes -1 for steady analyses, or the form's
    ''' current step when it arrives as -1 with output-file use. Any TimeStep of 0 or more makes the
    ''' routine read actual values from the transient output file.
    ''' </summary>
    Private Sub DispGenGSCGoals(Optional ByRef SetupOutput As Boolean = True, Optional ByRef TimeStep As Integer = -1)
        'Display GSC goals in Optimization User Goals
        'Call after solve operations.

        '---------------------------------------------------------------------------------
        'Note: Rows and array values are Optimization goal 1-based row number
        'Note: Goal Row Data has the optimization goal number as the row number.
        '---------------------------------------------------------------------------------

        Dim RowCount As Integer
        Dim Col As Integer
        Dim DGoalIndex As Integer
        Dim GoalStr As New List(Of StringBuilder)
        Dim GoalRowDataIndex As Integer
        Dim ColCount As Integer
        Dim T As String
        Dim GoalObj As GSCMgr
        Dim GoalGSC As GSCGoal
        Dim GoalDiff As Boolean, GoalMaxMin As Boolean
        Dim PipeIndex As Integer
        Dim JctIndex As Integer
        Dim GoalCount As Integer
        Dim GoalIndex As Integer
        Dim Value As Double
        Dim UseOutputFile As Boolean
        ' Stays 0 when no output scenario matches the current scenario. Zero fails the range check
        ' before the file read, so the goal's stored GoalActualUser is shown instead.
        Dim TransVarFileIndex As Integer = 0
        Dim ScenarioIndex As Integer
        Dim TransObjType As TransObjTypeEnum
        Dim Row As Integer

        'do not display if they are not used
        If FORMMDI.gscAccess <> gscAccessEnum.gscAccessUse Then Exit Sub
        ' Output-file use is decided here, before the steady-state check below. A steady run that
        ' passes a step still reads from the file, just with step -1.
        If TimeStep >= 0 Or UseOutputFileOnly Then UseOutputFile = True Else UseOutputFile = False
        If UseOutputFile Then
            'Get the output file index if a transient file
            'UseOuputFile set to indicate transient run
            For ScenarioIndex = 1 To MSOutputNumScenarios
                ' The first output scenario whose index equals the current scenario number wins,
                ' and its transient file index is kept for the per-goal reads.
                If MSOutputScenarioIndex(ScenarioIndex) = ScenarioMgr.CurrentNumber Then
                    TransVarFileIndex = MSOutputTransFileIndex(ScenarioIndex)
                    Exit For
                End If
            Next
        End If
        ' Forcing -1 for steady analyses also selects the plain "Goal" header text in cell (0,0)
        ' near the end.
        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
            'Display max/min fault but not time of max/min fault
            TimeStep = -1
        ElseIf TimeStep = -1 And UseOutputFile = True Then
            'Use current time step for goal value for dynamic analysis with output file
            TimeStep = FormOutput.CurrentStep
        End If
        'Initialize
        GoalDiff = False
        ' These flags become True as soon as any applied goal is differential or group max/min.
        ' They decide which optional columns survive and how the headers are labelled.
        GoalMaxMin = False
        'start at row 1
        GoalObj = GSCManager
        ' Row 0 is the header, so the count is applied goals plus one. For example, 3 applied
        ' goals out of 5 defined gives 4 grid rows.
        RowCount = GoalObj.NumAppliedGoals(False) + 1
        ' The full layout has 12 columns. Column 0 is the goal number, then goal type, object
        ' type, object 1 ID, object 1 location, object 2 ID, object 2 location, parameter, target,
        ' actual, units and max/min object.
        ColCount = 12

        With FormOutput.GRD_GSCGoals
            ' Setup mode draws directly but keeps the grid invisible. Refresh mode turns redraw
            ' off until the end of the routine.
            If SetupOutput Then
                'setting up the form
                .Redraw = RedrawSettings.flexRDDirect
                .Visible = False
            Else
                'Disables grid display while the grid is being loaded.
                'This reduces the time it takes to load the grid.
                .Redraw = RedrawSettings.flexRDNone
            End If
            .Rows = RowCount

            ' With no applied goals only the header row exists. The grid is shrunk and disabled,
            ' and no labels or data are written.
            If RowCount = 1 Then
                .Height = 15
                .Enabled = False
                If Not SetupOutput Then .Redraw = RedrawSettings.flexRDDirect
            Else
                ' N applied goals give N+1 builders, so a builder's index equals its grid row.
                ' Builder 0 is never filled.
                For GoalStrIndex As Integer = 0 To GSCManager.NumAppliedGoals(False)
                    GoalStr.Add(New StringBuilder())
                Next GoalStrIndex
                .Cols = ColCount
                .Dock = DockStyle.Fill
                .InitAFTGrid(FormOutput.Name, True)
                .Enabled = True
                If SetupOutput Then
                    ' Each call with SetupOutput True creates a new page named GSC_Goals and moves
                    ' the grid control into it through Controls.Add.
                    With FormOutput.TAB_GeneralOutput
                        .Visible = False
                        Dim GSCTabPage As New AFTTabPage
                        With GSCTabPage
                            .Name = "GSC_Goals"
                            ' Only the visible Text is localized. Name and Tag keep fixed English
                            ' values.
                            .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "GSC Goals", "", "", "", "", "", "")
                            .Tag = "GSC Goals"
                            .Controls.Add(FormOutput.GRD_GSCGoals)
                            .BackColor = SystemColors.Control
                        End With
                        .TabPages.Add(GSCTabPage)
                    End With
                End If
                With GSCManager
                    If .NumAppliedGoals(False) > 0 Then
                        GoalRowDataIndex = 0
                        ' Every defined goal is visited, but only applied ones take a row. For
                        ' example, if goals 1 and 3 are applied and goal 2 is not, rows 1 and 2
                        ' hold goals 1 and 3.
                        GoalCount = GoalObj.NumGoals
                        For GoalIndex = 1 To GoalCount
                            GoalGSC = GoalObj.GoalObj(GoalIndex)
                            'apply this goal?
                            If GoalGSC.Apply = True Then
                                ' Counts applied goals only, so it is the grid row and builder
                                ' index, not the manager's goal number.
                                GoalRowDataIndex += 1
                                'row data is the goal number
                                GoalStr(GoalRowDataIndex).Append(ToSTR(GoalIndex))
                                ' Differential takes precedence for column 1. Otherwise a
                                ' non-negative ObjectType reads as Point and a negative one as
                                ' Group.
                                If GoalGSC.Differential Then
                                    GoalDiff = True
                                    GoalStr(GoalRowDataIndex).Append(vbTab).Append(LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Differential", "", "", "", "", "", ""))
                                Else
                                    If GoalGSC.ObjectType >= 0 Then
                                        GoalStr(GoalRowDataIndex).Append(vbTab).Append(LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Point", "", "", "", "", "", ""))
                                    Else
                                        GoalStr(GoalRowDataIndex).Append(vbTab).Append(LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Group", "", "", "", "", "", ""))
                                    End If
                                End If
                                'which object type?
                                'Pipe: ObjectType = 0
                                'Junction: ObjectType > 0
                                'Group Junction: ObjectType = -1
                                'Group Max Min: ObjectType = -2
                                Select Case GoalGSC.ObjectType
                                    ' Group max/min shows the raw Object1Tag with no pipe or
                                    ' junction lookup. It fills both location columns and the
                                    ' second object's ID with the same placeholder text, keeping
                                    ' the row at full width.
                                    Case -2
                                        'Object Type
                                        'Group Max and Min
                                        GoalMaxMin = True
                                        GoalStr(GoalRowDataIndex).Append(vbTab).Append(LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Group Max/Min", "", "", "", "", "", ""))
                                        'Object return tag
                                        GoalStr(GoalRowDataIndex).Append(vbTab).Append(GoalGSC.Object1Tag)
                                        'no location
                                        GoalStr(GoalRowDataIndex).Append(vbTab).Append(GetSpecialOutputText(GetSpecialOutputFlags(3, False)))
                                        'no objecct/location 2
                                        GoalStr(GoalRowDataIndex).Append(vbTab).Append(GetSpecialOutputText(GetSpecialOutputFlags(3, False)))
                                        'no object/location 3
                                        GoalStr(GoalRowDataIndex).Append(vbTab).Append(GetSpecialOutputText(GetSpecialOutputFlags(3, False)))
                                    ' Group sum uses the same layout as group max/min but does not
                                    ' set GoalMaxMin, so it alone does not keep the max/min
                                    ' column.
                                    Case -1
                                        'Object type
                                        GoalStr(GoalRowDataIndex).Append(vbTab).Append(LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Group Sum", "", "", "", "", "", ""))
                                        'Object return tag
                                        GoalStr(GoalRowDataIndex).Append(vbTab).Append(GoalGSC.Object1Tag)
                                        'no location
                                        GoalStr(GoalRowDataIndex).Append(vbTab).Append(GetSpecialOutputText(GetSpecialOutputFlags(3, False)))
                                        'no objecct/location 2
                                        GoalStr(GoalRowDataIndex).Append(vbTab).Append(GetSpecialOutputText(GetSpecialOutputFlags(3, False)))
                                        'no object/location 3
                                        GoalStr(GoalRowDataIndex).Append(vbTab).Append(GetSpecialOutputText(GetSpecialOutputFlags(3, False)))
                                    ' For a pipe, the tag is converted to an array index. If the
                                    ' lookup gives 0 or less, the ID cell is left empty, but its
                                    ' tab was already appended, so later fields stay in their
                                    ' columns.
                                    Case 0
                                        'pipe:
                                        'Object Type
                                        GoalStr(GoalRowDataIndex).Append(vbTab).Append(LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Pipe", "", "", "", "", "", ""))
                                        'object return
                                        GoalStr(GoalRowDataIndex).Append(vbTab)
                                        PipeIndex = PipeIndexFromTag(CInt(GoalGSC.Object1Tag))
                                        If PipeIndex > 0 Then GoalStr(GoalRowDataIndex).Append(PipeObj(PipeIndex).NumberAndName(True, 2, False))
                                        'location
                                        Select Case GoalGSC.Object1Location
                                            Case 0
                                                GoalStr(GoalRowDataIndex).Append(vbTab).Append(GetSpecialOutputText(GetSpecialOutputFlags(3, False)))
                                            Case 1
                                                GoalStr(GoalRowDataIndex).Append(vbTab).Append(LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Inlet", "", "", "", "", "", ""))
                                            Case 2
                                                GoalStr(GoalRowDataIndex).Append(vbTab).Append(LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Outlet", "", "", "", "", "", ""))
                                        End Select
                                        'objecct 2
                                        If Not GoalGSC.Differential Then
                                            ' Non-differential pipe goals fill both object 2
                                            ' columns with placeholders, so the pasted row still
                                            ' has all twelve fields.
                                            GoalStr(GoalRowDataIndex).Append(vbTab).Append(GetSpecialOutputText(GetSpecialOutputFlags(3, False)))
                                            GoalStr(GoalRowDataIndex).Append(vbTab).Append(GetSpecialOutputText(GetSpecialOutputFlags(3, False)))
                                        Else
                                            GoalStr(GoalRowDataIndex).Append(vbTab)
                                            ' The second pipe of a differential goal is resolved
                                            ' from Object2Tag and shown with Object2Location,
                                            ' using the same rules as the first.
                                            PipeIndex = PipeIndexFromTag(CInt(GoalGSC.Object2Tag))
                                            If PipeIndex > 0 Then GoalStr(GoalRowDataIndex).Append(PipeObj(PipeIndex).NumberAndName(True, 2, False))
                                            'location
                                            Select Case GoalGSC.Object2Location
                                                Case 0
                                                    GoalStr(GoalRowDataIndex).Append(vbTab).Append(GetSpecialOutputText(GetSpecialOutputFlags(3, False)))
                                                Case 1
                                                    GoalStr(GoalRowDataIndex).Append(vbTab).Append(LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Inlet", "", "", "", "", "", ""))
                                                Case 2
                                                    GoalStr(GoalRowDataIndex).Append(vbTab).Append(LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Outlet", "", "", "", "", "", ""))
                                            End Select
                                        End If
                                    ' A positive ObjectType is a junction type code. It is passed
                                    ' through JunctionTypeText to get the localized type name, and
                                    ' the tag is resolved through JctIndexFromTag.
                                    Case Is > 0
                                        'junction
                                        'object type
                                        GoalStr(GoalRowDataIndex).Append(vbTab).Append(LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_TYPE, JunctionTypeText(GoalGSC.ObjectType), "", "", "", "", "", ""))
                                        'object return
                                        GoalStr(GoalRowDataIndex).Append(vbTab)
                                        JctIndex = JctIndexFromTag(CInt(GoalGSC.Object1Tag))
                                        If JctIndex > 0 Then GoalStr(GoalRowDataIndex).Append(JctObj(JctIndex).NumberAndName(True, 2, False))
                                        'location
                                        Select Case GoalGSC.Object1Location
                                            Case 0
                                                GoalStr(GoalRowDataIndex).Append(vbTab).Append(GetSpecialOutputText(GetSpecialOutputFlags(3, False)))
                                            Case 1
                                                GoalStr(GoalRowDataIndex).Append(vbTab).Append(LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Inlet", "", "", "", "", "", ""))
                                            Case 2
                                                GoalStr(GoalRowDataIndex).Append(vbTab).Append(LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Outlet", "", "", "", "", "", ""))
                                        End Select
                                        'objecct 2
                                        If Not GoalGSC.Differential Then
                                            ' Non-differential junction goals fill the object 2
                                            ' columns with placeholders, the same way pipe goals
                                            ' do.
                                            GoalStr(GoalRowDataIndex).Append(vbTab).Append(GetSpecialOutputText(GetSpecialOutputFlags(3, False)))
                                            GoalStr(GoalRowDataIndex).Append(vbTab).Append(GetSpecialOutputText(GetSpecialOutputFlags(3, False)))
                                        Else
                                            GoalStr(GoalRowDataIndex).Append(vbTab)
                                            ' The second junction of a differential goal comes
                                            ' from Object2Tag. An unresolved tag leaves its ID
                                            ' cell empty.
                                            JctIndex = JctIndexFromTag(CInt(GoalGSC.Object2Tag))
                                            If JctIndex > 0 Then GoalStr(GoalRowDataIndex).Append(JctObj(JctIndex).NumberAndName(True, 2, False))
                                            'location
                                            Select Case GoalGSC.Object2Location
                                                Case 0
                                                    GoalStr(GoalRowDataIndex).Append(vbTab).Append(GetSpecialOutputText(GetSpecialOutputFlags(3, False)))
                                                Case 1
                                                    GoalStr(GoalRowDataIndex).Append(vbTab).Append(LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Inlet", "", "", "", "", "", ""))
                                                Case 2
                                                    GoalStr(GoalRowDataIndex).Append(vbTab).Append(LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Outlet", "", "", "", "", "", ""))
                                            End Select
                                        End If
                                End Select

                                'display the target
                                If GoalGSC.ObjectType = -2 Then
                                    'Object parameter
                                    GoalStr(GoalRowDataIndex).Append(vbTab).Append(LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, GetGSCGoalText(GoalGSC.GroupMaxMinJctType, GoalGSC.ParameterType), "", "", "", "", "", ""))
                                Else
                                    'Object parameter
                                    GoalStr(GoalRowDataIndex).Append(vbTab).Append(LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, GetGSCGoalText(GoalGSC.ObjectType, GoalGSC.ParameterType), "", "", "", "", "", ""))
                                End If
                                'Target value
                                GoalStr(GoalRowDataIndex).Append(vbTab).Append(ToSTR(GoalGSC.GoalValue))
                                'actual value
                                If UseOutputFile Then
                                    ' The range check keeps the MSOutputTransFile lookup in
                                    ' bounds. Outside it, the stored actual value is used even
                                    ' though output-file mode is on.
                                    If TransVarFileIndex > 0 And TransVarFileIndex <= MSOutputNumScenarios Then
                                        TransObjType = TransObjTypeEnum.TransObjTypeGoal
                                        ' The file is keyed by the manager's goal number
                                        ' (GoalIndex), not the grid row, and returns the value at
                                        ' TimeStep in the goal's own units.
                                        Value = MSOutputTransFile(TransVarFileIndex).GetSingleValue(TransObjType, GoalIndex, 1, 0, TimeStep, GoalGSC.GoalValueUnits, False, 0)
                                    Else
                                        Value = GoalGSC.GoalActualUser
                                    End If
                                Else
                                    Value = GoalGSC.GoalActualUser
                                End If
                                ' Whichever source supplied Value, it goes into column 9 through
                                ' the same formatting call.
                                GoalStr(GoalRowDataIndex).Append(vbTab).Append(FormattedNumber(Value, Value, Value, -1))
                                'Units
                                GoalStr(GoalRowDataIndex).Append(vbTab).Append(GetCustomDisplayUnit(GetGSCGoalUnitType(GoalGSC.ObjectType, GoalGSC.ParameterType, GoalGSC.Differential, -1), GoalGSC.GoalValueUnits))
                                'Group Max/Min
                                If GoalGSC.ObjectType = -2 And GoalGSC.MaxMinObjIndex > 0 Then
                                    ' Only group max/min goals with a positive MaxMinObjIndex name
                                    ' the object that set the value. GroupMaxMinJctType 0 selects
                                    ' the pipe array and any other value the junction array.
                                    ' MaxMinObjIndex is used directly as the array index, with no
                                    ' tag lookup.
                                    If GoalGSC.GroupMaxMinJctType = 0 Then
                                        GoalStr(GoalRowDataIndex).Append(vbTab).Append(PipeObj(GoalGSC.MaxMinObjIndex).NumberAndName(True, 2, False))
                                    Else
                                        GoalStr(GoalRowDataIndex).Append(vbTab).Append(JctObj(GoalGSC.MaxMinObjIndex).NumberAndName(True, 2, False))
                                    End If
                                Else
                                    ' Every other goal gets the placeholder in column 11, so each
                                    ' row ends with twelve fields.
                                    GoalStr(GoalRowDataIndex).Append(vbTab).Append(GetSpecialOutputText(GetSpecialOutputFlags(3, False)))
                                End If
                                'Store the goal index in the row data
                                FormOutput.GRD_GSCGoals.RowData(GoalRowDataIndex) = GoalIndex
                            End If
                        Next GoalIndex
                    End If
                End With
                ' Resets the VB Err object, so any error number set earlier in the routine does
                ' not remain visible after it.
                Err.Clear()
                'Fill in the grid
                With FormOutput.GRD_GSCGoals
                    'start at row 1
                    For DGoalIndex = 1 To RowCount - 1
                        ' Selecting columns 0 through 11 of one row lets the Clip assignment split
                        ' the tab-delimited string into one field per cell. ColCount is still 12
                        ' at this point.
                        .Row = DGoalIndex
                        .RowSel = DGoalIndex
                        .Col = 0
                        .ColSel = ColCount - 1
                        .Clip = GoalStr(DGoalIndex).ToString
                    Next DGoalIndex

                    ' When both differential and group max/min goals are present, all twelve
                    ' columns are kept. The empty branch skips the removal step.
                    If GoalDiff And GoalMaxMin Then
                    Else
                        'remove unused columns from the goals grid
                        With FormOutput.GRD_GSCGoals
                            'mark all columns as used
                            For Col = 0 To ColCount - 1
                                ' ColData 1 marks a column to keep. The checks below set 0 on the
                                ' optional columns that no goal uses, and RemoveUnusedColumns then
                                ' receives the grid.
                                .ColData(Col) = 1
                            Next Col
                        End With
                        If Not GoalDiff Then
                            'object 2 columns are only for differential goals
                            .ColData(5) = 0
                            .ColData(6) = 0
                            ' ColCount tracks the surviving width. With no differential and no
                            ' max/min goals, 12 - 2 - 1 leaves 9 columns, 0 through 8.
                            ColCount = ColCount - 2
                        End If
                        If Not GoalMaxMin Then
                            'only for group max/min
                            .ColData(11) = 0
                            ColCount = ColCount - 1
                        End If
                        'remove unused columns
                        RemoveUnusedColumns(FormOutput.GRD_GSCGoals, 0)
                    End If

                    'Align the columns and labels
                    Row = 0
                    Col = 0
                    ' Column 0 holds the goal number. Its header text is written further down,
                    ' after the other labels.
                    SetGridColAlignment(FormOutput.GRD_GSCGoals, TextAlignEnum.CenterBottom, Col, 1, TextAlignEnum.CenterCenter)
                    'data
                    Col = 1
                    ' Labels are placed by position after removal. Columns 1 and 2 never move, so
                    ' fixed indexes are correct for them.
                    .TextMatrix(Row, Col) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Goal", "", "", "", "", "", "") & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Type", "", "", "", "", "", "")
                    SetGridColAlignment(FormOutput.GRD_GSCGoals, TextAlignEnum.LeftBottom, Col, 1, TextAlignEnum.CenterTop)
                    'data
                    Col = 2
                    .TextMatrix(Row, Col) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Object", "", "", "", "", "", "") & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Type", "", "", "", "", "", "")
                    SetGridColAlignment(FormOutput.GRD_GSCGoals, TextAlignEnum.LeftBottom, Col, 1, TextAlignEnum.CenterTop)

                    ' Without differential goals, columns 5 and 6 were removed. Columns 3 and 4
                    ' then describe the single object; otherwise they are labelled object #1,
                    ' followed by object #2 in 5 and 6.
                    If Not GoalDiff Then
                        'object id number
                        Col = 3
                        .TextMatrix(Row, Col) = LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Object ID", "", "", "", "", "", "")
                        SetGridColAlignment(FormOutput.GRD_GSCGoals, TextAlignEnum.LeftBottom, Col, 1, TextAlignEnum.CenterTop)
                        'location
                        Col = 4
                        .TextMatrix(Row, Col) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Object", "", "", "", "", "", "") & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Location", "", "", "", "", "", "")
                        SetGridColAlignment(FormOutput.GRD_GSCGoals, TextAlignEnum.LeftBottom, Col, 1, TextAlignEnum.CenterTop)
                    Else
                        'object 1 id number
                        Col = 3
                        .TextMatrix(Row, Col) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Object", "", "", "", "", "", "") & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "#1 ID", "", "", "", "", "", "")
                        SetGridColAlignment(FormOutput.GRD_GSCGoals, TextAlignEnum.LeftBottom, Col, 1, TextAlignEnum.CenterTop)
                        'object 1 location
                        Col = 4
                        .TextMatrix(Row, Col) = LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Object #1", "", "", "", "", "", "") & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Location", "", "", "", "", "", "")
                        SetGridColAlignment(FormOutput.GRD_GSCGoals, TextAlignEnum.LeftBottom, Col, 1, TextAlignEnum.CenterTop)
                        'object 2 id number
                        Col = 5
                        .TextMatrix(Row, Col) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Object", "", "", "", "", "", "") & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "#2 ID", "", "", "", "", "", "")
                        SetGridColAlignment(FormOutput.GRD_GSCGoals, TextAlignEnum.LeftBottom, Col, 1, TextAlignEnum.CenterTop)
                        'object 2 location
                        Col = 6
                        .TextMatrix(Row, Col) = LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Object #2", "", "", "", "", "", "") & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Location", "", "", "", "", "", "")
                        SetGridColAlignment(FormOutput.GRD_GSCGoals, TextAlignEnum.LeftBottom, Col, 1, TextAlignEnum.CenterTop)

                    End If
                    'goal parameter
                    Col += 1
                    ' Col is 4 or 6 before the increment. The parameter therefore lands in column
                    ' 5 without differential goals and column 7 with them, matching the shifted
                    ' data.
                    .TextMatrix(Row, Col) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Parameter", "", "", "", "", "", "")
                    SetGridColAlignment(FormOutput.GRD_GSCGoals, TextAlignEnum.LeftBottom, Col, 1, TextAlignEnum.CenterTop)
                    'user goal
                    Col += 1
                    .TextMatrix(Row, Col) = LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "User Goal", "", "", "", "", "", "") & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Value", "", "", "", "", "", "")
                    ' Numeric columns (target and actual) are right-aligned. Text columns are
                    ' left-aligned.
                    SetGridColAlignment(FormOutput.GRD_GSCGoals, TextAlignEnum.RightBottom, Col, 1, TextAlignEnum.CenterTop)
                    'actual value
                    Col += 1
                    .TextMatrix(Row, Col) = LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Actual Goal", "", "", "", "", "", "") & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Value", "", "", "", "", "", "")
                    SetGridColAlignment(FormOutput.GRD_GSCGoals, TextAlignEnum.RightBottom, Col, 1, TextAlignEnum.CenterTop)
                    'units
                    Col += 1
                    .TextMatrix(Row, Col) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Units", "", "", "", "", "", "")
                    SetGridColAlignment(FormOutput.GRD_GSCGoals, TextAlignEnum.LeftBottom, Col, 1, TextAlignEnum.CenterTop)
                    ' The max/min column is last when it survives. It sits at column 9 without
                    ' differential goals or 11 with them, and no header is written for it
                    ' otherwise.
                    If GoalMaxMin Then
                        Col += 1
                        'object used for the set of objects which was max/min
                        .TextMatrix(Row, Col) = LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Object Used", "", "", "", "", "", "") & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "for Group Goal", "", "", "", "", "", "")
                        SetGridColAlignment(FormOutput.GRD_GSCGoals, TextAlignEnum.LeftBottom, Col, 1, TextAlignEnum.CenterTop)
                    End If
                    'Autosize all columns
                    For Col = 1 To .Cols - 1
                        ' AutoSizeCols takes no column argument here, so it runs once per loop
                        ' pass.
                        .AutoSizeCols()
                    Next Col
                    'Autosize all rows
                    .Row = 0
                    .Col = 0
                    ' With a time step, the header cell gets three lines. T starts as Nothing,
                    ' which & treats as an empty string, so the text begins with a line break,
                    ' then the time text, then "Goal".
                    If TimeStep < 0 Then
                        .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Goal", "", "", "", "", "", "")
                    Else
                        T = T & vbCrLf & FormOutput.CurrentTimeText(TimeStep, False)
                        T &= vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Goal", "", "", "", "", "", "")
                        .Text = T
                    End If
                    For DGoalIndex = 1 To RowCount - 1
                        .Row = DGoalIndex
                    Next DGoalIndex
                    ' Column 0 is sized on its own, after its possibly multi-line header text has
                    ' been set.
                    .AutoSizeCol(0)
                    'Reset back to normal row and col
                    .Row = -1
                    .Col = -1
                    .TopRow = 1
                    .LeftCol = 1
                End With
                'reset to normal state
                If Not SetupOutput Then
                    ' Only refresh mode turned redraw off, so only refresh mode restores it here.
                    ' Setup mode set direct drawing at the start.
                    FormOutput.GRD_GSCGoals.Redraw = RedrawSettings.flexRDDirect
                End If
            End If
        End With
    End Sub

#End Region

End Module
