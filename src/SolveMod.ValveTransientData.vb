' Builds the transient valve summary grid for the current scenario. It keeps only the listed
' valves whose scenario matches. For each reported time step and each configured parameter, it
' appends one tab-ended cell to a per-valve, per-time text buffer. It then places the grid on a
' new tab page and adds one block of rows per valve, with the time-zero row of each block acting
' as a collapsible outline node. paramList and Units map data columns 1..OutputDataIndex to
' parameter IDs and display units. AllData is indexed as ((valve-1)*numRows)+1+timeIndex.
Option Strict Off
Option Explicit On

Imports System
Imports System.Collections.Generic
Imports C1.Win.C1FlexGrid
Imports System.Windows.Forms

Partial Module SolveMod
	
    Private Sub DispGenVlvTransientData()
        Dim AllData As New List(Of System.Text.StringBuilder)
        Dim numRows As Integer
        Dim count As Integer
        Dim IBRV, NumDisp, IRow As Integer
        Dim ColMin, ColMax As Double
        Dim EndTime As Integer
        Dim OutputDataIndex As Integer = 0
        Dim Index As Integer
        Dim LastCol As Integer
        Dim row As Integer
        Dim NoSolnFlag As Integer
        Dim Number As Integer
        Dim NumJctsShown As Integer
        Dim ICount As Integer
        Dim sStr As String

        ' FCVs are counted twice, but here the sum only serves the zero test, which skips the
        ' whole display when the model has none of these valve types.
        Dim NumParams As Integer = ComponentData.NumberOfComponentTypes(objtypes.objtypeBalancing) + ComponentData.NumberOfComponentTypes(objtypes.objtypePRV) + ComponentData.NumberOfComponentTypes(objtypes.objtypeTCV) + ComponentData.NumberOfComponentTypes(objtypes.objtypePCV) + (ComponentData.NumberOfComponentTypes(objtypes.objtypeFCV) * 2)
        If NumParams = 0 Then
            Exit Sub
        End If

        ' Both arrays are used from index 1, so slot 0 stays empty; each is filled in display
        ' order by the loop below.
        Dim paramList(ComponentData.OutputData.NumValveTransSumParamsUsed) As Integer
        Dim Units(ComponentData.OutputData.NumValveTransSumParamsUsed) As String

        ' After this loop OutputDataIndex equals the number of parameters used and serves as the
        ' data column count; grid column 0 holds the row label. Each parameter also records its
        ' GridColumn so other code can find it.
        For Index = 1 To ComponentData.OutputData.NumValveTransSumParamsUsed
            OutputDataIndex = OutputDataIndex + 1
            paramList(OutputDataIndex) = ComponentData.OutputData.DisplayOrderValveTrans(Index).ParamID
            Units(OutputDataIndex) = ComponentData.OutputData.DisplayOrderValveTrans(Index).OutputDisplayUnits
            ComponentData.OutputData.DisplayOrderValveTrans(Index).GridColumn = OutputDataIndex
        Next Index


        NumDisp = MSValveSumOutput.NumItems
        If NumDisp = 0 Then
            Exit Sub
        End If

        Dim OutputTags(NumDisp) As Integer
        Dim OutputNums(NumDisp) As Integer
        Dim textOutput(NumDisp) As String
        Dim allRows(NumDisp) As Integer

        Dim NewCount As Integer = 0
        ' Packs the matching items into slots 1..NewCount. For example, if only items 2 and 4 of
        ' five belong to the current scenario, they land in slots 1 and 2. Tags may be negative,
        ' so Math.Abs is used wherever a tag indexes JctObj.
        For IRow = 1 To NumDisp
            If MSValveSumOutput.ScenIndex(IRow) = ComponentData.ScenarioMgr.CurrentNumber Then
                NewCount = NewCount + 1
                IBRV = MSValveSumOutput(IRow)

                OutputTags(NewCount) = IBRV
                OutputNums(NewCount) = GlobalDeclarations.JctObj(Math.Abs(IBRV)).Number
                textOutput(NewCount) = MSValveSumOutput.DispText(IRow)
                allRows(NewCount) = MSValveSumOutput.GetRowFromTag(GlobalDeclarations.JctObj(Math.Abs(IBRV)).Number, ComponentData.ScenarioMgr.CurrentNumber)
            End If
        Next

        ' If no item belongs to the current scenario, the summary grid is hidden and nothing is
        ' built.
        NumDisp = NewCount
        If NumDisp = 0 Then
            GlobalDeclarations.FORMOutput.GRDLST_Summary(OutputTabs.TransValveSumOutput).Visible = False
            Exit Sub
        End If


        With GlobalDeclarations.FORMOutput.GRDLST_Summary(OutputTabs.TransValveSumOutput)
            .Visible = False
            .Clear()
            .Tag = GlobalDeclarations.FORMOutput.GridTagSummary(OutputTabs.TransValveSumOutput)
            .Dock = DockStyle.Fill
            .InitAFTGrid(GlobalDeclarations.FORMOutput.Name, True)  'Initialize this output grid with proper AFT grid properties

            ' This is one row per reported step, time zero included. For example, 100 steps at
            ' frequency 10 gives 100\10+1 = 11 rows.
            numRows = ComponentData.TransientControl.TotalTimeSteps \ ComponentData.TransientControl.Frequency + 1

            NumJctsShown = NumDisp
            ' Creates NumJctsShown*numRows+1 buffers; index 0 is never written because row indexes
            ' start at 1.
            For ICount = 0 To NumJctsShown * numRows
                AllData.Add(New System.Text.StringBuilder())
            Next

            .Cols = OutputDataIndex + 1

            .Enabled = True
        End With

        ' The start row is set only for positive tags. With 11 rows per valve, valve 2 starts at
        ' row 12, which matches the grid row because row 0 is the header and rows are added in the
        ' same order.
        For IBRV = 1 To NumDisp
            If OutputTags(IBRV) > 0 Then GlobalDeclarations.JctObj(Math.Abs(OutputTags(IBRV))).OutputSumTransGridStartRow = ((IBRV - 1) * numRows) + 1
        Next IBRV

        count = 0

        For EndTime = 0 To ComponentData.TransientControl.TotalTimeSteps Step ComponentData.TransientControl.Frequency
            count = count + 1

            For IBRV = 1 To NumDisp

                ' Status is refreshed for every valve before any column is computed, so the "No
                ' Solution" test below reads the status for this time step.
                GlobalDeclarations.JctObj(Math.Abs(OutputTags(IBRV))).SolutionStatus = GetSpecCondAndStatus(objtypesEnum.objtypeValveSummary, allRows(IBRV), OutputListsEnum.JctPrimary, EndTime)
            Next IBRV

            '****************************** Calculate Data *******************************

            For IBRV = 1 To OutputDataIndex
                If ComponentData.ValveTransSumOutputParams(paramList(IBRV)).TextOnlyOutput Then

                    Dim textData(NumDisp) As String
                    GetValveSumTextOnlyVars(NumDisp, OutputTags, textData, paramList(IBRV), 0, EndTime)
                    For IRow = 1 To NumDisp
                        ' For valve 2 with 11 rows, at EndTime 30 and frequency 10, this gives
                        ' 11+1+3 = 15. Each parameter appends one cell to that buffer, so cells
                        ' build up in column order.
                        Index = ((IRow - 1) * numRows) + 1 + (EndTime \ ComponentData.TransientControl.Frequency)
                        AllData(Index).Append(textData(IRow)).Append(vbTab)
                    Next IRow
                Else
                    Dim Data(NumDisp) As Double
                    GetValveSumOutputVars(NumDisp, OutputTags, Data, paramList(IBRV), Units(IBRV), 0, True, EndTime, False)
                    ' Min and max are taken over all valves at this time step and passed to
                    ' FormattedNumber, so number formatting is chosen per column per step.
                    Find_MaxMin_AbsoluteValues_In_Array(Data, NumDisp, ColMin, ColMax)
                    For IRow = 1 To NumDisp
                        Number = Math.Abs(OutputTags(IRow))
                        Index = ((IRow - 1) * numRows) + 1 + (EndTime \ ComponentData.TransientControl.Frequency)

                        ' Values above the special-flag threshold are real results. Otherwise, "No
                        ' Solution" is shown when the valve's status for this step is set, and the
                        ' flag's own text is shown when it is not.
                        If (Data(IRow) > GetSpecialOutputFlags(0, True)) Then
                            AllData(Index).Append(FormattedNumber(Data(IRow), ColMin, ColMax, ComponentData.OutputData.Digits)).Append(vbTab)
                        ElseIf GlobalDeclarations.JctObj(Number).SolutionStatus Then
                            AllData(Index).Append(GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupJCT_STATUS, "No Solution")).Append(vbTab)
                        Else
                            AllData(Index).Append(GetSpecialOutputText(Data(IRow))).Append(vbTab)
                        End If
                    Next IRow

                End If
            Next IBRV
        Next EndTime

        Err.Clear()
        ' Adding the grid to the new page's Controls gives the grid that page as its parent.
        With GlobalDeclarations.FORMOutput.TAB_GeneralOutput
            Dim NewTab As New AFTTabPage
            With NewTab
                .Name = "Valve_Transient"
                .Text = GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupVALVE_INFO, "Valve Transient")
                .Tag = GlobalDeclarations.FORMOutput.GridTagSummary(OutputTabs.TransValveSumOutput)
                .Controls.Add(GlobalDeclarations.FORMOutput.GRDLST_Summary(OutputTabs.TransValveSumOutput))
                .BackColor = SystemColors.Control
            End With
            .TabPages.Add(NewTab)
        End With

        '********************************* Post data to form ******************************

        With GlobalDeclarations.FORMOutput.GRDLST_Summary(OutputTabs.TransValveSumOutput)
            ' Rows = 1 keeps only the header, so AddItem appends data rows starting at row 1,
            ' which matches the AllData numbering.
            .Rows = 1
            .Cols = OutputDataIndex + 1
            .OutlineCol = 0
            .OutlineBar = C1.Win.C1FlexGrid.Classic.OutlineBarSettings.flexOutlineBarSimple

            For IBRV = 1 To NumDisp
                EndTime = 0
                ' Walks this valve's block of buffers while EndTime advances by Frequency in step,
                ' so each row label shows the time whose data was stored in that buffer.
                For Index = 1 + ((IBRV - 1) * numRows) To IBRV * numRows

                    NoSolnFlag = GetSpecCondAndStatus(objtypesEnum.objtypeValveSummary, allRows(IBRV), OutputListsEnum.JctModelingStatus, EndTime)
                    ' The closed symbol is prefixed when the modeling status is 1 for a positive
                    ' tag, or when it is 1 or 4 for a negative tag.
                    If NoSolnFlag = 1 And OutputTags(IBRV) > 0 Then
                        sStr = ComponentData.WorkspacePref.ClosedJctSymbol.ToString.Trim
                    ElseIf (NoSolnFlag = 4 Or NoSolnFlag = 1) And OutputTags(IBRV) < 0 Then
                        sStr = ComponentData.WorkspacePref.ClosedJctSymbol.ToString.Trim
                    Else
                        sStr = ""
                    End If

                    sStr = "    " & sStr

                    ' Column 0 gets the indented label with its time in parentheses, and the
                    ' tab-separated buffer fills the data columns. RowData keeps the signed tag.
                    .AddItem(sStr & textOutput(IBRV) & " " & AddParen(GlobalDeclarations.FORMOutput.CurrentTimeText(EndTime, False), False) & vbTab & AllData(Index).ToString)
                    .InitCellDataStructForRow(Index)
                    .RowData(.Rows - 1) = OutputTags(IBRV)

                    ' Marking only the time-zero row as a subtotal makes it the outline node, with
                    ' OutlineCol 0, and the later rows of the block its children. This lets
                    ' CollapseEntireGrid fold each valve to one row.
                    If EndTime = 0 Then
                        .IsSubtotal(.Rows - 1) = True
                    Else
                        .IsSubtotal(.Rows - 1) = False
                    End If
                    EndTime = EndTime + ComponentData.TransientControl.Frequency
                Next Index

            Next IBRV

            ' Draws a line above row 1 and above the first row of every later valve block. For
            ' example, with 11 rows and 3 valves, lines go above rows 12 and 23.
            .DrawTopBorder(1, 0, 1, OutputDataIndex, 1)
            For row = numRows To ((NumJctsShown - 1) * numRows) Step numRows
                .DrawTopBorder(row + 1, 0, row + 1, OutputDataIndex, 1)
            Next
            ' If no data row was added, the tab just created is removed rather than shown empty.
            If .Rows = 1 Then
                RemoveTabFromTabStrip(GlobalDeclarations.FORMOutput.TAB_GeneralOutput, "Valve_Transient")
            Else

                .Row = 0
                .Col = 0
                sStr = GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupJCT_TYPE, "Valve") &
                                vbCrLf & GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Jct") &
                                vbCrLf & AddParen(GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Time"), False)
                .Text = sStr

                ' Left-aligns the label column and its header before sizing it, then adds 20 to
                ' its auto-sized width.
                SetGridColAlignment(GlobalDeclarations.FORMOutput.GRDLST_Summary(OutputTabs.TransValveSumOutput), TextAlignEnum.LeftBottom, 0, 1, TextAlignEnum.CenterCenter)
                .AutoSizeCol(0)
                .ColWidth(0) = .ColWidth(0) + 20

                For Index = 1 To OutputDataIndex

                    .Col = Index
                    .Row = 0

                    ' A WrapHeaders value of 0 selects single-line headers; any other value
                    ' selects the three-line form.
                    If ComponentData.OutputData.WrapHeaders = 0 Then
                        .Text = ComponentData.ValveTransSumOutputParams(paramList(Index)).HeaderText(Units(Index))
                    Else
                        .Text = ComponentData.ValveTransSumOutputParams(paramList(Index)).HeaderText3Lines(Units(Index))
                    End If
                    .AutoSizeCol(Index)

                    ' Numeric columns are right-aligned; text-only columns are left-aligned.
                    If (ComponentData.ValveTransSumOutputParams(paramList(Index)).TextOnlyOutput = False) Then
                        SetGridColAlignment(GlobalDeclarations.FORMOutput.GRDLST_Summary(OutputTabs.TransValveSumOutput), TextAlignEnum.RightBottom, Index, 1, TextAlignEnum.CenterTop)
                    Else
                        SetGridColAlignment(GlobalDeclarations.FORMOutput.GRDLST_Summary(OutputTabs.TransValveSumOutput), TextAlignEnum.LeftBottom, Index, 1, TextAlignEnum.CenterTop)
                    End If

                    With ComponentData.ValveTransSumOutputParams(paramList(Index))
                        ' ColData keeps each column's unit index, or -1 when the parameter has no
                        ' unit type.
                        If .UnitType >= 0 Then
                            LastCol = Units_Mod.GetUnitIndex(.UnitType, Units(Index))
                        Else
                            LastCol = -1
                        End If
                    End With

                    .ColData(Index) = LastCol

                Next Index

                CollapseEntireGrid(GlobalDeclarations.FORMOutput.GRDLST_Summary(OutputTabs.TransValveSumOutput))

                ' Clears the current cell, scrolls to the first data cell, and only then shows the
                ' grid, which has been hidden since it was cleared.
                .Row = -1
                .Col = -1
                .TopRow = 1
                .LeftCol = 1
                .Visible = True
            End If
        End With

    End Sub


End Module
