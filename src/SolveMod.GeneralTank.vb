' Builds or refreshes the reservoir summary table on the general output form, with one row per
' entry in MSTankSumOutput and one column per selected tank summary parameter. DispGenTankData
' fetches each parameter's values for all rows into an array, formats them, and appends them to a
' tab-separated string per row. In setup mode it adds the tab page and lays out the grid, then
' writes each row cell by cell; otherwise it overwrites existing rows through the grid's Clip. It
' then writes headers, column alignment and unit indexes, and finally adds or removes the
' transient reservoir tab. Option Compare Text makes string comparisons in this file
' case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Text
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Classic

Partial Module SolveMod

    ''' <summary>
    ''' SetupOutput True creates the tab page and resizes the grid; False only rewrites the text of
    ''' an already built grid. A negative TimeStep (default -1) gives a plain header cell, while
    ''' zero or more adds the current time to it.
    ''' </summary>
    Private Sub DispGenTankData(Optional ByRef SetupOutput As Boolean = True, Optional ByRef TimeStep As Integer = -1)

        '*** sets up or displays data in the General Output form TABLE on
        '*** General/Tank Summary Page for Tanks

        Dim pNumParamsUsed As Integer
        Dim NumRowsTotalTanks As Integer
        Dim NumGridRows As Integer
        Dim TankParamID() As Integer
        Dim TankParamUnitsStr() As String
        Dim pColVar As Integer
        Dim pMaxValue As Double
        Dim pMinValue As Double

        Dim AddMultiScen As Boolean
        Dim ColorGridResults As Boolean

        Dim UnitIndex As Integer
        ' A zero MultiScenDisplay means single-scenario display, so row labels carry no scenario
        ' and rows are neither colored nor grouped; any other value turns both on.
        If OutputData.MultiScenDisplay = 0 Then
            AddMultiScen = False
            ColorGridResults = False
        Else
            AddMultiScen = True
            ColorGridResults = True
        End If

        ' Reading only from the output file forces scenario row labels but leaves coloring as set
        ' above.
        If UseOutputFileOnly Then AddMultiScen = True

        ' With no tanks in the model nothing runs, including the transient tab handling at the
        ' end.
        If ComponentData.NumberOfComponentTypes(objtypesEnum.objtypeTank) = 0 Then

            Exit Sub
        End If

        Dim pScen As Integer
        Dim pScenObjs() As Integer

        Dim pObjIndex As Integer

        Dim pCurrentTimeStr As String
        Dim gridSummary As Output_Form.SummaryGrid

        ' With no parameters selected the grid work is skipped, but the transient tab handling
        ' below still runs.
        If OutputData.NumTankSumParamsUsed = 0 Then
        Else

            GlobalDeclarations.FORMMDI.displayStatus("Preparing Output -- Reservoir Results")
            System.Windows.Forms.Application.DoEvents()

            ' Arrays are 1-based with index 0 unused, so parameter n lands in grid column n;
            ' column 0 holds the row label. For example, three parameters fill indices 1 to 3 and
            ' grid columns 1 to 3.
            ReDim TankParamID(OutputData.NumTankSumParamsUsed)
            ReDim TankParamUnitsStr(OutputData.NumTankSumParamsUsed)
            pNumParamsUsed = 0
            For pColVar = 1 To OutputData.NumTankSumParamsUsed
                pNumParamsUsed += 1
                TankParamID(pNumParamsUsed) = OutputData.DisplayOrderTankSum(pColVar).ParamID
                TankParamUnitsStr(pNumParamsUsed) = OutputData.DisplayOrderTankSum(pColVar).OutputDisplayUnits
                ' Each display order entry records the grid column that now shows it.
                OutputData.DisplayOrderTankSum(pColVar).GridColumn = pNumParamsUsed
            Next pColVar

            ' An empty row list exits here, which also skips the transient tab handling.
            NumRowsTotalTanks = MSTankSumOutput.NumItems
            If NumRowsTotalTanks = 0 Then
                Exit Sub
            End If

            ' pScenObjs(i) is the object index for grid row i, again 1-based.
            ReDim pScenObjs(NumRowsTotalTanks)
            For pScen = 1 To NumRowsTotalTanks
                pScenObjs(pScen) = MSTankSumOutput.Item(pScen)
            Next pScen

            ' One extra row for the header at row 0.
            NumGridRows = NumRowsTotalTanks + 1
            If NumRowsTotalTanks = 0 Then
                Exit Sub
            End If



            ' A builder is also created for index 0 so builder indexes match row numbers.
            Dim SummaryStringBuilder As List(Of System.Text.StringBuilder) = New List(Of StringBuilder)
            For ScenIdx = 0 To NumRowsTotalTanks
                SummaryStringBuilder.Add(New StringBuilder())
            Next

            For pParamIndex = 1 To pNumParamsUsed
                'get each scenarios value for the parameter
                If ComponentData.TankSumOutputParams(TankParamID(pParamIndex)).TextOnlyOutput Then
                    Dim ArryForSummaries(NumRowsTotalTanks) As String
                    GetTankSumTextOnlyVars(NumRowsTotalTanks, pScenObjs, ArryForSummaries, TankParamID(pParamIndex), -1)
                    For pScenIndex = 1 To NumRowsTotalTanks
                        'the parent call needs to append
                        SummaryStringBuilder(pScenIndex).Append(ArryForSummaries(pScenIndex)).Append(vbTab)
                    Next
                Else
                    Dim ArryForSummaries(NumRowsTotalTanks) As Double
                    GetTankSumOutputVars(NumRowsTotalTanks, pScenObjs, ArryForSummaries, TankParamID(pParamIndex), TankParamUnitsStr(pParamIndex), -1, True, TimeStep, AddMultiScen)
                    ' The smallest and largest absolute values across all rows are passed to
                    ' FormattedNumber, so each value is formatted against the range of its column.
                    Find_MaxMin_AbsoluteValues_In_Array(ArryForSummaries, NumRowsTotalTanks, pMinValue, pMaxValue)
                    For pScenIndex = 1 To NumRowsTotalTanks
                        pObjIndex = pScenObjs(pScenIndex)
                        ' Values not above GetSpecialOutputFlags(0, True) are shown as the text
                        ' from GetSpecialOutputText rather than as numbers.
                        If ArryForSummaries(pScenIndex) > GetSpecialOutputFlags(0, True) Then
                            SummaryStringBuilder(pScenIndex).Append(FormattedNumber(ArryForSummaries(pScenIndex), pMinValue, pMaxValue, OutputData.Digits)).Append(vbTab)
                        Else
                            SummaryStringBuilder(pScenIndex).Append(GetSpecialOutputText(ArryForSummaries(pScenIndex))).Append(vbTab)
                        End If
                    Next
                End If
            Next
            ' Clears any error state left by the calls above.
            Err.Clear()

            ' The new tab page hosts summary grid 7 and is created only in setup mode.
            If SetupOutput = True Then
                With GlobalDeclarations.FORMOutput.TAB_GeneralOutput
                    Dim TankTabPage As New AFTTabPage
                    With TankTabPage
                        .Name = "Reservoir_Summary"
                        .Text = LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupTANK_INFO, "Reservoir Summary", "", "", "", "", "", "")
                        .Tag = GlobalDeclarations.FORMOutput.GridTagSummary(7)
                        .Controls.Add(GlobalDeclarations.FORMOutput.GRDLST_Summary(7))
                        .BackColor = System.Drawing.SystemColors.Control
                    End With
                    .TabPages.Add(TankTabPage)
                End With
            End If
            gridSummary = GlobalDeclarations.FORMOutput.GRDLST_Summary(Output_Form.SummaryGridEnum.grdSummaryTank)
            If SetupOutput = True Then
                gridSummary.Visible = False
                gridSummary.Clear()
                gridSummary.Tag = GlobalDeclarations.FORMOutput.GridTagSummary(7)
                gridSummary.Dock = System.Windows.Forms.DockStyle.Fill
                gridSummary.InitAFTGrid(GlobalDeclarations.FORMOutput.Name, True)
                pObjIndex = 0
                ' Shrinking to the header row first drops rows left from an earlier display before
                ' growing to NumGridRows.
                gridSummary.Rows = 1
                gridSummary.Rows = NumGridRows
                gridSummary.Cols = pNumParamsUsed + 1
            End If
            For pScenIndex = 1 To NumRowsTotalTanks
                If SetupOutput = True Then
                    ' Setup mode prepends the row label to the row string, then assigns the whole
                    ' tab-separated text across cells 0 to Cols-1 of that row.
                    SummaryStringBuilder(pScenIndex).Insert(0, GetRowTextWithSpclCondSymbol(objtypesEnum.objtypeTankSummary, pScenIndex, AddMultiScen, TimeStep) & vbTab)
                    gridSummary.Cell(CellPropertySettings.flexcpText, pScenIndex, 0, pScenIndex, gridSummary.Cols - 1) = SummaryStringBuilder.Item(pScenIndex).ToString()
                    gridSummary.InitCellDataStructForRow(pScenIndex)
                Else
                    ' Refresh mode selects columns 0 to pNumParamsUsed of the row and assigns
                    ' Clip, which spreads the tab-separated text over the selection. The label is
                    ' added here because the builders do not hold it in this mode.
                    gridSummary.Row = pScenIndex
                    gridSummary.RowSel = pScenIndex
                    gridSummary.Col = 0
                    gridSummary.ColSel = pNumParamsUsed
                    gridSummary.Clip = GetRowTextWithSpclCondSymbol(objtypesEnum.objtypeTankSummary, pScenIndex, AddMultiScen, TimeStep) & vbTab & SummaryStringBuilder.Item(pScenIndex).ToString()
                End If
                ' RowData keeps the current scenario object index, which the grouping pass below
                ' compares between rows.
                gridSummary.RowData(pScenIndex) = MSTankSumOutput.CurrentScenarioObjIndex(pScenIndex)
            Next

            For pScenIndex = 1 To NumRowsTotalTanks
                ' Data columns 1 to pNumParamsUsed take the row's scenario color in multi-scenario
                ' mode and white otherwise.
                If ColorGridResults Then
                    SetGridCellColor(GlobalDeclarations.FORMOutput.GRDLST_Summary(Output_Form.SummaryGridEnum.grdSummaryTank), MSOutputScenarioColor(MSTankSumOutput.MSOutScenIndex(pScenIndex)), pScenIndex, 1, pScenIndex, pNumParamsUsed)
                Else
                    SetGridCellColor(GlobalDeclarations.FORMOutput.GRDLST_Summary(Output_Form.SummaryGridEnum.grdSummaryTank), System.Drawing.Color.White, pScenIndex, 1, pScenIndex, pNumParamsUsed)
                End If
                If ColorGridResults Then
                    ' A row whose RowData differs from the previous row's starts a new group,
                    ' marked as a subtotal for the outline bar and given a top border. With
                    ' RowData 4, 4, 7 and pObjIndex starting at 0, rows 1 and 3 start groups.
                    If pObjIndex <> gridSummary.RowData(pScenIndex) Then
                        gridSummary.OutlineCol = 0
                        gridSummary.OutlineBar = OutlineBarSettings.flexOutlineBarSimple
                        gridSummary.IsSubtotal(pScenIndex) = True
                        gridSummary.DrawTopBorder(pScenIndex, 0, pScenIndex, pNumParamsUsed, 1)
                    Else
                        gridSummary.IsSubtotal(pScenIndex) = False
                    End If
                    pObjIndex = CInt(gridSummary.RowData(pScenIndex))
                End If
            Next
            ' A grid with only the header row has nothing to show, so the tab is removed and the
            ' transient handling is skipped.
            If gridSummary.Rows = 1 Then
                RemoveTabFromTabStrip(GlobalDeclarations.FORMOutput.TAB_GeneralOutput, "Reservoir_Summary")
                Exit Sub
            End If
            gridSummary.Row = 0
            gridSummary.Col = 0
            ' Header cell at row 0, column 0: just the "Jct" label, or with a time step, "Time:",
            ' the current time text and "Jct" on separate lines.
            If TimeStep < 0 Then
                gridSummary.Text = LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Jct", "", "", "", "", "", "")
            Else
                pCurrentTimeStr = LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Time", "", "", "", "", "", "") & ":"
                pCurrentTimeStr = pCurrentTimeStr & vbNewLine & GlobalDeclarations.FORMOutput.CurrentTimeText(TimeStep, False)
                pCurrentTimeStr = pCurrentTimeStr & vbNewLine & LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Jct", "", "", "", "", "", "")
                gridSummary.Text = pCurrentTimeStr
            End If
            ' WrapHeaders 0 gives single-line headers, and any other value gives three-line
            ' headers. Each column is autosized after its header is set.
            For pColIndex = 1 To pNumParamsUsed
                gridSummary.Col = pColIndex
                gridSummary.Row = 0
                If OutputData.WrapHeaders = 0 Then
                    gridSummary.Text = ComponentData.TankSumOutputParams(TankParamID(pColIndex)).HeaderText(TankParamUnitsStr(pColIndex))
                Else
                    gridSummary.Text = ComponentData.TankSumOutputParams(TankParamID(pColIndex)).HeaderText3Lines(TankParamUnitsStr(pColIndex))
                End If
                gridSummary.AutoSizeCol(pColIndex)
                ' Numeric columns align right-bottom and text-only columns left-bottom, with
                ' CenterTop passed as the second alignment.
                If Not ComponentData.TankSumOutputParams(TankParamID(pColIndex)).TextOnlyOutput Then
                    SetGridColAlignment(GlobalDeclarations.FORMOutput.GRDLST_Summary(Output_Form.SummaryGridEnum.grdSummaryTank), TextAlignEnum.RightBottom, pColIndex, 1, TextAlignEnum.CenterTop)
                Else
                    SetGridColAlignment(GlobalDeclarations.FORMOutput.GRDLST_Summary(Output_Form.SummaryGridEnum.grdSummaryTank), TextAlignEnum.LeftBottom, pColIndex, 1, TextAlignEnum.CenterTop)
                End If
                With ComponentData.TankSumOutputParams(TankParamID(pColIndex))
                    ' A negative UnitType means the parameter has no unit, and ColData gets -1.
                    ' Otherwise ColData gets the index of the display unit within that unit type.
                    If .UnitType >= 0 Then
                        UnitIndex = GetUnitIndex(.UnitType, TankParamUnitsStr(pColIndex))
                    Else
                        UnitIndex = -1
                    End If
                End With
                gridSummary.ColData(pColIndex) = UnitIndex
            Next pColIndex
            ' Row label column alignment is set only in setup mode: left in multi-scenario mode,
            ' centered otherwise.
            If SetupOutput = True Then
                If ColorGridResults Then
                    SetGridColAlignment(GlobalDeclarations.FORMOutput.GRDLST_Summary(Output_Form.SummaryGridEnum.grdSummaryTank), TextAlignEnum.LeftBottom, 0, 1, TextAlignEnum.CenterCenter)
                Else
                    SetGridColAlignment(GlobalDeclarations.FORMOutput.GRDLST_Summary(Output_Form.SummaryGridEnum.grdSummaryTank), TextAlignEnum.CenterBottom, 0, 1, TextAlignEnum.CenterCenter)
                End If
            End If
            gridSummary.Col = 0
            ' In multi-scenario mode the label column gets 20 more than its autosized width.
            If ColorGridResults Then
                gridSummary.AutoSizeCol(0)
                gridSummary.ColWidth(0) = gridSummary.ColWidth(0) + 20
            Else
                gridSummary.AutoSizeCol(0)
            End If
            ' Clears the current cell, scrolls to the first data row and column, shows the grid
            ' and drops the local grid reference.
            gridSummary.Row = -1
            gridSummary.Col = -1
            gridSummary.TopRow = 1
            gridSummary.LeftCol = 1
            gridSummary.Visible = True
            gridSummary = Nothing

        End If

        ' The transient reservoir tab is built only for an XTS transient analysis with no solver
        ' error, and only in setup mode. In any other analysis or error state the tab is removed.
        If GlobalDeclarations.FORMMDI.AnalysisType = GlobalDeclarations.analysisTypeEnum.analysisTypeTransientXTS And TransientSolverError = SolveMod.SolverErrorEnum.NO_ERRORS Then
            If SetupOutput Then
                DispGenTankTransientData()
            End If
        Else
            RemoveTabFromTabStrip(GlobalDeclarations.FORMOutput.TAB_GeneralOutput, "Reservoir_Transient")
        End If


    End Sub

End Module
