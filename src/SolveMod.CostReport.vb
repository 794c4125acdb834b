' Builds the multi-scenario cost report in FORMOutput.GRD_CostReport from the pipe and junction
' output lists, MSPipeOutput and MSJctOutput. It first builds an ordered row plan: pipe rows, then
' junction rows, then additional-loss rows. A loss row sits right after its pipe when
' GroupPipeCosts is on, or is appended after the junctions when it is off. Each row gets a
' category number that changes when the object tag changes. Columns come from
' OutputData.DisplayOrderCostReport; each cell is read with GetObjCostValue, converted and
' formatted, and each row is added as one tab-joined string. The header row and alignment are
' written last.
Option Strict Off
Option Explicit On

Imports System.IO
Imports C1.Win.C1FlexGrid
Imports System.Math
Imports CodeBase.CommonControls
Imports System.Web
Imports CodeBase.Optimization_Mod

Partial Module SolveMod

    ''' <summary>
    ''' Takes no parameters and works only on module state (OutputData, CostSettings, the scenario
    ''' output lists and FORMOutput). Every early exit leaves the grid cleared with just its header
    ''' row.
    ''' </summary>
    Private Sub DispCostReportMultiScenario()
        '******************************************************************
        'This sub displays the cost report from the optimization or from the design
        '   variable calculation step

        Dim CostReportColVal As Single
        Dim ConvCostValue As Single
        ' Raw, unconverted sum of a row's CostReportColVal values, summed across every column. It
        ' is used only to decide whether the row is hidden when zero rows are suppressed.
        Dim RowSubTotal As Single
        Dim CostRowHeadingString As String
        Dim CostTypeHeadingText As String
        Dim CostTypeFirstHeadingText As String
        Dim CostTypeSecondHeadingText As String
        Dim NumColParams As Integer
        Dim j As Integer
        Dim OutputFormatString As String
        Dim unitstyle As ComponentData.unitstyleEnum
        Dim NumItemDecimalPts As Integer
        Dim CostUnits As String
        Dim TotalCostValue As Single
        Dim ShowOptOnly As Boolean
        Dim HighlightOptimal As Boolean
        Dim DontShowZeroes As Boolean
        Dim GroupPipeCosts As Boolean
        Dim ShowSubTotals As Boolean
        Dim LossString As String
        ' Holds the cell texts of the row being built, indexed by grid column. It is reused for
        ' each row, so a column that no Select Case branch assigns keeps the previous row's text.
        Dim CostReportRowheadings() As String
        Dim CostReportFixedCols As Integer
        ' Parameter ID of each report column, 1-based in display order. Every Select Case in the
        ' fill and header loops dispatches on these IDs.
        Dim CostReportColID() As Integer
        ' Cost type read from the output file for each column. It is 0 for columns that are not
        ' read through GetObjCostValue, such as type, name and the subtotal columns.
        Dim CostReportColObjCostType() As GlobalDeclarations.optobjCostTypeEnum
        Dim switchVar As Integer
        Dim GridCol As Integer
        Dim NumItemsMod As Integer
        Dim NumOptCostRows As Integer
        Dim BlankSpaces As String
        ' The three arrays below are parallel and indexed by report row 1..NumOptCostRows: row
        ' kind (pipe, loss or junction), index into MSPipeOutput or MSJctOutput, and grouping
        ' category.
        Dim CostRowHeadingObjType() As Integer
        Dim CostRowHeadingObjIndex() As Integer
        Dim CostReportRowCategory() As Integer
        ' Has two roles. While the row plan is built it is the running category counter. While the
        ' grid is filled it holds the category of the last row actually added to the grid.
        Dim AddItemIDx As Integer
        Dim CostRowHeadingScen As Integer
        Dim Rowid As Integer
        Dim colID As Integer
        Dim PipeObjID As Integer
        Dim SearchResult As Integer
        Dim JctObjID As Integer
        Dim MSOutputTransFileIdx As Integer
        Dim IsOutputScenario As Boolean
        Dim BackColor As Color
        Dim CostType As ComponentData.objtypesEnum
        ' Every entry is set to CostSettings.UserCostUnits, so all cost columns share one
        ' currency.
        Dim CostReportColUnits() As String
        ' Holds the value read through MSPipeOutput's or MSJctOutput's default indexer for the
        ' row. It is passed to GetObjCostValue to identify the object in the output file.
        Dim MDMPipesOutput As Integer
        '=============================================================================

        With OutputData
            ' Takes a snapshot of the display options, so the whole report is built with one
            ' consistent set of settings.
            ShowOptOnly = .ShowOptOnly
            HighlightOptimal = .HighlightOpt
            DontShowZeroes = .DontShowZeroCost
            GroupPipeCosts = .GroupPipeCosts
            ShowSubTotals = .ShowSubTotalsOnly
            unitstyle = .UnitStyle
            NumItemDecimalPts = .ItemsNumDecimal

            ' Builds one format string from the chosen decimal count. Every numeric cell in the
            ' report uses it.
            OutputFormatString = CommonStrings.BuildFormatString(NumItemDecimalPts)

        End With

        'Determine the total number of Pipe and junctions that will be displayed
        'in the grad
        BlankSpaces = "     "
        ' Upper bound on report rows: each pipe can give one pipe row plus one loss row, and each
        ' junction gives one row. For example, 3 pipes and 2 junctions give 3*2+2 = 8 slots, which
        ' is exactly the worst case of 3 pipes + 3 losses + 2 junctions.
        NumItemsMod = (MSPipeOutput.NumItems * 2) + MSJctOutput.NumItems

        ' With nothing to list, the grid is reduced to its header row and the routine stops before
        ' any arrays are sized.
        If NumItemsMod = 0 Then
            With FORMOutput.GRD_CostReport
                .Clear()
                .Rows = 1
                .Col = 1
            End With
            Exit Sub
        End If

        ' ReDim makes indexes 0..NumItemsMod. Rows are counted from 1, so slot 0 stays unused.
        ReDim CostRowHeadingObjType(NumItemsMod)
        ReDim CostRowHeadingObjIndex(NumItemsMod)
        ReDim CostReportRowCategory(NumItemsMod)
        NumOptCostRows = 0

        AddItemIDx = 1
        ' When no cost or sizing level is active there is no cost data to report, so the grid is
        ' cleared the same way as for an empty list.
        If CostOrSizingLevel() = GlobalDeclarations.optlevelEnum.optlevelNone Then
            With FORMOutput.GRD_CostReport
                .Clear()
                .Rows = 1
                .Col = 1
            End With
            Exit Sub
        End If

        ' Pipe rows come first, in MSPipeOutput order, and each pipe row stores its own list
        ' index.
        For Rowid = 1 To MSPipeOutput.NumItems
            NumOptCostRows = NumOptCostRows + 1
            CostRowHeadingObjType(NumOptCostRows) = ComponentData.objtypesEnum.objtypePipe
            CostRowHeadingObjIndex(NumOptCostRows) = Rowid
            ' A new category starts only when this pipe's ObjTag differs from the tag at the
            ' previous row's index. With grouped losses, the previous row can be the preceding
            ' pipe's loss row, but that row stores the same pipe index, so the comparison still
            ' runs pipe to pipe. For example, tags A, A, B give categories 1, 1, 2.
            If Rowid > 1 Then
                If MSPipeOutput.ObjTag(CostRowHeadingObjIndex(NumOptCostRows)) = MSPipeOutput.ObjTag(CostRowHeadingObjIndex(NumOptCostRows - 1)) Then
                ElseIf Rowid > 1 Then
                    AddItemIDx = AddItemIDx + 1
                End If
            End If

            CostReportRowCategory(NumOptCostRows) = AddItemIDx
            ' With grouping on, a pipe's loss row goes directly under the pipe and shares its
            ' category, so both fall inside the same subtotal band.
            If GroupPipeCosts Then
                PipeObjID = MSPipeOutput.CurrentScenarioObjIndex(Rowid)
                If AddnlLossExist(PipeObjID) Then
                    NumOptCostRows = NumOptCostRows + 1
                    CostRowHeadingObjType(NumOptCostRows) = ComponentData.objtypesEnum.objtypeAddLoss
                    CostRowHeadingObjIndex(NumOptCostRows) = Rowid
                    CostReportRowCategory(NumOptCostRows) = AddItemIDx
                End If
            End If
        Next Rowid

        ' Junction rows follow the pipes. Their category numbering continues from the pipes'
        ' counter.
        For Rowid = 1 To MSJctOutput.NumItems
            NumOptCostRows = NumOptCostRows + 1
            CostRowHeadingObjType(NumOptCostRows) = ComponentData.objtypesEnum.objtypeJct
            CostRowHeadingObjIndex(NumOptCostRows) = Rowid
            If Rowid > 1 Then
                If MSJctOutput.ObjTag(CostRowHeadingObjIndex(NumOptCostRows)) = MSJctOutput.ObjTag(CostRowHeadingObjIndex(NumOptCostRows - 1)) Then
                    'NOP
                Else
                    AddItemIDx = AddItemIDx + 1
                End If
            Else
                ' The first junction always bumps the counter, so junctions never share a category
                ' with the last pipe group.
                AddItemIDx = AddItemIDx + 1
            End If
            CostReportRowCategory(NumOptCostRows) = AddItemIDx
        Next Rowid
        ' Without grouping, loss rows are collected after all junctions in pipe order. Each one
        ' starts a new category unless its tag comparison against the previous row matches.
        If GroupPipeCosts = False Then
            'add rows for add'l losses that are not grouped by pipeline
            For Rowid = 1 To (MSPipeOutput.NumItems)
                ' Here Rowid is at most the pipe count, and the first rows are pipe rows whose
                ' stored index equals their position. The lookup therefore yields the Rowid-th
                ' pipe.
                PipeObjID = MSPipeOutput.CurrentScenarioObjIndex(CostRowHeadingObjIndex(Rowid))
                If AddnlLossExist(PipeObjID) Then
                    NumOptCostRows = NumOptCostRows + 1
                    CostRowHeadingObjType(NumOptCostRows) = ComponentData.objtypesEnum.objtypeAddLoss
                    CostRowHeadingObjIndex(NumOptCostRows) = Rowid
                    If Rowid > 1 Then
                        If (MSPipeOutput.ObjTag(CostRowHeadingObjIndex(NumOptCostRows)) = MSPipeOutput.ObjTag(CostRowHeadingObjIndex(NumOptCostRows - 1))) Then
                            'NOP
                        Else
                            AddItemIDx = AddItemIDx + 1
                        End If
                    Else
                        ' The first pipe's loss row always starts a new category, separating the
                        ' losses block from the junctions above it.
                        AddItemIDx = AddItemIDx + 1
                    End If
                    CostReportRowCategory(NumOptCostRows) = AddItemIDx
                End If
            Next Rowid
        End If

        ' Any row found above means the report has something to show. Otherwise the grid is
        ' cleared and the routine exits.
        If NumOptCostRows = 0 Then
            With FORMOutput.GRD_CostReport
                .Clear()
                .Rows = 1
                .Col = 1
            End With
            Exit Sub
        End If
        '=============================================================================
        'Determine the number of columns required for the cell parameters chosen by the
        'user
        NumColParams = OutputData.NumCostReportParamsUsed
        ' Column arrays are 1-based like the parameter list. Index 0 is unused.
        ReDim CostReportColID(NumColParams)
        ReDim CostReportColObjCostType(NumColParams)
        ReDim CostReportRowheadings(NumColParams)
        ReDim CostReportColUnits(NumColParams)
        CostUnits = CostSettings.UserCostUnits
        ' If the stored cost units are not recognised, SetUserCostReportUnits is called and the
        ' units are read again, so every cost column gets a usable unit string.
        If UnitsExist(CostUnits) = False Then
            SetUserCostReportUnits()
            CostUnits = CostSettings.UserCostUnits
        End If
        With OutputData
            For j = 1 To NumColParams
                CostReportColID(j) = .DisplayOrderCostReport(j).ParamID
                CostReportColUnits(j) = CostUnits
                ' Writes the grid column back into OutputData, so other code can find where each
                ' parameter ended up. Column j of the grid is parameter j, because there is one
                ' fixed column.
                .DisplayOrderCostReport(j).GridColumn = j

                'Set the optimization object cost type for the columns that contain
                'cost data. This information is used when retrieving cost data from
                'the output file for various options and scenarios
                switchVar = CostReportColID(j)
                ' Only parameters whose values are read per object from the output file get a cost
                ' type. Subtotal columns instead read their parts through the cost types of their
                ' component columns.
                Select Case switchVar
                    Case optparamMatNonRecurCost
                        CostReportColObjCostType(j) = GlobalDeclarations.optobjCostTypeEnum.optobjCostTypeMaterial
                    Case optparamInstNonRecurCost
                        CostReportColObjCostType(j) = GlobalDeclarations.optobjCostTypeEnum.optobjCostTypeInstallation
                    Case optparamMaintCost
                        CostReportColObjCostType(j) = GlobalDeclarations.optobjCostTypeEnum.optobjCostTypeMaintenance
                    Case optparamOpCost
                        CostReportColObjCostType(j) = GlobalDeclarations.optobjCostTypeEnum.optobjCostTypeOperation
                    Case optparamFlowVolume
                        CostReportColObjCostType(j) = GlobalDeclarations.optobjCostTypeEnum.optobjCostTypeFlowVolume
                    Case optparamInnerSurface
                        CostReportColObjCostType(j) = GlobalDeclarations.optobjCostTypeEnum.optobjCostTypeInnerSurface
                    Case optparamPipeWeight
                        CostReportColObjCostType(j) = GlobalDeclarations.optobjCostTypeEnum.optobjCostTypePipeWeight
                    Case optparamPipeFluidWeight
                        CostReportColObjCostType(j) = GlobalDeclarations.optobjCostTypeEnum.optobjCostTypePipeFluidWeight
                    Case Else
                        CostReportColObjCostType(j) = 0
                End Select
            Next j
        End With

        'Setup the cost report spreadsheet

        With FORMOutput.GRD_CostReport
            ' The grid is hidden while it is cleared and rebuilt row by row.
            .Visible = False
            .Clear()
            ' Only the header row is kept. AddItem then appends each data row below it.
            .Rows = 1
            CostReportFixedCols = 1
            .FixedCols = CostReportFixedCols
            ' Column 0 is the fixed row-heading column and columns 1..NumColParams hold the
            ' parameters. This matches the tab-joined row string: the heading text, then one
            ' tab-prefixed cell per parameter.
            .Cols = NumColParams + CostReportFixedCols

            'initialize the parameters to be displayed in the cost report
            AddItemIDx = 0
            .InitAFTGrid(FORMOutput.Name, True)
            '======================================================================
            ' Now FOR each Pipe/Junction that is acceptable (optimal), change it to
            ' a currency string and add it to the grid on the form.

            For Rowid = 1 To NumOptCostRows

                ' Pipe rows and their loss rows share one branch. They differ only in the heading
                ' text and in the CostType passed to GetObjCostValue.
                If CostRowHeadingObjType(Rowid) = ComponentData.objtypesEnum.objtypePipe Or CostRowHeadingObjType(Rowid) = ComponentData.objtypesEnum.objtypeAddLoss Then
                    If CostRowHeadingObjType(Rowid) = ComponentData.objtypesEnum.objtypePipe Then
                        ' Headings are indented with the five spaces in BlankSpaces and prefixed
                        ' with P for pipes or J for junctions.
                        CostRowHeadingString = BlankSpaces & "P" & MSPipeOutput.DispText(CostRowHeadingObjIndex(Rowid))
                    ElseIf CostRowHeadingObjType(Rowid) = ComponentData.objtypesEnum.objtypeAddLoss Then
                        LossString = LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupCOST_INFO, "Losses")
                        CostRowHeadingString = BlankSpaces & "P" & MSPipeOutput.DispText(CostRowHeadingObjIndex(Rowid)) & " (" & LossString & ")"
                        ' When the display text holds a space, "(Losses) " is inserted after the
                        ' first word rather than appended at the end. For example, "12 X" gives
                        ' SearchResult 1: the text "     P12 " is followed by the localized Losses
                        ' in parentheses, then RightX of the text with argument 2. Without a
                        ' space, the result is "     P12 (Losses)".
                        SearchResult = MSPipeOutput.DispText(CostRowHeadingObjIndex(Rowid)).IndexOf(" ")
                        If SearchResult >= 0 Then
                            CostRowHeadingString = BlankSpaces & "P" & MSPipeOutput.DispText(CostRowHeadingObjIndex(Rowid)).Substring(0, SearchResult + 1)
                            CostRowHeadingString = CostRowHeadingString & "(" & LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupCOST_INFO, "Losses") & ") "
                            CostRowHeadingString = CostRowHeadingString & RightX(MSPipeOutput.DispText(CostRowHeadingObjIndex(Rowid)), SearchResult + 1)
                        Else
                            CostRowHeadingString = BlankSpaces & "P" & MSPipeOutput.DispText(CostRowHeadingObjIndex(Rowid)) & " (" & LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupCOST_INFO, "Losses") & ")"
                        End If
                    End If
                    RowSubTotal = 0
                    ' The row kind (pipe or additional loss) is the last argument of every
                    ' GetObjCostValue call in this branch. Otherwise a pipe row and its loss row
                    ' pass the same arguments.
                    CostType = CostRowHeadingObjType(Rowid)
                    ' PipeObjID indexes the current scenario's PipeObj, while the remaining values
                    ' locate this row's data in its own scenario's output file.
                    PipeObjID = MSPipeOutput.CurrentScenarioObjIndex(CostRowHeadingObjIndex(Rowid))
                    CostRowHeadingScen = MSPipeOutput.MSOutScenIndex(CostRowHeadingObjIndex(Rowid))
                    MSOutputTransFileIdx = MSOutputTransFileIndex(CostRowHeadingScen)
                    MDMPipesOutput = MSPipeOutput(CostRowHeadingObjIndex(Rowid))
                    ' Only objects whose scenario is the current one have their name looked up in
                    ' PipeObj. Rows from other scenarios show the special N/A text instead.
                    If MSPipeOutput.ScenIndex(CostRowHeadingObjIndex(Rowid)) = ScenarioMgr.CurrentNumber Then
                        IsOutputScenario = True
                    Else
                        IsOutputScenario = False
                    End If
                    For GridCol = 1 To NumColParams
                        switchVar = CostReportColID(GridCol)
                        Select Case switchVar
                            ' Type and name columns add 0 to the row subtotal, so text-only
                            ' columns never make a row count as non-zero.
                            Case optparamTypeNum
                                CostReportColVal = 0
                                If CostRowHeadingObjType(Rowid) = ComponentData.objtypesEnum.objtypePipe Then
                                    CostReportRowheadings(GridCol) = LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Pipe")
                                ElseIf CostRowHeadingObjType(Rowid) = ComponentData.objtypesEnum.objtypeAddLoss Then
                                    CostReportRowheadings(GridCol) = LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupCOST_INFO, "Fitting")
                                End If
                            Case optparamPipeName
                                CostReportColVal = 0
                                If IsOutputScenario Then
                                    CostReportRowheadings(GridCol) = PipeObj(PipeObjID).Name
                                Else
                                    CostReportRowheadings(GridCol) = GetSpecialOutputTextNA()
                                End If
                            ' Values 3 to 9 fall into an empty case: nothing is assigned, so the
                            ' cell text and CostReportColVal keep whatever they held before.
                            Case 3, 4, 5, 6, 7, 8, 9
                            ' Output costs come back in US dollars and are scaled by the factor
                            ' for the column's units. For example, 100 with a factor of 0.9
                            ' displays as 90, formatted with the unit style.
                            Case optparamMatNonRecurCost, optparamInstNonRecurCost, optparamMaintCost
                                ' Get the cost value for this quantity
                                CostReportColVal = GetObjCostValue(MSOutputTransFileIdx, ComponentData.objtypesEnum.objtypePipe, MDMPipesOutput, CostReportColObjCostType(GridCol), CostType)
                                ' Conv. To US Dollars And Convert if necessary
                                ConvCostValue = Convert_From_USDollars(CostReportColUnits(GridCol)) * CostReportColVal
                                CostReportRowheadings(GridCol) = FormatCostValue(ConvCostValue, unitstyle, -1, OutputFormatString)
                            ' The non-recurring subtotal sums material and installation only over
                            ' the columns the user selected. If only the material column is shown,
                            ' this subtotal equals the material cost. Each part is read with its
                            ' own column's cost type.
                            Case optparamNonRecurCost
                                TotalCostValue = 0
                                For colID = 1 To NumColParams
                                    switchVar = CostReportColID(colID)
                                    Select Case switchVar
                                        Case optparamMatNonRecurCost, optparamInstNonRecurCost
                                            CostReportColVal = GetObjCostValue(MSOutputTransFileIdx, ComponentData.objtypesEnum.objtypePipe, MDMPipesOutput, CostReportColObjCostType(colID), CostType)
                                        Case Else
                                            CostReportColVal = 0
                                    End Select
                                    TotalCostValue = TotalCostValue + CostReportColVal
                                Next colID
                                ' Conv. To US Dollars And Convert if necessary
                                ConvCostValue = Convert_From_USDollars(CostReportColUnits(GridCol)) * TotalCostValue
                                CostReportRowheadings(GridCol) = FormatCostValue(ConvCostValue, unitstyle, -1, OutputFormatString)
                                ' The stored value is the unconverted sum. RowSubTotal therefore
                                ' adds dollar figures that include subtotals already counted in
                                ' their component columns; this only matters for the
                                ' greater-than-zero test.
                                CostReportColVal = TotalCostValue
                            Case 14
                            ' For pipe rows, operation cost is always shown as a formatted zero
                            ' and adds nothing to the row subtotal.
                            Case optparamOpCost
                                CostReportColVal = 0
                                ConvCostValue = 0
                                CostReportRowheadings(GridCol) = FormatCostValue(ConvCostValue, unitstyle, -1, OutputFormatString)
                            ' For pipes, the recurring subtotal takes maintenance only, because
                            ' operation cost is not read for pipe rows.
                            Case optparamRecurCost
                                TotalCostValue = 0
                                For colID = 1 To NumColParams
                                    switchVar = CostReportColID(colID)
                                    Select Case switchVar
                                        Case optparamMaintCost
                                            CostReportColVal = GetObjCostValue(MSOutputTransFileIdx, ComponentData.objtypesEnum.objtypePipe, MDMPipesOutput, CostReportColObjCostType(colID), CostType)
                                        Case Else
                                            CostReportColVal = 0
                                    End Select
                                    TotalCostValue = TotalCostValue + CostReportColVal
                                Next colID

                                ' Conv. To US Dollars And Convert if necessary
                                ConvCostValue = Convert_From_USDollars(CostReportColUnits(GridCol)) * TotalCostValue
                                CostReportRowheadings(GridCol) = FormatCostValue(ConvCostValue, unitstyle, -1, OutputFormatString)
                                CostReportColVal = TotalCostValue
                            ' The pipe total covers material, installation and maintenance, again
                            ' limited to the columns the user selected.
                            Case optparamTotalCost
                                TotalCostValue = 0
                                For colID = 1 To NumColParams
                                    switchVar = CostReportColID(colID)
                                    Select Case switchVar
                                        Case optparamMatNonRecurCost, optparamInstNonRecurCost, optparamMaintCost
                                            CostReportColVal = GetObjCostValue(MSOutputTransFileIdx, ComponentData.objtypesEnum.objtypePipe, MDMPipesOutput, CostReportColObjCostType(colID), CostType)
                                        Case Else
                                            CostReportColVal = 0
                                    End Select
                                    TotalCostValue = TotalCostValue + CostReportColVal
                                Next colID

                                ' Conv. To US Dollars And Convert if necessary
                                ConvCostValue = Convert_From_USDollars(CostReportColUnits(GridCol)) * TotalCostValue
                                CostReportRowheadings(GridCol) = FormatCostValue(ConvCostValue, unitstyle, -1, OutputFormatString)
                                CostReportColVal = TotalCostValue
                            Case 18, 19
                            ' Engineering quantities are converted by ConvertEngCostValue using
                            ' their cost type instead of the currency factor. They still add to
                            ' RowSubTotal, so a non-zero quantity keeps a row visible.
                            Case optparamFlowVolume, optparamInnerSurface, optparamPipeWeight, optparamPipeFluidWeight
                                CostReportColVal = GetObjCostValue(MSOutputTransFileIdx, ComponentData.objtypesEnum.objtypePipe, MDMPipesOutput, CostReportColObjCostType(GridCol), CostType)
                                ConvCostValue = ConvertEngCostValue(CostReportColObjCostType(GridCol), CostReportColVal, CostReportColUnits(GridCol))
                                CostReportRowheadings(GridCol) = FormatCostValue(ConvCostValue, unitstyle, -1, OutputFormatString)
                        End Select
                        ' Cells are appended in grid-column order, so the tab positions line up
                        ' with columns 1..NumColParams.
                        CostRowHeadingString = CostRowHeadingString & vbTab & CostReportRowheadings(GridCol)
                        RowSubTotal = RowSubTotal + CostReportColVal
                    Next GridCol
                Else
                    ' Junction rows follow the same pattern, with junction lookups. MDMPipesOutput
                    ' here holds the junction list's value rather than a pipe's.
                    CostRowHeadingString = BlankSpaces & "J" & MSJctOutput.DispText(CostRowHeadingObjIndex(Rowid))
                    RowSubTotal = 0
                    JctObjID = MSJctOutput.CurrentScenarioObjIndex(CostRowHeadingObjIndex(Rowid))
                    CostRowHeadingScen = MSJctOutput.MSOutScenIndex(CostRowHeadingObjIndex(Rowid))
                    MSOutputTransFileIdx = MSOutputTransFileIndex(CostRowHeadingScen)
                    MDMPipesOutput = MSJctOutput(CostRowHeadingObjIndex(Rowid))

                    If MSJctOutput.ScenIndex(CostRowHeadingObjIndex(Rowid)) = ScenarioMgr.CurrentNumber Then
                        IsOutputScenario = True
                    Else
                        IsOutputScenario = False
                    End If
                    For GridCol = 1 To NumColParams
                        switchVar = CostReportColID(GridCol)

                        Select Case switchVar
                            Case optparamTypeNum
                                CostReportColVal = 0
                                ' The type column shows the localized junction type of the
                                ' current-scenario object.
                                CostReportRowheadings(GridCol) = LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupJCT_TYPE, ComponentData.JunctionTypeText(JctObj(JctObjID).JctType))
                            Case optparamPipeName
                                CostReportColVal = 0
                                If IsOutputScenario Then
                                    CostReportRowheadings(GridCol) = JctObj(JctObjID).Name
                                Else
                                    CostReportRowheadings(GridCol) = GetSpecialOutputTextNA()
                                End If
                            Case 3, 4, 5, 6, 7, 8, 9
                            Case optparamMatNonRecurCost, optparamInstNonRecurCost, optparamMaintCost, optparamOpCost
                                ' Unlike pipes, junctions read operation cost from the output
                                ' file. Their calls pass objtypeJct as the object kind and
                                ' objtypePipe as the last argument.
                                CostReportColVal = GetObjCostValue(MSOutputTransFileIdx, ComponentData.objtypesEnum.objtypeJct, MDMPipesOutput, CostReportColObjCostType(GridCol), ComponentData.objtypesEnum.objtypePipe)
                                ' Conv. To US Dollars And Convert if necessary
                                ConvCostValue = Convert_From_USDollars(CostReportColUnits(GridCol)) * CostReportColVal
                                CostReportRowheadings(GridCol) = FormatCostValue(ConvCostValue, unitstyle, -1, OutputFormatString)
                            Case optparamNonRecurCost
                                TotalCostValue = 0
                                For colID = 1 To NumColParams
                                    switchVar = CostReportColID(colID)
                                    Select Case switchVar
                                        Case optparamMatNonRecurCost, optparamInstNonRecurCost
                                            CostReportColVal = GetObjCostValue(MSOutputTransFileIdx, ComponentData.objtypesEnum.objtypeJct, MDMPipesOutput, CostReportColObjCostType(colID), ComponentData.objtypesEnum.objtypePipe)
                                        Case Else
                                            CostReportColVal = 0
                                    End Select
                                    TotalCostValue = TotalCostValue + CostReportColVal
                                Next colID

                                ' Conv. To US Dollars And Convert if necessary
                                ConvCostValue = Convert_From_USDollars(CostReportColUnits(GridCol)) * TotalCostValue
                                CostReportRowheadings(GridCol) = FormatCostValue(ConvCostValue, unitstyle, -1, OutputFormatString)
                                CostReportColVal = TotalCostValue
                            Case 14
                            ' For junctions, the recurring subtotal includes both maintenance and
                            ' operation cost.
                            Case optparamRecurCost
                                TotalCostValue = 0
                                For colID = 1 To NumColParams
                                    switchVar = CostReportColID(colID)
                                    Select Case switchVar
                                        Case optparamMaintCost, optparamOpCost
                                            CostReportColVal = GetObjCostValue(MSOutputTransFileIdx, ComponentData.objtypesEnum.objtypeJct, MDMPipesOutput, CostReportColObjCostType(colID), ComponentData.objtypesEnum.objtypePipe)
                                        Case Else
                                            CostReportColVal = 0
                                    End Select
                                    TotalCostValue = TotalCostValue + CostReportColVal
                                Next colID

                                ' Conv. To US Dollars And Convert if necessary
                                ConvCostValue = Convert_From_USDollars(CostReportColUnits(GridCol)) * TotalCostValue
                                CostReportRowheadings(GridCol) = FormatCostValue(ConvCostValue, unitstyle, -1, OutputFormatString)
                                CostReportColVal = TotalCostValue
                            ' The junction total covers all four cost parts, limited to the
                            ' selected columns.
                            Case optparamTotalCost
                                TotalCostValue = 0
                                For colID = 1 To NumColParams
                                    switchVar = CostReportColID(colID)
                                    Select Case switchVar
                                        Case optparamMatNonRecurCost, optparamInstNonRecurCost, optparamMaintCost, optparamOpCost
                                            CostReportColVal = GetObjCostValue(MSOutputTransFileIdx, ComponentData.objtypesEnum.objtypeJct, MDMPipesOutput, CostReportColObjCostType(colID), ComponentData.objtypesEnum.objtypePipe)
                                        Case Else
                                            CostReportColVal = 0
                                    End Select
                                    TotalCostValue = TotalCostValue + CostReportColVal
                                Next colID
                                ' Conv. To US Dollars And Convert if necessary
                                ConvCostValue = Convert_From_USDollars(CostReportColUnits(GridCol)) * TotalCostValue
                                CostReportRowheadings(GridCol) = FormatCostValue(ConvCostValue, unitstyle, -1, OutputFormatString)
                                CostReportColVal = TotalCostValue
                            Case 18, 19
                            ' Engineering quantities always show zero for junctions and add
                            ' nothing to the row subtotal.
                            Case optparamFlowVolume, optparamInnerSurface, optparamPipeWeight, optparamPipeFluidWeight
                                CostReportColVal = 0
                                ConvCostValue = 0
                                CostReportRowheadings(GridCol) = FormatCostValue(ConvCostValue, unitstyle, -1, OutputFormatString)
                        End Select
                        CostRowHeadingString = CostRowHeadingString & vbTab & CostReportRowheadings(GridCol)
                        RowSubTotal = RowSubTotal + CostReportColVal
                    Next GridCol
                End If
                ' If subtotals are to be displayed and the last row was in a different category
                ' and a subtotal

                If Not ShowSubTotals Then 'then add a Subtotal Row
                    ' A row is hidden only when zero suppression is on and its raw sum is not
                    ' positive. For example, with DontShowZeroes on, sums of 0 or -5 are hidden
                    ' and 0.01 is shown.
                    If RowSubTotal > 0 Or DontShowZeroes = False Then
                        FORMOutput.GRD_CostReport.AddItem(CostRowHeadingString)
                        ' Rows - 1 is the row AddItem just appended. Both the per-row setup and
                        ' the colouring below rely on that.
                        FORMOutput.GRD_CostReport.InitCellDataStructForRow(FORMOutput.GRD_CostReport.Rows - 1)
                        ' Each row is tinted with its scenario's colour across the data columns
                        ' 1..Cols-1, leaving the fixed heading column alone.
                        BackColor = MSOutputScenarioColor(CostRowHeadingScen)
                        SetGridCellColor(FORMOutput.GRD_CostReport, BackColor, FORMOutput.GRD_CostReport.Rows - 1, 1, FORMOutput.GRD_CostReport.Rows - 1, FORMOutput.GRD_CostReport.Cols - 1)
                        'Display the Cost Report Subtotal Bar for the current Pipeline

                        If CostReportRowCategory(Rowid) <> AddItemIDx Then
                            FORMOutput.GRD_CostReport.OutlineCol = 0
                            FORMOutput.GRD_CostReport.OutlineBar = C1.Win.C1FlexGrid.Classic.OutlineBarSettings.flexOutlineBarSimple
                            FORMOutput.GRD_CostReport.IsSubtotal(FORMOutput.GRD_CostReport.Rows - 1) = True
                            ' The selection is set to span the whole new row, from column 0 to the
                            ' last column.
                            FORMOutput.GRD_CostReport.Row = FORMOutput.GRD_CostReport.Rows - 1
                            FORMOutput.GRD_CostReport.RowSel = FORMOutput.GRD_CostReport.Rows - 1
                            FORMOutput.GRD_CostReport.Col = 0
                            FORMOutput.GRD_CostReport.ColSel = FORMOutput.GRD_CostReport.Cols - 1
                            FORMOutput.GRD_CostReport.DrawTopBorder(FORMOutput.GRD_CostReport.Rows - 1, 0, FORMOutput.GRD_CostReport.Rows - 1, FORMOutput.GRD_CostReport.Cols - 1, 1)
                        Else
                            FORMOutput.GRD_CostReport.IsSubtotal(FORMOutput.GRD_CostReport.Rows - 1) = False

                        End If
                        ' Only added rows update the tracker, so hidden rows never split or merge
                        ' bands.
                        AddItemIDx = CostReportRowCategory(Rowid)

                    End If

                End If

            Next Rowid

            'Add individual Column Headers for the row parameters chosen by the user
            With FORMOutput.GRD_CostReport
                ' The corner header cell shows the cost units on a second line. The unit style
                ' name is added in parentheses when the style is not 0.
                CostRowHeadingString = LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupCOST_INFO, "Table Units") & ":" & vbNewLine & CostUnits
                If unitstyle <> 0 Then CostRowHeadingString = CostRowHeadingString & " (" & GetUnitStyleText(unitstyle) & ")"
                ' CostReportFixedCols - 1 is 0, the fixed heading column. Later headers use j +
                ' CostReportFixedCols - 1, which is j.
                .TextMatrix(0, CostReportFixedCols - 1) = CostRowHeadingString
                ' Column 0 is realigned only when at least one data row exists.
                If .Rows > 1 Then SetGridColAlignment(FORMOutput.GRD_CostReport, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, 0, 1, -1)
                SetGridColAlignment(FORMOutput.GRD_CostReport, C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom, CostReportFixedCols - 1, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)


                ' Header texts are localized per parameter. Subtotal headers combine two localized
                ' words, separated by a space or, when headers wrap, by a line break.
                For j = 1 To NumColParams
                    switchVar = CostReportColID(j)
                    Select Case switchVar
                        Case optparamTypeNum
                            .TextMatrix(0, j + CostReportFixedCols - 1) = LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Type")
                            SetGridColAlignment(FORMOutput.GRD_CostReport, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, j + CostReportFixedCols - 1, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
                        Case optparamPipeName
                            .TextMatrix(0, j + CostReportFixedCols - 1) = LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Name")
                            SetGridColAlignment(FORMOutput.GRD_CostReport, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, j + CostReportFixedCols - 1, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
                        Case 3, 4, 5, 6, 7, 8, 9
                        Case optparamMatNonRecurCost, optparamInstNonRecurCost, optparamMaintCost, optparamOpCost, optparamFlowVolume, optparamInnerSurface, optparamPipeWeight, optparamPipeFluidWeight
                            ' Without wrapping, the cost-type name is looked up by ID and
                            ' localized as one string. With wrapping, the name is split in two,
                            ' only the first part is localized, and the second part is added
                            ' unchanged on a new line when it is not empty.
                            If (OutputData.WrapHeaders = 0) Then
                                .TextMatrix(0, j + CostReportFixedCols - 1) = LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupCOST_INFO, GetObjectiveCostTypeNameFromID(CostReportColObjCostType(j), False))
                            Else
                                CostTypeHeadingText = GetObjectiveCostTypeName(CostReportColObjCostType(j), False)
                                SplitTextInTwo(CostTypeHeadingText, CostTypeFirstHeadingText, CostTypeSecondHeadingText)
                                CostTypeHeadingText = LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupCOST_INFO, CostTypeFirstHeadingText)
                                ' If the Cost Text has a second line then add it
                                If Not (String.IsNullOrEmpty(CostTypeSecondHeadingText)) Then
                                    CostTypeHeadingText = CostTypeHeadingText & vbNewLine & CostTypeSecondHeadingText
                                Else
                                    CostTypeHeadingText = CostTypeHeadingText
                                End If
                                .TextMatrix(0, j + CostReportFixedCols - 1) = CostTypeHeadingText
                            End If
                            SetGridColAlignment(FORMOutput.GRD_CostReport, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, j + CostReportFixedCols - 1, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
                        Case optparamNonRecurCost
                            If (OutputData.WrapHeaders = 0) Then
                                .TextMatrix(0, j + CostReportFixedCols - 1) = LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupCOST_INFO, "Non-Recurring") & " " & LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupCOST_INFO, "Sub Total")
                            Else
                                .TextMatrix(0, j + CostReportFixedCols - 1) = LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupCOST_INFO, "Non-Recurring") & vbNewLine & LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupCOST_INFO, "Sub Total")
                            End If
                            SetGridColAlignment(FORMOutput.GRD_CostReport, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, j + CostReportFixedCols - 1, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
                        Case 14
                        Case optparamRecurCost
                            If (OutputData.WrapHeaders = 0) Then
                                .TextMatrix(0, j + CostReportFixedCols - 1) = LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupCOST_INFO, "Recurring") & " " & LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupCOST_INFO, "Sub Total")
                            Else
                                .TextMatrix(0, j + CostReportFixedCols - 1) = LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupCOST_INFO, "Recurring") & vbNewLine & LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupCOST_INFO, "Sub Total")
                            End If
                            SetGridColAlignment(FORMOutput.GRD_CostReport, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, j + CostReportFixedCols - 1, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
                        Case optparamTotalCost
                            If (OutputData.WrapHeaders = 0) Then
                                .TextMatrix(0, j + CostReportFixedCols - 1) = LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupCOST_INFO, "TOTAL")
                            Else
                                .TextMatrix(0, j + CostReportFixedCols - 1) = LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupCOST_INFO, "TOTAL")
                            End If
                            SetGridColAlignment(FORMOutput.GRD_CostReport, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, j + CostReportFixedCols - 1, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
                        Case 18, 19
                    End Select
                Next j


                'Auto size the columns and restore the cursor
                .AutoSizeCols()
                ' Setting Row and Col to -1 leaves no cell selected after the row-by-row selection
                ' changes above. The view is then scrolled back to the first data row and column.
                .Row = -1
                .Col = -1
                .TopRow = 1
                .LeftCol = 1
            End With
        End With

    End Sub

End Module
