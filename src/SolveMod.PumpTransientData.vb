' Builds the pump transient summary on the output form's Other Transient tab: a grid with one
' block of rows per displayed pump and one row per saved time step. The single routine first picks
' which summary parameters become columns, then gathers the pumps to show and each pump's scenario
' row. It then fills one tab-separated text buffer per grid row, walking every saved time, then
' every column, then every pump. Only when all buffers are complete are they appended to the grid
' as rows, with each pump's time-zero row as the outline parent. Headers, alignments, unit indexes
' and borders are then set, and the grid is collapsed and shown.
Option Strict Off
Option Explicit On

Imports FathomOutput_Mod
Imports Microsoft.VisualBasic.FileIO
Imports System.Collections.Generic
Imports DevExpress.XtraSpreadsheet.Layout
Imports System.Math
Imports System.Text
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices

Partial Module SolveMod
	
	'******************************************************************************************************
	'Displays in the Other Transient tab the summary output for all pumps in the network
	'******************************************************************************************************
	
    Private Sub DispGenPumpTransientData()
        '******************************************************************************************************
        'Displays in the Output form in the Other Transient tab the summary output for all pumps in the network
        '******************************************************************************************************


        Dim AFTGridData As New List(Of System.Text.StringBuilder)
        Dim ThisJunctionIndex As Integer
        Dim CurrentJunctionRow, CurrentColumn, CurrentRow As Integer
        Dim LoopColumn, LoopCategory, TimeCounter As Integer
        Dim MaxValue As Double = Nothing
        Dim MinValue As Double = Nothing
        Dim junction As JunctionCommon
        Dim Col As Integer
        Dim Dwgrid As Output_Form.SummaryGrid
        Dim jumpInFirstTimeStep As Boolean
        Dim JunctionRow As Integer
        Dim ShowSurfaceFtInOutput As Boolean = True
        Dim NumColumns As Integer = 0
        Dim MaxRow As Integer
        Dim CurJctIndex As Integer
        Dim FirstCalcsDone As Boolean
        Dim Status As Integer, JctNum As String
        Dim NumJcts As Integer
        ' JctIndex, JctNums, JctStr and ScenarioRow are parallel arrays filled from index 1, one
        ' slot per displayed pump in the order its rows appear in the grid; slot 0 is not used.
        Dim JctIndex() As Integer
        Dim JctNums() As Integer
        Dim PumpCount As Integer
        Dim JctStr() As String
        Dim ScenarioRow() As Integer
        ' ParamList and UnitList are filled from index 1, one slot per grid data column, so column
        ' N of the grid shows ParamList(N) in units UnitList(N).
        Dim ParamList() As GlobalDeclarations.pumpsumOutputEnum
        Dim UnitList() As String
        Dim tmp As String
        Dim UnitIndex As Integer
        Dim PumpRow As Integer
        Dim CurrentTime, TimeStep As Integer
        Dim MainTimeStep As Integer
        Dim PumpCountTotal As Integer
        Dim NumNodesTotal As Integer
        Dim NumNodes As Integer
        Dim NumCategories As Integer
        Dim Category As Integer
        Dim ParamsListed As Integer
        Dim ParamID As GlobalDeclarations.pumpsumOutputEnum
        Dim Values() As Double
        Dim MainNumNodes As Integer
        Dim MainCategory As Integer
        Dim MainParamID As GlobalDeclarations.pumpsumOutputEnum
        Dim TmpValue As Double
        Dim JunctionNumber() As Integer
        Dim tmpvals() As String
        Dim JunctionCount As Integer
        Dim s As String


        Dim ColFormat As Integer
        Dim tmpScenNum As Integer
        Dim TransientAnalysisExists As Boolean
        Dim NumRows As Integer

        NumColumns = 0


        tmpScenNum = 0
        UpdateViscConst(True, tmpScenNum)

        tmpScenNum = 0
        ' This flag decides below whether parameters 12 to 14 get grid columns, and it is also
        ' passed to the numeric value lookup.
        TransientAnalysisExists = ViscousPumpCorrectionsExist(tmpScenNum)

        ReDim ParamList(ComponentData.OutputData.NumPumpTransSumParamsUsed)
        ReDim UnitList(ComponentData.OutputData.NumPumpTransSumParamsUsed)

        ' Walks the parameters in display order and numbers only the included ones as grid
        ' columns. Example: with five parameters used, one of them with ID 13 and the flag False,
        ' NumColumns ends at 4 and that parameter's GridColumn is 0.
        For CategoryIndex As Integer = 1 To ComponentData.OutputData.NumPumpTransSumParamsUsed
            With ComponentData.OutputData.DisplayOrderPumpTrans(CategoryIndex)

                Select Case .ParamID
                    Case 12 To 14
                        If TransientAnalysisExists Then
                            NumColumns += 1
                            ParamList(NumColumns) = ComponentData.OutputData.DisplayOrderPumpTrans(CategoryIndex).ParamID
                            UnitList(NumColumns) = ComponentData.OutputData.DisplayOrderPumpTrans(CategoryIndex).OutputDisplayUnits
                            .GridColumn = NumColumns
                        Else
                            .GridColumn = 0
                        End If
                    Case Else
                        NumColumns += 1
                        ParamList(NumColumns) = ComponentData.OutputData.DisplayOrderPumpTrans(CategoryIndex).ParamID
                        UnitList(NumColumns) = ComponentData.OutputData.DisplayOrderPumpTrans(CategoryIndex).OutputDisplayUnits
                        .GridColumn = NumColumns
                End Select
            End With
        Next

        NumJcts = 0
        ' With no pumps in the model the tab is never built.
        PumpCount = ComponentData.NumberOfComponentTypes(ComponentData.objtypesEnum.objtypePump)
        If PumpCount = 0 Then
            Exit Sub
        End If
        ReDim JctIndex(PumpCount)
        ReDim JctNums(PumpCount)
        ReDim JctStr(PumpCount)
        ReDim ScenarioRow(PumpCount)
        ' Rows are walked in junction display order, so pumps take grid blocks in that order; only
        ' pumps marked to show in output are kept.
        For JunctionRow = 1 To GlobalDeclarations.MaxJctIndex
            ThisJunctionIndex = JctIndexFromRow(JunctionRow) 'gets the current junctionIndex that corresponds to this row
            junction = GlobalDeclarations.JctObj(ThisJunctionIndex)
            If junction.ShowInOutput <> 0 Then
                If junction.JctType = ComponentData.objtypesEnum.objtypePump Then
                    NumJcts += 1
                    JctIndex(NumJcts) = ThisJunctionIndex
                    JctNums(NumJcts) = GlobalDeclarations.JctObj(ThisJunctionIndex).Number
                    JctStr(NumJcts) = Format(JctNums(NumJcts), "###0")
                    ' The pump's row in the scenario summary output is looked up once here and is
                    ' used for every status query below.
                    ScenarioRow(NumJcts) = MSPumpSumOutput.GetRowFromTag(GlobalDeclarations.JctObj(ThisJunctionIndex).Number, ComponentData.ScenarioMgr.CurrentNumber)
                End If
            End If
            junction = Nothing
        Next

        ' Pumps exist but none are shown, so there is nothing to display.
        If NumJcts = 0 Then Exit Sub

        With GlobalDeclarations.FORMOutput.GRDLST_Summary(Output_Form.rptGridTypeEnum.rptOtherTransient)
            ' The grid stays hidden while it is rebuilt and is only made visible at the end, once
            ' it holds data.
            .Visible = False
            .Clear()
            .Tag = GlobalDeclarations.FORMOutput.GridTagSummary(Output_Form.rptGridTypeEnum.rptOtherTransient)
            .Dock = System.Windows.Forms.DockStyle.Fill
            .InitAFTGrid(GlobalDeclarations.FORMOutput.Name, True)

            ' NumRows counts the saved times 0, F, 2F and so on up to the total, per pump.
            ' Example: 100 total steps and frequency 10 give 100 \ 10 + 1 = 11 rows per pump.
            NumRows = ((ComponentData.TransientControl.TotalTimeSteps \ ComponentData.TransientControl.Frequency) + 1)   'add 1 for columnheader row

            ' Makes NumRows * NumJcts + 1 buffers, so a buffer's list index equals its grid row
            ' number and index 0 is not used. Example: 11 rows and 3 pumps give buffers 0 to 33.
            For NewRowCounter As Integer = 0 To (NumRows * NumJcts)
                AFTGridData.Add(New System.Text.StringBuilder)
            Next

            ' Column 0 holds the pump and time label, so the grid needs one column more than there
            ' are parameters.
            .Cols = NumColumns + 1
            .Enabled = True
        End With

        'Calculates the starting startrows for each pump in the output grid 
        For JunctionIndex As Integer = 1 To NumJcts
            ' Records where each pump's block begins. Example: with 11 rows per pump, the second
            ' pump starts at row 12.
            GlobalDeclarations.JctObj(Abs(JctIndex(JunctionIndex))).OutputSumTransGridStartRow = ((JunctionIndex - 1) * NumRows) + 1
        Next

        JunctionCount = 0

        'Loops over each transient timestep
        For CurrentTime = 0 To CInt(ComponentData.TransientControl.TotalTimeSteps) Step CInt(ComponentData.TransientControl.Frequency)

            JunctionCount = JunctionCount + 1
            For junctionindex = 1 To NumJcts
                ' The solution status is refreshed for every pump at each time, so the "No
                ' Solution" check below uses the status for that time.
                GlobalDeclarations.JctObj(Abs(JctIndex(junctionindex))).SolutionStatus = GetSpecCondAndStatus(ComponentData.objtypesEnum.objtypePumpSummary, ScenarioRow(junctionindex), ScenRunningStatusEnum.scenRunningCalcs, CurrentTime)
            Next
            'Loops over each parameter that needs to be displayed
            For Col = 1 To NumColumns
                ColFormat = 0 ' default to formatting number to correct significant digits

                ' Text-only parameters come back as ready-made strings and skip number formatting.
                If ComponentData.PumpTransSumOutputParams(ParamList(Col)).TextOnlyOutput Then
                    ReDim tmpvals(NumJcts)
                    Call GetPumpSumTextOnlyVars(NumJcts, JctIndex, tmpvals, ParamList(Col), 0) 'for text only variables tmpvals is returned with string values
                    For JunctionIndex = 1 To NumJcts
                        ' Row = start of the pump's block + time index. Example: second pump, time
                        ' 30, frequency 10, 11 rows per pump gives 11 + 1 + 3 = 15.
                        CurrentRow = ((JunctionIndex - 1) * NumRows) + 1 + ((CurrentTime) \ ComponentData.TransientControl.Frequency) 'adds the number of the current timestep
                        AFTGridData(CurrentRow).Append(tmpvals(JunctionIndex)).Append(vbTab)

                    Next
                Else
                    ReDim Values(NumJcts)
                    Call GetPumpSumOutputVars(NumJcts, JctIndex, Values, ParamList(Col), UnitList(Col), tmpScenNum, TransientAnalysisExists, True, CurrentTime, False)

                    ' Minimum and maximum absolute values across all pumps at this time are found
                    ' first, so every pump's value in this column is formatted against the same
                    ' range.
                    Call Find_MaxMin_AbsoluteValues_In_Array(Values, NumJcts, MinValue, MaxValue)

                    For JunctionIndex = 1 To NumJcts
                        ThisJunctionIndex = JctIndex(JunctionIndex)

                        CurrentRow = ((JunctionIndex - 1) * NumRows) + 1 + ((CurrentTime) \ ComponentData.TransientControl.Frequency) 'adds the number of the current timestep

                        ' Values above the special-output threshold are real results. Values at or
                        ' below it are flag codes, shown as "No Solution" when the pump's status
                        ' is set, and otherwise as the flag's own text.
                        If Values(JunctionIndex) > GetSpecialOutputFlags(0, True) Then
                            AFTGridData(CurrentRow).Append(FormattedNumber(Values(JunctionIndex), MinValue, MaxValue, ComponentData.OutputData.Digits)).Append(vbTab)
                        Else
                            If GlobalDeclarations.JctObj(ThisJunctionIndex).SolutionStatus Then
                                AFTGridData(CurrentRow).Append(LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupJCT_STATUS, "No Solution")).Append(vbTab)
                            Else
                                AFTGridData(CurrentRow).Append(GetSpecialOutputText(Values(JunctionIndex))).Append(vbTab)
                            End If
                        End If

                    Next
                End If

            Next

        Next

        Dim B As Integer
        Call Err.Clear()

        ' *************************************************************
        ' FILL IN THE SUMMARY GRID WITH THE APPROPRIATE DATA
        ' *************************************************************

        'creating a new grid on the form for the scenario pump summary stuff

        With GlobalDeclarations.FORMOutput.TAB_GeneralOutput
            ' The tab page name must match the name passed to RemoveTabFromTabStrip below, which
            ' removes this page when the grid has no data rows.
            Dim NewTabPage1 As AFTTabPage = New AFTTabPage
            With NewTabPage1
                .Name = "Pump_Transient"
                .Text = LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupPUMP_INFO, "Pump Transient")
                .Tag = GlobalDeclarations.FORMOutput.GridTagSummary(Output_Form.rptGridTypeEnum.rptOtherTransient)
                .Controls.Add(GlobalDeclarations.FORMOutput.GRDLST_Summary(Output_Form.rptGridTypeEnum.rptOtherTransient))
                .BackColor = System.Drawing.SystemColors.Control
            End With
            .TabPages.Add(NewTabPage1)
        End With

        With GlobalDeclarations.FORMOutput.GRDLST_Summary(Output_Form.rptGridTypeEnum.rptOtherTransient)

            ' Only the header row is kept, so each AddItem below appends in order and the new
            ' row's index equals CurrentRow, the same numbering the buffers were filled with.
            .Rows = 1
            'when new grid created add properties below 
            .Cols = NumColumns + 1
            ' The outline tree is drawn in the label column, so collapsing groups each pump's rows
            ' under its time-zero row.
            .OutlineCol = 0
            .OutlineBar = 2
            'add header column and widths.  Have to add at intervals and fill in data so collapse works correctly in the output form
            'This code iterates over each record then adds the associated values with the parameters
            For RowLoop = 1 To NumJcts
                ' CurrentTime is rebuilt from 0 with the same frequency as the fill loop, so each
                ' appended row's label matches the values in its buffer.
                CurrentTime = 0
                For CurrentRow = 1 + ((RowLoop - 1) * NumRows) To ((RowLoop) * NumRows)

                    Status = GetSpecCondAndStatus(ComponentData.objtypesEnum.objtypePumpSummary, ScenarioRow(RowLoop), ScenRunningStatusEnum.scenNewTransGridRows, CurrentTime)
                    ' Status 1 or 2 puts the closed-junction symbol in front of the pump number in
                    ' the label.
                    If Status = 1 Or Status = 2 Then
                        JctNum = ComponentData.WorkspacePref.ClosedJctSymbol.ToString.Trim
                    Else
                        JctNum = ""
                    End If
                    JctNum = "    " & JctNum 'for the combo subtotal row 2 positions are needed
                    ' The label cell and the pre-built tab-separated values go in as one line, so
                    ' the value cells fill columns 1 to NumColumns in order.
                    .AddItem(JctNum & JctStr(RowLoop) & " " & CommonStrings.AddParen(GlobalDeclarations.FORMOutput.CurrentTimeText(CurrentTime, False), False) & vbTab & AFTGridData(CurrentRow).ToString())
                    Call .InitCellDataStructForRow(CurrentRow)
                    ' Each row's data holds the junction index of its pump, letting later code
                    ' find the pump from any row.
                    .RowData(.Rows - 1) = JctIndex(RowLoop)

                    ' Only the time-zero row of each pump is flagged as a subtotal; it is the
                    ' outline parent that stays visible when the pump's block is collapsed.
                    If CurrentTime = 0 Then
                        .IsSubtotal(CurrentRow) = True
                    Else
                        .IsSubtotal(.Rows - 1) = False
                    End If

                    CurrentTime = CurrentTime + ComponentData.TransientControl.Frequency
                Next
            Next

            .DrawTopBorder(1, 0, 1, NumColumns, 1) 'top border for header row
            ' Draws a separating border above the first row of every pump after the first.
            ' Example: 3 pumps of 11 rows give borders at rows 12 and 23; with one pump the loop
            ' does not run.
            For BorderCounter As Integer = NumRows To (NumJcts - 1) * NumRows Step NumRows
                .DrawTopBorder(BorderCounter + 1, 0, BorderCounter + 1, NumColumns, 1) 'top border for subtotal cells
            Next

            ' A grid still holding only its header row gets no data rows, so the tab is taken off
            ' instead of being shown.
            If .Rows = 1 Then
                'remove tab when no data
                RemoveTabFromTabStrip(GlobalDeclarations.FORMOutput.TAB_GeneralOutput, "Pump_Transient")
            Else
                .Row = 0
                .Col = 0
                ' The corner header stacks three lines: pump, junction and time in brackets.
                s = LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupJCT_TYPE, "Pump") & vbCrLf & LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Jct") & vbCrLf & CommonStrings.AddParen(LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Time"), False)
                .Text = s
                SetGridColAlignment(GlobalDeclarations.FORMOutput.GRDLST_Summary(Output_Form.rptGridTypeEnum.rptOtherTransient), C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, 0, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
                .AutoSizeCol(0)

                ' Adds 20 to the auto-sized width of the label column.
                .ColWidth(0) = .ColWidth(0) + 20
                For CategoryIndex = 1 To NumColumns
                    .Col = CategoryIndex
                    .Row = 0
                    ' The wrap setting chooses between a single-line header and a three-line
                    ' header, both built with the column's units.
                    If ComponentData.OutputData.WrapHeaders = False Then
                        .Text = ComponentData.PumpTransSumOutputParams(ParamList(CategoryIndex)).HeaderText(UnitList(CategoryIndex))
                    Else

                        .Text = ComponentData.PumpTransSumOutputParams(ParamList(CategoryIndex)).HeaderText3Lines(UnitList(CategoryIndex))
                    End If
                    .AutoSizeCol(CategoryIndex)

                    ' Numeric columns are right-aligned and text-only columns left-aligned; every
                    ' header is centred at the top.
                    If Not ComponentData.PumpTransSumOutputParams(ParamList(CategoryIndex)).TextOnlyOutput Then
                        SetGridColAlignment(GlobalDeclarations.FORMOutput.GRDLST_Summary(Output_Form.rptGridTypeEnum.rptOtherTransient), C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, CategoryIndex, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                    Else
                        SetGridColAlignment(GlobalDeclarations.FORMOutput.GRDLST_Summary(Output_Form.rptGridTypeEnum.rptOtherTransient), C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, CategoryIndex, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                    End If


                    ' UnitIndex stays -1 for parameters whose unit type is negative; otherwise it
                    ' is looked up from the column's display units and kept in the column data.
                    UnitIndex = -1
                    With ComponentData.PumpTransSumOutputParams(ParamList(CategoryIndex))
                        If .UnitType >= 0 Then UnitIndex = GetUnitIndex(.UnitType, UnitList(CategoryIndex))
                    End With

                    .ColData(CategoryIndex) = UnitIndex

                Next

                ' Collapsing leaves only each pump's time-zero row showing until the user expands
                ' it.
                Call CollapseEntireGrid(GlobalDeclarations.FORMOutput.GRDLST_Summary(Output_Form.rptGridTypeEnum.rptOtherTransient))

                ' A row and column of -1 clear the current cell, so no cell cursor shows.
                .Row = -1 : .Col = -1 'cell cursor arrow goes away
                .TopRow = 1
                .LeftCol = 1

                .Visible = True
            End If

        End With
    End Sub
	
End Module
