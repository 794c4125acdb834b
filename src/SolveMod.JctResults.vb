' Fills the junction output tabs on the output form with one row per junction and one column per
' chosen parameter. Each junction's row is added both to the all-junctions grid (index 0) and to
' the grid for that junction's type. When SetupOutput is true, the tab pages and column headers
' are rebuilt from scratch. Otherwise the existing pages are kept, their grids are cut back to the
' header row and refilled, and redraw is held off until the end. The multiple-loss, transient,
' design-requirement and library-source displays are filled afterwards, and each of those tabs is
' dropped when its grid has fewer than two rows or columns. Option Compare Text makes string
' comparisons in this file case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Text
Imports DevExpress.XtraTab
Imports DevExpress.Spreadsheet
Imports DevExpress.Office.Utils
Imports C1.Win.C1FlexGrid.Classic
Imports DevExpress.Utils

Partial Module SolveMod
    ''' <summary>
    ''' SetupOutput selects a full rebuild (True) or a refill of the existing tabs (False). A
    ''' TimeStep below zero means no time step, so headers carry no time text. CallFromRun is only
    ''' passed on to GetJctOutputVars. If there are no junctions the sub returns before any tab or
    ''' auxiliary display is touched, unlike the zero-parameter case, which still runs the displays
    ''' after AfterGrid.
    ''' </summary>
    Public Sub DispJctResults(Optional ByRef SetupOutput As Boolean = True, Optional ByRef TimeStep As Integer = -1,
                              Optional CallFromRun As Boolean = True)

        ' Hold the smallest and largest absolute values of the current numeric column, so
        ' FormattedNumber formats every cell in a column against the same range.
        Dim MaxAbsVal, MinAbsVal As Single
        ' One builder per junction, indexed by junction number from 1. Each column appends its
        ' cell text plus a tab, so after all columns each builder holds that junction's whole data
        ' row.
        Dim JctString As New List(Of StringBuilder)
        Dim JctID As Integer
        Dim NumJct As Integer
        Dim NumCol As Integer
        ' Parallel arrays indexed 1 to 29 (index 0 unused). After sorting, JctTypeText_Renamed(i)
        ' is the i-th type name and JctTypeNum(i) is that type's number.
        Dim JctTypeText_Renamed(29) As String
        Dim JctTypeNum(29) As Integer
        Dim JctType As Integer
        Dim JctTypeCtrl As Integer
        Dim CurRow As Integer
        Dim HeaderLine1 As String
        Dim HeaderLine2 As String
        Dim Col As Integer
        ' Parallel 1-based arrays: entry Col gives the parameter ID and the display units of grid
        ' column Col.
        Dim JctOutputParamUsed() As Integer
        Dim JctDisplayUnits() As String
        Dim NumParamsUsed As Integer
        Dim UnitIndex As Integer
        ' Rows added so far to each per-type grid, indexed by junction type number.
        Dim JctCount() As Integer
        Dim CurrentJctIndex As Integer
        Dim TabNum As Integer
        Dim SpecialCondColor As Color
        Dim JctOut() As Double

        Dim MultiScen_DispMultiScenOutputs As Boolean
        Dim MultiScen_ShowAllabsData As Boolean

        If SetupOutput Then FORMOutput.ClearFormOutputCtrls(cinsOutputSetup.sojctloss)

        ' Selected-scenario display uses the minimum data with plain white rows. Every other mode
        ' asks for multi-scenario outputs, colours rows by scenario and outlines scenario groups
        ' further down.
        If OutputData.MultiScenDisplay = MultiScenDispType.multiScenSelectedScens Then
            MultiScen_DispMultiScenOutputs = False  'all other multiscen output displays use the minimum data
            MultiScen_ShowAllabsData = False        'but at least this display needs the extra data
        Else
            MultiScen_DispMultiScenOutputs = True
            MultiScen_ShowAllabsData = True
        End If

        ' Output-file-only mode forces multi-scenario outputs but leaves the colouring choice made
        ' above unchanged.
        If UseOutputFileOnly Then
            MultiScen_DispMultiScenOutputs = True
        End If

        ' With no parameters chosen there is nothing to tabulate. The transient, constraint and
        ' library-source displays after AfterGrid still run.
        If OutputData.NumJctParamsUsed = 0 Then
            GoTo AfterGrid
        End If

        ' Sized to the full parameter count, but comment parameters are skipped, so only entries 1
        ' to NumParamsUsed are filled.
        ReDim JctOutputParamUsed(OutputData.NumJctParamsUsed)
        ReDim JctDisplayUnits(OutputData.NumJctParamsUsed)
        NumParamsUsed = 0

        ' Determine the output parameters to use
        For CurRow = 1 To OutputData.NumJctParamsUsed
            ' Comment parameters get GridColumn 0, meaning no column; every other parameter takes
            ' the next column number. Example: for the order comment1, A, B, parameter A gets
            ' column 1, B gets column 2, and NumParamsUsed ends at 2.
            Select Case OutputData.DisplayOrderJct(CurRow).ParamID
                Case JunctionOutputParameter.jprpInputcomment1, JunctionOutputParameter.jprpInputcomment2
                    OutputData.DisplayOrderJct(CurRow).GridColumn = 0
                    GoTo ContineLoop
            End Select
            NumParamsUsed = NumParamsUsed + 1
            JctOutputParamUsed(NumParamsUsed) = OutputData.DisplayOrderJct(CurRow).ParamID
            JctDisplayUnits(NumParamsUsed) = OutputData.DisplayOrderJct(CurRow).OutputDisplayUnits
            OutputData.DisplayOrderJct(CurRow).GridColumn = NumParamsUsed
ContineLoop:
        Next CurRow

        NumJct = MSJctOutput.NumItems

        If NumJct = 0 Then
            Exit Sub
        End If

        ' Number of junctions plus one.
        NumCol = NumJct + 1

        If NumParamsUsed = 0 Then
            GoTo AfterGrid
        End If

        ' DoEvents lets the status text repaint before the long fill below.
        FORMMDI.displayStatus("Preparing Output -- Junction Results")
        Application.DoEvents()

        With FORMOutput.GRDLST_JunctionOutput(0)
            ' During setup the grid draws directly; on a refill redraw is off while rows are
            ' added, and it is turned back on near the end.
            If SetupOutput Then
                .Redraw = RedrawSettings.flexRDDirect
            Else
                .Redraw = RedrawSettings.flexRDNone
            End If
            ' Keeps only the header row, so each AddItem below appends junction N at row N.
            .Rows = 1
            If NumCol = 1 Then
                .Height = 15
                .Enabled = False
                Exit Sub
            End If

            'Sets the values for the arrays that will be used to build the string array for each row
            For JctID = 0 To NumJct
                JctString.Add(New StringBuilder)
            Next JctID

            ' Column 0 holds the junction label and columns 1 to NumParamsUsed hold the
            ' parameters.
            .Cols = NumParamsUsed + 1
            .Enabled = True
        End With

        'Sorts the array containing the names of the junction types
        For JctType = 1 To 29
            JctTypeText_Renamed(JctType) = JunctionTypeText(JctType)
            JctTypeNum(JctType) = JctType
        Next JctType
        Sort_String_Array_With_LongData(JctTypeText_Renamed, JctTypeNum, 29)
        ' set up the tab pages, one for each type of junction present
        If SetupOutput Then
            ' Hidden while its pages are cleared and rebuilt.
            With FORMOutput.TAB_JunctionOutput
                .Visible = False
                .TabPages.Clear()

                'Add All Junctions Tab
                Dim mytab As New AFTTabPage
                With mytab
                    .Name = "All_Junction_Table"
                    .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "All Junctions")
                    ' A tab's Tag holds the type number of the grid it shows: 0 for all junctions,
                    ' a type number for a per-type page, and a negative value for auxiliary pages.
                    ' The later grid loops test the Tag (> 0 or >= 0) to skip auxiliary pages.
                    ' Removal works by the Name instead.
                    .Tag = ToSTR(0)
                    Call .Controls.Add(FORMOutput.GRDLST_JunctionOutput.Item(0))
                    .BackColor = System.Drawing.SystemColors.Control
                End With

                FORMOutput.GRDLST_JunctionOutput.Item(0).InitAFTGrid(FORMOutput.Name, True)
                FORMOutput.GRDLST_JunctionOutput.Item(0).Dock = DockStyle.Fill
                .TabPages.Add(mytab)

                'Add Junction Losses
                Dim mytabx As New AFTTabPage
                With mytabx
                    .Name = "Junction_Loss_Table"
                    .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Multiple Losses")
                    ' A negative tag keeps this page out of the junction-grid loops below.
                    .Tag = ToSTR(-1)
                    Call .Controls.Add(FORMOutput.GRD_JunctionLoss)
                    .BackColor = System.Drawing.SystemColors.Control
                End With
                FORMOutput.GRD_JunctionLoss.Dock = DockStyle.Fill
                .TabPages.Add(mytabx)


                'Add Pump Constraints tab
                If IsAutomatedSizingUsedAny() Then
                    If PumpConstraints.NumConstraintSets > 0 Then
                        Dim mytab_cnst As New AFTTabPage
                        With mytab_cnst
                            .Name = "Pump_Constraints"
                            .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Pump Design Requirements")
                            .Tag = ToSTR(-317)
                            Call .Controls.Add(FORMOutput.GRDLST_JunctionConstraints(JunctionType.jcPump))
                        End With
                        FORMOutput.GRDLST_JunctionConstraints(JunctionType.jcPump).Dock = DockStyle.Fill
                        .TabPages.Add(mytab_cnst)
                    End If
                    If CVConstraints.NumConstraintSets > 0 Then
                        Dim mytab_cnst As New AFTTabPage
                        With mytab_cnst
                            .Name = "CV_Constraints"
                            .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CV Design Requirements")
                            .Tag = ToSTR(-309)
                            Call .Controls.Add(FORMOutput.GRDLST_JunctionConstraints(JunctionType.jcPRCV))
                        End With
                        FORMOutput.GRDLST_JunctionConstraints(JunctionType.jcPRCV).Dock = DockStyle.Fill
                        .TabPages.Add(mytab_cnst)
                    End If
                    If JctConstraints.NumConstraintSets > 0 Then
                        Dim mytab_cnst As New AFTTabPage
                        With mytab_cnst
                            .Name = "Jct_Constraints"
                            .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Jct Design Requirements")
                            .Tag = ToSTR(-300)
                            Call .Controls.Add(FORMOutput.GRDLST_JunctionConstraints(0))
                        End With
                        FORMOutput.GRDLST_JunctionConstraints(0).Dock = DockStyle.Fill
                        .TabPages.Add(mytab_cnst)
                    End If
                End If

                ' Always added here, and removed after AfterGrid when the source grid has fewer
                ' than two rows or columns.
                Dim mytab_li As New AFTTabPage
                With mytab_li
                    .Name = "Database_Sources"
                    .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Library Sources")
                    .Tag = ToSTR(-5)
                    Call .Controls.Add(FORMOutput.GRD_JunctionDBSource)
                    .BackColor = System.Drawing.SystemColors.Control
                End With
                FORMOutput.GRD_JunctionDBSource.Dock = DockStyle.Fill
                .TabPages.Add(mytab_li)

                'Sets the values for and adds a tab page for each type of junction
                For JctTypeCtrl = 1 To 29
                    If IsJctTypeValidForApp(JctTypeNum(JctTypeCtrl)) Then
                        Dim tab As New AFTTabPage
                        Dim NewName As String

                        If IsAtleastOneShown(JctTypeNum(JctTypeCtrl), 3) Then
                            ' The page Name comes from the untranslated type text with spaces
                            ' turned into underscores. Only the visible Text is translated.
                            NewName = JctTypeText_Renamed(JctTypeCtrl) & "_Table"
                            NewName = ReplaceStringWithString(NewName, " ", "_", False)
                            With tab
                                .Name = NewName
                                .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_TYPE, JctTypeText_Renamed(JctTypeCtrl))
                                .Tag = ToSTR(JctTypeNum(JctTypeCtrl))
                                Call .Controls.Add(FORMOutput.GRDLST_JunctionOutput.Item(JctTypeNum(JctTypeCtrl)))
                                .BackColor = System.Drawing.SystemColors.Control
                            End With

                            FORMOutput.GRDLST_JunctionOutput.Item(JctTypeNum(JctTypeCtrl)).InitAFTGrid(FORMOutput.Name, True)
                            FORMOutput.GRDLST_JunctionOutput.Item(JctTypeNum(JctTypeCtrl)).Dock = DockStyle.Fill
                            .TabPages.Add(tab)

                            'Initializes the grid
                            FORMOutput.GRDLST_JunctionOutput.Item(JctTypeNum(JctTypeCtrl)).Clear()
                            FORMOutput.GRDLST_JunctionOutput.Item(JctTypeNum(JctTypeCtrl)).Cols = NumParamsUsed + 1
                            FORMOutput.GRDLST_JunctionOutput.Item(JctTypeNum(JctTypeCtrl)).Rows = 1
                            If SetupOutput Then
                                FORMOutput.GRDLST_JunctionOutput.Item(JctTypeNum(JctTypeCtrl)).Redraw = RedrawSettings.flexRDDirect
                            Else
                                FORMOutput.GRDLST_JunctionOutput.Item(JctTypeNum(JctTypeCtrl)).Redraw = RedrawSettings.flexRDNone
                            End If
                        End If
                    End If
                Next JctTypeCtrl
            End With
        Else
            ' On a refill the pages already exist. Only the per-type grids (Tag > 0) need cutting
            ' back to the header row, because the all-junctions grid was reset above.
            For TabNum = 0 To FORMOutput.TAB_JunctionOutput.TabPages.Count - 1
                JctTypeCtrl = CInt(FORMOutput.TAB_JunctionOutput.TabPages.Item(TabNum).Tag)
                If JctTypeCtrl > 0 Then
                    FORMOutput.GRDLST_JunctionOutput.Item(JctTypeCtrl).Rows = 1
                End If
            Next TabNum
        End If

        'Sets the values for the array of output parameters based on whether the parameter is a text string.
        For Col = 1 To NumParamsUsed
            ' Text-only parameters come from the input data as strings indexed by junction number
            ' and are appended unformatted.
            If JctOutputParams(JctOutputParamUsed(Col)).TextOnlyOutput Then
                Dim TextToAdd() As String
                ReDim TextToAdd(NumJct)
                GetJctInputVars(TextToAdd, JctOutputParamUsed(Col), -1, -1)
                For JctID = 1 To NumJct
                    JctString.Item(JctID).Append(TextToAdd(JctID) & vbTab)
                Next JctID
            Else
                ' Numeric values at or below the value returned by GetSpecialOutputFlags(0, True)
                ' are flag codes, not results. They are shown as the text from
                ' GetSpecialOutputText; anything above that is formatted as a number.
                ReDim JctOut(NumJct)
                ' true say that the special condition flags are to be set if not already set for text suppressed values
                Call GetJctOutputVars(JctOut, JctOutputParamUsed(Col), JctDisplayUnits(Col), -1, True,
                                      TimeStep, MultiScen_DispMultiScenOutputs, 3, CallFromRun)
                Call Find_MaxMin_AbsoluteValues_In_Array(JctOut, NumJct, MinAbsVal, MaxAbsVal)
                For JctID = 1 To NumJct
                    If JctOut(JctID) > GetSpecialOutputFlags(0, True) Then
                        'A regular value was computed, so format the value for the output text.
                        Call JctString.Item(JctID).Append(FormattedNumber(JctOut(JctID), MinAbsVal, MaxAbsVal,
                                                                          OutputData.Digits)).Append(vbTab)
                    Else
                        Call JctString.Item(JctID).Append(GetSpecialOutputText(JctOut(JctID))).Append(vbTab)
                    End If
                Next JctID
            End If
        Next Col
        ' Clears any error state left in the Err object by the calls above.
        Call Err.Clear()

        ' Indices 0 to 29 cover every junction type number from 1 to 29.
        ReDim JctCount(29)

        'Loops through all the junctions and adds the values to the output grids
        With FORMOutput.GRDLST_JunctionOutput(0)
            .Tag = FORMOutput.GridTagJct
            ' Row text is the junction label, a tab, then the parameter cells built above. The
            ' same string goes into both the all-junctions grid and the per-type grid.
            For JctID = 1 To NumJct
                Dim row_text As String = GetRowTextWithSpclCondSymbol(objtypesEnum.objtypeJct, JctID,
                                                                      MultiScen_DispMultiScenOutputs, TimeStep) &
                                         vbTab & JctString(JctID).ToString

                .AddItem(row_text)
                .InitCellDataStructForRow(JctID)
                ' RowData keeps the junction's object index for the current scenario. The outline
                ' pass later compares it between adjacent rows.
                CurrentJctIndex = MSJctOutput.CurrentScenarioObjIndex(JctID)
                .RowData(JctID) = CurrentJctIndex

                ' Colours columns 1 to NumParamsUsed of the new row: by the row's scenario in
                ' multi-scenario modes, otherwise white.
                If MultiScen_ShowAllabsData Then
                    SpecialCondColor = MSOutputScenarioColor(MSJctOutput.MSOutScenIndex(JctID))
                    SetGridCellColor(FORMOutput.GRDLST_JunctionOutput(0), SpecialCondColor, JctID, 1, JctID, NumParamsUsed)
                Else
                    SetGridCellColor(FORMOutput.GRDLST_JunctionOutput(0), Color.White, JctID, 1, JctID, NumParamsUsed)
                End If
                ' The junction type comes from the object found through the scenario index, and
                ' picks which per-type grid also gets this row. That grid's new row is .Rows - 1,
                ' the row just appended.
                JctType = JctObj(CurrentJctIndex).JctType
                JctCount(JctType) = JctCount(JctType) + 1

                With FORMOutput.GRDLST_JunctionOutput.Item(JctType)
                    .AddItem(row_text)
                    .InitCellDataStructForRow(JctCount(JctType))
                    .RowData(.Rows - 1) = CurrentJctIndex

                    If MultiScen_ShowAllabsData Then
                        SpecialCondColor = MSOutputScenarioColor(MSJctOutput.MSOutScenIndex(JctID))
                        SetGridCellColor(FORMOutput.GRDLST_JunctionOutput(JctType), SpecialCondColor, .Rows - 1, 1,
                                         .Rows - 1, NumParamsUsed)
                    Else
                        SetGridCellColor(FORMOutput.GRDLST_JunctionOutput(JctType), Color.White, .Rows - 1, 1,
                                         .Rows - 1, NumParamsUsed)
                    End If

                End With
            Next JctID
        End With

        'Loops through each tab page in the tab layout and sets additional values
        For TabNum = 0 To FORMOutput.TAB_JunctionOutput.TabPages.Count - 1
            JctTypeCtrl = CInt(FORMOutput.TAB_JunctionOutput.TabPages.Item(TabNum).Tag)
            If JctTypeCtrl >= 0 Then
                With FORMOutput.GRDLST_JunctionOutput(JctTypeCtrl)
                    If JctTypeCtrl = 0 Then
                        .Tag = FORMOutput.GridTagJct
                    Else
                        .Tag = CStr(FORMOutput.GridTag_Renamed(JctTypeCtrl))
                    End If

                    'Records whether the parameter columns are text only cells or numeric cells
                    .ColData(0) = 0
                    If JctTypeCtrl = 0 Then
                        ' Without a time step the corner cell reads just "Jct". With one, it has
                        ' three lines: the time label, the current time text and "Jct".
                        If TimeStep < 0 Then
                            .TextMatrix(0, 0) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL,
                                                                          "Jct")
                        Else
                            Dim time_text As String = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL,
                                                                                "Time") & ":"
                            time_text = time_text & vbCrLf & FORMOutput.CurrentTimeText(TimeStep, False)
                            time_text = time_text & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL,
                                                                                       "Jct")
                            .TextMatrix(0, 0) = time_text
                        End If
                    ElseIf TimeStep < 0 Then
                        Dim TmpHeader1 As String = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_TYPE,
                                                                             JunctionTypeText(JctTypeCtrl))
                        ' A long type name is split over two lines; the second line is added only
                        ' when SplitTextInTwo returns one.
                        SplitTextInTwo(TmpHeader1, HeaderLine1, HeaderLine2)
                        TmpHeader1 = HeaderLine1
                        If Not String.IsNullOrEmpty(HeaderLine2) Then
                            TmpHeader1 = TmpHeader1 & vbCrLf & HeaderLine2
                        End If
                        .TextMatrix(0, 0) = TmpHeader1
                    Else
                        Dim time_text As String = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Time") & ":"
                        time_text = time_text & vbCrLf & FORMOutput.CurrentTimeText(TimeStep, False)
                        time_text = time_text & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_TYPE,
                                                      JunctionTypeText(JctTypeCtrl))
                        .TextMatrix(0, 0) = time_text
                    End If

                    'Sets the required headers
                    CurrentJctIndex = 0

                    For Col = 1 To NumParamsUsed
                        .Col = Col
                        .Row = 0
                        If JctTypeCtrl = 0 Then
                            ' Header text is written only during setup; a refill keeps the
                            ' existing headers. NO_WRAP gives a single-line header, otherwise a
                            ' three-line one. Per-type grids copy the all-junctions header for the
                            ' same column.
                            If (SetupOutput And OutputData.WrapHeaders = HeaderWrapEnum.headwrapNO_WRAP) Then
                                .Text = JctOutputParams(JctOutputParamUsed(Col)).HeaderText(JctDisplayUnits(Col))
                            ElseIf SetupOutput Then
                                .Text = JctOutputParams(JctOutputParamUsed(Col)).HeaderText3Lines(
                                    JctDisplayUnits(Col))
                            End If
                        Else
                            If SetupOutput Then .TextMatrix(0, Col) = FORMOutput.GRDLST_JunctionOutput(0).TextMatrix(0, Col)
                        End If
                        ' Widths are resized on every call, so a refill fits the new values too.
                        .AutoSizeCol(Col)
                    Next Col

                    'Formats the cells for alignment
                    If MultiScen_ShowAllabsData Then
                        SetGridColAlignment(FORMOutput.GRDLST_JunctionOutput.Item(JctTypeCtrl), C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, 0, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
                        .Row = 0
                        .Col = 0
                    Else
                        SetGridColAlignment(FORMOutput.GRDLST_JunctionOutput.Item(JctTypeCtrl), C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom, 0, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
                    End If

                    If MultiScen_ShowAllabsData Then
                        Call .AutoSizeCol(0)
                        .ColWidth(0) = .ColWidth(0) + 20
                    Else
                        Call .AutoSizeCol(0)
                    End If

                    ' Numeric columns are right-aligned and text-only columns left-aligned.
                    ' ColData then records the unit index used for that column's display units.
                    For Col = 1 To NumParamsUsed
                        If Not JctOutputParams(JctOutputParamUsed(Col)).TextOnlyOutput Then
                            SetGridColAlignment(FORMOutput.GRDLST_JunctionOutput.Item(JctTypeCtrl), C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, Col, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                        Else
                            SetGridColAlignment(FORMOutput.GRDLST_JunctionOutput.Item(JctTypeCtrl), C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, Col, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                        End If

                        With JctOutputParams(JctOutputParamUsed(Col))
                            If .UnitType >= 0 Then
                                UnitIndex = GetUnitIndex(.UnitType, JctDisplayUnits(Col))
                            Else
                                UnitIndex = -1
                            End If
                        End With
                        .ColData(Col) = UnitIndex
                    Next Col

                    ' A row whose RowData differs from the row above starts a new outlined group:
                    ' it is marked as a subtotal row and gets a top border. Example: RowData
                    ' values 5, 5, 7 start groups at rows 1 and 3, while row 2 is not a subtotal.
                    If MultiScen_ShowAllabsData Then
                        For JctID = 1 To .Rows - 1
                            If CurrentJctIndex <> .RowData(JctID) Then  'it IS possible, for example, to have the first junction in one scen, nothing in second, then many in third
                                .OutlineCol = 0
                                .OutlineBar = OutlineBarSettings.flexOutlineBarSimple
                                .IsSubtotal(JctID) = True
                                Call .DrawTopBorder(JctID, 0, JctID, NumParamsUsed, 1)
                            Else
                                .IsSubtotal(JctID) = False
                            End If
                            CurrentJctIndex = CInt(.RowData(JctID))
                        Next JctID

                    End If

                    ' Row and Col of -1 clear the current cell, then the view scrolls back to the
                    ' first data row and column.
                    .Row = -1
                    .Col = -1
                    .TopRow = 1
                    .LeftCol = 1
                End With

            End If
        Next TabNum

        ' On a refill redraw was suspended while rows were added; it is turned back on here for
        ' every junction grid, all-junctions grid included.
        If Not SetupOutput Then
            For TabNum = 0 To FORMOutput.TAB_JunctionOutput.TabPages.Count - 1
                JctTypeCtrl = CInt(FORMOutput.TAB_JunctionOutput.TabPages.Item(TabNum).Tag)
                If JctTypeCtrl >= 0 Then
                    FORMOutput.GRDLST_JunctionOutput(JctTypeCtrl).Redraw = RedrawSettings.flexRDDirect
                End If
            Next TabNum
        End If

        ' The loss grid is filled only in selected-scenario mode or when the current scenario is
        ' shown, and only if one of the three listed parameter IDs is used. Otherwise, during
        ' setup, the loss tab is removed. A refill leaves the tab as it was.
        If OutputData.MultiScenDisplay = MultiScenDispType.multiScenSelectedScens OrElse
                    IsCurrentScenarioOutputDisplayed() Then
            If Output_Mod.IsJctOutputParameterUsed(6) Or
               Output_Mod.IsJctOutputParameterUsed(11) Or
               Output_Mod.IsJctOutputParameterUsed(38) Then
                PrintJunctionLossToGrid(SetupOutput, TimeStep)
            ElseIf SetupOutput Then ' remove tab
                Call RemoveTabFromTabStrip(FORMOutput.TAB_JunctionOutput, "Junction_Loss_Table")
                FORMOutput.GRD_JunctionLoss.Visible = False
            End If
        End If

' Also reached when no parameters were chosen. The transient tab stays only for transient analysis
' with transient parameters and no solver error, and its data is filled only during setup. In
' every other case the tab is removed.
AfterGrid:
        'Disply Junction Transient Data
        If (FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS) And (OutputData.NumJctTransParamsUsed > 0) And (TransientSolverError = SolverErrorEnum.NO_ERRORS) Then
            If SetupOutput Then DispJctTransientData()
        Else
            Call RemoveTabFromTabStrip(FORMOutput.TAB_JunctionOutput, "Junction_Transient_Data")
            FORMOutput.GRD_JunctionTransient.Visible = False
        End If

        'Displays Constraint output if necessary.

        If IsAutomatedSizingUsedAny() Then
            Call DispJctOptOutput(JunctionType.jcPump, JctIndexFromRow)
            Call DispJctOptOutput(JunctionType.jcPRCV, JctIndexFromRow)
        End If

        ' Each constraint grid is filled, then removed by its page Name if it lacks a data row or
        ' a data column. The names match those given to the pages during setup.
        If IsAutomatedSizingUsedAny() Then
            Call DispJctConstraintOutput(JunctionType.jcPump, JctIndexFromRow)
            With FORMOutput.GRDLST_JunctionConstraints(JunctionType.jcPump)
                If (.Rows < 2) Or (.Cols < 2) Then
                    Call RemoveTabFromTabStrip(FORMOutput.TAB_JunctionOutput, "Pump_Constraints")
                    .Visible = False
                End If
            End With

            Call DispJctConstraintOutput(JunctionType.jcPRCV, JctIndexFromRow)
            With FORMOutput.GRDLST_JunctionConstraints(JunctionType.jcPRCV)
                If (.Rows < 2) Or (.Cols < 2) Then
                    Call RemoveTabFromTabStrip(FORMOutput.TAB_JunctionOutput, "CV_Constraints")
                    .Visible = False
                End If
            End With

            Call DispJctConstraintOutput(0, JctIndexFromRow)  'post processor generated constraints
            With FORMOutput.GRDLST_JunctionConstraints(0)
                If (.Rows < 2) Or (.Cols < 2) Then
                    Call RemoveTabFromTabStrip(FORMOutput.TAB_JunctionOutput, "Jct_Constraints")
                    .Visible = False
                End If
            End With
        End If

        ' The library-source grid follows the same rule: it is filled, then hidden and its tab
        ' removed when it has fewer than two rows or columns.
        Call DisplayJctDBSources(JctIndexFromRow)
        With FORMOutput.GRD_JunctionDBSource
            If (.Rows < 2) Or (.Cols < 2) Then
                Call RemoveTabFromTabStrip(FORMOutput.TAB_JunctionOutput, "Database_Sources")
                .Visible = False
            End If
        End With
End Sub

End Module
