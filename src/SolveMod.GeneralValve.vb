' Builds solver result displays for the output window: one steady-state line each for the highest
' and lowest junction temperatures, helpers that copy multi-scenario item indexes into 1-based
' row-index arrays, and the valve summary grid. DispGenVlvData collects each configured valve
' parameter column by column into one tab-separated text builder per valve row. It then either
' creates the "Valve_Summary" tab and fills summary grid 3 from scratch, or overwrites the rows
' already in that grid. After that it colors rows by scenario, marks scenario boundaries, and sets
' headers, alignment and per-column unit data. All routines read shared state: the MS*Output
' collections, OutputData display settings and the FORMOutput controls.
Option Compare Text
Option Strict Off
Option Explicit On

Imports Log = FTHDataAccessLayer.LogClass
Imports System.IO
Imports System.Runtime.CompilerServices
Imports CenterSpace.Free
Imports Enums = FTHDataAccessLayer.Enums
Imports FTHDataAccessLayer
Imports System.DirectoryServices
Imports System.Security.Cryptography
Imports System.Text
Imports C1.Win.C1FlexGrid

Partial Module SolveMod
    '============================================================================================================================================================
    ' General Code related to results for the solver
    '============================================================================================================================================================

    'Arrays that contain Output Scenario colors
    'use only the output file to get the data needed for the tools


    Sub DispGenMinMaxTemp()
        'Purpose: Displays Min and Max Temperature
        'steady state code

        Dim maxTemp As Single 'To store maximum temperature
        ' CurTemp holds each inlet or outlet value as it is tested, and MinNumMaxFl and
        ' MinNumMinFl keep the junction Number (not the array index) where the current extreme was
        ' found.
        Dim minTemp As Single 'To store minimum temperature
        Dim CurTemp As Single 'To store current node temperature
        Dim MinNumMaxFl As Integer
        Dim MinNumMinFl As Integer
        ' maxnJ is the junction array index. maxnJL and minnJL pick the jctMsg suffix: 1 for
        ' inlet, 2 for outlet. If no temperature passes the filter, they stay 0 and jctMsg(0) is
        ' Nothing, so only the junction number is printed.
        Dim maxnJ As Integer
        Dim maxnJL As Integer
        Dim minnJL As Integer

        ' Elements 1 and 2 receive the translated Inlet and Outlet suffixes; element 0 is never
        ' assigned.
        Dim jctMsg(2) As String
        ' Both arrays are read with 1-based junction indexes in the loop below, so element 0 is
        ' not used.
        Dim GenJctData(GlobalDeclarations.MaxJctIndex) As Double
        Dim GenJctLamData(GlobalDeclarations.MaxJctIndex) As Double
        Dim GetUnvCalcs As Boolean = False

        ' Transient analyses return here and add nothing to the general output list.
        If GlobalDeclarations.FORMMDI.AnalysisType <> analysisTypeEnum.analysisTypeSteady Then
            Exit Sub
        End If

        'Parsing data so that the correct variable will be displayed in the output window
        jctMsg(1) = " " & (LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Inlet"))
        jctMsg(2) = " " & (LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Outlet"))

        ' Max starts at 0 and min at 1e10, so the first valid temperature becomes the minimum.
        ' Example: inlet temperatures 300 and 310 in stored units end with max 310 and min 300.
        maxTemp = 0
        minTemp = 10000000000.0#

        MinNumMaxFl = 1 'this is a flag use to set the joint to min/max
        MinNumMinFl = 1 'this is a flag use to set the joint to min/max
        'this will be done relative to outlet or inlet nodes
        'find which node is the minimum and the max

        If UseOutputFileOnly Then
            GetUnvCalcs = True
            Call GetJctOutputVars(GenJctData, CInt(OutputData.Vars.JctTemperature), "", 0, False, 0, GetUnvCalcs, OutputData.UnitType.ABSOLUTE, True)
            Call GetJctOutputVars(GenJctLamData, CInt(OutputData.Vars.JctTemperatureOut), "", 0, False, 0, GetUnvCalcs, OutputData.UnitType.ABSOLUTE, True)
        End If

        For maxnJ = 1 To GlobalDeclarations.MaxJctIndex
            'get node number data
            If GetUnvCalcs Then
                CurTemp = CSng(GenJctData(maxnJ))
            Else
                CurTemp = InOutJctTemp(maxnJ, "Inlet", False)
            End If
            ' Values not above GetSpecialOutputFlags(0, True) are skipped, so flagged entries
            ' never count as a minimum or maximum.
            If CurTemp > GetSpecialOutputFlags(0, True) Then
                If CurTemp > maxTemp Then
                    maxTemp = CurTemp
                    'note this could conflict with elevations
                    MinNumMaxFl = GlobalDeclarations.JctObj(maxnJ).Number
                    maxnJL = 1 'show it is the inlet node
                End If
                If CurTemp < minTemp Then
                    minTemp = CurTemp
                    MinNumMinFl = GlobalDeclarations.JctObj(maxnJ).Number
                    minnJL = 1 'show it is the inlet node
                End If
            End If

            ' The outlet is tested after the inlet of the same junction with strict comparisons.
            ' On a tie the inlet, and the earlier junction, keep the record.
            If GetUnvCalcs Then
                CurTemp = CSng(GenJctLamData(maxnJ))
            Else
                CurTemp = InOutJctTemp(maxnJ, "Outlet", False)
            End If
            If CurTemp > GetSpecialOutputFlags(0, True) Then
                If CurTemp > maxTemp Then
                    maxTemp = CurTemp
                    'note this could conflict with elevations
                    MinNumMaxFl = GlobalDeclarations.JctObj(maxnJ).Number
                    maxnJL = 2 'show it is the outlet node
                End If
                If CurTemp < minTemp Then
                    minTemp = CurTemp
                    MinNumMinFl = GlobalDeclarations.JctObj(maxnJ).Number
                    minnJL = 2 'show it is the outlet node
                End If
            End If

        Next maxnJ

        ' Conversion to the preferred temperature unit happens after the search, so all
        ' comparisons above use the stored unit.
        maxTemp = ConvertTemperature(maxTemp, "", CShort(ParameterData.PreferredUnits(CInt(ParameterData.UnitType.TEMP))))
        minTemp = ConvertTemperature(minTemp, "", CShort(ParameterData.PreferredUnits(CInt(ParameterData.UnitType.TEMP))))
        ' The two trailing arguments supply the formatted value with its unit and the junction
        ' number with its Inlet/Outlet suffix. The value's own magnitude is passed as both range
        ' bounds to FormattedNumber.
        GlobalDeclarations.FORMOutput.LST_GeneralOutput.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOVERALL_VALUES, "Maximum Static Temperature is xxxx at Junction yyyy", FormattedNumber(maxTemp, Math.Abs(maxTemp), Math.Abs(maxTemp), OutputData.Digits) & " " & GetCustomDisplayUnit(CShort(ParameterData.UnitType.TEMP), CShort(ParameterData.PreferredUnits(CInt(ParameterData.UnitType.TEMP)))), ToSTR(MinNumMaxFl) & jctMsg(maxnJL)))
        GlobalDeclarations.FORMOutput.LST_GeneralOutput.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOVERALL_VALUES, "Minimum Static Temperature is xxxx at Junction yyyy", FormattedNumber(minTemp, Math.Abs(minTemp), Math.Abs(minTemp), OutputData.Digits) & " " & GetCustomDisplayUnit(CShort(ParameterData.UnitType.TEMP), CShort(ParameterData.PreferredUnits(CInt(ParameterData.UnitType.TEMP)))), ToSTR(MinNumMinFl) & jctMsg(minnJL)))

    End Sub

    ''' <summary>
    ''' Copies the multi-scenario item indexes for the chosen summary grid into
    ''' RowIndexArray(1..NumItems) and returns the count. Steady and transient grid types share one
    ''' collection, and element 0 is left at 0. A grid type not listed leaves both ByRef arguments
    ''' unchanged.
    ''' </summary>
    Friend Sub GetMSRowIndexForSummary(ByRef LocalSummaryGrid As Output_Form.summarygridEnum, ByRef NumDataObjs As Integer, ByRef RowIndexArray() As Integer)
        'purpose: to fill the RowIndexArray and to return the number of data objects
        'when output from multiple scenarios is being displayed

        Dim J As Integer

        Select Case LocalSummaryGrid

            Case Output_Form.summarygridEnum.summarygridPump, Output_Form.summarygridEnum.summarygridPumpTrans
                NumDataObjs = MSPumpSumOutput.NumItems
                ReDim RowIndexArray(NumDataObjs)
                For J = 1 To NumDataObjs
                    RowIndexArray(J) = MSPumpSumOutput.item(J)
                Next J

            Case Output_Form.summarygridEnum.summarygridValve, Output_Form.summarygridEnum.summarygridValveTrans
                NumDataObjs = MSValveSumOutput.NumItems
                ReDim RowIndexArray(NumDataObjs)
                For J = 1 To NumDataObjs
                    RowIndexArray(J) = MSValveSumOutput.item(J)
                Next J

            Case Output_Form.summarygridEnum.summarygridHex, Output_Form.summarygridEnum.summarygridHexTrans
                NumDataObjs = MSHexSumOutput.NumItems
                ReDim RowIndexArray(NumDataObjs)
                For J = 1 To NumDataObjs
                    RowIndexArray(J) = MSHexSumOutput.item(J)
                Next J

            Case Output_Form.summarygridEnum.summarygridTank, Output_Form.summarygridEnum.summarygridTankTrans
                NumDataObjs = MSTankSumOutput.NumItems
                ReDim RowIndexArray(NumDataObjs)
                For J = 1 To NumDataObjs
                    RowIndexArray(J) = MSTankSumOutput.item(J)
                Next J
        End Select

    End Sub

    ''' <summary>
    ''' Same copy as GetMSRowIndexForSummary, but always taken from the slurry collection.
    ''' </summary>
    Friend Sub GetMSRowIndexForSlurry(ByRef NumDataObjs As Integer, ByRef RowIndexArray() As Integer)
        'purpose: to fill the RowIndexArray and to return the number of data objects
        'when output from multiple scenarios is being displayed


        Dim J As Integer

        NumDataObjs = MSSlurryOutput.NumItems
        ReDim RowIndexArray(NumDataObjs)
        For J = 1 To NumDataObjs
            RowIndexArray(J) = MSSlurryOutput.item(J)
        Next J
    End Sub

    ''' <summary>
    ''' SetupOutput True creates the tab and rebuilds grid 3. False rewrites the text of rows
    ''' 1..NumItems in place, so that grid must already hold those rows and columns. TimeStep -1
    ''' means a steady result; any other value puts that time in the corner cell.
    ''' </summary>
    Private Sub DispGenVlvData(Optional ByRef SetupOutput As Boolean = True, Optional ByRef TimeStep As Integer = -1)

        'display general Valve Results

        Dim ValveGridLine As String
        Dim I As Integer
        Dim J As Integer
        Dim NumValveSumItems As Integer = 0
        Dim ValveGridIndex() As Integer
        Dim VSO_GridParams() As String
        Dim unitIndex As Integer
        Dim LocalUseCustomColors As Boolean
        Dim UseCustomBackColors As Boolean
        Dim IDArr() As Integer
        Dim XLarray As List(Of StringBuilder)
        Dim MaxVal As Double
        Dim Minval As Double
        Dim GrdIndex As Integer
        Dim SumGridIndex As Integer = 0
        Dim ValveGrid As Output_Form.SummaryGrid
        Dim ValveSubTotalIndex As Integer
        Dim myrow As Row
        Dim ValveTabPage As AFTTabPage

        ' Multi-scenario display turns on both scenario back colors and custom colors for value
        ' lookup. Output-file-only mode turns on only the latter, which is passed to the value and
        ' row-label routines.
        If ComponentData.OutputData.MultiScenDisplay = MultiScenarioOptionEnum.MultiScenNone Then
            LocalUseCustomColors = False
            UseCustomBackColors = False
        Else
            LocalUseCustomColors = True
            UseCustomBackColors = True
        End If

        If UseOutputFileOnly Then LocalUseCustomColors = True

        ' Returning here also skips the transient tab handling at the end of the routine.
        If MSValveSumOutput.NumItems = 0 Then
            Exit Sub
        End If


        ' With no configured parameters, the whole grid block is skipped and only the transient
        ' check below runs.
        If OutputData.NumValveSumParamsUsed <> 0 Then

            GlobalDeclarations.FORMMDI.displayStatus("Preparing Output -- Valve Results")


            ' DoEvents lets the status text repaint before the long fill begins.
            System.Windows.Forms.Application.DoEvents()


            ReDim VSO_GridParams(OutputData.NumValveSumParamsUsed)
            ReDim IDArr(OutputData.NumValveSumParamsUsed)

            ' After the loop, SumGridIndex equals NumValveSumParamsUsed. Grid column J shows
            ' parameter IDArr(J) in units VSO_GridParams(J), and each display-order entry records
            ' its column. Column 0 holds the row label.
            For I = 1 To OutputData.NumValveSumParamsUsed
                SumGridIndex = SumGridIndex + 1
                IDArr(SumGridIndex) = OutputData.DisplayOrderValveSum(I).ParamID
                VSO_GridParams(SumGridIndex) = OutputData.DisplayOrderValveSum(I).OutputDisplayUnits
                OutputData.DisplayOrderValveSum(I).GridColumn = SumGridIndex
            Next I


            NumValveSumItems = MSValveSumOutput.NumItems
            If NumValveSumItems = 0 Then
                Exit Sub
            End If
            ReDim ValveGridIndex(NumValveSumItems)
            For I = 1 To NumValveSumItems
                ValveGridIndex(I) = MSValveSumOutput.item(I)
            Next I

            ValveSubTotalIndex = NumValveSumItems + 1

            If NumValveSumItems = 0 Then
                Exit Sub
            End If
            'array holds XL characters

            XLarray = New List(Of StringBuilder)

            For I = 0 To NumValveSumItems
                XLarray.Add(New System.Text.StringBuilder)
            Next I

            ' Each parameter fetches values for all rows at once, then appends one cell plus a tab
            ' to every row. Example: with 2 parameters and 3 valves, builder 1 ends as
            ' "a1<tab>b1<tab>".
            For J = 1 To SumGridIndex
                If ComponentData.ValveSumOutputParams(IDArr(J)).TextOnlyOutput Then
                    ' The array is declared inside the branch, so each column starts with a fresh
                    ' array sized 0..NumValveSumItems.
                    Dim outputValues(NumValveSumItems) As String
                    GetValveSumTextOnlyVars(NumValveSumItems, ValveGridIndex, outputValues, IDArr(J), -1, -1)
                    For I = 1 To NumValveSumItems
                        XLarray(I).Append(outputValues(I)).Append(vbTab)
                    Next I
                Else
                    Dim outputValues(NumValveSumItems) As Double
                    GetValveSumOutputVars(NumValveSumItems, ValveGridIndex, outputValues, IDArr(J), VSO_GridParams(J), -1, True, TimeStep, LocalUseCustomColors)
                    ' The column-wide minimum and maximum absolute values are passed to
                    ' FormattedNumber, so every cell in the column is formatted against the same
                    ' range.
                    Call CommonNumbers.Find_MaxMin_AbsoluteValues_In_Array(outputValues, NumValveSumItems, Minval, MaxVal)
                    For I = 1 To NumValveSumItems
                        ' Values above the special-flag threshold are formatted as numbers; the
                        ' rest are replaced by their special output text.
                        If outputValues(I) > GetSpecialOutputFlags(0, True) Then
                            XLarray(I).Append(FormattedNumber(CDbl(outputValues(I)), Minval, MaxVal, ComponentData.OutputData.Digits)).Append(vbTab)
                        Else
                            XLarray(I).Append(GetSpecialOutputText(outputValues(I))).Append(vbTab)
                        End If
                    Next I
                End If
            Next J
            Err.Clear()

            ' The tab name "Valve_Summary" is the key later used by RemoveTabFromTabStrip.
            If SetupOutput Then
                'add extra tab
                With GlobalDeclarations.FORMOutput.TAB_GeneralOutput
                    ValveTabPage = New AFTTabPage
                    With ValveTabPage
                        .Name = "Valve_Summary"
                        .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupVALVE_INFO, "Valve Summary")
                        .Tag = GlobalDeclarations.FORMOutput.GridTagSummary(3)
                        .Controls.Add(GlobalDeclarations.FORMOutput.GRDLST_Summary(3))
                        .BackColor = System.Drawing.SystemColors.Control
                    End With
                    .TabPages.Add(ValveTabPage)
                End With
            End If

            ValveGrid = GlobalDeclarations.FORMOutput.GRDLST_Summary(3)
            If SetupOutput Then
                ValveGrid.Visible = False
                ValveGrid.Clear()
                ValveGrid.Tag = GlobalDeclarations.FORMOutput.GridTagSummary(3)
                ValveGrid.Dock = System.Windows.Forms.DockStyle.Fill
                ValveGrid.InitAFTGrid(GlobalDeclarations.FORMOutput.Name, True)

                GrdIndex = 0
                ValveGrid.Rows = 1
                ValveGrid.Cols = SumGridIndex + 1
            End If

            For I = 1 To NumValveSumItems
                If SetupOutput Then
                    ' Each row is its label with special-condition symbol, a tab, and then the
                    ' accumulated cells.
                    ValveGridLine = GetRowTextWithSpclCondSymbol(ComponentData.objtypesEnum.objtypeValveSummary, I, LocalUseCustomColors, TimeStep) & vbTab & XLarray(I).ToString
                    myrow = ValveGrid.AddItem(ValveGridLine)
                    Call ValveGrid.InitCellDataStructForRow(I)

                Else
                    ValveGrid.Row = I
                    ValveGrid.RowSel = I
                    ValveGrid.Col = 0
                    ValveGrid.ColSel = SumGridIndex
                    ValveGrid.Clip = GetRowTextWithSpclCondSymbol(ComponentData.objtypesEnum.objtypeValveSummary, I, LocalUseCustomColors, TimeStep) & vbTab & XLarray(I).ToString
                End If

                'edit modify to store scenario on grid
                ValveGrid.RowData(I) = MSValveSumOutput.CurrentScenarioObjIndex(I)

                'RowData Structure
                'ScenarioIndexn
            Next I

            'change the row color of the MS lines
            For I = 1 To NumValveSumItems
                ' Only columns 1..SumGridIndex are colored: the scenario color in multi-scenario
                ' mode, white otherwise. Column 0 is left as is.
                If UseCustomBackColors Then
                    'change the row color of the MS lines
                    Call CommonControls.SetGridCellColor(GlobalDeclarations.FORMOutput.GRDLST_Summary(3), MSOutputScenarioColor(MSValveSumOutput.MSOutScenIndex(I)), I, 1, I, SumGridIndex)
                Else
                    Call CommonControls.SetGridCellColor(GlobalDeclarations.FORMOutput.GRDLST_Summary(3), Color.White, I, 1, I, SumGridIndex)
                End If
                ' When a row's scenario index in RowData differs from the previous row's, the row
                ' becomes a subtotal row with a top border, separating scenario groups. Example:
                ' RowData 1,1,2 gives borders on rows 1 and 3, because GrdIndex starts at 0.
                If UseCustomBackColors Then
                    If GrdIndex <> ValveGrid.RowData(I) Then
                        ValveGrid.OutlineCol = 0
                        ValveGrid.OutlineBar = C1.Win.C1FlexGrid.Classic.OutlineBarSettings.Simple
                        ValveGrid.IsSubtotal(I) = True
                        Call ValveGrid.DrawTopBorder(I, 0, I, SumGridIndex, 1)
                    Else
                        ValveGrid.IsSubtotal(I) = False
                    End If
                    GrdIndex = CInt(ValveGrid.RowData(I))
                End If
            Next I
            'remove grid if only has one row
            If ValveGrid.Rows = 1 Then
                'remove tab if no output was generated
                CommonControls.RemoveTabFromTabStrip(GlobalDeclarations.FORMOutput.TAB_GeneralOutput, "Valve_Summary")
                ' Leaving here also skips the transient branch at the end.
                Exit Sub
            End If

            ' The corner cell reads "Jct" for steady results. For a time step it holds three
            ' lines: "Time:", the time text and "Jct".
            ValveGrid.Row = 0 : ValveGrid.Col = 0
            If TimeStep < 0 Then
                ValveGrid.Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Jct")
            Else
                'add the time into the top left corner
                ValveGridLine = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Time") & ":"
                ValveGridLine = ValveGridLine & vbCrLf & GlobalDeclarations.FORMOutput.CurrentTimeText(TimeStep, False)
                ValveGridLine = ValveGridLine & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Jct")
                ValveGrid.Text = ValveGridLine
            End If

            For J = 1 To SumGridIndex
                ValveGrid.Col = J : ValveGrid.Row = 0


                ' Headers are written only on setup: single-line when WrapHeaders is 0, three-line
                ' otherwise. The update path leaves them untouched.
                If ((SetupOutput And OutputData.WrapHeaders = 0)) Then
                    ValveGrid.Text = (ComponentData.ValveSumOutputParams(IDArr(J)).HeaderText(VSO_GridParams(J)))
                Else
                    If SetupOutput Then ValveGrid.Text = (ComponentData.ValveSumOutputParams(IDArr(J)).HeaderText3Lines(VSO_GridParams(J)))
                End If

                ' Sizing after the header text is set makes the width fit both the header and the
                ' data.
                ValveGrid.AutoSizeCol(J)

                'pick the right justifier
                If ComponentData.ValveSumOutputParams(IDArr(J)).TextOnlyOutput = False Then
                    ' Numeric columns are right-aligned and text-only columns left-aligned.
                    Call CommonControls.SetGridColAlignment(GlobalDeclarations.FORMOutput.GRDLST_Summary(3), C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, J, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                Else
                    Call CommonControls.SetGridColAlignment(GlobalDeclarations.FORMOutput.GRDLST_Summary(3), C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, J, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                End If

                With ComponentData.ValveSumOutputParams(IDArr(J))
                    ' ColData keeps the unit index for each column, or -1 when the parameter has
                    ' no unit type.
                    If .UnitType >= 0 Then
                        unitIndex = GetUnitIndex(.UnitType, VSO_GridParams(J))
                    Else
                        unitIndex = -1
                    End If
                End With

                'edit modify to store column unit type
                'RowData Structure
                'ColumnUnitType
                ValveGrid.ColData(J) = unitIndex
            Next J

            If SetupOutput Then

                ' The label column is left-aligned in multi-scenario mode and centered otherwise.
                If UseCustomBackColors Then
                    Call CommonControls.SetGridColAlignment(GlobalDeclarations.FORMOutput.GRDLST_Summary(3), C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, 0, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
                Else
                    'center header
                    Call CommonControls.SetGridColAlignment(GlobalDeclarations.FORMOutput.GRDLST_Summary(3), C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom, 0, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
                End If

            End If

            If UseCustomBackColors Then
                'widen the first column by 20 beyond its auto size
                ValveGrid.AutoSizeCol(0) : ValveGrid.ColWidth(0) = ValveGrid.ColWidth(0) + 20
            Else
                ValveGrid.AutoSizeCol(0)
            End If
            ' Row and Col set to -1 clear the current cell; TopRow and LeftCol scroll back to the
            ' first data cell.
            ValveGrid.Row = -1

            ValveGrid.Col = -1
            'move back to the top
            ValveGrid.TopRow = 1
            ValveGrid.LeftCol = 1
            ValveGrid.Visible = True

            ' This only drops the local reference; the grid stays on the form.
            ValveGrid = Nothing

        End If

        ' The transient valve tab is built only for XTS transient runs without solver error, and
        ' only on setup. Other analysis types, or a solver error, remove the "Valve_Transient"
        ' tab.
        If GlobalDeclarations.FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS And TransientSolverError = SolverErrorEnum.NO_ERRORS Then
            If SetupOutput Then

                Call DispGenVlvTransientData()

            End If
        Else
            'remove TRANSIENT Valve tab if no output was generated
            CommonControls.RemoveTabFromTabStrip(GlobalDeclarations.FORMOutput.TAB_GeneralOutput, "Valve_Transient")
        End If

    End Sub


End Module
