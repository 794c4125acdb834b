' Builds the transient pipe results grid and supplies small solver helpers: average junction
' density, specific heat by fluid type, conversions between loss factor K and the flow
' coefficients Cv and Kv from pipe area, and choosing a junction's pipe for area.
' DispPipeTransientResults first collects the parameters in display order and sorts pipes into
' shown and hidden. It then fills one StringBuilder per grid row, looping over time steps, then
' parameters, then pipes. Finally it copies those rows into the grid and adds headers, row labels,
' alignment and the outline. Each pipe's OutputTransGridStartRow is set before the fill loops run.
Option Strict Off
Option Explicit On

Imports System.Text

Partial Module Solver3

#Region "transient"

    ''' <summary>
    ''' Lays the grid out in blocks, one per shown pipe, with one row per printed time step; pipe
    ''' n's block starts at row (n-1)*GridRowOffset+1. For example, TotalTimeSteps=100 and
    ''' Frequency=10 give GridRowOffset=11, so pipe 2 starts at row 12 and its time step 30 lands on
    ''' row 12+30\10=15.
    ''' </summary>
    Friend Sub DispPipeTransientResults()
        '************************************************************************************************************
        '*  Displays Pipe Transient Analysis Results
        '*  Does nothing for a steady-state analysis.
        '************************************************************************************************************
        Dim MaxAbsVal, MaxValue As Double
        ' Both tag arrays are indexed by the 1-based position of a shown pipe, not by pipe index.
        Dim PipeTag(GlobalDeclarations.MaxPipeIndex) As Integer
        Dim PipeTagAsString(GlobalDeclarations.MaxPipeIndex) As String
        Dim iParamsShowing As Integer = 0
        Dim GridRowOffset As Integer
        Dim iRowCount As Integer
        ' Holds the indices of hidden pipes; the placeholder at item 0 lines up with the heading
        ' row, so readers start at item 1.
        Dim PipeArray As List(Of Integer) = New List(Of Integer)
        Dim NumTimeStepsPrinted As Integer
        Dim TimeIndx As Integer
        ' Builder k accumulates the tab-separated text of grid row k; builder 0 stays empty
        ' because row 0 is the heading.
        Dim StringBldr As List(Of StringBuilder) = New List(Of StringBuilder)
        Dim Cell As String

        'ERROR TRAP IN PRODUCTION CODE
        If EXE_Mode And SolveMod.ErrorTrap Then
            ' Once set, any failing statement later in this routine is skipped silently; the error
            ' state is cleared after the fill loops.
            On Error Resume Next
        End If

        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then Exit Sub
        If OutputData.NumPipeTransParamsUsed = 0 Then Exit Sub

        '*****First Count the total number of parameters to display.
        Dim ParamID(OutputData.NumPipeTransParamsUsed) As Integer
        Dim ParamStr(OutputData.NumPipeTransParamsUsed) As String

        Dim Param As Integer
        ' Every used parameter is counted, so columns follow DisplayOrderPipeTrans exactly, and
        ' GridColumn records each parameter's column for later lookups.
        For Param = 1 To OutputData.NumPipeTransParamsUsed
            iParamsShowing += 1
            ParamID(iParamsShowing) = OutputData.DisplayOrderPipeTrans(Param).ParamID
            ParamStr(iParamsShowing) = OutputData.DisplayOrderPipeTrans(Param).OutputDisplayUnits
            OutputData.DisplayOrderPipeTrans(Param).GridColumn = iParamsShowing
        Next Param

        Dim PipeCount As Integer = 0
        PipeArray.Add(-1) 'set first row to bogus -- row zero is the heading row
        Dim Row As Integer
        Dim PipeIndx As Integer
        ' Rows are walked in display order through PipeIndexFromRow, so tags and grid blocks share
        ' the same ordering.
        For Row = 1 To MaxPipeIndex
            PipeIndx = PipeIndexFromRow(Row)
            With PipeObj(PipeIndx)
                If .ShowInOutput Then
                    PipeCount += 1
                    PipeTag(PipeCount) = PipeTagArray(Row)
                    PipeTagAsString(PipeCount) = Format(PipeTag(PipeCount), "###0")
                Else
                    PipeArray.Add(PipeIndx)
                End If
            End With
        Next Row
        ' After this increment PipeCount is one more than the number of shown pipes, so
        ' PipeCount=1 means none are shown and PipeCount-1 is the block count used below.
        PipeCount += 1

        If iParamsShowing = 0 Then Exit Sub

        '**********************************************************************************
        '*****Now place the pipe header description and Data results into the grid 
        '**********************************************************************************
        FORMMDI.displayStatus("Preparing Output -- Pipe Transient Results")
        ' Lets the status text repaint before the long fill work starts.
        Application.DoEvents()

        With FORMOutput.GRD_TransientPipeOutput
            ' The grid is reset to its heading row and hidden while it is rebuilt.
            .Rows = 1
            .Visible = False
            .Tag = FORMOutput.GridTagPipeTransient
            .Dock = System.Windows.Forms.DockStyle.Fill
            .InitAFTGrid(FORMOutput.Name, True)
            .OutlineBar = C1.Win.C1FlexGrid.Classic.OutlineBarSettings.flexOutlineBarSimple
        End With

        If PipeCount = 1 Then
            'no pipes found in the output.  exit this routine
            FORMOutput.GRD_TransientPipeOutput.Enabled = False
            Exit Sub
        Else
            ' Counts the printed time steps, matching the Step loop below; TotalTimeSteps=100 and
            ' Frequency=30 give 100\30+1=4 rows (steps 0, 30, 60, 90).
            GridRowOffset = TransientControl.TotalTimeSteps \ TransientControl.Frequency + 1
            ' Builders 0 through iRowCount are created, so every data row index has a builder.
            iRowCount = (PipeCount - 1) * GridRowOffset
            Dim i As Integer
            For i = 0 To iRowCount
                StringBldr.Add(New StringBuilder)
            Next i
            With FORMOutput.GRD_TransientPipeOutput
                .Cols = iParamsShowing + 1
                .Enabled() = True
            End With
            '*****Create a New tab for the Transient results since there are Some results.
            With FORMOutput.TAB_PipeOutput
                ' The grid is reparented onto a new tab that is added to the pipe output tab set.
                Dim tab As New AFTTabPage
                With tab
                    .Name = "Pipe_Transient_Results"
                    .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Transient", "", "", "", "", "", "")
                    .Tag = ToSTR(-7)
                    .Controls.Add(FORMOutput.GRD_TransientPipeOutput)
                    .BackColor = System.Drawing.SystemColors.Control
                End With
                .TabPages.Add(tab)
            End With

            'now fill in the pipe columns with appropriate results.
            Dim PipeNum As Integer = 0
            ' Stores each shown pipe's first grid row on the pipe object; hidden pipes get 0.
            For Row = 1 To MaxPipeIndex
                PipeIndx = PipeIndexFromRow(Row)
                With PipeObj(PipeIndx)
                    If .ShowInOutput Then
                        PipeNum += 1
                        Dim StartOffset As Integer = (PipeNum - 1) * GridRowOffset + 1
                        .OutputTransGridStartRow = StartOffset
                    Else
                        .OutputTransGridStartRow = 0
                    End If
                End With
            Next Row

            NumTimeStepsPrinted = 0
            ' Parameters are the middle loop, so each row's builder receives its cells in column
            ' order; a pipe/time cell goes to its block start plus TimeIndx\Frequency.
            For TimeIndx = 0 To TransientControl.TotalTimeSteps Step TransientControl.Frequency
                NumTimeStepsPrinted += 1
                For i = 1 To iParamsShowing
                    ' Text-only parameters come from GetPipeInputVars and do not depend on
                    ' TimeIndx, so every time row of a pipe gets the same text.
                    If PipeTransOutputParams(ParamID(i)).TextOnlyOutput Then
                        Dim GridStringArray(GlobalDeclarations.MaxPipeIndex) As String
                        Call SolveMod.GetPipeInputVars(GridStringArray, ParamID(i), 0, 0, -1)
                        '***now write the grid results for just one string (specified by the pParamID) for each pipe.
                        PipeNum = 0
                        For Row = 1 To MaxPipeIndex
                            PipeIndx = PipeIndexFromRow(Row)
                            With PipeObj(PipeIndx)
                                If .ShowInOutput Then
                                    PipeNum += 1
                                    Dim StartOffset As Integer = (PipeNum - 1) * GridRowOffset + 1 + TimeIndx \ TransientControl.Frequency
                                    StringBldr(StartOffset).Append(GridStringArray(PipeIndx)).Append(vbTab)
                                End If
                            End With
                        Next Row
                        ' Skips the numeric conversion below for this parameter.
                        Continue For
                    End If

                    '************************************************************************************************************
                    'This section handles the results that should be converted from program units to display units
                    '************************************************************************************************************
                    Dim GridValue(GlobalDeclarations.MaxPipeIndex) As Double
                    ' Fetches this time step's values for every pipe, converted to the parameter's
                    ' display units in ParamStr.
                    Call SolveMod.GetPipeOutputVars(GridValue, ParamID(i), ParamStr(i), 0, False, True, TimeIndx, True)

                    '***Set the values of the pipes that are not shown in the output to a very low value
                    '***so they do not affect the min and max values.
                    Dim iIndex As Integer
                    ' Starts at 1 to step over the placeholder entry.
                    For iIndex = 1 To PipeArray.Count - 1
                        GridValue(PipeArray.Item(iIndex)) = -1.0E+30
                    Next iIndex

                    'Now find the min and max values of the grid cells
                    CommonNumbers.Find_MaxMin_AbsoluteValues_In_Array(GridValue, MaxPipeIndex, MaxAbsVal, MaxValue)

                    '***now score the grid results for just one string (specified by the pParamID) for each pipe.
                    PipeNum = 0
                    For Row = 1 To MaxPipeIndex
                        PipeIndx = PipeIndexFromRow(Row)
                        With PipeObj(PipeIndx)
                            If .ShowInOutput Then
                                PipeNum += 1
                                Dim StartOffset As Integer = (PipeNum - 1) * GridRowOffset + 1 + TimeIndx \ TransientControl.Frequency
                                ' Parameter ID 89 always uses scientific notation with Digits
                                ' mantissa digits; Digits=4 builds the format "0.000E+00".
                                If ParamID(i) = 89 Then
                                    Cell = "0." & New String("0"c, OutputData.Digits - 1) & "E+00"
                                    StringBldr(StartOffset).Append(Format(GridValue(PipeIndx), Cell)).Append(vbTab)
                                Else
                                    Dim GridVal As Double = GridValue(PipeIndx)
                                    ' Values above the GetSpecialOutputFlags(0, True) threshold
                                    ' are ordinary numbers, formatted against the array's max
                                    ' absolute and max values. Lower values are flags shown as
                                    ' text: "No Solution" when SolutionStatus is set, otherwise
                                    ' the text from GetSpecialOutputText.
                                    If GridVal > GetSpecialOutputFlags(0, True) Then
                                        StringBldr(StartOffset).Append(FormattedNumber(GridValue(PipeIndx), MaxAbsVal, MaxValue, OutputData.Digits)).Append(vbTab)
                                    Else
                                        If .SolutionStatus Then
                                            StringBldr(StartOffset).Append(LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "No Solution", "", "", "", "", "", "")).Append(vbTab)
                                        Else
                                            StringBldr(StartOffset).Append(GetSpecialOutputText(GridValue(PipeIndx))).Append(vbTab)
                                        End If
                                    End If
                                End If
                            End If
                        End With
                    Next Row
                Next i
            Next TimeIndx
            ' Clears any error swallowed during the fill loops, so it does not leak to callers.
            Err.Clear()

            Dim StorageString As String

            With FORMOutput.GRD_TransientPipeOutput
                ' Drawing is suppressed while thousands of cells are written, and re-enabled at
                ' the end.
                .SupressDrawing = True
                .Rows = iRowCount + 1
                .Cols = iParamsShowing + 1
                .OutlineCol = 0
                .OutlineBar = C1.Win.C1FlexGrid.Classic.OutlineBarSettings.flexOutlineBarSimple

                For Row = 1 To iRowCount
                    ' Hands the row's tab-joined text to the range of columns 1 through Cols-1 of
                    ' that row in one call.
                    .Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpText, Row, 1, Row, .Cols - 1) = StringBldr(Row).ToString
                    .InitCellDataStructForRow(Row)
                    ' Marks the first row of each pipe block as a subtotal, so the outline can
                    ' fold that pipe's later time rows beneath it. With GridRowOffset=1, Row Mod 1
                    ' is never 1, so no row is marked.
                    If (Row Mod GridRowOffset) = 1 Then
                        .IsSubtotal(Row) = True
                    Else
                        .IsSubtotal(Row) = False
                    End If
                Next Row

                ' Draws a top border above the first row of every pipe block; with 3 pipes
                ' (PipeCount=4) and GridRowOffset=4, borders fall at rows 1, 5 and 9.
                .DrawTopBorder(1, 0, 1, iParamsShowing, 1)
                For Row = GridRowOffset To (PipeCount - 2) * GridRowOffset Step GridRowOffset
                    .DrawTopBorder(Row + 1, 0, Row + 1, iParamsShowing, 1)
                Next Row

                .Row() = 0
                .Col() = 0
                .ColData(0) = 0
                ' The corner heading stacks "Pipe" over "(Time)", because each label in column 0
                ' is a pipe tag followed by a time.
                StorageString = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Pipe", "", "", "", "", "", "") & vbCrLf & AddParen(LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Time", "", "", "", "", "", ""), False)
                .Text = StorageString
                For ParamLoop As Integer = 1 To iParamsShowing
                    .Col = ParamLoop
                    .Row() = 0
                    ' WrapHeaders picks between single-line and three-line column headers.
                    If OutputData.WrapHeaders = 0 Then
                        .Text = PipeTransOutputParams(ParamID(ParamLoop)).HeaderText(ParamStr(ParamLoop))
                    Else
                        .Text = PipeTransOutputParams(ParamID(ParamLoop)).HeaderText3Lines(ParamStr(ParamLoop))
                    End If
                    .AutoSizeCol(ParamLoop)
                Next ParamLoop

                Dim Indx As Integer
                For Indx = 1 To PipeCount - 1
                    ' Row labels reuse the same row formula as the fill loops, so each label sits
                    ' beside its own data.
                    For TimeIndx = 0 To TransientControl.TotalTimeSteps Step TransientControl.Frequency
                        'place into the pipe tag name characters if the pipe is Special Closed.
                        Dim iPrefix As Integer = (Indx - 1) * GridRowOffset + 1 + TimeIndx \ TransientControl.Frequency
                        Dim TimeString As String = FORMOutput.CurrentTimeText(TimeIndx, False)
                        ' The special condition is looked up per time step, so a closed symbol
                        ' appears only on the rows where the pipe is closed at that time.
                        Dim SpecialStatus As SpecCondEnum = GetSpecCondAndStatus(ComponentData.objtypesEnum.objtypePipe, GetMSOutputRowFromObjIndex(ComponentData.objtypesEnum.objtypePipe, PipeIndexFromTag(PipeTag(Indx))), 145, TimeIndx)

                        Dim Prefix As String
                        If SpecialStatus = SpecCondEnum.SPECIAL_CLOSED Then
                            Prefix = WorkspacePref.ClosedPipeSymbol.ToString.Trim
                        Else
                            Prefix = ""
                        End If

                        ' Every label gets a four-space indent ahead of the optional symbol.
                        Prefix = "    " & Prefix
                        .TextMatrix(iPrefix, 0) = Prefix & PipeTagAsString(Indx) & " " & AddParen(TimeString, False)
                        ' RowData stores the pipe index on every row, so other handlers can map a
                        ' row back to its pipe.
                        .RowData(iPrefix) = PipeIndexFromTag(PipeTag(Indx))
                    Next TimeIndx
                Next Indx

                Call CommonControls.SetGridColAlignment(FORMOutput.GRD_TransientPipeOutput, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, 0, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
                .AutoSizeCol(0)
                ' Adds 20 to the autosized width to leave room beyond the measured text.
                .ColWidth(0) = .ColWidth(0) + 20

                For ParamLoop As Integer = 1 To iParamsShowing
                    ' Numeric columns align right and text-only columns align left; column 0 was
                    ' aligned above.
                    If Not PipeTransOutputParams(ParamID(ParamLoop)).TextOnlyOutput Then
                        Call CommonControls.SetGridColAlignment(FORMOutput.GRD_TransientPipeOutput, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, ParamLoop, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                    Else
                        Call CommonControls.SetGridColAlignment(FORMOutput.GRD_TransientPipeOutput, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, ParamLoop, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                    End If
                    '*****set the column data values to the index of the units for units conversion feature
                    Dim Output As OutputParameter = PipeTransOutputParams(ParamID(ParamLoop))
                    Dim UnitIndex As Integer
                    ' ColData holds the unit index used for in-grid unit conversion; -1 marks a
                    ' parameter with no unit type, and column 0 got 0 earlier.
                    If Output.UnitType >= 0 Then
                        UnitIndex = GetUnitIndex(Output.UnitType, ParamStr(ParamLoop))
                    Else
                        UnitIndex = -1
                    End If
                    .ColData(ParamLoop) = UnitIndex
                Next ParamLoop

                ' Starts fully collapsed, so only each pipe's first time row is visible.
                Call CommonControls.CollapseEntireGrid(FORMOutput.GRD_TransientPipeOutput)
                .GridCollapsed = True

                ' Clears the selection and scrolls to the first data cell before the grid is
                ' shown.
                .Row = -1
                .Col = -1
                .TopRow = 1
                .LeftCol = 1
                .SupressDrawing = False
                .Visible() = True
            End With
            ' Restores the status bar to the scenario name after the progress message.
            FORMMDI.displayStatus(CommonStrings.GetTrimmedScenarioName(ScenarioMgr.CurrentPathName, "Scenario: "))
        End If
    End Sub

#End Region

    ''' <summary>
    ''' With constant properties, pipe 1's density stands for all pipes. Otherwise the result is the
    ''' plain mean of rho over the junction's connected pipes; with none connected, 0/0 in Single
    ''' arithmetic gives NaN.
    ''' </summary>
    Friend Function AvgRhoAtJct(ByRef jct As Integer) As Single
        Dim i As Integer
        Dim Pipe As Integer
        Dim Sum As Single = 0

        If SystemData.VariableProperties = 0 Then
            AvgRhoAtJct = PipeObj(1).rho
            Exit Function
        End If

        For i = 1 To JctObj(jct).NumberOfPipes
            Pipe = JctObj(jct).PipeIndex(i)
            Sum = Sum + PipeObj(Pipe).rho
        Next i
        AvgRhoAtJct = Sum / (JctObj(jct).NumberOfPipes)
    End Function

    ''' <summary>
    ''' The temperature is first mapped through GetTemperatureForProperty for this fluid. Basic and
    ''' user-defined fluids use the stored curve converted to Btu/lbm-R; the other fluid types query
    ''' their property library at P1 and that temperature. A fluid type not listed leaves the
    ''' default 0.
    ''' </summary>
    Friend Function CP_Fathom(ByVal T As Single, ByRef P1 As Double, Optional ByRef FluidIndex As Integer = 1) As Single
        Dim Index As Integer
        Dim Temp As Single
        Dim DefaultValue As Single
        Temp = GetTemperatureForProperty(T, Temp_Prop(FluidIndex))

        With SystemData.ProjectFluid(FluidIndex)
            Select Case .FluidType
                Case FluidTypeEnum.Basic, FluidTypeEnum.UserDefined 'basic fluid
                    DefaultValue = .GetSpecificHeatValue(Temp, True) * Convert_To_Btu_p_lbm_R(.SpecificHeatUnits)

                Case FluidTypeEnum.LiquidCustom, FluidTypeEnum.LiquidStandard 'liquid
                    DefaultValue = Chempak.AFTGetChempakPropertyPT(5, P1, Temp, 0, Index, 0, True, 1)

                Case FluidTypeEnum.Steam 'steam
                    DefaultValue = SteamCalcProp(stmcalcPropEnum.stmcalcPressure, stmcalcPropEnum.stmcalcTemperature, stmcalcPropEnum.stmcalcCp, P1, Temp, -1, True, FluidIndex)

                Case FluidTypeEnum.MixtureLiquid, FluidTypeEnum.MixtureGas 'mixtures
                    DefaultValue = RefProp.GetProperty_FromPT(RefProp.DynamicPropertyEnum.Cp, P1, Temp, .RefPropComposition, SystemData.ChempakPhase, False, False, "")
            End Select
        End With

        CP_Fathom = DefaultValue
    End Function

    ''' <summary>
    ''' k=0 returns the special flag value from GetSpecialOutputFlags(3, False), and negative k
    ''' returns 0. Positive k gives the constant times area squared over k, square-rooted, so Cv
    ''' scales with area and falls as 1/sqrt(k); quadrupling k halves Cv. Math.Sign(k) is 1 on this
    ''' branch.
    ''' </summary>
    Friend Function Cv_From_K_Fathom(ByRef PipeIndex As Integer, ByRef k As Single, Optional ByRef LocaldiaType As GlobalDeclarations.diaChangeEnum = GlobalDeclarations.diaChangeEnum.diaSolverReduced) As Single
        If k = 0.0# Then
            Cv_From_K_Fathom = GetSpecialOutputFlags(3, False)
        ElseIf k < 0.0# Then
            Cv_From_K_Fathom = 0.0#
        Else
            Cv_From_K_Fathom = Math.Sign(k) * Math.Sqrt(29926318.226984765 * PipeObj(PipeIndex).Area(LocaldiaType) ^ 2 / Math.Abs(k))
        End If
    End Function

    ''' <summary>
    ''' Same rules as Cv_From_K_Fathom; a positive k is first turned into Cv, then converted with
    ''' Cv_To_Kv.
    ''' </summary>
    Friend Function Kv_From_K_Fathom(ByRef PipeIndex As Integer, ByRef k As Single, Optional ByRef LocaldiaType As GlobalDeclarations.diaChangeEnum = GlobalDeclarations.diaChangeEnum.diaSolverReduced) As Single
        If k = 0.0# Then
            Kv_From_K_Fathom = GetSpecialOutputFlags(3, False)
            Exit Function
        ElseIf k < 0.0# Then
            Kv_From_K_Fathom = 0.0#
            Exit Function
        Else
            Kv_From_K_Fathom = Math.Sign(k) * Math.Sqrt(29926318.226984765 * PipeObj(PipeIndex).Area(LocaldiaType) ^ 2 / Math.Abs(k))
            Kv_From_K_Fathom = Cv_To_Kv(Kv_From_K_Fathom)
        End If
    End Function

    ''' <summary>
    ''' Inverts Cv_From_K_Fathom: K is the constant times area squared over Cv squared, always using
    ''' the solver-reduced area. A zero or negative Cv returns -1.
    ''' </summary>
    Friend Function K_From_Cv_Fathom(ByRef PipeIndex As Integer, ByRef Cv As Single) As Single
        If Cv > 0.0# Then
            K_From_Cv_Fathom = 29926318.226984765 * PipeObj(PipeIndex).Area(GlobalDeclarations.diaChangeEnum.diaSolverReduced) ^ 2 / Cv ^ 2
        Else
            K_From_Cv_Fathom = -1.0#
        End If
    End Function

    ''' <summary>
    ''' Kv is converted to Cv first, so the same formula and the same -1 result for non-positive
    ''' input apply.
    ''' </summary>
    Friend Function K_From_Kv_Fathom(ByRef PipeIndex As Integer, ByRef Kv As Single) As Single
        Dim Cv As Single

        Cv = Kv_To_Cv(Kv)
        If Cv > 0.0# Then
            K_From_Kv_Fathom = 29926318.226984765 * PipeObj(PipeIndex).Area(GlobalDeclarations.diaChangeEnum.diaSolverReduced) ^ 2 / Cv ^ 2
        Else
            K_From_Kv_Fathom = -1.0#
        End If
    End Function

    ''' <summary>
    ''' For the listed junction types the function exits before assigning, so it returns 0.
    ''' Otherwise it returns the second pipe when PipeIndexSigned(2) is positive, and the first pipe
    ''' in every other case.
    ''' </summary>
    Friend Function GetPipeIndexForArea(ByVal jct As Integer) As Integer
        Select Case JctObj(jct).JctType
            Case 1, 2, 4, 7, 16, 22, 23, 24, 25, 27, 28
                Exit Function
        End Select

        If JctObj(jct).PipeIndexSigned(2) > 0 Then
            GetPipeIndexForArea = JctObj(jct).PipeIndex(2)
        Else
            GetPipeIndexForArea = JctObj(jct).PipeIndex(1)
        End If
    End Function

End Module
