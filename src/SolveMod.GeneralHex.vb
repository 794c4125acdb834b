' Tests junction flow balance against tolerances and builds the heat exchanger summary grid.
' FlowImbalance adds up tolerances from the junction's pipes and its own boundary flow, scales
' them by flow relaxation, and returns the net flow only when the error exceeds those tolerances
' under the selected flow-type rule. DispGenHexData first sets the column order from the display
' settings. It then gathers each scenario row's values into tab-separated strings and either
' builds a new tab and grid or rewrites the rows of the existing grid. Last, it colors and groups
' rows by scenario, writes headers and unit indexes, and adds or removes the transient heat
' exchanger tab.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Math
Imports System.Text
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Classic

Partial Module SolveMod

    ' True if a transient solver error occurs

    ' This private objects corresponds to the module variables that are defined at the scenario level
    ' These are redefined at when a transient simulation is run in MultiScenario mode

    ' True ==> When run in Multiscenario mode, only the current scenario is used for output

    Private Function FlowImbalance(ByRef JctIndex As Integer, ByRef FlowType As Integer, Optional ByRef IncludeInflows As Boolean = True) As Single
        Dim Imbalance As Single
        Dim AbsTolSum As Single = 0
        Dim RelTolSum As Single = 0
        Dim FlowError As Single
        Dim PipeIndex As Integer
        Dim JctFlow As Single
        Dim RelTol As Single
        Dim DeltaP As Single
        Dim i As Integer

        ' A positive lowered tolerance replaces the normal relative tolerance for this check.
        If FlowTolLoweredVal > 0 Then
            RelTol = FlowTolLoweredVal
        Else
            RelTol = RelFlowTolerance
        End If

        ' Each pipe with nonzero flow adds one absolute tolerance unless FlowType is 1, and adds
        ' RelTol times its absolute flow unless FlowType is 0. Example: pipe flows 10 and -4,
        ' RelTol 0.001, AbsFlowTolerance 0.01 give AbsTolSum 0.02 and RelTolSum 0.014.
        For i = 1 To JctObj(JctIndex).NumberOfPipes
            PipeIndex = JctObj(JctIndex).PipeIndex(i)
            If Not ComponentData.SolutionData.FlowType = 1 Then
                If Not PipeObj(PipeIndex).OutputFlowPipe = 0 Then AbsTolSum += AbsFlowTolerance
            End If
            If ComponentData.SolutionData.FlowType <> 0 Then RelTolSum += RelTol * Abs(PipeObj(PipeIndex).OutputFlowPipe)
        Next i

        ' JctFlow is the junction's own boundary flow; junction types not listed below leave it at
        ' zero.
        JctFlow = 0
        Select Case JctObj(JctIndex).JctType
            Case 1
                JctFlow = JctObj(JctIndex).FlowJct
            Case 3
                JctFlow = JctObj(JctIndex).FlowJct
            Case 19
                JctFlow = JctObj(JctIndex).FlowJct
            Case 26
                JctFlow = JctObj(JctIndex).FlowJct
            Case 16
                ' For type 16 the flow follows a quadratic resistance, Sign(dP)*Sqrt(|dP|/R); for
                ' dP -8 and R 2 it is -2. It is applied only when the junction is open, R is
                ' nonzero (avoiding division by zero) and the junction has an equation number.
                DeltaP = P_Exit(JctIndex) - JctObj(JctIndex).OutputPressureStag
                If SprayJctIsOpen(JctIndex) And Not JctObj(JctIndex).JSpray.RSpray = 0 And JctObj(JctIndex).JctEqnNumber > 0 Then JctFlow = Sign(DeltaP) * Sqrt(Abs(DeltaP) / JctObj(JctIndex).JSpray.RSpray)
            Case 21
                ' For a type 3 relief valve under the same conditions, the spray mass flow counts
                ' as flow leaving the junction, hence the minus sign.
                If JctObj(JctIndex).JReliefValve.ValveType = 3 Then
                    If ReliefValveJctIsOpen(JctIndex) And Not JctObj(JctIndex).JReliefValve.RSpray = 0 And JctObj(JctIndex).JctEqnNumber > 0 Then JctFlow = -JctObj(JctIndex).JReliefValve.MDotSpray
                End If
        End Select

        ' A nonzero junction flow adds to the tolerances in the same way as a pipe.
        If Not ComponentData.SolutionData.FlowType = 1 Then
            If Not JctFlow = 0 Then AbsTolSum += AbsFlowTolerance
        End If
        If ComponentData.SolutionData.FlowType <> 0 Then RelTolSum += RelTol * Abs(JctFlow)

        ' Dividing by the relaxation factor widens the tolerance when the factor is below 1; a
        ' factor of 0.5 doubles both sums. A positive lowered relaxation takes precedence.
        If FlowRelaxLoweredVal > 0 Then
            RelTolSum /= FlowRelaxLoweredVal
            AbsTolSum /= FlowRelaxLoweredVal
        Else
            RelTolSum /= FlowRelax
            AbsTolSum /= FlowRelax
        End If

        ' The error is always measured with NetFlowIntoJunction argument 1, while the returned
        ' imbalance uses the caller's FlowType.
        FlowError = Abs(NetFlowIntoJunction(JctIndex, 1) - JctFlow)

        Imbalance = 0
        ' Mode 0 tests only the absolute sum and mode 1 only the relative sum; mode 2 needs both
        ' to be exceeded and mode 3 either. With the sums above and an error of 0.015, mode 2
        ' returns 0 and mode 3 returns the net flow.
        Select Case ComponentData.SolutionData.FlowType
            Case 0
                If FlowError > AbsTolSum Then Imbalance = NetFlowIntoJunction(JctIndex, FlowType)
            Case 1
                If FlowError > RelTolSum Then Imbalance = NetFlowIntoJunction(JctIndex, FlowType)
            Case 2
                If FlowError > AbsTolSum And FlowError > RelTolSum Then Imbalance = NetFlowIntoJunction(JctIndex, FlowType)
            Case 3
                If FlowError > AbsTolSum Or FlowError > RelTolSum Then Imbalance = NetFlowIntoJunction(JctIndex, FlowType)
        End Select

        ' When the junction is within tolerance and inflows are excluded, the junction flow itself
        ' is returned: divided by the junction's average density for FlowType 0, unchanged for
        ' FlowType 1, and zero for any other value.
        If Imbalance = 0 And Not IncludeInflows Then
            Select Case FlowType
                Case 0
                    Imbalance = JctFlow / Solver3.AvgRhoAtJct(JctIndex)
                Case 1
                    Imbalance = JctFlow
            End Select
        End If

        Return Imbalance
    End Function

    ''' <summary>
    ''' With SetupOutput True the tab and grid are built from scratch; with False the existing rows
    ''' are overwritten through Clip, so the grid must already have its rows and columns. A negative
    ''' TimeStep selects the steady-state header and a non-negative one the transient time header.
    ''' </summary>
    Private Sub DispGenHexData(Optional ByRef SetupOutput As Boolean = True, Optional ByRef TimeStep As Integer = -1)
        Dim GridColumn As Integer
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim UnitIndex As Integer
        Dim NumHexSumColumns As Integer
        Dim DispOrder() As Integer
        Dim DispUnits() As String
        Dim GridText As String
        Dim OutputVar() As Double
        Dim NumVals As Integer
        Dim SysMax As Double
        Dim SysMin As Double
        Dim VarText() As String
        Dim MSOutputObjIndex() As Integer
        'Total Num Scenarios in MS Run
        Dim TotalNumScen As Integer
        Dim OldScenIndex As Integer
        Dim ShowScenColumn As Boolean
        Dim UsingMultiScenOutputColors As Boolean
        Dim ShowScenSumRow As Boolean

        NumHexSumColumns = 0
        'This parameters to set For our Banded colum And background colors
        If ComponentData.OutputData.MultiScenDisplay = 0 Then
            UsingMultiScenOutputColors = False
            ShowScenSumRow = False
        Else
            UsingMultiScenOutputColors = True
            ShowScenSumRow = True
        End If

        ' Output-file-only mode always passes the multi-scenario color flag to value retrieval.
        If UseOutputFileOnly Then UsingMultiScenOutputColors = True
        ' With no type 15 components the routine returns before the transient tab handling at the
        ' end.
        If ComponentData.NumberOfComponentTypes(15) = 0 Then Exit Sub

        If ComponentData.OutputData.NumHexSumParamsUsed <> 0 Then
            GlobalDeclarations.FORMMDI.displayStatus("Preparing Output -- Heat Exchanger Results")
            Application.DoEvents()
            ' The arrays are used from index 1, so each is sized one past the parameter count.
            ReDim DispOrder(ComponentData.OutputData.NumHexSumParamsUsed)
            ReDim DispUnits(ComponentData.OutputData.NumHexSumParamsUsed)

            'Determine the order of the variables and the column number
            For i = 1 To ComponentData.OutputData.NumHexSumParamsUsed
                NumHexSumColumns = NumHexSumColumns + 1
                DispOrder(NumHexSumColumns) = ComponentData.OutputData.DisplayOrderHexSum(i).ParamID
                DispUnits(NumHexSumColumns) = ComponentData.OutputData.DisplayOrderHexSum(i).OutputDisplayUnits
                ' Records each parameter's grid column back into the shared display-order data.
                ComponentData.OutputData.DisplayOrderHexSum(i).GridColumn = NumHexSumColumns
            Next i

            ' Each output row maps to an output object index; with no rows nothing is shown.
            TotalNumScen = MSHexSumOutput.NumItems
            If TotalNumScen = 0 Then Exit Sub

            ReDim MSOutputObjIndex(TotalNumScen)
            For i = 1 To TotalNumScen
                MSOutputObjIndex(i) = MSHexSumOutput(i)
            Next

            ' NumVals adds header row 0 to the data rows.
            NumVals = TotalNumScen + 1

            If TotalNumScen = 0 Then Exit Sub

            ' Entry 0 is kept only so that list indices match grid row numbers.
            Dim GridStr As List(Of StringBuilder) = New List(Of StringBuilder)()
            For i = 0 To TotalNumScen
                GridStr.Add(New StringBuilder())
            Next

            For GridColumn = 1 To NumHexSumColumns
                ' Text-only parameters are appended as returned; numeric ones are converted and
                ' formatted.
                If ComponentData.HexSumOutputParams(DispOrder(GridColumn)).TextOnlyOutput Then
                    ReDim VarText(TotalNumScen)
                    GetHexSumTextOnlyVars(TotalNumScen, MSOutputObjIndex, VarText, DispOrder(GridColumn), -1)
                    For i = 1 To TotalNumScen
                        GridStr(i).Append(VarText(i)).Append(vbTab)
                    Next
                Else
                    ReDim OutputVar(TotalNumScen)
                    GetHexSumOutputVars(TotalNumScen, MSOutputObjIndex, OutputVar, DispOrder(GridColumn), DispUnits(GridColumn), -1, True, TimeStep, UsingMultiScenOutputColors)

                    ' The column's largest and smallest absolute values let FormattedNumber choose
                    ' one format for the whole column.
                    Find_MaxMin_AbsoluteValues_In_Array(OutputVar, TotalNumScen, SysMax, SysMin)
                    'SysMinRanges are defined here as SysMin is last parameter to pass 
                    For j = 1 To TotalNumScen
                        k = MSOutputObjIndex(j)
                        ' Values not above the special flag threshold are markers and are written
                        ' as their marker text instead of a number.
                        If OutputVar(j) > GetSpecialOutputFlags(0, True) Then
                            GridStr(j).Append(FormattedNumber(OutputVar(j), SysMax, SysMin, ComponentData.OutputData.Digits)).Append(vbTab)
                        Else
                            GridStr(j).Append(GetSpecialOutputText(OutputVar(j))).Append(vbTab)
                        End If
                    Next j
                End If
            Next

            Err.Clear()

            ' The tab's fixed name is the key that the removal calls below use.
            If SetupOutput = True Then
                ' === Create new tab for Heat Exchanger output
                With FORMOutput.TAB_GeneralOutput
                    Dim xtraTB As New AFTTabPage : With xtraTB
                        .Name = "Heat_Exchanger_Summary"
                        .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupHEX_INFO, "Heat Exchanger Summary", "", "", "", "", "", "")
                        .Tag = FORMOutput.GridTagSummary(5)
                        .Controls.Add(FORMOutput.GRDLST_Summary(5))
                        .BackColor = SystemColors.Control
                    End With 'xtraTB
                    .TabPages.Add(xtraTB)
                End With
            End If

            ' === Define local variable representing grid
            With FORMOutput.GRDLST_Summary(5)

                If SetupOutput Then
                    .Visible = False
                    .Clear()
                    .Tag = FORMOutput.GridTagSummary(5)
                    .Dock = DockStyle.Fill
                    .InitAFTGrid(FORMOutput.Name, True)
                    GridColumn = 0
                    .Rows = NumVals

                    ' === Grid will have same number of columns as there are variables
                    .Cols = NumHexSumColumns + 1
                End If

                ' Column 0 gets the row label with its special-condition symbol. In setup mode the
                ' whole row is set from one tab-separated string; otherwise the same text is
                ' pasted into a selected row rectangle.
                For i = 1 To TotalNumScen
                    If SetupOutput Then
                        GridStr(i).Insert(0, GetRowTextWithSpclCondSymbol(ComponentData.objtypesEnum.objtypeHexSummary, i, UsingMultiScenOutputColors, TimeStep) & vbTab)
                        .Cell(CellPropertySettings.flexcpText, i, 0, i, .Cols - 1) = GridStr(i).ToString()
                        .InitCellDataStructForRow(i)
                    Else
                        .Row = i
                        .RowSel = i
                        .Col = 0
                        .ColSel = NumHexSumColumns
                        .Clip = GetRowTextWithSpclCondSymbol(ComponentData.objtypesEnum.objtypeHexSummary, i, UsingMultiScenOutputColors, TimeStep) & vbTab & GridStr(i).ToString()
                    End If

                    ' RowData holds the scenario object index that drives the grouping below.
                    .RowData(i) = MSHexSumOutput.CurrentScenarioObjIndex(i)
                Next

                ' Turn off back color highlighting every other row
                For i = 1 To TotalNumScen
                    ' Rows take their scenario color in multi-scenario display and are white
                    ' otherwise.
                    If ShowScenSumRow Then
                        Dim TempColor As System.Drawing.Color = MSOutputScenarioColor(MSHexSumOutput.MSOutScenIndex(i))
                        SetGridCellColor(FORMOutput.GRDLST_Summary(5), TempColor, i, 1, i, NumHexSumColumns)
                    Else
                        SetGridCellColor(FORMOutput.GRDLST_Summary(5), System.Drawing.Color.White, i, 1, i, NumHexSumColumns)
                    End If

                    If ShowScenSumRow Then
                        ' A row whose scenario index differs from the previous row starts a new
                        ' outline group with a top border. OldScenIndex starts at 0, so the first
                        ' row normally opens a group.
                        If OldScenIndex <> .RowData(i) Then
                            .OutlineCol = 0
                            .OutlineBar = OutlineBarSettings.flexOutlineBarSimple
                            .IsSubtotal(i) = True
                            .DrawTopBorder(i, 0, i, NumHexSumColumns, 1)
                        Else
                            .IsSubtotal(i) = False
                        End If
                        OldScenIndex = .RowData(i)
                    End If
                Next

                ' remove heat exchanger results tab if there are no heat exchangers defined
                If .Rows = 1 Then
                    ' A grid with only the header row has no heat exchanger rows, so it is hidden
                    ' and its tab removed.
                    .Visible = False
                    With FORMOutput
                        CommonControls.RemoveTabFromTabStrip(.TAB_GeneralOutput, "Heat_Exchanger_Summary")
                    End With 'FORMOutput
                    Exit Sub
                End If

                ' === Define grid Column headings and associated spreadsheet cell formatting
                .Row = 0
                .Col = 0
                ' The corner cell shows the current time above the label during transient output.
                If TimeStep < 0 Then
                    .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Jct", "", "", "", "", "", "")
                Else
                    'Insert into display for Transent Output
                    ''=== Text for Transient RUn
                    GridText = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Time", "", "", "", "", "", "") & ":"
                    GridText = GridText & vbCrLf & FORMOutput.CurrentTimeText(TimeStep, False)
                    GridText = GridText & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Jct", "", "", "", "", "", "")
                    .Text = GridText
                End If

                For GridColumn = 1 To NumHexSumColumns
                    .Col = GridColumn
                    .Row = 0
                    '' check to see if variable name should be displayed on 1, 2, or 3 lines
                    If ComponentData.OutputData.WrapHeaders = 0 Then
                        .Text = ComponentData.HexSumOutputParams(DispOrder(GridColumn)).HeaderText(DispUnits(GridColumn))
                    Else
                        .Text = ComponentData.HexSumOutputParams(DispOrder(GridColumn)).HeaderText3Lines(DispUnits(GridColumn))
                    End If
                    .AutoSizeCol(GridColumn)
                    If ComponentData.HexSumOutputParams(DispOrder(GridColumn)).TextOnlyOutput = False Then
                        SetGridColAlignment(FORMOutput.GRDLST_Summary(5), TextAlignEnum.RightBottom, GridColumn, 1, TextAlignEnum.CenterTop)
                    Else
                        SetGridColAlignment(FORMOutput.GRDLST_Summary(5), TextAlignEnum.LeftBottom, GridColumn, 1, TextAlignEnum.CenterTop)
                    End If
                    ' === save units index for this column
                    With ComponentData.HexSumOutputParams(DispOrder(GridColumn))
                        If Not .UnitType < 0 Then
                            UnitIndex = GetUnitIndex(.UnitType, DispUnits(GridColumn))
                        Else
                            UnitIndex = -1
                        End If
                    End With

                    .ColData(GridColumn) = UnitIndex
                Next GridColumn
                If SetupOutput Then

                    ' === Format Column of subtotal flags as text
                    If ShowScenSumRow Then
                        SetGridColAlignment(FORMOutput.GRDLST_Summary(5), TextAlignEnum.LeftBottom, 0, 1, TextAlignEnum.CenterCenter)
                    Else
                        SetGridColAlignment(FORMOutput.GRDLST_Summary(5), TextAlignEnum.CenterBottom, 0, 1, TextAlignEnum.CenterCenter)
                    End If

                End If
                ShowScenColumn = ShowScenSumRow
                If ShowScenColumn Then
                    .AutoSizeCol(0)
                    ' Column 0 gets 20 extra units of width for the outline bar when scenarios are
                    ' grouped.
                    .ColWidth(0) = .ColWidth(0) + 20
                Else
                    .AutoSizeCol(0)
                End If
                ' Clears the current cell and scrolls back to the top-left data cell before
                ' showing the grid.
                .Row = -1
                .Col = -1
                .TopRow = 1
                .LeftCol = 1
                .Visible = True
            End With
        End If

        ' The transient tab is built only for an XTS transient run without solver error and only
        ' during setup; otherwise any existing transient tab is removed.
        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS And TransientSolverError = SolverErrorEnum.NO_ERRORS Then
            If SetupOutput = True Then
                DispGenHexTransientData()
            End If
        Else
            With FORMOutput
                CommonControls.RemoveTabFromTabStrip(.TAB_GeneralOutput, "Heat_Exchanger_Transient")
            End With
        End If
    End Sub

End Module
