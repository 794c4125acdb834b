' Builds the multi-scenario cost summary grid on FORMOutput.GRD_CostReport. For each scenario with
' a loaded transient output file, it sums per-category costs from pipes, their additional losses
' and junctions into a row-by-category CostArray. The rows are interleaved by scenario: a Total
' row, a Pipes row, a Losses row, then one row per entry from the junction type list. Each report
' column is then filled with one cost category or a sum of several, converted to the user's cost
' units. Rows are coloured by scenario, and a top border is drawn wherever the row group changes.
Imports C1.Win.C1FlexGrid.Classic
Imports C1.Win.C1FlexGrid

Partial Module SolveMod


    ''' <summary>
    ''' Runs in two phases that share the row layout below. The first fills CostArray,
    ''' IsOptimalArray and the label and colour arrays for every scenario. The second walks those
    ''' rows in order and appends the ones that qualify to the grid. It finishes by writing the
    ''' header row.
    ''' </summary>
    Private Sub DispCostReportSummaryMultiScenario()

        ' Number of cost category columns used when the objective is monetary: three consecutive
        ' cost types starting at Material, then Operation.
        Const NUM_COST_COLS As Integer = 4

        Dim ObjCost As Single
        Dim ObjectiveUnit As String
        Dim Cost As Single

        Dim PipeTagList() As String = Nothing
        Dim PipeIndexList() As Integer = Nothing
        Dim NumTotalPipes As Integer
        ' Maps a value from PipeIndexList to that entry's 1-based position in the list, so it is
        ' indexed directly by those values and holds entries 0 to 29. Values never written stay 0.
        Dim ObjectivePipeIndex(29) As Integer
        Dim ObjectiveCostCategory As optobjCategoryEnum
        Dim ObjectiveCostType As optobjCostTypeEnum
        Dim NumObjCostCategories As Integer
        Dim CostCategories() As optobjCostTypeEnum = Nothing
        Dim DisplayProfileGrid As Boolean
        Dim HighlightOptimal As Boolean
        Dim DontShowZeroCost As Boolean
        Dim GroupPipeCosts As Boolean
        Dim ShowSubTotalOnly As Boolean
        Dim UnitStyle As unitstyleEnum
        Dim NumDec As Integer
        Dim Format As String

        Dim ScenarioIndex As Integer
        Dim ScIndex As Integer
        Dim TransientIndex As Integer
        Dim NumCostReportParams As Integer
        Dim AddSpace As String
        Dim NumColsDisp As Integer

        Dim ThisScenarioIndex As Integer
        Dim ColIndexInAllCostReportParams() As Integer
        Dim ColCostTypes() As optobjCostTypeEnum = Nothing
        Dim ColPipeCostTypes() As Integer = Nothing
        ' First index is a grid-row slot (see the layout below) and second index is a position in
        ' CostCategories. Row 1..MSOutputNumScenarios are the per-scenario totals that every pipe,
        ' loss and junction cost is also added into.
        Dim CostArray(,) As Single
        Dim j As Integer
        Dim k As Integer
        Dim LineStr As String = Nothing
        Dim LineStr2 As String = Nothing
        Dim CellStr As String
        Dim NumRowsToUse As Integer
        Dim GridIndexCounter As Integer
        Dim AutomatedSizing As Boolean
        Dim SubTotalCost As Single
        Dim CostIndex As Integer
        Dim JctIndex As Integer
        Dim k1 As Integer
        Dim PipeTagAndName As String
        Dim PipeTag As Integer
        Dim PipeTypeInOptimal As Integer
        Dim FromJctTagAndName As String
        Dim ToJctTagAndName As String
        Dim FromJctTag As Integer
        Dim ToJctTag As Integer
        Dim TotalNumRowsToUse As Integer
        ' Parallel per-row arrays sharing CostArray's first index. IsOptimalArray counts
        ' contributions, and a row is shown only when it is above zero. ActualLine holds the row
        ' label, NumColSpanArray the group number, and Scn1ForOptimalArray the scenario whose
        ' colour the row takes.
        Dim IsOptimalArray() As Integer = Nothing
        Dim ActualLine() As String = Nothing
        Dim NumColSpanArray() As Integer = Nothing
        Dim Scn1ForOptimalArray() As Integer = Nothing
        Dim ScenarioName As String
        Dim Color As System.Drawing.Color
        Dim AddTopOutlineBar As Boolean

        ' With no cost or sizing level, or no scenarios selected for output, the grid is just
        ' emptied to its header row.
        If CostOrSizingLevel() = optlevelEnum.optlevelNone _
            Or MSOutputNumScenarios = 0 Then

            With FORMOutput.GRD_CostReport
                .Clear()
                .Rows = 1
                .Col = 1
            End With

        Else

            With OutputData
                DisplayProfileGrid = .ShowOptOnly
                HighlightOptimal = .HighlightOpt
                DontShowZeroCost = .DontShowZeroCost
                GroupPipeCosts = .GroupPipeCosts
                ShowSubTotalOnly = .ShowSubTotalsOnly
                UnitStyle = .UnitStyle

                NumDec = .SubtotalNumDecimal
                ' Format is the numeric pattern passed to every FormatCostValue call, built from
                ' the subtotal decimal setting.
                Format = BuildFormatString(NumDec)
            End With
            AddSpace = "".PadLeft(5)
            AutomatedSizing = IsAutomatedSizingUsedAny()

            ' The objective category and its first cost type come from the optimization settings
            ' when automated sizing is used anywhere, otherwise from the plain cost settings.
            If AutomatedSizing Then
                ObjectiveCostCategory = OptimizationData.ObjectiveCategory
                ObjectiveCostType = OptimizationData.ObjectiveCostType(1)
            Else
                ObjectiveCostCategory = CostSettings.CostDataType
                ObjectiveCostType = CostSettings.CostType(1)
            End If

            'setup the column cost types.
            Select Case ObjectiveCostCategory
                ' CostCategories is 1-based with element 0 unused. Positions 1..3 take Material
                ' plus offsets 0, 1 and 2 of the enum, and position 4 takes Operation.
                Case optobjCategoryEnum.optobjCatMonetary
                    NumObjCostCategories = NUM_COST_COLS
                    ReDim CostCategories(NumObjCostCategories)
                    For k = 1 To NumObjCostCategories - 1
                        CostCategories(k) = optobjCostTypeEnum.optobjCostTypeMaterial + (k - 1)
                    Next
                    CostCategories(NumObjCostCategories) = optobjCostTypeEnum.optobjCostTypeOperation
                ' An engineering objective has a single category, the objective's own cost type,
                ' at position 1.
                Case optobjCategoryEnum.optobjCatEngineering
                    NumObjCostCategories = 1
                    ReDim CostCategories(NumObjCostCategories)
                    CostCategories(NumObjCostCategories) = ObjectiveCostType
            End Select

            NumCostReportParams = OutputData.NumCostReportParamsUsed
            ' The per-column arrays are 1-based over the report parameters in display order;
            ' element 0 is unused.
            ReDim ColIndexInAllCostReportParams(NumCostReportParams)
            ReDim ColCostTypes(NumCostReportParams)
            ReDim ColPipeCostTypes(NumCostReportParams)

            ObjectiveUnit = CostSettings.UserCostUnits
            ' If the stored cost unit is not recognised, the report units are reset and re-read,
            ' so ObjectiveUnit is always taken from CostSettings after that call.
            If Not UnitsExist(ObjectiveUnit) Then

                SetUserCostReportUnits()
                ObjectiveUnit = CostSettings.UserCostUnits

            End If

            For k = 1 To NumCostReportParams
                ColIndexInAllCostReportParams(k) = OutputData.DisplayOrderCostReport(k).ParamID
                ' Records in the shared display-order list which grid column this parameter lands
                ' in; column 0 is the label column, so parameter k sits in column k.
                OutputData.DisplayOrderCostReport(k).GridColumn = k

                'Determine the cost type for each column. 

                Select Case ColIndexInAllCostReportParams(k)
                    Case optResultsParameterIDs.optparamIDTotalRecurringCostMaterial
                        ColCostTypes(k) = optobjCostTypeEnum.optobjCostTypeMaterial
                        ' ColPipeCostTypes holds the position of the column's cost type within
                        ' CostCategories, which is the second index into CostArray. Later reads
                        ' only use it when it is above zero.
                        ColPipeCostTypes(k) = GetLocInIntegerArray(CostCategories, NumObjCostCategories, optobjCostTypeEnum.optobjCostTypeMaterial)
                    Case optResultsParameterIDs.optparamIDTotalRecurringCostInstallation
                        ColCostTypes(k) = optobjCostTypeEnum.optobjCostTypeInstallation
                        ColPipeCostTypes(k) = GetLocInIntegerArray(CostCategories, NumObjCostCategories, optobjCostTypeEnum.optobjCostTypeInstallation)
                    Case optResultsParameterIDs.optparamIDTotalRecurringCostMaintenance
                        ColCostTypes(k) = optobjCostTypeEnum.optobjCostTypeMaintenance
                        ColPipeCostTypes(k) = GetLocInIntegerArray(CostCategories, NumObjCostCategories, optobjCostTypeEnum.optobjCostTypeMaintenance)
                    Case optResultsParameterIDs.optparamIDTotalCostOperation
                        ColCostTypes(k) = optobjCostTypeEnum.optobjCostTypeOperation
                        ColPipeCostTypes(k) = GetLocInIntegerArray(CostCategories, NumObjCostCategories, optobjCostTypeEnum.optobjCostTypeOperation)
                    Case optResultsParameterIDs.optparamIDVolume_PerTime
                        ColCostTypes(k) = optobjCostTypeEnum.optobjCostTypeFlowVolume
                        ColPipeCostTypes(k) = GetLocInIntegerArray(CostCategories, NumObjCostCategories, optobjCostTypeEnum.optobjCostTypeFlowVolume)
                    Case optResultsParameterIDs.optparamIDInSurfaceArea_PerPipe
                        ColCostTypes(k) = optobjCostTypeEnum.optobjCostTypeInnerSurface
                        ColPipeCostTypes(k) = GetLocInIntegerArray(CostCategories, NumObjCostCategories, optobjCostTypeEnum.optobjCostTypeInnerSurface)
                    Case optResultsParameterIDs.optparamIDPipeWeight_PerPipe
                        ColCostTypes(k) = optobjCostTypeEnum.optobjCostTypePipeWeight
                        ColPipeCostTypes(k) = GetLocInIntegerArray(CostCategories, NumObjCostCategories, optobjCostTypeEnum.optobjCostTypePipeWeight)
                    Case optResultsParameterIDs.optparamID_PipeFluidWeight_PerPipe
                        ColCostTypes(k) = optobjCostTypeEnum.optobjCostTypePipeFluidWeight
                        ColPipeCostTypes(k) = GetLocInIntegerArray(CostCategories, NumObjCostCategories, optobjCostTypeEnum.optobjCostTypePipeFluidWeight)
                    ' Columns with no single cost type, such as name, type and the subtotal
                    ' columns, get 0 here; the subtotal columns look up their categories
                    ' separately when rows are built.
                    Case Else
                        ColCostTypes(k) = 0
                        ColPipeCostTypes(k) = 0
                End Select

            Next k

            ' Fills NumTotalPipes with the entry count, PipeTagList with the row labels and
            ' PipeIndexList with the values that ObjectivePipeIndex is keyed by.
            Junction_Mod.FillJctTypeArray(NumTotalPipes, PipeTagList, PipeIndexList, False, True, True)

            For j = 1 To NumTotalPipes
                ObjectivePipeIndex(PipeIndexList(j)) = j
            Next j

            'get the number of cost rows needed
            NumRowsToUse = 3
            ' Rows are grouped in blocks of MSOutputNumScenarios, and the row for block b
            ' (0-based) and scenario s is b*N + s. Blocks 0, 1 and 2 are Total, Pipes and Losses,
            ' and block 3+k-1 is entry k. For example, N=2 and 2 entries give 2*(3+2)=10 rows: 1-2
            ' totals, 3-4 pipes, 5-6 losses, 7-8 entry 1, 9-10 entry 2.
            TotalNumRowsToUse = MSOutputNumScenarios * (NumRowsToUse + NumTotalPipes)
            ReDim CostArray(TotalNumRowsToUse, NumObjCostCategories)

            ReDim IsOptimalArray(TotalNumRowsToUse)
            ReDim ActualLine(TotalNumRowsToUse)
            ReDim NumColSpanArray(TotalNumRowsToUse)
            ReDim Scn1ForOptimalArray(TotalNumRowsToUse)

            'set the group index for each cost line on the grid.
            ScIndex = 0
            ' Gives every row its block number, which increments every N rows. With N=2, rows 1-2
            ' get 1, rows 3-4 get 2, and so on. A change in this number between shown rows
            ' triggers the outline bar.
            For j = 1 To TotalNumRowsToUse
                If (j - 1) Mod MSOutputNumScenarios = 0 Then
                    ScIndex += 1
                End If
                NumColSpanArray(j) = ScIndex
            Next j

            For ScenarioIndex = 1 To MSOutputNumScenarios
                ' Starts at the scenario's Total row; it is reassigned to the Pipes row and to
                ' each junction's entry row below.
                GridIndexCounter = ScenarioIndex

                If ScenarioMgr.MSOutputNameFormat = ScenarioManager.outscenNameEnum.outscenNameShort Then
                    ' MSOutputScenarioIndex maps the output position to the scenario manager's
                    ' index, and the name format setting picks the short name or full path for the
                    ' labels.
                    ScenarioName = ScenarioMgr.Scenario(MSOutputScenarioIndex(ScenarioIndex)).Name
                Else
                    ScenarioName = ScenarioMgr.Scenario(MSOutputScenarioIndex(ScenarioIndex)).FullPath
                End If

                'add Total Cost section at the top
                ActualLine(GridIndexCounter) = LanguageObj.GetLangString(LangGroupEnum.langgroupCOST_INFO, "Total", "", "", "", "", "", "") & " - " & ScenarioName
                ' Labels are written for every block of this scenario, even rows that end up
                ' hidden, because visibility is decided later only by IsOptimalArray and the
                ' zero-cost filter.
                ActualLine(MSOutputNumScenarios + ScenarioIndex) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Pipes", "", "", "", "", "", "") & " - " & ScenarioName
                ActualLine(2 * MSOutputNumScenarios + ScenarioIndex) = LanguageObj.GetLangString(LangGroupEnum.langgroupCOST_INFO, "Losses", "", "", "", "", "", "") & " - " & ScenarioName
                For k = 1 To NumTotalPipes
                    ActualLine((NumRowsToUse + k - 1) * MSOutputNumScenarios + ScenarioIndex) = PipeTagList(k) & " - " & ScenarioName
                Next k

                ' Total rows are pre-marked so they always pass the first display test. Pipes,
                ' Losses and entry rows only appear once something adds a cost to them.
                IsOptimalArray(GridIndexCounter) = 1
                Scn1ForOptimalArray(GridIndexCounter) = ScenarioIndex
                Scn1ForOptimalArray(MSOutputNumScenarios + ScenarioIndex) = ScenarioIndex
                Scn1ForOptimalArray(2 * MSOutputNumScenarios + ScenarioIndex) = ScenarioIndex
                For k = 1 To NumTotalPipes
                    Scn1ForOptimalArray((NumRowsToUse + k - 1) * MSOutputNumScenarios + ScenarioIndex) = ScenarioIndex
                Next k

                TransientIndex = MSOutputTransFileIndex(ScenarioIndex)
                ' Scenarios with no transient file index, or no loaded file, contribute nothing,
                ' so only their Total row can appear, and it shows zeros.
                If TransientIndex > 0 Then
                    If MSOutputTransFile(TransientIndex) IsNot Nothing Then

                        ThisScenarioIndex = MSOutputScenarioIndex(ScenarioIndex)
                        GridIndexCounter = MSOutputNumScenarios + ScenarioIndex

                        'add pipe sub total costs to the grid
                        For k = 1 To ScenarioMgr.Scenario(ThisScenarioIndex).NumScenarioPipesTotal

                            'get pipe tag and name of kth pipe from scenario key pipes list
                            PipeTagAndName = ScenarioMgr.Scenario(ThisScenarioIndex).GetPipeTagAndNameFromList(k - 1, 1)
                            ' The first field of the scenario's pipe list is converted to an
                            ' integer tag and looked up in the transient output file. A result of
                            ' 0 or less skips the pipe.
                            PipeTag = CInteger(PipeTagAndName, False)
                            PipeTypeInOptimal = MSOutputTransFile(TransientIndex).GetObjIndexFromTag(TransObjTypeEnum.TransObjTypePipe, PipeTag, k)

                            If PipeTypeInOptimal > 0 Then

                                ' Marks both the Pipes row (N+s) and the Losses row (2N+s) for
                                ' this scenario, since each found pipe feeds both.
                                IsOptimalArray(GridIndexCounter) += 1
                                IsOptimalArray(MSOutputNumScenarios + GridIndexCounter) += 1

                                For k1 = 1 To NumObjCostCategories

                                    ObjCost = GetObjCostValue(TransientIndex, objtypesEnum.objtypePipe, PipeTypeInOptimal, CostCategories(k1), objtypesEnum.objtypePipe)
                                    ' Each category's pipe cost goes to the Pipes row and its
                                    ' additional-loss cost to the Losses row. Both are also added
                                    ' to the scenario Total row, so the Total equals Pipes plus
                                    ' Losses plus all junction costs.
                                    CostArray(GridIndexCounter, k1) += ObjCost

                                    'keep running set of costs for all objects at current scenario
                                    CostArray(ScenarioIndex, k1) += ObjCost

                                    'do this for additional loss cost on pipe as well
                                    ObjCost = GetObjCostValue(TransientIndex, objtypesEnum.objtypePipe, PipeTypeInOptimal, CostCategories(k1), objtypesEnum.objtypeAddLoss)
                                    CostArray(MSOutputNumScenarios + GridIndexCounter, k1) += ObjCost

                                    'keep running set of costs for all objects at current scenario
                                    CostArray(ScenarioIndex, k1) += ObjCost

                                Next k1

                            End If
                        Next k

                        'add junction costs to the grid
                        For k = 1 To ScenarioMgr.Scenario(ThisScenarioIndex).NumScenarioJctsTotal
                            ' Field 1 of the junction list gives the tag used to find the junction
                            ' in the transient file. Field 3 gives the tag used to pick the entry
                            ' row.
                            FromJctTagAndName = ScenarioMgr.Scenario(ThisScenarioIndex).GetJctTagAndNameFromList(k - 1, 1)
                            FromJctTag = CInteger(FromJctTagAndName, False)
                            ToJctTagAndName = ScenarioMgr.Scenario(ThisScenarioIndex).GetJctTagAndNameFromList(k - 1, 3)
                            ToJctTag = CInteger(ToJctTagAndName, False)

                            'get index of junction in optimal transient output file. returns zero if not found. 

                            JctIndex = MSOutputTransFile(TransientIndex).GetObjIndexFromTag(TransObjTypeEnum.TransObjTypeJct, FromJctTag, k)

                            If JctIndex > 0 Then

                                ' The entry row comes from ObjectivePipeIndex of the field-3 tag.
                                ' With N=2, s=1 and position 2, the row is (3+2-1)*2+1 = 9. A tag
                                ' not in PipeIndexList leaves the position at 0, giving
                                ' (3+0-1)*N+s, which is the scenario's Losses row.
                                GridIndexCounter = (NumRowsToUse + ObjectivePipeIndex(ToJctTag) - 1) * MSOutputNumScenarios + ScenarioIndex
                                IsOptimalArray(GridIndexCounter) += 1

                                For k1 = 1 To NumObjCostCategories

                                    ObjCost = GetObjCostValue(TransientIndex, objtypesEnum.objtypeJct, JctIndex, CostCategories(k1), objtypesEnum.objtypePipe)

                                    CostArray(GridIndexCounter, k1) += ObjCost

                                    'keep running set of costs for all objects at current scenario
                                    CostArray(ScenarioIndex, k1) += ObjCost
                                Next k1

                            End If
                        Next k

                    End If
                End If
            Next ScenarioIndex

            'display the results in the grid here

            ' Print Cost Summary columns here

            With FORMOutput.GRD_CostReport

                ' Hides and clears the grid, leaves only header row 0, and sets one fixed label
                ' column plus one column per report parameter, so each parameter's cell follows
                ' the label after a tab.
                .Visible = False
                .Clear()
                .Rows = 1
                NumColsDisp = 1
                .FixedCols = 1
                .Cols = (NumCostReportParams + NumColsDisp)
                ScIndex = 0
                .InitAFTGrid(FORMOutput.Name, True)

                For j = 1 To TotalNumRowsToUse

                    ' Rows are visited in block order, so all scenarios' Total rows come first,
                    ' then Pipes, then Losses, then each entry. Rows that received no contribution
                    ' are skipped entirely.
                    If IsOptimalArray(j) > 0 Then
                        CellStr = ActualLine(j)

                        SubTotalCost = 0.0!

                        For k = 1 To NumCostReportParams
                            ObjCost = 0.0!
                            Select Case ColIndexInAllCostReportParams(k)
                                Case optResultsParameterIDs.optparamIDNodeType _
                                    , optResultsParameterIDs.optparamIDNodeName

                                    ' Name and type columns get an empty cell so the tab-separated
                                    ' line stays aligned with the grid columns.
                                    CellStr = CellStr & vbTab

                                Case optResultsParameterIDs.optparamIDTotalRecurringCostMaterial _
                                    , optResultsParameterIDs.optparamIDTotalRecurringCostInstallation _
                                    , optResultsParameterIDs.optparamIDTotalRecurringCostMaintenance _
                                    , optResultsParameterIDs.optparamIDTotalCostOperation

                                    CostIndex = ColPipeCostTypes(k)
                                    If CostIndex > 0 Then
                                        ' Single-category columns read only their own category. In
                                        ' the engineering case, categories other than the
                                        ' objective type have no position and display 0.
                                        ObjCost = ObjCost + CostArray(j, CostIndex)
                                    End If

                                    ' Monetary values are stored in US dollars and scaled once
                                    ' here by the factor for ObjectiveUnit. SubTotalCost keeps the
                                    ' unscaled value.
                                    Cost = Convert_From_USDollars(ObjectiveUnit) * ObjCost
                                    CellStr = CellStr & vbTab & FormatCostValue(Cost, UnitStyle, -1, Format)
                                    SubTotalCost = SubTotalCost + ObjCost

                                Case optResultsParameterIDs.optparamID_PipeCostBasis

                                    ' The non-recurring subtotal column adds the Material and
                                    ' Installation categories for the row.
                                    CostIndex = GetLocInIntegerArray(CostCategories, NumObjCostCategories, optobjCostTypeEnum.optobjCostTypeMaterial)
                                    If CostIndex > 0 Then
                                        ObjCost = ObjCost + CostArray(j, CostIndex)
                                    End If

                                    CostIndex = GetLocInIntegerArray(CostCategories, NumObjCostCategories, optobjCostTypeEnum.optobjCostTypeInstallation)
                                    If CostIndex > 0 Then
                                        ObjCost = ObjCost + CostArray(j, CostIndex)
                                    End If

                                    Cost = Convert_From_USDollars(ObjectiveUnit) * ObjCost
                                    CellStr = CellStr & vbTab & FormatCostValue(Cost, UnitStyle, -1, Format)
                                    SubTotalCost = SubTotalCost + ObjCost

                                Case optResultsParameterIDs.optparamID_PumpCostTotalRecurring

                                    ' The recurring subtotal column adds the Maintenance and
                                    ' Operation categories.
                                    CostIndex = GetLocInIntegerArray(CostCategories, NumObjCostCategories, optobjCostTypeEnum.optobjCostTypeMaintenance)
                                    If CostIndex > 0 Then
                                        ObjCost = ObjCost + CostArray(j, CostIndex)
                                    End If

                                    CostIndex = GetLocInIntegerArray(CostCategories, NumObjCostCategories, optobjCostTypeEnum.optobjCostTypeOperation)
                                    If CostIndex > 0 Then
                                        ObjCost = ObjCost + CostArray(j, CostIndex)
                                    End If

                                    Cost = Convert_From_USDollars(ObjectiveUnit) * ObjCost
                                    CellStr = CellStr & vbTab & FormatCostValue(Cost, UnitStyle, -1, Format)
                                    SubTotalCost = SubTotalCost + ObjCost

                                Case optResultsParameterIDs.optparamID_PumpCostTotal

                                    ' The total column adds all four monetary categories; any
                                    ' category not found in CostCategories adds nothing.
                                    CostIndex = GetLocInIntegerArray(CostCategories, NumObjCostCategories, optobjCostTypeEnum.optobjCostTypeMaterial)
                                    If CostIndex > 0 Then
                                        ObjCost = ObjCost + CostArray(j, CostIndex)
                                    End If

                                    CostIndex = GetLocInIntegerArray(CostCategories, NumObjCostCategories, optobjCostTypeEnum.optobjCostTypeInstallation)
                                    If CostIndex > 0 Then
                                        ObjCost = ObjCost + CostArray(j, CostIndex)
                                    End If

                                    CostIndex = GetLocInIntegerArray(CostCategories, NumObjCostCategories, optobjCostTypeEnum.optobjCostTypeMaintenance)
                                    If CostIndex > 0 Then
                                        ObjCost = ObjCost + CostArray(j, CostIndex)
                                    End If

                                    CostIndex = GetLocInIntegerArray(CostCategories, NumObjCostCategories, optobjCostTypeEnum.optobjCostTypeOperation)
                                    If CostIndex > 0 Then
                                        ObjCost = ObjCost + CostArray(j, CostIndex)
                                    End If

                                    Cost = Convert_From_USDollars(ObjectiveUnit) * ObjCost
                                    CellStr = CellStr & vbTab & FormatCostValue(Cost, UnitStyle, -1, Format)
                                    SubTotalCost = SubTotalCost + ObjCost

                                Case optResultsParameterIDs.optparamIDVolume_PerTime _
                                    , optResultsParameterIDs.optparamIDInSurfaceArea_PerPipe _
                                    , optResultsParameterIDs.optparamIDPipeWeight_PerPipe _
                                    , optResultsParameterIDs.optparamID_PipeFluidWeight_PerPipe

                                    CostIndex = ColPipeCostTypes(k)
                                    If CostIndex > 0 Then
                                        ObjCost = ObjCost + CostArray(j, CostIndex)
                                    End If

                                    ' Engineering quantities are converted by cost type rather
                                    ' than by currency factor, using the column's own cost type.
                                    Cost = ConvertEngCostValue(ColCostTypes(k), ObjCost, ObjectiveUnit)

                                    CellStr = CellStr & vbTab & FormatCostValue(Cost, UnitStyle, -1, Format)
                                    SubTotalCost = SubTotalCost + ObjCost
                            End Select
                        Next

                        ' SubTotalCost sums the raw values of every cost column, so subtotal
                        ' columns count their categories again. It is only tested for being above
                        ' zero: with DontShowZeroCost set, a row whose sum is zero or negative is
                        ' not added.
                        If SubTotalCost > 0.0! Or Not DontShowZeroCost Then
                            .AddItem(AddSpace & CellStr)
                            ' AddItem appends after the last row, so .Rows - 1 is the new row. The
                            ' cell data structure is created for it before the colour is applied.
                            .InitCellDataStructForRow(.Rows - 1)

                            ' Colours every data cell of the row (columns 1 onward) with the
                            ' colour of the scenario recorded for that row.
                            Color = MSOutputScenarioColor(Scn1ForOptimalArray(j))
                            SetGridCellColor(FORMOutput.GRD_CostReport, Color, .Rows - 1, 1, .Rows - 1, .Cols - 1)

                            ' ScIndex holds the group of the last shown row and starts at 0, so
                            ' the first shown row always gets the bar. A group whose rows are all
                            ' hidden does not stop the next shown group from getting one.
                            AddTopOutlineBar = NumColSpanArray(j) <> ScIndex

                            If AddTopOutlineBar Then
                                ' Marks the row as a subtotal with a simple outline bar in column
                                ' 0, selects the whole row, and draws a top border across all
                                ' columns to separate the group.
                                .OutlineCol = 0
                                .OutlineBar = OutlineBarSettings.flexOutlineBarSimple
                                .IsSubtotal(.Rows - 1) = True
                                .Row = .Rows - 1
                                .RowSel = .Rows - 1
                                .Col = 0
                                .ColSel = .Cols - 1
                                .DrawTopBorder(.Rows - 1, 0, .Rows - 1, .Cols - 1, 1)
                            Else
                                .IsSubtotal(.Rows - 1) = False
                            End If

                            ' Updated only for rows actually added, so the comparison is always
                            ' against the previous visible row.
                            ScIndex = NumColSpanArray(j)
                        End If


                    End If

                Next

            End With

            With FORMOutput.GRD_CostReport

                'build the column title
                CellStr = LanguageObj.GetLangString(LangGroupEnum.langgroupCOST_INFO, "Table Units", "", "", "", "", "", "") & ":" & vbCrLf & ObjectiveUnit
                If UnitStyle <> unitstyleEnum.unitstyleNumeric Then
                    CellStr = CellStr & " (" & GetUnitStyleText(UnitStyle) & ")"
                End If
                .TextMatrix(0, NumColsDisp - 1) = CellStr

                ' Label cells below the header are left-bottom aligned. The label column itself
                ' gets centre-bottom alignment through the shared helper, with its header centred.
                .Cell(CellPropertySettings.flexcpAlignment, 1, 0, .Rows - 1, 0) = AlignmentSettings.flexAlignLeftBottom
                SetGridColAlignment(FORMOutput.GRD_CostReport, TextAlignEnum.CenterBottom, NumColsDisp - 1, 1, TextAlignEnum.CenterCenter)

                For j = 1 To NumCostReportParams

                    Select Case ColIndexInAllCostReportParams(j)
                        Case optResultsParameterIDs.optparamIDNodeType
                            .TextMatrix(0, (j + NumColsDisp) - 1) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Type", "", "", "", "", "", "")
                            SetGridColAlignment(FORMOutput.GRD_CostReport, TextAlignEnum.LeftBottom, (j + NumColsDisp) - 1, 1, TextAlignEnum.CenterCenter)
                        Case optResultsParameterIDs.optparamIDNodeName
                            .TextMatrix(0, (j + NumColsDisp) - 1) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Name", "", "", "", "", "", "")
                            SetGridColAlignment(FORMOutput.GRD_CostReport, TextAlignEnum.LeftBottom, (j + NumColsDisp) - 1, 1, TextAlignEnum.CenterCenter)
                        Case optResultsParameterIDs.optparamIDTotalRecurringCostMaterial _
                                        , optResultsParameterIDs.optparamIDTotalRecurringCostInstallation _
                                        , optResultsParameterIDs.optparamIDTotalRecurringCostMaintenance _
                                        , optResultsParameterIDs.optparamIDTotalCostOperation _
                                        , optResultsParameterIDs.optparamIDVolume_PerTime _
                                        , optResultsParameterIDs.optparamIDInSurfaceArea_PerPipe _
                                        , optResultsParameterIDs.optparamIDPipeWeight_PerPipe _
                                        , optResultsParameterIDs.optparamID_PipeFluidWeight_PerPipe
                            If ComponentData.OutputData.WrapHeaders = False Then
                                ' When headers are not wrapped, the cost type name is translated
                                ' whole. When they are wrapped, it is split in two, and only the
                                ' first part is translated before the second part is added on a
                                ' new line.
                                CellStr = LanguageObj.GetLangString(LangGroupEnum.langgroupCOST_INFO, GetObjectiveCostTypeNameFromID(ColCostTypes(j), False), "", "", "", "", "", "")
                            Else
                                CommonStrings.SplitTextInTwo(GetObjectiveCostTypeName(ColCostTypes(j), False), LineStr, LineStr2)
                                CellStr = LanguageObj.GetLangString(LangGroupEnum.langgroupCOST_INFO, LineStr, "", "", "", "", "", "")
                                If Not String.IsNullOrEmpty(LineStr2) Then
                                    CellStr = CellStr & vbCrLf & LineStr2
                                Else
                                    CellStr = CellStr
                                End If
                            End If
                            .TextMatrix(0, (j + NumColsDisp) - 1) = CellStr
                            SetGridColAlignment(FORMOutput.GRD_CostReport, TextAlignEnum.RightBottom, (j + NumColsDisp) - 1, 1, TextAlignEnum.CenterCenter)
                        Case optResultsParameterIDs.optparamID_PipeCostBasis
                            If ComponentData.OutputData.WrapHeaders = False Then
                                ' Subtotal headers join the translated words with a space, or a
                                ' line break when wrapping is on.
                                CellStr = LanguageObj.GetLangString(LangGroupEnum.langgroupCOST_INFO, "Non-Recurring", "", "", "", "", "", "") & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupCOST_INFO, "Sub Total", "", "", "", "", "", "")
                            Else
                                CellStr = LanguageObj.GetLangString(LangGroupEnum.langgroupCOST_INFO, "Non-Recurring", "", "", "", "", "", "") & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupCOST_INFO, "Sub Total", "", "", "", "", "", "")
                            End If
                            .TextMatrix(0, (j + NumColsDisp) - 1) = CellStr
                            SetGridColAlignment(FORMOutput.GRD_CostReport, TextAlignEnum.RightBottom, (j + NumColsDisp) - 1, 1, TextAlignEnum.CenterCenter)
                        Case optResultsParameterIDs.optparamID_PumpCostTotalRecurring
                            If ComponentData.OutputData.WrapHeaders = False Then
                                CellStr = LanguageObj.GetLangString(LangGroupEnum.langgroupCOST_INFO, "Recurring", "", "", "", "", "", "") & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupCOST_INFO, "Sub Total", "", "", "", "", "", "")
                            Else
                                CellStr = LanguageObj.GetLangString(LangGroupEnum.langgroupCOST_INFO, "Recurring", "", "", "", "", "", "") & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupCOST_INFO, "Sub Total", "", "", "", "", "", "")
                            End If
                            .TextMatrix(0, (j + NumColsDisp) - 1) = CellStr
                            SetGridColAlignment(FORMOutput.GRD_CostReport, TextAlignEnum.RightBottom, (j + NumColsDisp) - 1, 1, TextAlignEnum.CenterCenter)
                        Case optResultsParameterIDs.optparamID_PumpCostTotal
                            If ComponentData.OutputData.WrapHeaders = False Then
                                ' The total column header is the same translated word whether or
                                ' not wrapping is on.
                                CellStr = LanguageObj.GetLangString(LangGroupEnum.langgroupCOST_INFO, "TOTAL", "", "", "", "", "", "")
                            Else
                                CellStr = LanguageObj.GetLangString(LangGroupEnum.langgroupCOST_INFO, "TOTAL", "", "", "", "", "", "")
                            End If
                            .TextMatrix(0, (j + NumColsDisp) - 1) = CellStr
                            SetGridColAlignment(FORMOutput.GRD_CostReport, TextAlignEnum.RightBottom, (j + NumColsDisp) - 1, 1, TextAlignEnum.CenterCenter)
                    End Select
                Next j

                ' Sizes columns to their content, clears the current cell and selection, and
                ' scrolls to the first data row and first non-fixed column.
                .AutoSizeCols()
                .Row = -1
                .Col = -1
                .TopRow = 1
                .LeftCol = 1
            End With

        End If
    End Sub

End Module
