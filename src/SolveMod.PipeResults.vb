Option Compare Text

Partial Module SolveMod

#Region "Member Variablers"

#End Region

#Region "Pipe Results"
    ''' <summary>
    ''' Fills the pipe grid with one row per pipe, or one per pipe and scenario when scenarios are
    ''' shown. SetupOutput True clears the output controls, builds the tabs and writes headers.
    ''' False only refreshes the values with redraw off. TimeStep below zero gives a plain "Pipe"
    ''' header; a TimeStep of zero or less also reinitialises the grid.
    ''' </summary>
    Private Sub DispPipeResults(Optional ByRef SetupOutput As Boolean = True, Optional ByRef TimeStep As Integer = -1)
        Dim SpclCondSym As String
        Dim RowTxt As New List(Of System.Text.StringBuilder) 'note that this is 1-based in the loop below to calc the values
        Dim Val() As Double
        Dim Mx, Mn As Double
        Dim Col(), Row, RowCnt, ColCnt, NumPipes As Integer
        Dim txt As String
        Dim ParamCol(), ParamCnt As Integer
        Dim parm As Integer
        Dim unit_Renamed As Integer
        Dim ScenarioNum, LastScenario As Integer
        Dim ShowScenarios, BuildScenLegend As Boolean
        Dim ScenarioColor As Color
        If SetupOutput Then FORMOutput.ClearFormOutputCtrls(2)

        'check if we will be showing all of the multiscenario runs or just the current one
        If ComponentData.OutputData.MultiScenDisplay = 0 Then
            ShowScenarios = False
            BuildScenLegend = False
        Else
            ShowScenarios = True
            BuildScenLegend = True
        End If

        'if only exporting output chnage display to true
        If UseOutputFileOnly Then ShowScenarios = True

        'Display the pipe results
        If ComponentData.OutputData.NumPipeParamsUsed = 0 Then GoTo x 'skip the pipe table if no output
        FORMMDI.displayStatus("Preparing Output -- Pipe Results")
        Application.DoEvents()

        Dim ParamCnt2, Param(), ParamCol2 As Integer
        Dim ParamTxt(), Units(), ParamTxt2, Units2() As String
        ReDim Param(ComponentData.OutputData.NumPipeParamsUsed)
        ReDim ParamTxt(ComponentData.OutputData.NumPipeParamsUsed)
        For parm = 1 To ComponentData.OutputData.NumPipeParamsUsed
            Select Case ComponentData.OutputData.DisplayOrderPipe(parm).ParamID
                Case OutputTypeEnumPipe.outpipeGPM_Fluid_Name, OutputTypeEnumPipe.outpipeGridDirection
                    ' GridColumn 0 marks a parameter that gets no column in this grid.
                    ComponentData.OutputData.DisplayOrderPipe(parm).GridColumn = 0 'put taulookup at zero
                    'skip the heat tranfer params
                Case OutputTypeEnumPipe.outpipeOuterHADTCoeff To OutputTypeEnumPipe.outpipeAsphltCntAbv212F,
                     OutputTypeEnumPipe.outpipeAsphltCntBlw212F
                    ComponentData.OutputData.DisplayOrderPipe(parm).GridColumn = 0 'put taulookup at zero
                Case Else
                    ' Param and ParamTxt are 1-based with slot 0 unused. They are sized to
                    ' NumPipeParamsUsed, so ParamCnt cannot run past their bound.
                    ParamCnt += 1 'count of params added to the grid
                    Param(ParamCnt) = ComponentData.OutputData.DisplayOrderPipe(parm).ParamID
                    ParamTxt(ParamCnt) = ComponentData.OutputData.DisplayOrderPipe(parm).OutputDisplayUnits
                    ComponentData.OutputData.DisplayOrderPipe(parm).GridColumn = ParamCnt 'set equal to the number added
            End Select
        Next parm

        'Figure out which columns the output parameters should go into
        NumPipes = MSPipeOutput.NumItems
        ' Leaving here skips every step after label x, so the transient, heat transfer, slurry,
        ' design requirement and library source tabs are not updated when there are no pipe rows.
        If NumPipes = 0 Then Exit Sub
        LastScenario = NumPipes + 1

        ' With nothing to place in the grid, the table is skipped but the other result tabs are
        ' still handled at x.
        If ParamCnt = 0 Then
            GoTo x
        End If
        'display the pipe output
        With FORMOutput.GRD_PipeOutput
            .Tag = FORMOutput.GridTagPipe
            .Dock = DockStyle.Fill
            If TimeStep <= 0 Then
                ' Keeps the grid's current font across the reinitialisation.
                Dim prevFont As Font = .Font
                .InitAFTGrid(FORMOutput.Name, True)
                .Font = prevFont
            End If

            If SetupOutput Then
                .Redraw = C1.Win.C1FlexGrid.Classic.RedrawSettings.flexRDDirect
            Else
                ' Redraw stays off while a time step refreshes the values and is switched back on
                ' after the grid is filled.
                .Redraw = C1.Win.C1FlexGrid.Classic.RedrawSettings.flexRDNone
            End If

            'populate the grid object list
            .Rows = 1 'the first row is just the header row
            If LastScenario = 1 Then 'there were no calculated results at all, so don't display the grid
                .Height = 15
                .Enabled = False
                Exit Sub
            End If

            'define the row text for each pipe object
            For RowCnt = 0 To NumPipes
                ' Builds NumPipes + 1 builders so that RowTxt(n) lines up with pipe row n. Entry 0
                ' is never filled.
                RowTxt.Add(New System.Text.StringBuilder)
            Next RowCnt

            'set the number of columns
            .Cols = ParamCnt + 1

            .Enabled = True
        End With
        If SetupOutput Then
            With FORMOutput.TAB_PipeOutput
                .Visible = False
                Dim tab As New AFTTabPage
                With tab
                    .Name = "Pipe_Output_Table"
                    tab.Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Pipes", "", "", "", "", "", "")
                    tab.Tag = CommonStrings.ToSTR(0)
                    tab.Controls.Add(FORMOutput.GRD_PipeOutput)
                    .BackColor = SystemColors.Control
                End With
                .TabPages.Add(tab)
            End With
        End If
        For ParamCol2 = 1 To ParamCnt
            If ComponentData.PipeOutputParams(Param(ParamCol2)).TextOnlyOutput Then
                ReDim Units2(NumPipes)
                GetPipeInputVars(Units2, Param(ParamCol2), -1, 0, -1)
                For ScenarioNum = 1 To NumPipes
                    RowTxt(ScenarioNum).Append(Units2(ScenarioNum)).Append(vbTab)
                Next ScenarioNum
            Else
                ReDim Val(NumPipes)
                GetPipeOutputVars(Val, Param(ParamCol2), ParamTxt(ParamCol2), -1, False, True, TimeStep, ShowScenarios)
                ' The minimum and maximum are taken over the whole column, so every row of a
                ' parameter is formatted against the same range.
                Find_MaxMin_AbsoluteValues_In_Array(Val, NumPipes, Mn, Mx)

                'format the output and put into the row text variable
                For ScenarioNum = 1 To NumPipes
                    If Param(ParamCol2) = OutputTypeEnumPipe.outpipeHeatFlowLenUpStrPt Then
                        ' With Digits = 4 the format is "0.000E+00". Digits must be at least 1,
                        ' because StrDup throws on a negative count.
                        SpclCondSym = "0." & StrDup(ComponentData.OutputData.Digits - 1, "0") & "E+00"
                        RowTxt(ScenarioNum).Append(Format(Val(ScenarioNum), SpclCondSym)).Append(vbTab)
                    Else
                        ' Values at or below the special flag threshold are status codes, not
                        ' results, so they are shown as text.
                        If Val(ScenarioNum) > GetSpecialOutputFlags(0, True) Then
                            RowTxt(ScenarioNum).Append(FormattedNumber(Val(ScenarioNum), Mn, Mx, ComponentData.OutputData.Digits)).Append(vbTab)
                        Else

                            RowTxt(ScenarioNum).Append(GetSpecialOutputText(Val(ScenarioNum))).Append(vbTab)
                        End If
                    End If
                Next ScenarioNum
            End If
        Next ParamCol2
        Err.Clear() 'After the next step was to get things to output to the grid object, seemed to throw up an erroneous error message, clearing the Err object first may stop that error message from occurring

        'now output the text to the grid
        With FORMOutput.GRD_PipeOutput
            For ScenarioNum = 1 To NumPipes
                ' The pipe label column is put in front only after all parameter columns are
                ' appended. This keeps ParamCnt + 1 tab-separated fields per row, matching .Cols.
                RowTxt(ScenarioNum).Insert(0, GetRowTextWithSpclCondSymbol(ComponentData.objtypesEnum.objtypePipe, ScenarioNum, ShowScenarios, TimeStep) & vbTab)
                ' Rows was set to 1 above, so AddItem puts pipe n in grid row n, below the header.
                .AddItem(RowTxt(ScenarioNum).ToString())
                .InitCellDataStructForRow(ScenarioNum)
                ' RowData holds the scenario object index. The grouping loop below compares it
                ' between neighbouring rows.
                .RowData(ScenarioNum) = MSPipeOutput.CurrentScenarioObjIndex(ScenarioNum)
            Next ScenarioNum
            .Row = 0
            .Col = 0
            If TimeStep < 0 Then
                .TextMatrix(0, 0) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Pipe", "", "", "", "", "", "")
            Else
                txt = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Time", "", "", "", "", "", "") & ":"
                txt = txt & vbCrLf & FORMOutput.CurrentTimeText(TimeStep, False)
                txt = txt & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Pipe", "", "", "", "", "", "")
                .TextMatrix(0, 0) = txt
            End If
            For ParamCol2 = 1 To ParamCnt
                .Col = ParamCol2
                .Row = 0
                ' On a refresh the header text is left as it was; only the column widths are
                ' recalculated.
                If SetupOutput And ComponentData.OutputData.WrapHeaders = 0 Then
                    .Text = ComponentData.PipeOutputParams(Param(ParamCol2)).HeaderText(ParamTxt(ParamCol2))
                ElseIf SetupOutput Then
                    .Text = ComponentData.PipeOutputParams(Param(ParamCol2)).HeaderText3Lines(ParamTxt(ParamCol2)) 'Includes unit labels
                End If
                .AutoSizeCol(ParamCol2)
            Next ParamCol2

            .Row = 0 : .Col = 0
            If BuildScenLegend Then
                SetGridColAlignment(FORMOutput.GRD_PipeOutput, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, 0, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
                .AutoSizeCol(0)
                ' Leaves room for the outline bar, which is drawn in column 0 when scenario groups
                ' are built.
                .ColWidth(0) += 20
            Else
                SetGridColAlignment(FORMOutput.GRD_PipeOutput, C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom, 0, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
                .AutoSizeCol(0)
            End If

            For ParamCol2 = 1 To ParamCnt
                If Not ComponentData.PipeOutputParams(Param(ParamCol2)).TextOnlyOutput Then
                    SetGridColAlignment(FORMOutput.GRD_PipeOutput, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, ParamCol2, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                Else
                    SetGridColAlignment(FORMOutput.GRD_PipeOutput, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, ParamCol2, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                End If

                'Save the units code as column data 
                With ComponentData.PipeOutputParams(Param(ParamCol2))
                    If .UnitType >= 0 Then
                        unit_Renamed = GetUnitIndex(.UnitType, ParamTxt(ParamCol2))
                    Else
                        unit_Renamed = -1
                    End If
                End With
                ' ColData carries the unit index for the column, or -1 when the parameter has no
                ' unit type.
                .ColData(ParamCol2) = unit_Renamed
            Next ParamCol2


            'shade the cells based on the scenario number and figure out subtotals
            Dim OldIndex As Integer = 0
            For RowCnt = 1 To NumPipes
                'shade the cells
                If BuildScenLegend Then 'don't shade the cells just one scenario
                    ' Each row is coloured by the scenario it came from, so rows of one scenario
                    ' share a colour.
                    ScenarioColor = MSOutputScenarioColor(MSPipeOutput.MSOutScenIndex(RowCnt))
                    SetGridCellColor(FORMOutput.GRD_PipeOutput, ScenarioColor, RowCnt, 1, RowCnt, ParamCnt)
                Else
                    SetGridCellColor(FORMOutput.GRD_PipeOutput, Color.White, RowCnt, 1, RowCnt, ParamCnt)
                End If


                'set up the subtotals if requested
                If BuildScenLegend Then
                    ' A group starts whenever RowData differs from the row above. Rows with the
                    ' same index must be adjacent, or one pipe splits into several groups.
                    ' OldIndex starts at 0, so the first row opens a group unless its RowData is
                    ' 0.
                    If OldIndex <> .RowData(RowCnt) Then
                        .OutlineCol = 0
                        .OutlineBar = C1.Win.C1FlexGrid.Classic.OutlineBarSettings.flexOutlineBarSimple
                        .IsSubtotal(RowCnt) = True
                        .DrawTopBorder(RowCnt, 0, RowCnt, ParamCnt, 1)
                    Else
                        .IsSubtotal(RowCnt) = False
                    End If
                    OldIndex = .RowData(RowCnt)
                End If
            Next RowCnt

            ' A row and column of -1 leave no cell selected.
            .Row = -1 : .Col = -1 'turn off the last cell selected
            .TopRow = 1 : .LeftCol = 1
        End With 'FORM Output.GRD_PipeOutput

        If Not SetupOutput Then FORMOutput.GRD_PipeOutput.Redraw = C1.Win.C1FlexGrid.Classic.RedrawSettings.flexRDDirect

' Also reached by the jumps taken when no pipe parameters, or no grid columns, are present.
x:      'show the transient results output table if transient run otherwise just hide it
        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS And
           TransientSolverError = SolverErrorEnum.NO_ERRORS Then
            If SetupOutput Then DispPipeTransientResults()
        Else
            With FORMOutput
                RemoveTabFromTabStrip(.TAB_PipeOutput, "Pipe_Transient_Results")
                .GRD_TransientPipeOutput.Visible = False
            End With
        End If


        'display the heat transfer output if heat transfer is modeled
        If (IsHeatTransferModeled() And FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady) OrElse GetAppNumber("") = 20 Then
            DispPipeHTOutput(SetupOutput)
        End If

        'display the slurry output if slurry mode is turned on
        If SlurryMode() = slurrymodeEnum.slurrymodeSettling And SolidsExistInModel() Then
            DispSlurryOutput(SetupOutput, TimeStep)

            'Now show the slurry transient output. If no results exists, removes that tab so 
            'that old this results are not displayed.
            If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS And
               TransientSolverError = SolverErrorEnum.NO_ERRORS Then
                If SetupOutput Then DispSlurryTransientResults()
            Else
                With FORMOutput
                    RemoveTabFromTabStrip(.TAB_PipeOutput, "Slurry_Transient_Output")
                End With
            End If
        Else 'transient model but slurry mode is off, make sure first to hide the slurry solids output tab if it exists
            RemoveTabFromTabStrip(FORMOutput.TAB_PipeOutput, "Slurry_Output_Table")
            FORMOutput.GRD_PipeSlurry.Visible = False

            'also, if transient slurry results exist
            RemoveTabFromTabStrip(FORMOutput.TAB_PipeOutput, "Slurry_Transient_Output")
            FORMOutput.GRD_PipeSlurryTransient.Visible = False
        End If

        'display the pipe opt output if optimzation option is turned on
        If IsAutomatedSizingUsedAny() Then
            DispPipeOptOutput()
        End If

        'display the constraint output if constraints exist
        If IsAutomatedSizingUsedAny() Then
            ' The tab is added before its table is filled and removed again below if the table
            ' ends up empty.
            If PipeConstraints.NumConstraintSets > 0 Then
                With FORMOutput.TAB_PipeOutput
                    Dim tab As New AFTTabPage
                    With tab
                        .Name = "Pipe_Constraints"
                        tab.Text = LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Pipe Design Requirements", "", "", "", "", "", "")
                        tab.Tag = CommonStrings.ToSTR(-3)
                        .BackColor = SystemColors.Control
                        .Controls.Add(FORMOutput.GRD_PipeConstraints)
                    End With
                    FORMOutput.GRD_PipeConstraints.Dock = DockStyle.Fill
                    .TabPages.Add(tab)
                End With

                'then add in the pipe constraints output tab
                DispPipeConstraintOutput(PipeIndexFromRow)

                'now check if pipe constraints output table is empty. If yes, then remove the tab
                With FORMOutput.GRD_PipeConstraints
                    ' Fewer than two rows or columns means only headers, so the tab is dropped
                    ' rather than shown blank.
                    If .Rows < 2 Or .Cols < 2 Then
                        RemoveTabFromTabStrip(FORMOutput.TAB_PipeOutput, "Pipe_Constraints")
                        .Visible = False
                    End If
                End With
            Else 'remove it if it is there
                FORMOutput.GRD_PipeConstraints.Visible = False
            End If
        End If

        'display the data source for all of the pipes here
        'examine the locked parameter dbase link if optimization is on
        If IsAutomatedSizingUsedAny() Then
            CheckLimitingPipeSizes(PipeIndexFromRow)
        End If

        ' The Library Sources tab is always added here and removed below when there is no source
        ' data.
        With FORMOutput.TAB_PipeOutput
            Dim tab As New AFTTabPage
            With tab
                .Name = "Database_Sources"
                tab.Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Library Sources", "", "", "", "", "", "")
                tab.Tag = CommonStrings.ToSTR(-5)
                .Controls.Add(FORMOutput.GRD_PipeDBSource)
                .BackColor = SystemColors.Control
            End With
            FORMOutput.GRD_PipeDBSource.Dock = DockStyle.Fill
            .TabPages.Add(tab)
        End With
        'displays the database data source for all of the components in the model
        DisplayPipeDBSources(PipeIndexFromRow)

        With FORMOutput.GRD_PipeDBSource
            'now check if the database sources output table is empty. If it is then remove the tab
            If .Rows < 2 Or .Cols < 2 Then
                RemoveTabFromTabStrip(FORMOutput.TAB_PipeOutput, "Database_Sources")
                .Visible = False
            End If
        End With
        ' Replaces the "Preparing Output" status with the current scenario name.
        FORMMDI.displayStatus(CommonStrings.GetTrimmedScenarioName(ComponentData.ScenarioMgr.CurrentPathName, "Scenario: "))

    End Sub

#End Region
End Module
