' Builds the heat exchanger and reservoir transient tabs of the output form. Each routine keeps
' the junctions of one type code that are flagged for output, in row order. It then walks every
' printed time step and every chosen parameter, appending tab-separated cell text into one
' StringBuilder per junction and time row. Only after all the text is gathered does it place the
' grid on a new tab page and add the rows, one block of MaxIndex rows per junction. Column order
' follows OutputData's display order, and each junction's first block row is stored back on the
' junction as OutputSumTransGridStartRow.
Option Strict Off
Option Explicit On

Imports DevExpress.Utils
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraEditors
Imports System.Math
Imports DevExpress.XtraTab

Partial Module SolveMod

    ''' <summary>
    ''' Works in two passes. The first fills sb, with one text buffer per output row, each holding
    ''' one tab-terminated cell per parameter. The second turns each buffer into a grid row after a
    ''' label column. It exits without adding a tab when there are no type 15 components or none has
    ''' ShowInOutput set.
    ''' </summary>
    Private Sub DispGenHexTransientData()

        Dim iTime1 As Int32
        Dim NumberOfHexagonsToPrint As Int32 ' Number of Hex components with OK to print selected.
        Dim HexJctArrayIndex() As Int32 ' Variable to store array index of the selected hexagon jcts.
        Dim HexNumber() As Int32 ' Variable to store "number" of the hexagon jcts.
        Dim HexNumberString() As String ' Variable to store string of hexagon numbers
        Dim HexJctRowIndex() As Int32 ' Variable to store the output row of the hexagon jcts.
        ' Outputdata holds the number of parameters to print, the ID numbers of the parameters to print, and the option for their units.
        Dim NumOutputParams As Int32 ' Number of output parameters that user wants to print.
        Dim MaxIndex, MinIndex As Int32
        Dim HexCount As Int32
        Dim iJct As Int32
        Dim CellCounter As Int32
        Dim iPar, iLine As Int32, Col_Old, icond As Int32
        Dim TextString As String
        Dim Unit As Int32
        Dim CurJct As JunctionCommon
        Dim TextVar() As String
        Dim FloatVar() As Double
        Dim MaxValue, MinValue As Double
        Dim sb As List(Of Text.StringBuilder) = New List(Of Text.StringBuilder)()

        NumOutputParams = 0
        ' NumHexTypes sets the size of the per-hexagon arrays below; zero means there is nothing
        ' to show, so no tab is built.
        Dim NumHexTypes As Integer = NumberOfComponentTypes(15)
        If NumHexTypes = 0 Then Exit Sub
        ' These arrays are 1-based: slot 0 stays unused and slot i holds the i-th displayed
        ' parameter.
        Dim ParamID_HexTrans(OutputData.NumHexTransSumParamsUsed) As Integer
        Dim Units_HexTrans(OutputData.NumHexTransSumParamsUsed) As String
        For i As Integer = 1 To OutputData.NumHexTransSumParamsUsed
            NumOutputParams = NumOutputParams + 1
            ParamID_HexTrans(NumOutputParams) = OutputData.DisplayOrderHexTrans(i).ParamID
            Units_HexTrans(NumOutputParams) =
                OutputData.DisplayOrderHexTrans(i).OutputDisplayUnits
            ' Column 0 holds the junction and time label, so the parameter in display position i
            ' is written to grid column i.
            OutputData.DisplayOrderHexTrans(i).GridColumn = NumOutputParams
        Next
        NumberOfHexagonsToPrint = 0
        ReDim HexJctArrayIndex(NumHexTypes)
        ReDim HexNumber(NumHexTypes)
        ReDim HexNumberString(NumHexTypes)
        ReDim HexJctRowIndex(NumHexTypes)

        ' Scanning by row order keeps the junction blocks in the order of the junction list;
        ' matching junctions are packed into the arrays from position 1.
        For iRow As Int32 = 1 To MaxJctIndex
            iJct = JctIndexFromRow(iRow)
            ' Only increment Hexagon counter if OK to print.
            CurJct = JctObj(iJct)
            If CurJct.ShowInOutput And CurJct.JctType = 15 Then
                NumberOfHexagonsToPrint = NumberOfHexagonsToPrint + 1
                HexJctArrayIndex(NumberOfHexagonsToPrint) = iJct
                HexNumber(NumberOfHexagonsToPrint) = JctObj(iJct).Number
                HexNumberString(NumberOfHexagonsToPrint) =
                     Format(HexNumber(NumberOfHexagonsToPrint), "###0")
                ' Row of this junction in the hex summary store for the current scenario; it is
                ' used later to look up its status and condition at each time step.
                HexJctRowIndex(NumberOfHexagonsToPrint) = MSHexSumOutput.GetRowFromTag(JctObj(iJct).Number, ScenarioMgr.CurrentNumber)
            End If
            CurJct = Nothing
        Next
        If NumberOfHexagonsToPrint = 0 Then Exit Sub

        ' Setup flex grid
        With FORMOutput.GRDLST_Summary(6)
            .Visible = False
            .Clear()
            .Tag = FORMOutput.GridTagSummary(6)
            .Dock = DockStyle.Fill
            .InitAFTGrid(FORMOutput.Name, True)
            ' Number of printed time points, counting step 0. For example, 100 steps at frequency
            ' 10 gives 100 \ 10 + 1 = 11 rows per junction.
            MaxIndex = TransientControl.TotalTimeSteps \ TransientControl.Frequency + 1
            HexCount = NumberOfHexagonsToPrint
            ' Creates one buffer per data row plus slot 0, so buffers are indexed from 1 to
            ' HexCount * MaxIndex, the same as the grid rows.
            For k As Int32 = 0 To HexCount * MaxIndex
                sb.Add(New Text.StringBuilder)
            Next
            .Cols = NumOutputParams + 1
            .Enabled = True
            .Rows = (HexCount * MaxIndex) + 1

        End With 'GRDLST_Summary(Heat_Exchanger_Transient_Tab)

        ' Store the start rows for each HEX jct
        For iJct = 1 To NumberOfHexagonsToPrint
            ' Junction blocks start at rows 1, MaxIndex + 1, 2 * MaxIndex + 1 and so on. With 11
            ' rows per block, the third junction starts at row 23.
            JctObj(System.Math.Abs(HexJctArrayIndex(iJct))).OutputSumTransGridStartRow =
                                    ((iJct - 1) * MaxIndex) + 1
        Next iJct
        iLine = 0
        ' The loop runs over raw step numbers; iTime1 \ Frequency turns a step back into the
        ' 0-based time index inside a block.
        For iTime1 = 0 To TransientControl.TotalTimeSteps Step TransientControl.Frequency
            iLine = iLine + 1
            For iJct = 1 To NumberOfHexagonsToPrint
                ' Status has to be set for this time step first, because the numeric branch below
                ' reads SolutionStatus to choose between "No Solution" and a special text.
                JctObj(Math.Abs(HexJctArrayIndex(iJct))).SolutionStatus = GetSpecCondAndStatus(objtypesEnum.objtypeHexSummary, HexJctRowIndex(iJct), 60, iTime1)
            Next iJct
            For iPar = 1 To NumOutputParams
                If HexTransSumOutputParams(ParamID_HexTrans(iPar)).TextOnlyOutput Then
                    ReDim TextVar(NumberOfHexagonsToPrint)
                    ' TextVar(1..N) comes back in the same order as HexJctArrayIndex and is
                    ' appended unchanged.
                    GetHexSumTextOnlyVars(NumberOfHexagonsToPrint, HexJctArrayIndex, TextVar, ParamID_HexTrans(iPar), 0)

                    For iJct = 1 To NumberOfHexagonsToPrint
                        ' Example: second junction (iJct = 2), 11 rows per block, frequency 10,
                        ' step 30 gives (2 - 1) * 11 + 1 + 3 = 15.
                        CellCounter = ((iJct - 1) * MaxIndex) + 1 + (iTime1 \ TransientControl.Frequency)
                        sb(CellCounter).Append(TextVar(iJct)).Append("" & vbTab)
                    Next iJct
                Else
                    ReDim FloatVar(NumberOfHexagonsToPrint)
                    GetHexSumOutputVars(NumberOfHexagonsToPrint, HexJctArrayIndex, FloatVar, ParamID_HexTrans(iPar), Units_HexTrans(iPar), 0, True, iTime1, False)
                    ' The largest and smallest magnitudes across all junctions at this step are
                    ' passed to FormattedNumber, so one parameter at one time is formatted on a
                    ' common scale.
                    Find_MaxMin_AbsoluteValues_In_Array(FloatVar, NumberOfHexagonsToPrint, MaxValue, MinValue)
                    For iJct = 1 To NumberOfHexagonsToPrint
                        Dim JctI As Int32 = HexJctArrayIndex(iJct)
                        CellCounter = ((iJct - 1) * MaxIndex) + 1 + (iTime1 \ TransientControl.Frequency)
                        ' Values at or below the special-output threshold are flags, not results.
                        ' They show "No Solution" when the junction's status for this step is
                        ' nonzero, and otherwise the text for that flag.
                        If FloatVar(iJct) > GetSpecialOutputFlags(0, True) Then
                            sb(CellCounter).Append(FormattedNumber(FloatVar(iJct), MaxValue, MinValue, OutputData.Digits)).Append("" & vbTab)
                        Else
                            If JctObj(JctI).SolutionStatus <> 0 Then
                                sb(CellCounter).Append(LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "No Solution", "", "", "", "", "", "")).Append("" & vbTab)
                            Else
                                sb(CellCounter).Append(GetSpecialOutputText(FloatVar(iJct))).Append("" & vbTab)
                            End If
                        End If
                    Next iJct
                End If
            Next iPar
        Next iTime1

        Err.Clear()
        With FORMOutput.TAB_GeneralOutput
            ' The grid is moved into a new tab page whose Name lets RemoveTabFromTabStrip find it
            ' again if no rows end up being added.
            Dim summaryTabPage As AFTTabPage = New AFTTabPage()
            With summaryTabPage
                .Name = "Heat_Exchanger_Transient"
                .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupHEX_INFO, "Heat Exchanger Transient", "", "", "", "", "", "")
                .Tag = FORMOutput.GridTagSummary(6)
                .Controls.Add(FORMOutput.GRDLST_Summary(6))
                .BackColor = System.Drawing.SystemColors.Control
            End With
            .TabPages.Add(summaryTabPage)
        End With 'TAB_GeneralOutput

        With FORMOutput.GRDLST_Summary(6)
            ' Resets the grid to the header row only; each AddItem then appends one data row, so
            ' grid row numbers match the sb indexes.
            .Rows = 1
            .Cols = NumOutputParams + 1
            .OutlineCol = 0 'This col is a regular column
            .OutlineBar = C1.Win.C1FlexGrid.Classic.OutlineBarSettings.flexOutlineBarSimple
            For iJct = 1 To NumberOfHexagonsToPrint
                CellCounter = 0
                ' These values are fixed for each junction, so they are calculated
                ' outside the inner loop.
                Dim start1 As Int32 = 1 + ((iJct - 1) * MaxIndex)
                Dim end1 As Int32 = iJct * MaxIndex
                For iLine = start1 To end1

                    ' In this pass CellCounter is the step value (0, Frequency, 2 * Frequency,
                    ' ...), the same as iTime1 in the first pass. A condition of 1 or 2 puts the
                    ' closed-junction symbol in front of the row label.
                    icond = GetSpecCondAndStatus(objtypesEnum.objtypeHexSummary, HexJctRowIndex(iJct), 61, CellCounter)
                    If icond = 1 Or icond = 2 Then
                        TextString =
                                WorkspacePref.ClosedJctSymbol.ToString.Trim()
                    Else
                        TextString = ""
                    End If

                    TextString = "    " & TextString

                    ' The label cell is an indent, the optional symbol, the junction number and
                    ' the time in parentheses, followed by the parameter cells already joined with
                    ' tabs.
                    .AddItem(TextString & HexNumberString(iJct) & " " &
                       AddParen(FORMOutput.CurrentTimeText(CellCounter, False), False) & "" & vbTab & sb(iLine).ToString)
                    .InitCellDataStructForRow(iLine)
                    ' RowData keeps the junction's array index, so code working on a row can reach
                    ' its junction object.
                    .RowData(.Rows - 1) = HexJctArrayIndex(iJct)

                    ' The first time row of each junction becomes an outline node, so
                    ' CollapseEntireGrid can fold the later time rows under it.
                    If CellCounter = 0 Then
                        .IsSubtotal(.Rows - 1) = True
                    Else
                        .IsSubtotal(.Rows - 1) = False
                    End If
                    CellCounter = CellCounter + TransientControl.Frequency
                Next iLine
            Next iJct
            ' Borders go above row 1 and above each later block start. With three junctions of 11
            ' rows each, the loop draws them at rows 12 and 23.
            .DrawTopBorder(1, 0, 1, NumOutputParams, 1)
            For iLine = MaxIndex To (HexCount - 1) * MaxIndex Step MaxIndex
                .DrawTopBorder(iLine + 1, 0, iLine + 1, NumOutputParams, 1)
            Next iLine

            ' If only the header row is left, the tab that was just added is removed again.
            If .Rows = 1 Then
                With FORMOutput
                    Call RemoveTabFromTabStrip(.TAB_GeneralOutput, "Heat_Exchanger_Transient")
                End With 'FORMOutput
                ' No heat exchanger data to output.
            Else
                .Row = 0
                .Col = 0
                ' The label column header stacks three localized lines: the type, the junction,
                ' and the time in parentheses.
                TextString = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_TYPE, "Heat Exchanger", "", "", "", "", "", "")
                TextString = TextString & vbCrLf &
                              LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Jct", "", "", "", "", "", "")
                TextString = TextString & vbCrLf & AddParen(LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Time", "", "", "", "", "", ""), False)

                .Text = TextString
                SetGridColAlignment(FORMOutput.GRDLST_Summary(6), C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, 0, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
                .AutoSizeCol(0)
                .ColWidth(0) = .ColWidth(0) + 20
                For iPar = 1 To NumOutputParams
                    .Col = iPar
                    .Row = 0
                    ' A WrapHeaders value of 0 picks the one-line header; any other value picks
                    ' the three-line form.
                    If OutputData.WrapHeaders = 0 Then
                        .Text = HexTransSumOutputParams(ParamID_HexTrans(iPar)) _
                            .HeaderText(Units_HexTrans(iPar))
                    Else
                        .Text = HexTransSumOutputParams(ParamID_HexTrans(iPar)) _
                            .HeaderText3Lines(Units_HexTrans(iPar))
                    End If
                    .AutoSizeCol(iPar)
                    ' Numeric columns align right and text-only columns align left.
                    If Not HexTransSumOutputParams(ParamID_HexTrans(iPar)).TextOnlyOutput Then
                        SetGridColAlignment(FORMOutput.GRDLST_Summary(6), C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, iPar, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                    Else
                        SetGridColAlignment(FORMOutput.GRDLST_Summary(6), C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, iPar, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                    End If
                    With HexTransSumOutputParams(ParamID_HexTrans(iPar))
                        ' ColData stores the index of the chosen display unit for the column, or
                        ' -1 when the parameter has no unit type.
                        If .UnitType >= 0 Then
                            Unit = GetUnitIndex(.UnitType, Units_HexTrans(iPar))
                        Else
                            Unit = -1
                        End If
                    End With 'HexTransSumOutputParams
                    .ColData(iPar) = Unit
                Next iPar
                CollapseEntireGrid(FORMOutput.GRDLST_Summary(6))
                ' Clears the selection and scrolls to the first data row and column before showing
                ' the grid.
                .Row = -1
                .Col = -1
                .TopRow = 1
                .LeftCol = 1
                .Visible = True
            End If

        End With 'GRDLST_Summary(Heat_Exchanger_Transient_Tab)



    End Sub 'DispGenHexTransientData


    ''' <summary>
    ''' Uses the same two-pass build as the heat exchanger routine, but for type 2 junctions, the
    ''' tank summary store and grid slot 8, and produces the "Reservoir_Transient" tab.
    ''' </summary>
    Private Sub DispGenTankTransientData()

        Dim iTime1 As Int32
        Dim NumberOfTanksToPrint As Int32 ' Number of Tank components with OK to print selected.
        Dim TankJctArrayIndex() As Int32 ' Variable to store array index of the selected Tank jcts.
        Dim TankNumber() As Int32 ' Variable to store "number" of the Tank jcts.
        Dim TankNumberString() As String ' Variable to store string of Tank numbers
        Dim TankJctRowIndex() As Int32 ' Variable to store the output row of the Tank jcts.
        ' Outputdata holds the number of parameters to print, the ID numbers of the parameters to print, and the option for their units.
        Dim NumOutputParams As Int32 ' Number of output parameters that user wants to print.
        Dim MaxIndex, MinIndex As Int32
        Dim TankCount As Int32
        Dim iJct As Int32
        Dim CellCounter As Int32
        Dim iPar, iLine As Int32, Col_Old, icond As Int32
        Dim TextString As String
        Dim Unit As Int32
        Dim CurJct As JunctionCommon
        Dim TextVar() As String
        Dim FloatVar() As Double
        Dim MaxValue, MinValue As Double
        Dim sb As List(Of Text.StringBuilder) = New List(Of Text.StringBuilder)()

        NumOutputParams = 0
        ' Zero components of type 2 means there is nothing to show, so no tab is added.
        Dim NumTankTypes As Integer = NumberOfComponentTypes(2)
        If NumTankTypes = 0 Then Exit Sub
        Dim ParamID_TankTrans(OutputData.NumTankTransSumParamsUsed) As Integer
        Dim Units_TankTrans(OutputData.NumTankTransSumParamsUsed) As String
        For i As Integer = 1 To OutputData.NumTankTransSumParamsUsed
            NumOutputParams = NumOutputParams + 1
            ParamID_TankTrans(NumOutputParams) = OutputData.DisplayOrderTankTrans(i).ParamID
            Units_TankTrans(NumOutputParams) =
                OutputData.DisplayOrderTankTrans(i).OutputDisplayUnits
            OutputData.DisplayOrderTankTrans(i).GridColumn = NumOutputParams
        Next
        NumberOfTanksToPrint = 0
        ReDim TankJctArrayIndex(NumTankTypes)
        ReDim TankNumber(NumTankTypes)
        ReDim TankNumberString(NumTankTypes)
        ReDim TankJctRowIndex(NumTankTypes)

        For iRow As Int32 = 1 To MaxJctIndex
            iJct = JctIndexFromRow(iRow)
            ' Only increment Tank counter if OK to print.
            CurJct = JctObj(iJct)
            ' Keeps only type 2 junctions with ShowInOutput set, packed from position 1 in
            ' junction-list order.
            If CurJct.ShowInOutput And CurJct.JctType = 2 Then
                NumberOfTanksToPrint = NumberOfTanksToPrint + 1
                TankJctArrayIndex(NumberOfTanksToPrint) = iJct
                TankNumber(NumberOfTanksToPrint) = JctObj(iJct).Number
                TankNumberString(NumberOfTanksToPrint) =
                     Format(TankNumber(NumberOfTanksToPrint), "###0")
                TankJctRowIndex(NumberOfTanksToPrint) = MSTankSumOutput.GetRowFromTag(JctObj(iJct).Number, ScenarioMgr.CurrentNumber)
            End If
            CurJct = Nothing
        Next
        If NumberOfTanksToPrint = 0 Then Exit Sub

        ' Setup flex grid
        With FORMOutput.GRDLST_Summary(8)
            .Visible = False
            .Clear()
            .Tag = FORMOutput.GridTagSummary(8)
            .Dock = DockStyle.Fill
            .InitAFTGrid(FORMOutput.Name, True)
            ' Example: 50 steps at frequency 5 gives 50 \ 5 + 1 = 11 time rows per tank.
            MaxIndex = TransientControl.TotalTimeSteps \ TransientControl.Frequency + 1
            TankCount = NumberOfTanksToPrint
            ' Slot 0 is added so buffer indexes run from 1 and match the grid rows.
            For k As Int32 = 0 To TankCount * MaxIndex
                sb.Add(New Text.StringBuilder)
            Next
            .Cols = NumOutputParams + 1
            .Enabled = True

        End With 'GRDLST_Summary(Tank_Transient_Tab)

        ' Store the start rows for each Tank jct
        For iJct = 1 To NumberOfTanksToPrint
            ' Stores where each tank's block starts: 1, MaxIndex + 1, 2 * MaxIndex + 1, ...
            JctObj(System.Math.Abs(TankJctArrayIndex(iJct))).OutputSumTransGridStartRow =
                                    ((iJct - 1) * MaxIndex) + 1
        Next iJct
        iLine = 0
        For iTime1 = 0 To TransientControl.TotalTimeSteps Step TransientControl.Frequency
            iLine = iLine + 1
            For iJct = 1 To NumberOfTanksToPrint
                ' Refreshed for each step before the numeric branch reads SolutionStatus.
                JctObj(Math.Abs(TankJctArrayIndex(iJct))).SolutionStatus = GetSpecCondAndStatus(objtypesEnum.objtypeTankSummary, TankJctRowIndex(iJct), 60, iTime1)
            Next iJct
            For iPar = 1 To NumOutputParams
                If TankTransSumOutputParams(ParamID_TankTrans(iPar)).TextOnlyOutput Then
                    ReDim TextVar(NumberOfTanksToPrint)
                    GetTankSumTextOnlyVars(NumberOfTanksToPrint, TankJctArrayIndex, TextVar, ParamID_TankTrans(iPar), 0)

                    For iJct = 1 To NumberOfTanksToPrint
                        ' Example: first tank at step 20 with frequency 5 gives 0 + 1 + 4 = 5, its
                        ' fifth time row.
                        CellCounter = ((iJct - 1) * MaxIndex) + 1 + (iTime1 \ TransientControl.Frequency)
                        sb(CellCounter).Append(TextVar(iJct)).Append("" & vbTab)
                    Next iJct
                Else
                    ReDim FloatVar(NumberOfTanksToPrint)
                    GetTankSumOutputVars(NumberOfTanksToPrint, TankJctArrayIndex, FloatVar, ParamID_TankTrans(iPar), Units_TankTrans(iPar), 0, True, iTime1, False)
                    ' A shared magnitude range gives all tanks at this step a common number
                    ' format.
                    Find_MaxMin_AbsoluteValues_In_Array(FloatVar, NumberOfTanksToPrint, MaxValue, MinValue)
                    For iJct = 1 To NumberOfTanksToPrint
                        Dim JctI As Int32 = TankJctArrayIndex(iJct)
                        CellCounter = ((iJct - 1) * MaxIndex) + 1 + (iTime1 \ TransientControl.Frequency)
                        ' Values at or below the threshold are flags: "No Solution" when status is
                        ' nonzero, otherwise the flag's text.
                        If FloatVar(iJct) > GetSpecialOutputFlags(0, True) Then
                            sb(CellCounter).Append(FormattedNumber(FloatVar(iJct), MaxValue, MinValue, OutputData.Digits)).Append("" & vbTab)
                        Else
                            If JctObj(JctI).SolutionStatus <> 0 Then
                                sb(CellCounter).Append(LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "No Solution", "", "", "", "", "", "")).Append("" & vbTab)
                            Else
                                sb(CellCounter).Append(GetSpecialOutputText(FloatVar(iJct))).Append("" & vbTab)
                            End If
                        End If
                    Next iJct
                End If
            Next iPar
        Next iTime1

        Err.Clear()
        With FORMOutput.TAB_GeneralOutput
            Dim summaryTabPage As AFTTabPage = New AFTTabPage()
            With summaryTabPage
                ' Removal below finds this page by its Name.
                .Name = "Reservoir_Transient"
                .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupTANK_INFO, "Reservoir Transient", "", "", "", "", "", "")
                .Tag = FORMOutput.GridTagSummary(8)
                .Controls.Add(FORMOutput.GRDLST_Summary(8))
                .BackColor = System.Drawing.SystemColors.Control
            End With
            .TabPages.Add(summaryTabPage)
        End With 'TAB_GeneralOutput

        With FORMOutput.GRDLST_Summary(8)
            ' Starts from the header row alone, so each row added by AddItem lines up with sb
            ' index iLine.
            .Rows = 1
            .Cols = NumOutputParams + 1
            .OutlineCol = 0 'This col is a regular column
            .OutlineBar = C1.Win.C1FlexGrid.Classic.OutlineBarSettings.flexOutlineBarSimple
            For iJct = 1 To NumberOfTanksToPrint
                CellCounter = 0
                ' These values are fixed for each junction, so they are calculated
                ' outside the inner loop.
                Dim start1 As Int32 = 1 + ((iJct - 1) * MaxIndex)
                Dim end1 As Int32 = iJct * MaxIndex
                For iLine = start1 To end1

                    ' CellCounter is the step value here; a condition of 1 or 2 adds the
                    ' closed-junction symbol to the label.
                    icond = GetSpecCondAndStatus(objtypesEnum.objtypeTankSummary, TankJctRowIndex(iJct), 61, CellCounter)
                    If icond = 1 Or icond = 2 Then
                        TextString =
                                WorkspacePref.ClosedJctSymbol.ToString.Trim()
                    Else
                        TextString = ""
                    End If

                    TextString = "    " & TextString

                    .AddItem(TextString & TankNumberString(iJct) & " " &
                       AddParen(FORMOutput.CurrentTimeText(CellCounter, False), False) & "" & vbTab & sb(iLine).ToString)
                    .InitCellDataStructForRow(iLine)
                    ' Links the row back to its tank's junction index.
                    .RowData(.Rows - 1) = TankJctArrayIndex(iJct)

                    ' Only the first time row of each tank is an outline node, so collapsing hides
                    ' the rest of its block.
                    If CellCounter = 0 Then
                        .IsSubtotal(.Rows - 1) = True
                    Else
                        .IsSubtotal(.Rows - 1) = False
                    End If
                    CellCounter = CellCounter + TransientControl.Frequency
                Next iLine
            Next iJct
            .DrawTopBorder(1, 0, 1, NumOutputParams, 1)
            ' Draws a border above each tank block after the first, at rows MaxIndex + 1, 2 *
            ' MaxIndex + 1, ...
            For iLine = MaxIndex To (TankCount - 1) * MaxIndex Step MaxIndex
                .DrawTopBorder(iLine + 1, 0, iLine + 1, NumOutputParams, 1)
            Next iLine

            ' A grid holding only its header means no tank rows were added, so the tab is taken
            ' off again.
            If .Rows = 1 Then
                With FORMOutput
                    Call RemoveTabFromTabStrip(.TAB_GeneralOutput, "Reservoir_Transient")
                End With 'FORMOutput
                ' No tank data to output.
            Else
                .Row = 0
                .Col = 0
                TextString = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_TYPE, "Tank", "", "", "", "", "", "")
                TextString = TextString & vbCrLf &
                              LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Jct", "", "", "", "", "", "")
                TextString = TextString & vbCrLf & AddParen(LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Time", "", "", "", "", "", ""), False)

                .Text = TextString
                SetGridColAlignment(FORMOutput.GRDLST_Summary(8), C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, 0, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
                .AutoSizeCol(0)
                .ColWidth(0) = .ColWidth(0) + 20
                For iPar = 1 To NumOutputParams
                    .Col = iPar
                    .Row = 0
                    If OutputData.WrapHeaders = 0 Then
                        .Text = TankTransSumOutputParams(ParamID_TankTrans(iPar)) _
                            .HeaderText(Units_TankTrans(iPar))
                    Else
                        .Text = TankTransSumOutputParams(ParamID_TankTrans(iPar)) _
                            .HeaderText3Lines(Units_TankTrans(iPar))
                    End If
                    .AutoSizeCol(iPar)
                    If Not TankTransSumOutputParams(ParamID_TankTrans(iPar)).TextOnlyOutput Then
                        SetGridColAlignment(FORMOutput.GRDLST_Summary(8), C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, iPar, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                    Else
                        SetGridColAlignment(FORMOutput.GRDLST_Summary(8), C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, iPar, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                    End If
                    With TankTransSumOutputParams(ParamID_TankTrans(iPar))
                        ' A negative UnitType stores -1 as the column's unit index instead of
                        ' looking one up.
                        If .UnitType >= 0 Then
                            Unit = GetUnitIndex(.UnitType, Units_TankTrans(iPar))
                        Else
                            Unit = -1
                        End If
                    End With 'TankTransSumOutputParams
                    .ColData(iPar) = Unit
                Next iPar
                ' Collapses the grid and then shows it, scrolled to the first data row and column.
                CollapseEntireGrid(FORMOutput.GRDLST_Summary(8))
                .Row = -1
                .Col = -1
                .TopRow = 1
                .LeftCol = 1
                .Visible = True
            End If

        End With 'GRDLST_Summary(Tank_Transient_Tab)


    End Sub 'DispGenTankTransientData

End Module 'SolveMod
