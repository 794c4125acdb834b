Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.IO
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTab
Imports DevExpress.XtraVerticalGrid
Imports GridRows = DevExpress.XtraVerticalGrid.Rows
Imports System.Drawing.Printing
Imports C1.Win.C1FlexGrid.Classic
Imports System.Text

Partial Module SolveMod

#Region "Solve Preparation Section"

    ''' <summary>
    ''' Ensure that all pipe items are 'properly oriented' such that the first junction is on the left
    ''' of the pipe icon and the second is on the right.
    ''' </summary>
    Private Sub SetPipeOrientation()
        Dim PipeIndex As Integer

        ' Pipe objects are indexed from 1.
        For PipeIndex = 1 To MaxPipeIndex
            PipeObj(PipeIndex).SetPipeOrientation()
        Next

    End Sub

#End Region

#Region "Display Section"
    ''' <summary>
    ''' Prepare or update PFA output.
    ''' </summary>
    ''' <param name="SetupOutput">If true, make output tab.  If false, update existing results.</param>
    ''' <remarks></remarks>
    Private Sub DispGenPFAData(Optional ByRef SetupOutput As Boolean = True, Optional ByRef TimeStep As Integer = -1)

        'Create the pulsation summary tab
        FORMMDI.displayStatus("Preparing Output -- PFA Results")
        ' DoEvents lets the status text repaint before the output is built.
        Application.DoEvents()
        If SetupOutput Then
            With FORMOutput.TAB_GeneralOutput
                Dim xtpPSV As New AFTTabPage
                With xtpPSV
                    .Name = "Pulsation_Summary"
                    .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Pulsation Summary")
                    .Tag = "Pulsation Summary"
                    .Controls.Add(FORMOutput.LST_PFA)
                    .BackColor = SystemColors.Control
                End With
                FORMOutput.LST_PFA.Dock = DockStyle.Fill
                .TabPages.Add(xtpPSV)
            End With
        End If

    End Sub

    ''' <summary>
    ''' Prepare or update pump output.  All pump summary data begins in 
    ''' column one of the grid and is followed by transient data.  If the
    ''' solution was steady-state, nothing else is needed.  If transient, the
    ''' function adds the appropriate transient data to the page.
    ''' </summary>
    ''' <param name="SetupOutput">If true, make output tab.  If false, update existing results.</param>
    ''' <remarks>Creation of Pump Data Table</remarks>
    Private Sub DispGenPumpData(Optional ByRef SetupOutput As Boolean = True, Optional ByRef TimeStep As Integer = -1)

        Dim NumStr As Integer
        Dim LoopCtr As Integer
        Dim rowindex1 As Integer
        Dim Integer1 As Integer
        Dim Index1 As Integer
        Dim ColIndexOut As Integer 'The unit index stored with the output parameter column
        Dim PumpSumParam() As pumpsumOutputEnum
        Dim UnitLabel() As String
        Dim NumPumpSumParamsUsed As Integer = 0 'the number of pumpsum output parameters to be displayed
        Dim DispVisc As Boolean 'Indicates if pump dispersion/viscous corrections are available
        Dim ShowSpecialCond As Boolean 'Color and subtotal the rows by scenario
        Dim DoMultiScen As Boolean
        Dim PreviousScenID As Integer
        Dim DataIndex() As Integer
        If OutputData.MultiScenDisplay = 0 Then
            DoMultiScen = False
            ShowSpecialCond = False
        Else
            DoMultiScen = True
            ShowSpecialCond = True
        End If
        If UseOutputFileOnly Then
            ' Reading from the output file forces multi-scenario data retrieval, but it does not
            ' turn on the scenario colours or subtotals.
            DoMultiScen = True
        End If

        ' Exiting here, before TransientOutput, means an existing Pump_Transient tab is not
        ' removed when the model has no pumps.
        If NumberOfComponentTypes(objtypesEnum.objtypePump) = 0 Then Exit Sub

        'Output Scenario Color
        Dim ScenColor As Color

        With OutputData
            If .NumPumpSumParamsUsed = 0 Then
                GoTo TransientOutput
            End If

            FORMMDI.displayStatus("Preparing Output -- Pump Results")
            Application.DoEvents()

            UpdateViscConst(True)

            'see if any pumps have visc corrections
            DispVisc = ViscousPumpCorrectionsExist()
            ' The arrays are sized to the full configured count because the filtered count can
            ' only be equal or smaller. Index 0 is unused.
            ReDim PumpSumParam(.NumPumpSumParamsUsed)
            ReDim UnitLabel(.NumPumpSumParamsUsed)

            For Index1 = 1 To .NumPumpSumParamsUsed
                Dim ParamID As Integer = .DisplayOrderPumpSum(Index1).ParamID
                ' These three parameters get a grid column only when viscous corrections exist.
                ' Otherwise GridColumn 0 marks the parameter as not shown, so the local count can
                ' end up smaller than OutputData's.
                If ParamID = OutputParamNamesEnum.pumpTDH_col OrElse ParamID = OutputParamNamesEnum.pumpEff_col OrElse ParamID = OutputParamNamesEnum.pumpPower_col Then
                    If DispVisc Then
                        NumPumpSumParamsUsed += 1
                        PumpSumParam(NumPumpSumParamsUsed) = CType(.DisplayOrderPumpSum(Index1).ParamID, pumpsumOutputEnum)
                        UnitLabel(NumPumpSumParamsUsed) = .DisplayOrderPumpSum(Index1).OutputDisplayUnits
                        .DisplayOrderPumpSum(Index1).GridColumn = NumPumpSumParamsUsed
                    Else
                        .DisplayOrderPumpSum(Index1).GridColumn = 0
                    End If
                Else
                    NumPumpSumParamsUsed += 1
                    PumpSumParam(NumPumpSumParamsUsed) = CType(.DisplayOrderPumpSum(Index1).ParamID, pumpsumOutputEnum)
                    UnitLabel(NumPumpSumParamsUsed) = .DisplayOrderPumpSum(Index1).OutputDisplayUnits
                    .DisplayOrderPumpSum(Index1).GridColumn = NumPumpSumParamsUsed
                End If
            Next Index1

            NumStr = MSPumpSumOutput.NumItems
            If NumStr = 0 Then
                ' This jump goes past the TransientOutput label, so no transient tab is added or
                ' removed when there are no pump rows.
                GoTo ExitSub
            End If

            ReDim DataIndex(NumStr)
            For rowindex1 = 1 To NumStr
                DataIndex(rowindex1) = MSPumpSumOutput(rowindex1)
            Next rowindex1

            ' Example: 4 pumps need 5 grid rows, one of them for the header.
            Integer1 = NumStr + 1 'Room for column headers
            If Integer1 <= 1 Then GoTo ExitSub

            With FORMOutput.GRDLST_Summary(1)
                .SuspendLayout()
            End With

            'Need to combine each of the rows into a single row and populate the
            'grids
            Dim tempSB As StringBuilder
            Dim pumpSB As List(Of StringBuilder)

            pumpSB = New List(Of StringBuilder)

            ' Builders run from index 0 so they can be indexed by grid row. Index 0 (the header
            ' row) is never filled.
            For rowindex1 = 0 To NumStr
                'create a list of stringBuilder to hold the pump output text
                tempSB = New StringBuilder
                pumpSB.Add(tempSB)
            Next rowindex1

            If OutputData.ShowResultsDiagCol = DrawingResultsEnum.Tabbed Then
                For rowindex1 = 1 To NumStr
                    ' The leading tab leaves the diagram column (column 1) empty so the data
                    ' starts after it. The "Show" text is written into that column later.
                    pumpSB(rowindex1).Append(vbTab)
                Next rowindex1
            End If

            For LoopCtr = 1 To NumPumpSumParamsUsed
                If PumpSumOutputParams(PumpSumParam(LoopCtr)).TextOnlyOutput Then
                    ' TextData is sized 0 to NumStr to match DataIndex. Index 0 is not used.
                    Dim TextData(NumStr) As String
                    GetPumpSumTextOnlyVars(NumStr, DataIndex, TextData, PumpSumParam(LoopCtr), 0)
                    For rowindex1 = 1 To NumStr
                        pumpSB(rowindex1).Append(TextData(rowindex1)).Append(vbTab)
                    Next rowindex1
                Else
                    Dim Data(NumStr) As Double

                    Dim bolWithUnitLabel As Boolean = True 'output file will always have a unit in the header of a param
                    GetPumpSumOutputVars(NumStr, DataIndex, Data, PumpSumParam(LoopCtr), UnitLabel(LoopCtr), 0, DispVisc, bolWithUnitLabel, TimeStep, DoMultiScen)

                    Dim MinVal As Double, MaxVal As Double
                    ' Each column's absolute min and max are passed to FormattedNumber so that
                    ' every row in the column is formatted the same way.
                    CommonNumbers.Find_MaxMin_AbsoluteValues_In_Array(Data, NumStr, MinVal, MaxVal)
                    For rowindex1 = 1 To NumStr
                        ' Values at or below the special-flag threshold are codes rather than
                        ' results, and are shown as their text instead of as a number.
                        If Data(rowindex1) > GetSpecialOutputFlags() Then
                            pumpSB(rowindex1).Append(FormattedNumber(Data(rowindex1), MinVal, MaxVal, OutputData.Digits)).Append(vbTab)
                        Else
                            pumpSB(rowindex1).Append(GetSpecialOutputText(Data(rowindex1))).Append(vbTab)
                        End If
                    Next rowindex1
                End If
            Next LoopCtr

            Err.Clear()

            'Create the tab page for the pump summary grid
            If SetupOutput Then
                With FORMOutput.TAB_GeneralOutput
                    Dim xtpPump As New AFTTabPage
                    With xtpPump
                        .Name = "Pump_Summary"
                        .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Pump Summary")
                        .Tag = FORMOutput.GridTagSummary(1)
                        .Controls.Add(FORMOutput.GRDLST_Summary(1))
                        FORMOutput.GRDLST_Summary(1).Editable = EditableSettings.flexEDKbdMouse
                        .BackColor = SystemColors.Control
                    End With
                    .TabPages.Add(xtpPump)
                End With
            End If

            With FORMOutput.GRDLST_Summary(1)
                If SetupOutput Then
                    ' The grid stays hidden while it is rebuilt and is shown again at the end.
                    .Visible = False
                    .Clear()
                    .Tag = FORMOutput.GridTagSummary(1)
                    .Dock = DockStyle.Fill
                    .InitAFTGrid(FORMOutput.Name, True)
                    PreviousScenID = 0
                    .Rows = Integer1
                    ' Column 0 holds the junction and scenario text, and the numeric value of
                    ' ShowResultsDiagCol is added as the count of diagram columns. For example, 5
                    ' parameters with one diagram column gives 7 columns.
                    .Cols = NumPumpSumParamsUsed + 1 + OutputData.ShowResultsDiagCol
                End If

                For rowindex1 = 1 To NumStr

                    If SetupOutput Then
                        'need to put the first column placeholders for subtotaling
                        'and display conditioning
                        pumpSB(rowindex1).Insert(0, GetRowTextWithSpclCondSymbol(ComponentData.objtypesEnum.objtypePumpSummary, rowindex1, DoMultiScen, TimeStep) & vbTab)

                        ' The tab-delimited row text fills columns 0 to Cols-1, so the number of
                        ' tabs in each builder must match the column count set above.
                        .Cell(CellPropertySettings.flexcpText, rowindex1, 0, rowindex1, .Cols - 1) = pumpSB(rowindex1).ToString

                        .InitCellDataStructForRow(rowindex1)
                    Else
                        'need to build up the htm w/ the extra column placeholders. 
                        .Row = rowindex1 : .RowSel = rowindex1 : .Col = 0 : .ColSel = NumPumpSumParamsUsed + OutputData.ShowResultsDiagCol
                        ' The update path does not reset Rows or Cols, so it relies on the grid
                        ' still having the rows and columns built during setup. Clip fills the
                        ' selection from the tab-delimited text, starting at column 0.
                        .Clip = GetRowTextWithSpclCondSymbol(ComponentData.objtypesEnum.objtypePumpSummary, rowindex1, DoMultiScen, TimeStep) & vbTab & pumpSB(rowindex1).ToString
                    End If


                    'Set subtotal row data
                    .RowData(rowindex1) = MSPumpSumOutput.CurrentScenarioObjIndex(rowindex1)
                Next rowindex1

                'Color the pump output rows to match the results diagrams.
                For rowindex1 = 1 To NumStr

                    If ShowSpecialCond Then
                        'Color the data to match the colors of the diagram.
                        ScenColor = MSOutputScenarioColor(MSPumpSumOutput.MSOutScenIndex(rowindex1))
                        ' Only the data columns are coloured. Column 0 keeps the styling set for
                        ' the subtotal and outline column.
                        CommonControls.SetGridCellColor(FORMOutput.GRDLST_Summary(1), ScenColor, rowindex1, 1, rowindex1, NumPumpSumParamsUsed + OutputData.ShowResultsDiagCol)
                    Else
                        CommonControls.SetGridCellColor(FORMOutput.GRDLST_Summary(1), Color.White, rowindex1, 1, rowindex1, NumPumpSumParamsUsed + OutputData.ShowResultsDiagCol)
                    End If

                    'Set capability to draw boarders and subtotal 
                    If ShowSpecialCond Then
                        ' PreviousScenID starts at 0, so the first row begins a subtotal group
                        ' unless its scenario index is 0. Each change of scenario index starts a
                        ' new group with a top border.
                        If PreviousScenID <> .RowData(rowindex1) Then
                            .OutlineCol = 0 : .OutlineBar = OutlineBarSettings.flexOutlineBarSimple
                            .IsSubtotal(rowindex1) = True
                            .DrawTopBorder(rowindex1, 0, rowindex1, NumPumpSumParamsUsed + OutputData.ShowResultsDiagCol)
                        Else
                            .IsSubtotal(rowindex1) = False
                        End If
                        PreviousScenID = CInt(.RowData(rowindex1))
                    End If
                Next rowindex1

                ' A grid with only the header row has no pump rows, so the tab is removed instead
                ' of being shown empty.
                If .Rows = 1 Then
                    'Remove the pump summary tab
                    RemoveTabFromTabStrip(FORMOutput.TAB_GeneralOutput, "Pump_Summary")
                    .ResumeLayout()

                    GoTo ExitSub
                End If

                .Row = 0 : .Col = 0
                ' A negative TimeStep means no time step was given, so the corner header shows
                ' only "Jct". Otherwise the time is shown above it.
                If TimeStep < 0 Then
                    .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Jct")
                Else
                    .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Time") & ":" & vbCrLf & FORMOutput.CurrentTimeText(TimeStep, False) & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Jct")
                End If

                'Writes the column headers
                For LoopCtr = 1 To NumPumpSumParamsUsed
                    ' Parameter columns are shifted right by one when the diagram column is
                    ' present.
                    .Col = LoopCtr + OutputData.ShowResultsDiagCol : .Row = 0
                    ' Single-line headers are used only on update with wrapping off. Setup always
                    ' writes three-line headers.
                    If SetupOutput = False And OutputData.WrapHeaders = 0 Then
                        .Text = PumpSumOutputParams(PumpSumParam(LoopCtr)).HeaderText(UnitLabel(LoopCtr))
                    Else
                        .Text = PumpSumOutputParams(PumpSumParam(LoopCtr)).HeaderText3Lines(UnitLabel(LoopCtr))
                    End If
                    .AutoSizeCol(.Col)
                    If Not PumpSumOutputParams(PumpSumParam(LoopCtr)).TextOnlyOutput Then
                        CommonControls.SetGridColAlignment(FORMOutput.GRDLST_Summary(1), C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, .Col)
                    Else
                        CommonControls.SetGridColAlignment(FORMOutput.GRDLST_Summary(1), C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, .Col)
                    End If
                    With PumpSumOutputParams(PumpSumParam(LoopCtr))
                        If .UnitType >= 0 Then
                            ColIndexOut = GetUnitIndex(.UnitType, UnitLabel(LoopCtr))
                        Else
                            ColIndexOut = -1
                        End If
                    End With
                    ' Each column stores its unit index, or -1 when the parameter has no unit
                    ' type, for use with this output column.
                    .ColData(.Col) = ColIndexOut
                Next LoopCtr

                'Label the output colors.
                If OutputData.ShowResultsDiagCol <> DrawingResultsEnum.DoNotShowResults Then
                    .Col = 1 : .Row = 0
                    If SetupOutput = False And OutputData.WrapHeaders = 0 Then
                        .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Results Diagram")
                    Else
                        .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Results") & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Diagram")
                    End If

                    For rowindex1 = 1 To NumStr
                        .TextMatrix(rowindex1, .Col) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Show")
                    Next rowindex1

                    CommonControls.SetGridColAlignment(FORMOutput.GRDLST_Summary(1), C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter, .Col, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
                    ' The diagram column has no units, so it is marked -1 like unitless
                    ' parameters.
                    .ColData(.Col) = -1
                    .AutoSizeCol(.Col)
                    .ColWidth(.Col) = .ColWidth(.Col) + 10
                    .ShowButtons = C1.Win.C1FlexGrid.ShowButtonsEnum.Always
                Else
                    ' Buttons are shown at all times only when the diagram column exists;
                    ' otherwise they appear only while editing.
                    .ShowButtons = C1.Win.C1FlexGrid.ShowButtonsEnum.WhenEditing
                End If

                If SetupOutput Then
                    If ShowSpecialCond Then
                        CommonControls.SetGridColAlignment(FORMOutput.GRDLST_Summary(1), C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, 0, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
                    Else
                        CommonControls.SetGridColAlignment(FORMOutput.GRDLST_Summary(1), C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom, 0, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
                    End If
                End If
                If ShowSpecialCond Then
                    .AutoSizeCol(0)
                    .ColWidth(0) = .ColWidth(0) + 20 'Need extra length for height control appearing
                Else
                    .AutoSizeCol(0)
                End If

                ' Clearing Row and Col leaves no cell selected, and the view scrolls back to the
                ' first data cell.
                .Row = -1 : .Col = -1
                .TopRow = 1 : .LeftCol = 1
                .Visible = True
                .ResumeLayout()
            End With

        End With

' This point is also reached when no steady pump parameters are selected, so transient handling
' still runs.
TransientOutput:
        'Only display transient pump output if the model was transient and
        'the solver encountered no major errors.
        'If the solver has a transient error we delete the transient tab
        'so as not to confuse the user.
        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS And TransientSolverError = SolverErrorEnum.NO_ERRORS Then
            ' On update the existing transient tab is left as it is; it is only built during
            ' setup.
            If SetupOutput Then
                DispGenPumpTransientData()
            End If
        Else
            RemoveTabFromTabStrip(FORMOutput.TAB_GeneralOutput, "Pump_Transient")
        End If

ExitSub:

    End Sub

#End Region

#Region "Core Pipeline"
#End Region

End Module
