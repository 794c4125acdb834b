' Builds two result tables on the output form: a pipe-sizing table with one row per entry of
' MSOptPipeOutput, and a junction transient table with one block of rows per shown junction and
' one row per saved time slice. Both routines first collect the chosen parameter IDs and display
' units in display order, and record each one's grid column. They then fill a list of
' tab-separated StringBuilder row texts one column at a time from the getter routines. Each row's
' text is written to the grid in one Cell call, after which headers, alignments, unit indexes in
' ColData and grouped rows (IsSubtotal) are set. When a routine has rows to show, it adds a new
' tab page to FORMOutput on every call.
Option Compare Text
Option Strict Off
Option Explicit On

Imports C1.Win.C1FlexGrid.Classic
Partial Module SolveMod

  '                                         found in the intersection of the output junctions and the junctions in the pipe list.

#Region "Private Subroutines"
#Region "Output Routines"
  ''' <summary>
  ''' Returns without output when the optimization level is 0, when optimization use is GSC, or when
  ''' there are no entries or parameters. Grid row r holds entry r of MSOptPipeOutput, column 0
  ''' holds the row label, and columns 1 to JctCount hold the parameters in display order. JctCount
  ''' counts parameters here, not junctions.
  ''' </summary>
  Private Sub DispPipeOptOutput()
    Dim ScenarioCount, PrevScenIndex, ParamCount As Integer
    Dim RowIndex As Long
    Dim nGridRows As Long  'Long so that -1 from C1 will not allow more than maximum Long rows
    Dim max As Double
    Dim min As Double
    Dim JctCount As Integer
    Dim OutputParams() As Integer
    Dim ShowMultiScenOutput As Boolean, DoMultiScenario As Boolean
    Dim OutputUnits() As String
    Dim ConvertFactor As Integer
    Dim i As Integer
    Dim ObjIndexes() As Integer

    ' In EXE mode with ErrorTrap set, run-time errors are skipped, and the Err.Clear after the
    ' fill loops discards any error left from them.
    If EXE_Mode And ErrorTrap Then On Error Resume Next
    If OptimizationData.OptimizeLevel = 0 Then
      Exit Sub
    End If
    If OptimizationUse = OptimizationUseEnum.OptimizationUseGSC Then
      Exit Sub
    End If
    If OutputData.MultiScenDisplay = 0 Then
      ShowMultiScenOutput = False
      DoMultiScenario = False
    Else
      ShowMultiScenOutput = True
      DoMultiScenario = True
    End If
    ' Only ShowMultiScenOutput is forced here; DoMultiScenario still follows MultiScenDisplay. So
    ' the getters and row labels take the multi-scenario path while row coloring and grouping may
    ' not.
    If UseOutputFileOnly Then
      ShowMultiScenOutput = True 'so that no formatting from special conditions occur
    End If

    ' The arrays are 1-based and index 0 is unused. Because JctCount starts at 0 and rises with i,
    ' GridColumn ends equal to i; for example, three parameters used map to grid columns 1, 2 and
    ' 3.
    ReDim OutputParams(OutputData.NumPipeOptParamsUsed)
    ReDim OutputUnits(OutputData.NumPipeOptParamsUsed)
    For i = 1 To OutputData.NumPipeOptParamsUsed
      JctCount = JctCount + 1
      OutputParams(JctCount) = OutputData.DisplayOrderPipeOpt(i).ParamID
      OutputUnits(JctCount) = OutputData.DisplayOrderPipeOpt(i).OutputDisplayUnits
      OutputData.DisplayOrderPipeOpt(i).GridColumn = JctCount
    Next
    ' ObjIndexes(r) takes the object index for row r, so each getter fills results(r) or
    ' ResultStrings(r) for the same grid row.
    ScenarioCount = MSOptPipeOutput.NumItems
    If ScenarioCount = 0 Then Exit Sub
    ReDim ObjIndexes(ScenarioCount)
    For RowIndex = 1 To ScenarioCount
      ObjIndexes(RowIndex) = MSOptPipeOutput.Item(RowIndex)
    Next
    ' One header row plus one row per entry.
    nGridRows = ScenarioCount + 1
    If JctCount = 0 Then Exit Sub
    FORMMDI.displayStatus("Preparing Output -- Pipe Sizing Results")
    Application.DoEvents()
    With FORMOutput.GRD_PipeOptOutput
      .Tag = FORMOutput.GridTagPipeOptimization
      .Dock = DockStyle.Fill
      .InitAFTGrid(FORMOutput.Name, True)
      .Redraw = C1.Win.C1FlexGrid.Classic.RedrawSettings.flexRDDirect
      .Visible = False
      .Rows = nGridRows
      If nGridRows = 1 Then
        .Height = 15
        .Enabled = False 'cannot have a matrix with no rows
        Exit Sub
      Else
        .Cols = JctCount + 1
        .Enabled = True
      End If
    End With
    ' The new page is tagged -4 and takes the pipe grid as its control.
    With FORMOutput.TAB_PipeOutput
      .Visible = False
      Dim TabPage As New AFTTabPage
      With TabPage
        .Name = "Pipe_Sized_Output_Table"
        .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Sizing", "", "", "", "", "", "")
        .Tag = ToSTR(-4)
        .Controls.Add(FORMOutput.GRD_PipeOptOutput)
        .BackColor = SystemColors.Control
      End With
      .TabPages.Add(TabPage)
    End With
    ' ScenarioCount+1 builders are created so that GridText(r) matches grid row r; builder 0 is
    ' never filled.
    Dim GridText As New List(Of System.Text.StringBuilder) 'start from 1 to match with MSOutput fcn
    For Index As Integer = 0 To ScenarioCount
      GridText.Add(New System.Text.StringBuilder)
    Next
    Dim results() As Double
    Dim ResultStrings() As String
    ' Each pass appends one cell and a tab to every row. After the loop, row r holds JctCount
    ' tab-terminated cells in column order.
    For ParamCount = 1 To JctCount
      ' Text-only parameters come back as strings from the input getter; all others come back as
      ' doubles and are formatted below.
      If PipeOptOutputParams(OutputParams(ParamCount)).TextOnlyOutput Then
        ReDim ResultStrings(ScenarioCount)
        GetPipeOptInputVars(ScenarioCount, ObjIndexes, ResultStrings, OutputParams(ParamCount), -1, ShowMultiScenOutput)
        For RowIndex = 1 To ScenarioCount
          GridText(RowIndex).Append(ResultStrings(RowIndex)).Append(vbTab)
        Next
      Else
        ReDim results(ScenarioCount)
        GetPipeOptOutputVars(ScenarioCount, ObjIndexes, results, OutputParams(ParamCount), OutputUnits(ParamCount), -1, True, ShowMultiScenOutput)
        ' FormattedNumber receives this column's largest and smallest absolute values together
        ' with OutputData.Digits, so the format is chosen per column.
        Find_MaxMin_AbsoluteValues_In_Array(results, ScenarioCount, max, min)
        For RowIndex = 1 To ScenarioCount
          ' A value at or below the special output flag is a flag code rather than a result, so it
          ' is shown as the text GetSpecialOutputText gives for it.
          If results(RowIndex) > GetSpecialOutputFlags(0, True) Then
            GridText(RowIndex).Append(FormattedNumber(results(RowIndex), max, min, OutputData.Digits)).Append(vbTab)
          Else
            GridText(RowIndex).Append(GetSpecialOutputText(results(RowIndex))).Append(vbTab)
          End If
        Next
      End If
    Next
    Err.Clear()
    With FORMOutput.GRD_PipeOptOutput
      For RowIndex = 1 To ScenarioCount
        ' The label is put in front so that the text starts at column 0, and the single Cell call
        ' over columns 0 to Cols-1 spreads the tab-separated pieces across the cells. RowData
        ' stores the scenario object index that the grouping loop compares.
        GridText(RowIndex).Insert(0, GetRowTextWithSpclCondSymbol(objtypesEnum.objtypePipeOptOutput, RowIndex, ShowMultiScenOutput, -1) & vbTab)
        .Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpText, RowIndex, 0, RowIndex, .Cols - 1) = GridText(RowIndex).ToString
        .InitCellDataStructForRow(RowIndex)
        .RowData(RowIndex) = MSOptPipeOutput.CurrentScenarioObjIndex(RowIndex)
      Next
      .Row = 0
      .Col = 0
      ' Column 0 gets ColData 0; each parameter column gets a unit index, or -1, in the loop
      ' below.
      .ColData(0) = 0

      If LanguageObj.OutputLanguage > 0 Then
        .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Pipe", "", "", "", "", "", "")
      Else
        .Text = "Pipe"
      End If
      ' The taller header row leaves room for three-line wrapped headers.
      If OutputData.WrapHeaders = False Then
        .RowHeight(0) = 29
      Else
        .RowHeight(0) = 43
      End If
      For ParamCount = 1 To JctCount
        .Col = ParamCount
        .Row = 0
        If OutputData.WrapHeaders = False Then
          .TextMatrix(0, ParamCount) = PipeOptOutputParams(OutputParams(ParamCount)).HeaderText(OutputUnits(ParamCount))
        Else
          .TextMatrix(0, ParamCount) = PipeOptOutputParams(OutputParams(ParamCount)).HeaderText3Lines(OutputUnits(ParamCount))
        End If
        .AutoSizeCol(ParamCount)
      Next
      .Row = 0
      .Col = 0
      ' In multi-scenario mode the label column is left-aligned and widened by 20 to fit the
      ' special condition symbols.
      If DoMultiScenario Then
        SetGridColAlignment(FORMOutput.GRD_PipeOptOutput, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, 0, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
        .AutoSizeCol(0)
        .ColWidth(0) = .ColWidth(0) + 20 'To allow for special condition symbols
      Else
        SetGridColAlignment(FORMOutput.GRD_PipeOptOutput, C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom, 0, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
        .AutoSizeCol(0)
      End If
      For ParamCount = 1 To JctCount
        If Not PipeOptOutputParams(OutputParams(ParamCount)).TextOnlyOutput Then
          SetGridColAlignment(FORMOutput.GRD_PipeOptOutput, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, ParamCount, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
        Else
          SetGridColAlignment(FORMOutput.GRD_PipeOptOutput, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, ParamCount, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
        End If
        With PipeOptOutputParams(OutputParams(ParamCount))
          ' A negative UnitType marks a parameter without units, so its ColData is -1; otherwise
          ' ColData is the index of the chosen display unit.
          If .UnitType >= 0 Then
            ConvertFactor = GetUnitIndex(.UnitType, OutputUnits(ParamCount))
          Else
            ConvertFactor = -1
          End If
        End With

        .ColData(ParamCount) = ConvertFactor
      Next

      PrevScenIndex = 0
      ' The first row of each run of equal RowData starts a subtotal group with a top border. For
      ' example, RowData 5, 5, 7 makes rows 1 and 3 group heads. PrevScenIndex starts at 0, so row
      ' 1 is a head unless its RowData is 0.
      For RowIndex = 1 To ScenarioCount
        If DoMultiScenario Then
          SetGridCellColor(FORMOutput.GRD_PipeOptOutput, MSOutputScenarioColor(MSOptPipeOutput.MSOutScenIndex(RowIndex)), RowIndex, 1, RowIndex, JctCount)
        Else
          SetGridCellColor(FORMOutput.GRD_PipeOptOutput, System.Drawing.Color.White, RowIndex, 1, RowIndex, JctCount)
        End If
        If DoMultiScenario Then
          If PrevScenIndex <> .RowData(RowIndex) Then
            .OutlineCol = 0
            .OutlineBar = C1.Win.C1FlexGrid.Classic.OutlineBarSettings.flexOutlineBarSimple
            .IsSubtotal(RowIndex) = True
            .DrawTopBorder(RowIndex, 0, RowIndex, JctCount, 1)
          Else
            .IsSubtotal(RowIndex) = False
          End If
          PrevScenIndex = .RowData(RowIndex)
        End If
      Next

      ' Row and Col of -1 leave no cell selected, and the view scrolls to the first data cell.
      .Row = -1
      .Col = -1
      .TopRow = 1
      .LeftCol = 1
    End With
  End Sub
  ''' <summary>
  ''' Lays out the grid as one block of TotalTimeSteps consecutive rows per shown junction, one row
  ''' per saved time slice. The block of the k-th shown junction starts at row
  ''' (k-1)*TotalTimeSteps+1. Column 0 holds the junction tag and time, and columns 1 to ParamCount
  ''' hold the parameters.
  ''' </summary>
  Private Sub DispJctTransientData()
    Dim JctRow, JctIndex, JuncCount, JctOrdinal, RowCount, line As Integer
    Dim MainText As String
    Dim max As Single
    Dim MinVal As Single
    ' These arrays are sized by MaxJctIndex, but only entries 1 to the number of shown junctions
    ' are filled.
    Dim InputJuncTags(MaxJctIndex) As Integer
    Dim InputJctHeader(MaxJctIndex) As String
    Dim OutputUnitString(29) As String
    Dim OutputParam(29) As Integer
    Dim ParamCount As Integer
    Dim OutputParams() As Integer
    Dim OutputUnits() As String
    Dim NonOutputJctCounter As Integer
    'NonOutputJctRowList is declared using ReDim instead of Dim
    '  This will allow it to be resized if necessary
    Dim NonOutputJctRowList() As Integer
    Dim ConvertFactor As Integer
    Dim TotalTimeSteps As Integer
    Dim TimeStep As Integer
    Dim TimeCount As Integer
    Dim nGridRows As Integer
    Dim GridRow As Integer
    Dim ObjStatus As Integer
    Dim TempStr As String
    Dim GridText As New List(Of System.Text.StringBuilder)

    ParamCount = 0
    If OutputData.NumJctTransParamsUsed = 0 Then
      Exit Sub
    End If
    ReDim OutputParams(OutputData.NumJctTransParamsUsed)
    ReDim OutputUnits(OutputData.NumJctTransParamsUsed)
    For JctOrdinal = 1 To OutputData.NumJctTransParamsUsed
      ParamCount = ParamCount + 1
      OutputParams(ParamCount) = OutputData.DisplayOrderJctTrans(JctOrdinal).ParamID
      OutputUnits(ParamCount) = OutputData.DisplayOrderJctTrans(JctOrdinal).OutputDisplayUnits
      OutputData.DisplayOrderJctTrans(JctOrdinal).GridColumn = ParamCount
    Next
    ' Junctions are walked in JctIndexFromRow order. Shown ones store their tag and a "###0"
    ' header, and hidden ones are added by index to NonOutputJctRowList, which grows one slot at a
    ' time.
    JuncCount = 0
    'the subroutine SetupJctOutput ensures at least an hgl or vel accessible in the junction
    For JctRow = 1 To MaxJctIndex
      JctIndex = JctIndexFromRow(JctRow) ' used to ensure only junctions in the pipe list are considered
      If JctObj(JctIndex).ShowInOutput Then
        JuncCount = JuncCount + 1
        InputJuncTags(JuncCount) = JctTagArray(JctRow)
        InputJctHeader(JuncCount) = Format(InputJuncTags(JuncCount), "###0")
      Else
        'making NonOutputJctRowList size match the number of non-output junctions
        NonOutputJctCounter = NonOutputJctCounter + 1
        ReDim Preserve NonOutputJctRowList(NonOutputJctCounter)
        NonOutputJctRowList(NonOutputJctCounter) = JctIndex
      End If
    Next
    ' JuncCount ends one above the number of shown junctions. So JuncCount = 1 means none are
    ' shown, and JuncCount-1 is the block count used for nGridRows and the label loop.
    JuncCount = JuncCount + 1
    'exit if there are no parameters to display
    If ParamCount = 0 Then Exit Sub
    FORMMDI.displayStatus("Preparing Output -- Junction Transient Results")
    Application.DoEvents()

    'Set up the junction transient output table
    With FORMOutput.GRD_JunctionTransient
      .Rows = 1
      .Visible = False
      .Tag = FORMOutput.GridTagJctTransient
      .Dock = DockStyle.Fill
      .InitAFTGrid(FORMOutput.Name, True)
      If JuncCount = 1 Then
        .Enabled = False 'cannot have a grid in this state--some mysterious syncfusion, bug I suspect
        Exit Sub
      End If
      ' Integer division plus one counts the saved slices, and Frequency must be nonzero. For
      ' example, 100 steps at frequency 10 give 100\10+1 = 11 slices (steps 0, 10, … 100),
      ' matching the time loops below.
      TotalTimeSteps = ComponentData.TransientControl.TotalTimeSteps \ ComponentData.TransientControl.Frequency + 1 'time slices
      nGridRows = JuncCount - 1
      ' Builders run from 0 to nGridRows*TotalTimeSteps so they can be indexed by grid row;
      ' builder 0 is unused.
      For Index As Integer = 0 To nGridRows * TotalTimeSteps
        GridText.Add(New System.Text.StringBuilder)
      Next
      .Cols = ParamCount + 1
      .Enabled = True
    End With
    With FORMOutput.TAB_JunctionOutput
      Dim TabPage As New AFTTabPage
      With TabPage
        .Name = "Junction_Transient_Data"
        .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Transient", "", "", "", "", "", "")
        .Tag = ToSTR(-7)
        .Controls.Add(FORMOutput.GRD_JunctionTransient)
        .BackColor = SystemColors.Control
      End With
      .TabPages.Add(TabPage)
    End With
    ' Each shown junction records the first grid row of its block, and hidden ones get 0. With 11
    ' slices, the third shown junction starts at row 2*11+1 = 23.
    JctOrdinal = 0
    For JctRow = 1 To MaxJctIndex
      JctIndex = JctIndexFromRow(JctRow) ' used to ensure only junctions in the pipe list are considered
      If JctObj(JctIndex).ShowInOutput Then
        JctOrdinal = JctOrdinal + 1 'NOTE:  This is the row where the motherobject appears in the grid
        RowCount = (JctOrdinal - 1) * TotalTimeSteps + 1
        JctObj(JctIndex).OutputTransGridStartRow = RowCount
      Else
        JctObj(JctIndex).OutputTransGridStartRow = 0
      End If
    Next


    Dim TimeString As String
    TimeCount = 0
    ' The parameter loop sits inside the time loop, so each row receives its cells in parameter
    ' order. A cell goes to row (k-1)*TotalTimeSteps+1+TimeStep\Frequency; for the second junction
    ' at step 30, frequency 10 and 11 slices, that is 11+1+3 = 15.
    For TimeStep = 0 To ComponentData.TransientControl.TotalTimeSteps Step ComponentData.TransientControl.Frequency
      TimeCount = TimeCount + 1
      For line = 1 To ParamCount
        If JctTransOutputParams(OutputParams(line)).TextOnlyOutput Then
          Dim ResultStrings(MaxJctIndex) As String
          ' This call takes no time step, so every slice row of a junction receives the strings
          ' fetched in this pass.
          GetJctInputVars(ResultStrings, OutputParams(line), 0, -1)
          JctOrdinal = 0
          For JctRow = 1 To MaxJctIndex
            JctIndex = JctIndexFromRow(JctRow) ' used to ensure only junctions in the pipe list are considered
            If JctObj(JctIndex).ShowInOutput Then
              JctOrdinal = JctOrdinal + 1 'NOTE:  This is the row where the motherobject appears in the grid
              RowCount = (JctOrdinal - 1) * TotalTimeSteps + 1 + TimeStep \ ComponentData.TransientControl.Frequency
              GridText(RowCount).Append(ResultStrings(JctIndex)).Append(vbTab)
            End If
          Next
        Else
          Dim results(MaxJctIndex) As Double
          ' Results are indexed by junction index and fetched for this TimeStep.
          GetJctOutputVars(results, OutputParams(line), OutputUnits(line), 0, True, TimeStep, False, 3, True)
          For JctRow = 1 To NonOutputJctCounter
            results(NonOutputJctRowList(JctRow)) = -1.0E+30 'ensure values not found in the pipe list are set negative so they don't change the max values
          Next
          ' Max and min are taken over all junctions for one parameter at one slice, so the number
          ' format can differ between time rows of the same column.
          Find_MaxMin_AbsoluteValues_In_Array(results, MaxJctIndex, max, MinVal)
          JctOrdinal = 0
          For JctRow = 1 To MaxJctIndex
            JctIndex = JctIndexFromRow(JctRow) ' used to ensure only junctions in the pipe list are considered
            If JctObj(JctIndex).ShowInOutput Then
              JctOrdinal = JctOrdinal + 1 'NOTE:  This is the row where the motherobject appears in the grid
              RowCount = (JctOrdinal - 1) * TotalTimeSteps + 1 + TimeStep \ ComponentData.TransientControl.Frequency
              If results(JctIndex) > GetSpecialOutputFlags(0, True) Then
                GridText(RowCount).Append(FormattedNumber(results(JctIndex), max, MinVal, OutputData.Digits)).Append(vbTab)
              Else
                ' At a junction without a solution, a flagged value shows the translated "No
                ' Solution" text in place of the flag text.
                If JctObj(JctIndex).SolutionStatus <> 0 Then
                  GridText(RowCount).Append(LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "No Solution", "", "", "", "", "", "")).Append(vbTab)
                Else
                  GridText(RowCount).Append(GetSpecialOutputText(results(JctIndex))).Append(vbTab)
                End If
              End If
            End If
          Next
        End If
      Next
    Next
    Err.Clear()
    With FORMOutput.GRD_JunctionTransient
      ' Drawing stays suppressed until every row, header and label is set.
      .SupressDrawing = True
      .Rows = nGridRows * TotalTimeSteps + 1
      .Cols = ParamCount + 1
      .OutlineCol = 0
      .OutlineBar = C1.Win.C1FlexGrid.Classic.OutlineBarSettings.flexOutlineBarSimple
      For RowCount = 1 To nGridRows * TotalTimeSteps
        ' Cell text starts at column 1 because the column 0 labels are written later.
        .Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpText, RowCount, 1, RowCount, .Cols - 1) = GridText(RowCount).ToString
        .InitCellDataStructForRow(RowCount)
        ' Rows whose position Mod TotalTimeSteps is 1 (the first slice of each junction) become
        ' group heads; with 11 slices these are rows 1, 12 and 23. With a single slice the Mod is
        ' always 0, so no row is a head.
        If RowCount Mod TotalTimeSteps = 1 Then
          .IsSubtotal(RowCount) = True
        Else
          .IsSubtotal(RowCount) = False
        End If
      Next
      ' Borders go on row 1 and, through the loop over multiples of TotalTimeSteps, on the first
      ' row of every later block. With T = 11 and three junctions, the loop runs for 11 and 22,
      ' giving borders at 12 and 23.
      .DrawTopBorder(1, 0, 1, ParamCount, 1)
      For RowCount = 1 * TotalTimeSteps To 0 * TotalTimeSteps + (nGridRows - 1) * TotalTimeSteps Step TotalTimeSteps
        .DrawTopBorder(RowCount + 1, 0, RowCount + 1, ParamCount, 1)
      Next
      .Row = 0
      .Col = 0
      MainText = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Jct", "", "", "", "", "", "")
      MainText = MainText & vbCrLf & AddParen(LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Time", "", "", "", "", "", ""), False)
      .Text = MainText

      For line = 1 To ParamCount
        .Col = line
        .Row = 0
        If OutputData.WrapHeaders = False Then
          .Text = JctTransOutputParams(OutputParams(line)).HeaderText(OutputUnits(line))
        Else
          .Text = JctTransOutputParams(OutputParams(line)).HeaderText3Lines(OutputUnits(line))
        End If
        .AutoSizeCol(line)
      Next

      ' Every row in a junction's block is labelled with four spaces, the closed-junction symbol
      ' when the status at that step is 1 or 2, the tag and the time in parentheses. Every row
      ' also gets that junction's index as RowData.
      For RowCount = 1 To JuncCount - 1
        For TimeStep = 0 To ComponentData.TransientControl.TotalTimeSteps Step ComponentData.TransientControl.Frequency
          GridRow = (RowCount - 1) * TotalTimeSteps + 1 + TimeStep \ ComponentData.TransientControl.Frequency
          TimeString = FORMOutput.CurrentTimeText(TimeStep, False)
          'If the junction or reservoir is closed set a string ClossJctSymbol to be displayed in the select box
          '  This is a variation of the "#" symbol by default
          ObjStatus = GetSpecCondAndStatus(objtypesEnum.objtypeJct, GetMSOutputRowFromObjIndex(objtypesEnum.objtypeJct, JctIndexFromTag(InputJuncTags(RowCount))), 61, TimeStep)
          If ObjStatus = 1 Or ObjStatus = 2 Then
            TempStr = WorkspacePref.ClosedJctSymbol.ToString.Trim
          Else
            TempStr = ""
          End If
          TempStr = "    " & TempStr
          'set up the time row descriptor
          .TextMatrix(GridRow, 0) = TempStr & InputJctHeader(RowCount) & " " & AddParen(TimeString, False)
          .RowData(GridRow) = JctIndexFromTag(InputJuncTags(RowCount))
        Next
      Next
      'set the zero rowdata column to be left aligned
      SetGridColAlignment(FORMOutput.GRD_JunctionTransient, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, 0, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
      .AutoSizeCol(0)
      .ColWidth(0) = .ColWidth(0) + 20 'To allow for special condition symbols
      For line = 1 To ParamCount
        If Not JctTransOutputParams(OutputParams(line)).TextOnlyOutput Then
          SetGridColAlignment(FORMOutput.GRD_JunctionTransient, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, line, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
        Else
          SetGridColAlignment(FORMOutput.GRD_JunctionTransient, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, line, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
        End If
        With JctTransOutputParams(OutputParams(line))
          If .UnitType >= 0 Then
            ConvertFactor = GetUnitIndex(.UnitType, OutputUnits(line))
          Else
            ConvertFactor = -1
          End If
        End With
        .ColData(line) = ConvertFactor
      Next
      ' The collapse runs only after all group heads have been marked.
      CollapseEntireGrid(FORMOutput.GRD_JunctionTransient)
      .Row = -1
      .Col = -1
      .TopRow = 1
      .LeftCol = 1
      .SupressDrawing = False
      .Visible = True
    End With
  End Sub
#End Region

#End Region

End Module
