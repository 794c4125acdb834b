Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Text

Partial Module SolveMod
    Private Const LEFT_TO_RIGHT As Integer = 1
    Private Const RIGHT_TO_LEFT As Integer = 2
    Private Const NEITHER As Integer = 4
    Private LastDisplayTime As Single
    'Added to evaluate with objective function
    Private FlowAtEqnJct() As Single
    'New tolerances
    Private Pressure_Tol_Factor_Abs As Single
    Private Flow_Tol_Factor_Abs As Single

    'Common to this module and the temperature/enthalpy module:
    Friend AbsTemperatureEnthalpyTolerance As Single 'Average temperature/enthalpy change that defines converged solution
    Friend RelTemperatureEnthalpyTolerance As Single 'The tolerance ratio (current change)/(original change)

    Private AbsFlowTolerance As Single
    Private RelFlowTolerance As Single
    Private AbsPressureTolerance As Single
    Private RelPressureTolerance As Single

    Friend P_Exit() As Single        'pressure at exit of system

    'SpecialJctsInModel is true if ANY operable special junctions are in the model
    Private SpecialJctsInModel As Boolean

    'Holds both Temperature (watch out) (K) and Enthalpy (Btu/lb)
    Friend Temperature_InFlowPipe() As Double
    Private C_System(,) As Double 'Holds Direct Method Results
    Friend Mw_Prop() As Single
    Friend Temp_Prop() As Integer

    Private RefTemp() As Single
    Private RefEnthalpy() As Single

    'Traps damping in rare case that a site gets into instability
    Private MaxTemperatureLimit, MinTemperatureLimit As Double 'Limits on pipe temperature
    Friend MaxPressureLimit As Double
    Friend MinPressureLimit As Double
    Friend IgnoreTPLimits As Boolean 'Whether limits on temperature and pressure are used

    Friend JctFluidSource() As Boolean

    Friend History() As HistoryInfo

    Friend SolverError As SolverErrorEnum 'error code if solver fails
    Friend RunCompleteFlag As Integer 'Used to set the Transient Status variable
    Friend RunTerminatedTimeStep As Integer 'The Time Step number when the run was terminated
    Friend RunTerminatedTime As Single 'The time (seconds) when the run was terminated

    Friend G As Single
    Friend DT_In() As Single
    Friend DT_Out() As Single
    Friend KPipe_In() As Single
    Friend KPipe_Out() As Single
    Friend DP_In() As Single
    Friend DP_Out() As Single
    Friend HistoryNumber As Integer

    Friend JctIndexFromRow() As Integer 'Mapping from jacobian column/row to jct index
    Friend PipeIndexFromRow() As Integer 'Mapping from jacobian column to pipe index
    Friend PipeTagArray() As Integer  'Storage place to save pipe tags for the pipes in problem, generic naming
    Friend JctTagArray() As Integer  'Storage place to save jct tags for the jcts in problem, generic naming

    Private maxIter As Integer
    Private diameter() As Double
    Private NEQNS As Short
    Friend JctConstant(,) As Single
    Private JctNumOfEqn() As Integer
    Friend KLJ_UpJctFlowPositive() As Single
    Friend KLJ_UpJctFlowNegative() As Single
    Friend KLJ_DownJctFlowPositive() As Single
    Friend KLJ_DownJctFlowNegative() As Single
    Private UserRelax As Integer
    Private FlowRelax, PressureRelax As Single
    Friend StartDateAndTime As String 'Puts date at beginning of output boxes
    Private VersionRunForArchive As String
    Friend ProtectCheckTime As Single
    Private Exec_Time As Single
    Private TotalOptimizationCalls As Integer 'For optimization convergence archiving
    Friend TotalPIterations As Integer
    Friend TotalTHIterations As Integer
    Friend TotalCIterations As Integer
    Friend TotalFlowIterations As Integer
    Private NumSpecialValveChange As Integer
    Private SpecialValveChange() As String 'Keeps track of special valve changes to archive
    Private JctAlreadyChecked() As Integer

    Private NumToppingJcts As Integer 'Keeps track of how many jcts are set during this run
    Private ToppingJctIndex() As Integer 'Holds jct indices
    Private SetToppingJctIndex() As Integer 'Temporarily holds those jct indices set already in this iteration
    Private SetToppingPres() As Double
    Friend SolverCancelFlag As Boolean
    Friend ErrorTrap As Boolean 'Exposed to cause the ErrorTrap procedure to be called
    Friend CurrentOptimizationStatus As Integer 'Exposed the (potentially) current status of an optimization
    Friend MultiScenarioOutputWarningExists As Boolean

    'CODE FOR MATLIB 9/9/02
    Friend Const JCON As Double = 25036.849038259825
    Friend Const pCon As Double = 0.0002158399718807119
    Friend Const RCON As Double = 5.40395279239963
    Friend Const CV_TO_CdA As Double = 0.00018279880617578758
    ''' <summary>
    ''' Pressure values paired with this label are in pascals, so 101.325 kPa is passed as 101325.
    ''' </summary>
    Friend Const CP_PRESSURE_UNITS As String = "Pascals" 'Changed from kPa to Pa for newer version of Chempak
    Friend Const CP_TEMPERATURE_UNITS As String = "deg. K"
    Friend Const CP_DENSITY_UNITS As String = "kg/m3"
    Friend Const CP_ENTHALPY_UNITS As String = "kJ/kg"
    Friend Const CP_ENTROPY_UNITS As String = "kJ/kg-K"
    Friend Const CP_SPECHEAT_P_UNITS As String = "kJ/kg-K"
    Friend Const CP_VISCOSITY_UNITS As String = "kg/sec-m"
    Friend Const CP_CONDUCTIVITY_UNITS As String = "W/m-K"

    Friend CP_HighTemp As Single
    Friend CP_LowTemp As Single
    Friend CP_HighPressure As Single
    Friend CP_LowPressure As Single

    Friend UpdateChempakEveryCall As Boolean
    Friend CP_ErrorValue As Single
    Friend NumberOfPureFluids As Integer
    Friend PureFluidNameAlias() As String
    Friend PureFluidNames() As String
    Friend PureFluidIR() As Long
    Friend MassFractionHolder() As Single
    Friend MoleFractionHolder() As Single

    Friend Const UPSTREAM As Integer = 1
    Friend Const DOWNSTREAM As Integer = 2
    ''' <summary>
    ''' BOTH equals UPSTREAM Or DOWNSTREAM (1 Or 2 = 3), so it can be tested as a bit mask.
    ''' </summary>
    Friend Const BOTH As Integer = 3

    Friend ConductivityObj As InsulationMaterialThermal 'Object to calculate thermal conductivity along pipe flow channel

    Friend numErrorTraps As Integer

    Private LowestRelFlowChange As Single
    Private LowestAbsFlowChange As Single
    Private NumIterationsSinceFlowChangeLowered As Integer
    Friend GAFailed As Boolean
    Friend SolverFailed As Integer
    Friend UserStopGA As Boolean

    Friend NumSolverLegObjs As Integer
    Friend SolverLegObj() As SolverLegObject

    Private NumLegsBeingChecked As Integer
    Private LegsBeingChecked() As Integer
    Private LegCheckedStartJctIndex() As Integer

    Private NumSolverLoopObjs As Integer
    Private SolverLoopObj() As Loop_Cls

    Private BatchFlagPrintOutput As Boolean
    Private BatchFlagSaveOutputFile As Boolean
    Private BatchFlagExportOutput As Boolean
    Private BatchFlagSavePDFFile As Boolean 'New PDF file functionality
    Friend BatchFlagConvertFiles As Boolean
    Friend BatchFlagDebugCreateCheckpointFiles As Boolean
    Friend BatchFlagDebugRunFromCheckpointFiles As Boolean
    Private BatchFlagJSONExport As Boolean
    Friend BatchJSONObject As CodeBase.CompareTools.Compare_Export
    Friend NumEventMessagesAllJcts As Integer 'Counts all messages
    Friend EventMessagesByTimeList As List(Of String) = New List(Of String)  'Builds from A-Z, B-Z, etc.
    Friend EventJctNumberByTimeList As List(Of Integer) = New List(Of Integer)  'Builds from A-Z, B-Z, etc.
    Friend EventMessagesActualTimeList As List(Of Single) = New List(Of Single)
    Dim EventsExist As Boolean
    Private TransientStartTimeSeconds, TransientStopTimeSeconds As Single
    Friend AllowExtrapolation As Boolean 'Holds user info on delivery extrapolation
    Private DeltaTime As Single 'Comes from transient input
    Private StartTimeStep As Integer
    Friend TransientSolverError As SolverErrorEnum
    Friend TransientSolverErrorObjID As Integer
    Friend BatchErrorArrayString As String
    Friend BatchErrorArray() As String
    Friend NumBatchErrorArray As Integer

    Private NumTransientIterations As Integer 'Number of tries per time step

    Private NumFiniteTanks As Integer

    Friend MSOutputExists As Boolean 'true if there is at least one output fraction involved
    Private MSPipeOutput, MSJctOutput, MSPumpSumOutput, MSValveSumOutput, MSHexSumOutput, MSTankSumOutput As MultiScenarioOutput
    Friend MSOptPipeOutput As MultiScenarioOutput
    Private MSSlurryOutput As MultiScenarioOutput ' Slurry
    Private MSOutputNumScenarios As Integer
    Private MSOutputScenarioIndex() As Integer
    Private MSOutputScenarioColor() As Color
    Private MSOutputTransFileIndex() As Integer
    Private MSOutputMsgManager() As MessageMgr
    Private MSOutputTransFile() As TransientOutputFile
    Friend OutputDataFromArchive As Boolean
    Private NonConvergedFlowSolutionFound As Boolean 'Only go through the section of code to lower flow relax factor if the cause is nonconverged flow
    Private NumTriesToFindNonConvergedFlowSolution As Integer 'Keep track of total number of adjustments to flow relaxation to find a flow solution
    Private FlowRelaxLoweredVal, FlowTolLoweredVal As Single 'holds flow relax and flow tolerance values used in last lowering
    Private TankOverflowDict As Dictionary(Of Integer, Integer) ' Tank Overflow ' v9.1.1020

    Private jl As Single
    Private jm As Integer

    Friend UseOutputFileOnly As Boolean = True

    Friend ReadOnly Property GetMSValveSumOutput() As MultiScenarioOutput
        Get
            Return MSValveSumOutput
        End Get
    End Property

    Friend Function GetExecutionTime() As Single
        Return Exec_Time
    End Function

    ''' <summary>
    ''' Builds one comma-separated archive record chosen by DataType: 1 is the run summary, 2 the
    ''' special valve changes, 3 the optimization summary and 7 the transient termination. The
    ''' builder is cleared first, so an unknown DataType, or 3 without optimization, yields an empty
    ''' string. Field positions are fixed by the order of the appends.
    ''' </summary>
    Friend Sub ArchiveGeneralInfo(ByRef DataType As Integer, ByVal LocalStringBuilder As StringBuilder)
        LocalStringBuilder.Clear()
        Select Case DataType
            Case 1
                LocalStringBuilder.Append(StartDateAndTime)
                LocalStringBuilder.Append("," & CommonNumbers.CDecimalWrite(CommonStrings.ToSTR(Exec_Time)))
                LocalStringBuilder.Append("," & CommonStrings.ToSTR(GlobalDeclarations.FORMOutput.WarningLevel))
                LocalStringBuilder.Append("," & CommonStrings.ToSTR(TotalPIterations))
                LocalStringBuilder.Append("," & CommonStrings.ToSTR(TotalTHIterations))
                LocalStringBuilder.Append("," & CommonStrings.ToSTR(TotalFlowIterations))
                LocalStringBuilder.Append("," & CommonStrings.ToSTR(TotalOptimizationCalls))
                LocalStringBuilder.Append("," & CommonNumbers.CDecimalWrite(CommonStrings.ToSTR(FlowRelaxLoweredVal)))
                LocalStringBuilder.Append("," & CommonNumbers.CDecimalWrite(CommonStrings.ToSTR(FlowTolLoweredVal)))
                LocalStringBuilder.Append("," & CommonStrings.RemoveFluidComma(VersionRunForArchive, "", True))
            Case 2
                LocalStringBuilder.Append(CommonStrings.ToSTR(NumSpecialValveChange))
                Dim i As Integer
                ' Each change is written as its length followed by its text, so a 12-character
                ' entry becomes ",12," and then the entry. This lets a reader take the exact span
                ' even if the text holds commas. Entries 1 to NumSpecialValveChange must all
                ' exist.
                For i = 1 To NumSpecialValveChange
                    LocalStringBuilder.Append("," & CStr(SpecialValveChange(i).Length))
                    LocalStringBuilder.Append("," & SpecialValveChange(i))
                Next i
            Case 3
                If Optimization_Mod.OptimizationData.OptimizeLevel > 0 Then
                    LocalStringBuilder.Append(CommonStrings.ToSTR(Optimization_Mod.GetNumDesignVariables()))
                    LocalStringBuilder.Append("," & CommonStrings.ToSTR(Optimization_Mod.GetNumConstraints()))
                    ' Output cost units are set before the objective value is read, so the value
                    ' has defined units when the user's units are missing.
                    If Not CommonStrings.UnitsExist(Optimization_Mod.CostSettings.UserCostUnits) Then
                        Optimization_Mod.SetOutputCostUnits(-1, 0)
                    End If
                    LocalStringBuilder.Append("," & CommonNumbers.CDecimalWrite(CommonStrings.ToSTR(Optimization_Mod.GetObjectiveValue(1, False))))
                    LocalStringBuilder.Append("," & CommonNumbers.CDecimalWrite(CommonStrings.ToSTR(Optimization_Mod.OptimizationData.ObjScaleFactor)))
                    LocalStringBuilder.Append("," & CommonNumbers.CBooleanWrite(Optimization_Mod.InitialObjectiveFeasible))
                    LocalStringBuilder.Append("," & CommonNumbers.CDecimalWrite(CommonStrings.ToSTR(Optimization_Mod.InitialObjectiveValue)))
                End If
            Case 7
                LocalStringBuilder.Append(RunCompleteFlag.ToString())
                LocalStringBuilder.Append("," & RunTerminatedTimeStep.ToString())
                LocalStringBuilder.Append("," & CommonNumbers.CDecimalWrite(RunTerminatedTime.ToString()))
        End Select
    End Sub

    ''' <summary>
    ''' Returns -1 when the run must stop and 0 otherwise. SolverCancelFlag is checked first and
    ''' wins over every other source; the progress form is consulted only when it exists.
    ''' </summary>
    Friend Function CancelSolver() As Integer
        CancelSolver = 0
        If SolverCancelFlag Then
            SolverError = SolverErrorEnum.CANCEL_SOLVER
            CancelSolver = -1
        ElseIf SolverError = SolverErrorEnum.CANCEL_SOLVER_KEEP_OUTPUT Then
            CancelSolver = -1
        ElseIf Not GlobalDeclarations.FORMSolutionProgress Is Nothing Then
            If GlobalDeclarations.FORMSolutionProgress.Cancelled Then
                SolverError = SolverErrorEnum.CANCEL_SOLVER
                CancelSolver = -1
            ElseIf GlobalDeclarations.FORMSolutionProgress.Paused Then
                ' The elapsed-time stopwatch is stopped for the length of the pause so paused time
                ' is not counted in the run time. It is restarted only when the run resumes, and
                ' it stays stopped if the wait ends in a cancel.
                GlobalDeclarations.SolverTimeElapsed.Stop()
                ' Busy-waits while pumping the message queue so the progress form keeps
                ' responding. Only clearing the pause or setting SolverCancelFlag ends the wait;
                ' the form's Cancelled state is not read inside this loop.
                Do Until Not GlobalDeclarations.FORMSolutionProgress.Paused Or SolverCancelFlag
                    Application.DoEvents()
                Loop
                If SolverCancelFlag Then
                    SolverError = SolverErrorEnum.CANCEL_SOLVER
                    CancelSolver = -1
                Else
                    GlobalDeclarations.SolverTimeElapsed.Start()
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Writes the DF matrix for NEQNS equations as tab-separated rows with CRLF ends, adding FVctr
    ''' as an extra last column. The output goes to the clipboard or to the general debug file; with
    ''' NEQNS = 3 that is 3 lines of 4 cells. Both arrays are read from index 1 up to NEQNS. The
    ''' clipboard is cleared even when the output goes to the file.
    ''' </summary>
    Friend Sub dbgPrintDFandFVector(ByRef DF(,) As Double, ByRef FVctr() As Double, Optional ByVal SendToGenDebugFile As Boolean = False)
        My.Computer.Clipboard.Clear()
        Dim i, j As Integer
        Dim LineText As String
        Dim ClipText As String = ""
        For i = 1 To NEQNS
            LineText = ""
            For j = 1 To NEQNS
                LineText = LineText & Format(DF(i, j), "0.00000e+000") & "  "
                ' A tab goes only between cells, so a pasted row does not start with an empty
                ' column.
                If j > 1 Then ClipText &= vbTab
                ClipText &= CommonStrings.ToSTR(DF(i, j))
            Next j
            LineText = LineText & " | " & Format(FVctr(i), "0.00000e+000")
            ClipText = ClipText & vbTab & CommonStrings.ToSTR(FVctr(i)) & vbCrLf
        Next i
        If SendToGenDebugFile Then
            CommonFiles.WriteDebugLineToFile(ClipText, 0, "", 1, 0, False)
        Else
            My.Computer.Clipboard.SetText(ClipText)
        End If
    End Sub

    ''' <summary>
    ''' Fills the slurry tab of the output window with one row per entry of MSSlurryOutput and one
    ''' column per used slurry parameter, plus the pipe column 0. With SetupOutput the tab page and
    ''' grid are built from scratch. Without it the rows are overwritten in place through Clip, so
    ''' the grid must already have NumPipes + 1 rows and NumCols + 1 columns. TimeStep -1 means
    ''' steady output; zero or more puts the time in the corner header.
    ''' </summary>
    Private Sub DispSlurryOutput(Optional ByRef SetupOutput As Boolean = True, Optional ByRef TimeStep As Integer = -1)
        ' In settling mode both the steady and the transient parameter sets are refreshed before
        ' the used-parameter list below is read.
        If Workspace_Mod.SlurryMode() = GlobalDeclarations.slurrymodeEnum.slurrymodeSettling Then
            Output_Mod.ChangeSlurryOutputParameters(ComponentData.SlurryOutputParams)
            Output_Mod.ChangeSlurryOutputParameters(ComponentData.SlurryTransOutputParams)
        End If
        Dim OutputVals() As Double
        Dim NumPipes, ParamNum, PipeNum, NumRows As Integer
        Dim MaxVal, MinVal As Double
        Dim PipeIndex As Integer
        Dim NumCols As Integer = 0
        Dim ParamIDs() As GlobalDeclarations.SlurryOutputEnum
        Dim ParamUnits() As String
        Dim UnitIndex As Integer
        Dim TempString As String
        Dim UseFile, MultiScen As Boolean
        If ComponentData.OutputData.MultiScenDisplay = 0 Then
            UseFile = False
            MultiScen = False
        Else
            UseFile = True
            MultiScen = True
        End If
        ' With UseOutputFileOnly set, results are read from the output file even for a
        ' single-scenario display.
        If UseOutputFileOnly Then UseFile = True
        ' Both early exits leave the grid and tab exactly as they were.
        If ComponentData.OutputData.NumSlurryParamsUsed = 0 Then Exit Sub
        ReDim ParamIDs(ComponentData.OutputData.NumSlurryParamsUsed)
        ReDim ParamUnits(ComponentData.OutputData.NumSlurryParamsUsed)
        Dim Param As Integer
        Dim ScenColor As Color
        Dim ObjIndex() As Integer
        Dim RowText As List(Of StringBuilder)
        For Param = 1 To ComponentData.OutputData.NumSlurryParamsUsed
            NumCols = NumCols + 1
            ParamIDs(NumCols) = ComponentData.OutputData.DisplayOrderSlurry(Param).ParamID
            ParamUnits(NumCols) = ComponentData.OutputData.DisplayOrderSlurry(Param).OutputDisplayUnits
            ' GridColumn records where each parameter lands. Data columns start at 1 because
            ' column 0 holds the pipe label; ParamIDs and ParamUnits are 1-based and element 0 is
            ' unused.
            ComponentData.OutputData.DisplayOrderSlurry(Param).GridColumn = NumCols
        Next Param
        ' MSSlurryOutput has no Nothing check here. ClearMSOutputParams sets it to Nothing, so it
        ' must be rebuilt before this runs.
        NumPipes = MSSlurryOutput.NumItems
        If NumPipes = 0 Then Exit Sub
        ReDim ObjIndex(NumPipes)
        For PipeNum = 1 To NumPipes
            ObjIndex(PipeNum) = MSSlurryOutput(PipeNum)
        Next PipeNum
        ' Row 0 is the header, so 3 pipes give 4 grid rows.
        NumRows = NumPipes + 1
        If NumRows > 1 Then
            GlobalDeclarations.FORMMDI.displayStatus("Preparing Output -- Pipe Slurry Results")
            Application.DoEvents()
            RowText = New List(Of StringBuilder)
            Dim RowNum As Integer
            ' RowText is filled from 0 so its index matches the grid row; entry 0 is never
            ' written.
            For RowNum = 0 To NumPipes
                RowText.Add(New StringBuilder)
            Next RowNum
            Dim TextVals() As String
            For ParamNum = 1 To NumCols
                If ComponentData.SlurryOutputParams(ParamIDs(ParamNum)).TextOnlyOutput Then
                    ReDim TextVals(NumPipes)
                    GetSlurryTextOnlyVars(NumPipes, ObjIndex, TextVals, ParamIDs(ParamNum), -1)
                    For PipeNum = 1 To NumPipes
                        RowText(PipeNum).Append(TextVals(PipeNum)).Append(vbTab)
                    Next PipeNum
                Else
                    ReDim OutputVals(NumPipes)
                    GetSlurryOutputVars(NumPipes, ObjIndex, OutputVals, ParamIDs(ParamNum), ParamUnits(ParamNum), -1, True, TimeStep, UseFile)
                    ' The largest and smallest absolute values of a column set the shared number
                    ' format for every cell in that column.
                    CommonNumbers.Find_MaxMin_AbsoluteValues_In_Array(OutputVals, NumPipes, MaxVal, MinVal)
                    For PipeNum = 1 To NumPipes
                        PipeIndex = ObjIndex(PipeNum)
                        If ParamIDs(ParamNum) = GlobalDeclarations.SlurryOutputEnum.slurryoutRe Then
                            ' Reynolds number always uses scientific notation with Digits
                            ' significant figures; with Digits = 4 the format is "0.000E+00".
                            TempString = "0." & New String("0"c, ComponentData.OutputData.Digits - 1) & "E+00"
                            RowText(PipeNum).Append(Format(OutputVals(PipeNum), TempString)).Append(vbTab)
                        ElseIf OutputVals(PipeNum) > Common_Mod.GetSpecialOutputFlags(0, True) Then
                            RowText(PipeNum).Append(CommonNumbers.FormattedNumber(OutputVals(PipeNum), MaxVal, MinVal, ComponentData.OutputData.Digits)).Append(vbTab)
                        ElseIf GlobalDeclarations.PipeObj(PipeIndex).SolutionStatus <> 0 Then
                            RowText(PipeNum).Append(GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupJCT_STATUS, "No Solution", "", "", "", "", "", "")).Append(vbTab)
                        Else
                            RowText(PipeNum).Append(Common_Mod.GetSpecialOutputText(OutputVals(PipeNum))).Append(vbTab)
                        End If
                    Next PipeNum
                End If
            Next ParamNum
            Err.Clear()
            Dim NewTabPage As AFTTabPage
            If SetupOutput Then
                With GlobalDeclarations.FORMOutput.TAB_PipeOutput
                    NewTabPage = New AFTTabPage
                    With NewTabPage
                        .Name = "Slurry_Output_Table"
                        .Text = GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Slurry", "", "", "", "", "", "")
                        .Tag = CommonStrings.ToSTR(-8)
                        .Controls.Add(GlobalDeclarations.FORMOutput.GRD_PipeSlurry)
                        .BackColor = SystemColors.Control
                    End With
                    .TabPages.Add(NewTabPage)
                End With
            End If
            With GlobalDeclarations.FORMOutput.GRD_PipeSlurry
                If SetupOutput Then
                    ' The grid is hidden while it is rebuilt and made visible again at the end
                    ' only if it has data rows.
                    .Visible = False
                    .Clear()
                    .Tag = GlobalDeclarations.FORMOutput.GridTagPipeSlurry
                    .Dock = DockStyle.Fill
                    .InitAFTGrid(GlobalDeclarations.FORMOutput.Name, True)
                    ' Starting from 0 makes the first row open a new group in the multi-scenario
                    ' outline below, unless its RowData is also 0.
                    PipeIndex = 0
                    .Rows = NumRows
                    .Cols = NumCols + 1
                End If
                For PipeNum = 1 To NumPipes
                    If SetupOutput Then
                        ' The special-condition symbol is prepended here so one assignment fills
                        ' columns 0 to Cols - 1.
                        RowText(PipeNum).Insert(0, GetRowTextWithSpclCondSymbol(ComponentData.objtypesEnum.objtypeSlurryOutput, PipeNum, UseFile, TimeStep) & vbTab)
                        .Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpText, PipeNum, 0, PipeNum, .Cols - 1) = RowText(PipeNum).ToString()
                        .InitCellDataStructForRow(PipeNum)
                    Else
                        .Row = PipeNum
                        .RowSel = PipeNum
                        .Col = 0
                        .ColSel = NumCols
                        .Clip = GetRowTextWithSpclCondSymbol(ComponentData.objtypesEnum.objtypeSlurryOutput, PipeNum, UseFile, TimeStep) & vbTab & RowText(PipeNum).ToString()
                    End If
                    ' RowData keeps the object index of each row. The outline pass compares
                    ' neighbouring rows by it, so rows of the same pipe across scenarios are
                    ' grouped only when they are adjacent.
                    .RowData(PipeNum) = MSSlurryOutput.CurrentScenarioObjIndex(PipeNum)
                Next PipeNum
                For PipeNum = 1 To NumPipes
                    If MultiScen Then
                        ScenColor = MSOutputScenarioColor(MSSlurryOutput.MSOutScenIndex(PipeNum))
                        CommonControls.SetGridCellColor(GlobalDeclarations.FORMOutput.GRD_PipeSlurry, ScenColor, PipeNum, 1, PipeNum, NumCols)
                    Else
                        CommonControls.SetGridCellColor(GlobalDeclarations.FORMOutput.GRD_PipeSlurry, Color.White, PipeNum, 1, PipeNum, NumCols)
                    End If
                    If MultiScen Then
                        ' A change of object index from the previous row marks a new pipe. That
                        ' row becomes an outline subtotal with a top border; the following
                        ' scenario rows of the same pipe do not.
                        If PipeIndex <> .RowData(PipeNum) Then
                            .OutlineCol = 0
                            .OutlineBar = C1.Win.C1FlexGrid.Classic.OutlineBarSettings.flexOutlineBarSimple
                            .IsSubtotal(PipeNum) = True
                            .DrawTopBorder(PipeNum, 0, PipeNum, NumCols, 1)
                        Else
                            .IsSubtotal(PipeNum) = False
                        End If
                        PipeIndex = CInt(.RowData(PipeNum))
                    End If
                Next PipeNum
                ' With no data rows the grid is hidden and its tab removed rather than shown
                ' empty.
                If .Rows = 1 Then
                    .Visible = False
                    CommonControls.RemoveTabFromTabStrip(GlobalDeclarations.FORMOutput.TAB_PipeOutput, "Slurry_Output_Table")
                Else
                    .Row = 0
                    .Col = 0
                    If TimeStep < 0 Then
                        .Text = GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Pipe", "", "", "", "", "", "")
                    Else
                        TempString = GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Time", "", "", "", "", "", "") & ":"
                        TempString = TempString & vbCrLf & GlobalDeclarations.FORMOutput.CurrentTimeText(TimeStep, False)
                        TempString = TempString & vbCrLf & GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Pipe", "", "", "", "", "", "")
                        .Text = TempString
                    End If
                    For ParamNum = 1 To NumCols
                        .Col = ParamNum
                        .Row = 0
                        ' Single-line headers are used only when refreshing with WrapHeaders = 0;
                        ' a fresh setup always uses the three-line form.
                        If Not SetupOutput And ComponentData.OutputData.WrapHeaders = 0 Then
                            .Text = ComponentData.SlurryOutputParams(ParamIDs(ParamNum)).HeaderText(ParamUnits(ParamNum))
                        Else
                            .Text = ComponentData.SlurryOutputParams(ParamIDs(ParamNum)).HeaderText3Lines(ParamUnits(ParamNum))
                        End If
                        .AutoSizeCol(ParamNum)
                        If Not ComponentData.SlurryOutputParams(ParamIDs(ParamNum)).TextOnlyOutput Then
                            CommonControls.SetGridColAlignment(GlobalDeclarations.FORMOutput.GRD_PipeSlurry, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, ParamNum, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                        Else
                            CommonControls.SetGridColAlignment(GlobalDeclarations.FORMOutput.GRD_PipeSlurry, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, ParamNum, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                        End If
                        With ComponentData.SlurryOutputParams(ParamIDs(ParamNum))
                            ' A negative UnitType marks a unitless parameter, and ColData then
                            ' holds -1 instead of a unit index.
                            If .UnitType < 0 Then
                                UnitIndex = -1
                            Else
                                UnitIndex = Units_Mod.GetUnitIndex(.UnitType, ParamUnits(ParamNum))
                            End If
                        End With
                        .ColData(ParamNum) = UnitIndex
                    Next ParamNum
                    If SetupOutput Then
                        If MultiScen Then
                            CommonControls.SetGridColAlignment(GlobalDeclarations.FORMOutput.GRD_PipeSlurry, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, 0, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
                        Else
                            CommonControls.SetGridColAlignment(GlobalDeclarations.FORMOutput.GRD_PipeSlurry, C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom, 0, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
                        End If
                    End If
                    If MultiScen Then
                        .AutoSizeCol(0)
                        ' The extra 20 leaves room for the outline bar, which is drawn in column 0
                        ' in multi-scenario mode.
                        .ColWidth(0) = .ColWidth(0) + 20
                    Else
                        .AutoSizeCol(0)
                    End If
                    ' Row and Col -1 drop the selection left by the cell writes, and TopRow and
                    ' LeftCol scroll back to the first data cell.
                    .Row = -1
                    .Col = -1
                    .TopRow = 1
                    .LeftCol = 1
                    .Visible = True
                End If
            End With
        Else
            GlobalDeclarations.FORMOutput.GRD_PipeSlurry.Visible = False
        End If
    End Sub

    Friend Function GetNumLegsInSolver() As Integer
        Return NumSolverLegObjs
    End Function

    Private Sub dbgPrintMatrixDiagZeros(ByRef DF(,) As Double)
        Dim i, JctNum As Integer
        If Not GlobalDeclarations.EXE_Mode Then
            For i = 1 To NEQNS
                If CommonNumbers.NearRealNumbers(DF(i, i), 0, 0.99999) Then
                    JctNum = JctNumOfEqn(i)
                End If
            Next i
        End If
    End Sub

    ''' <summary>
    ''' Files are closed before the output objects are released. Afterwards every multi-scenario
    ''' output holder is Nothing until rebuilt.
    ''' </summary>
    Friend Sub ClearMSOutputParams()
        CloseMSOutputFiles()
        MSOutputNumScenarios = 0
        MSPipeOutput = Nothing
        MSJctOutput = Nothing
        MSPumpSumOutput = Nothing
        MSValveSumOutput = Nothing
        MSHexSumOutput = Nothing
        MSOptPipeOutput = Nothing
        MSTankSumOutput = Nothing
        MSTankSumOutput = Nothing
        MSSlurryOutput = Nothing
    End Sub

    ''' <summary>
    ''' Fills the rows of an output table (MSOutput.GridType) from the scenario results files
    ''' loaded in MSOutputTransFile(1 … MSOutputNumScenarios): every object of the table's kind in
    ''' each file, in tag order and, for one tag, in scenario order. See MultiScenarioOutput for
    ''' the row fields.
    ''' </summary>
    Private Sub ResetOutputGridInformation(ByVal MSOutput As MultiScenarioOutput)
        Dim ListType As TransObjTypeEnum
        Dim IsPipeTable As Boolean = False

        MSOutput.Clear()
        Select Case MSOutput.GridType
            Case objtypesEnum.objtypePipe, objtypesEnum.objtypePipeOptOutput, objtypesEnum.objtypeSlurryOutput
                ListType = TransObjTypeEnum.TransObjTypePipe
                IsPipeTable = True
            Case objtypesEnum.objtypeJct
                ListType = TransObjTypeEnum.TransObjTypeJct
            Case objtypesEnum.objtypePumpSummary
                ListType = TransObjTypeEnum.TransObjTypePump
            Case objtypesEnum.objtypeValveSummary
                ListType = TransObjTypeEnum.TransObjTypeValve
            Case objtypesEnum.objtypeHexSummary
                ListType = TransObjTypeEnum.TransObjTypeHex
            Case objtypesEnum.objtypeTankSummary
                ListType = TransObjTypeEnum.TransObjTypeTank
            Case Else
                Exit Sub
        End Select

        ' (tag, scenario slot, index in the file's list of the table)
        Dim Entries As New List(Of Tuple(Of Integer, Integer, Integer))
        For s As Integer = 1 To MSOutputNumScenarios
            If MSOutputTransFile(s) Is Nothing OrElse Not MSOutputTransFile(s).FileIsOpen Then Continue For
            For f As Integer = 1 To MSOutputTransFile(s).NumObjects(ListType)
                Entries.Add(Tuple.Create(MSOutputTransFile(s).ObjectTag(ListType, f), s, f))
            Next
        Next
        ' Valve rows of one junction: the first outlet (+tag) before the second (-tag).
        Entries = Entries.OrderBy(Function(e) Math.Abs(e.Item1)).ThenBy(Function(e) If(e.Item1 < 0, 1, 0)).ThenBy(Function(e) e.Item2).ToList()

        For Each Entry As Tuple(Of Integer, Integer, Integer) In Entries
            Dim Tag As Integer = Entry.Item1
            Dim Slot As Integer = Entry.Item2
            Dim ListIndex As Integer = Entry.Item3
            Dim Sign As Integer = If(Tag < 0, -1, 1)
            Dim ObjIndex As Integer, CurrentIndex As Integer
            If IsPipeTable Then
                ObjIndex = ListIndex
                CurrentIndex = PipeIndexFromTag(Tag)
            ElseIf ListType = TransObjTypeEnum.TransObjTypeJct Then
                ObjIndex = ListIndex
                CurrentIndex = JctIndexFromTag(Tag)
            Else
                ObjIndex = Sign * MSOutputTransFile(Slot).GetObjIndexFromTag(TransObjTypeEnum.TransObjTypeJct, Math.Abs(Tag), 0)
                CurrentIndex = Sign * JctIndexFromTag(Math.Abs(Tag))
            End If
            Dim Text As String = ToSTR(Math.Abs(Tag))
            If OutputData.MultiScenDisplay = SingleMultiScenOutputEnum.Multi Then
                Text &= " (" & ScenarioMgr.Scenario(MSOutputScenarioIndex(Slot)).Name & ")"
            End If
            MSOutput.AddItem(ObjIndex, ListIndex, Math.Abs(Tag), Slot, MSOutputScenarioIndex(Slot), CurrentIndex, Text)
        Next
    End Sub

    ''' <summary>
    ''' Converts a value given at junction JctIndex into a pressure in psia: a value in length
    ''' units is a head of the fluid in the junction's pipe PipeNum (its first pipe when it has no
    ''' such pipe) and is turned into pressure with that pipe's density; any other unit is a
    ''' pressure and is converted (gauge units take the ambient pressure there). ValueType 1
    ''' marks a head measured from the surface at ambient pressure: the ambient pressure
    ''' (SystemData.PAmbientPSIA) is then added to it.
    ''' </summary>
    Friend Function ConvertExitValueToPressure(ByVal JctIndex As Integer, ByVal ValueType As Integer, ByVal Value As Single,
                                               ByVal Units As String, ByVal PipeNum As Integer) As Single
        Dim Result As Double
        If IsUnitsInFamily(0, Units) Then
            Dim PipeIndex As Integer = 0
            If PipeNum >= 1 And PipeNum <= JctObj(JctIndex).NumberOfPipes Then PipeIndex = JctObj(JctIndex).PipeIndex(PipeNum)
            If PipeIndex <= 0 Then PipeIndex = JctObj(JctIndex).PipeIndex(1)
            Result = Value * Convert_To_Feet(Units) * HToP(PipeIndex, G, True, False)
            If ValueType = 1 Then Result += SystemData.PAmbientPSIA
        Else
            Result = ConvertPressure(Value, Units, "", -1)
        End If
        Return CSng(Result)
    End Function

    ''' <summary>
    ''' Checks the interstage bleed (takeoff) pumps: each must name (UpstreamJctForTakeoffCalcs)
    ''' a pump of the model that is not itself a takeoff. ProblemsExist is set and ProblemList gets
    ''' one line per takeoff pump that does not.
    ''' </summary>
    Friend Sub CheckInterstageBleedConfigurations(ByRef ProblemsExist As Boolean, ByRef ProblemList As String)
        For j As Integer = 1 To MaxJctIndex
            If JctObj(j).JctType <> 17 Then Continue For
            With JctObj(j).JPump
                If .PumpCategory <> PumpCategoryEnum.TakeOff Then Continue For
                Dim Parent As Integer = If(.UpstreamJctForTakeoffCalcs >= 0, JctIndexFromTag(.UpstreamJctForTakeoffCalcs), 0)
                Dim Ok As Boolean = Parent > 0 AndAlso JctObj(Parent).JctType = 17 AndAlso JctObj(Parent).JPump.PumpCategory <> PumpCategoryEnum.TakeOff
                If Not Ok Then
                    ProblemsExist = True
                    If ProblemList.Length = 0 Then ProblemList = "The following interstage bleed pumps do not draw from a pump of the model:"
                    ProblemList &= vbCrLf & "  " & JctObj(j).NumberAndName(False, 1, True)
                End If
            End With
        Next
    End Sub

    ''' <summary>
    ''' The density (lbm/ft3) of the fluid reaching junction JctIndex: that of its first pipe whose
    ''' flow enters the junction, else that of its first pipe.
    ''' </summary>
    Friend Function UpJctDensity(ByVal JctIndex As Integer) As Single
        With JctObj(JctIndex)
            For k As Integer = 1 To .NumberOfPipes
                Dim p As Integer = .PipeIndex(k)
                If p <= 0 Then Continue For
                Dim IntoJct As Boolean = If(PipeObj(p).DownstreamJctIndex = JctIndex, PipeObj(p).OutputFlowPipe >= 0, PipeObj(p).OutputFlowPipe < 0)
                If IntoJct Then Return CSng(PipeObj(p).rho)
            Next
            If .NumberOfPipes > 0 AndAlso .PipeIndex(1) > 0 Then Return CSng(PipeObj(.PipeIndex(1)).rho)
        End With
        Return 0
    End Function

    ''' <summary>
    ''' True when the closure tag ClosedBy names the object itself: "J" and its number for a
    ''' junction, "P" and its number for a pipe (case and blanks ignored).
    ''' </summary>
    Friend Function IsObjClosedByItself(ByVal ObjType As ComponentData.objtypesEnum, ByVal Number As Integer, ByVal ClosedBy As String) As Boolean
        If String.IsNullOrEmpty(ClosedBy) Then Return False
        Dim Own As String = If(ObjType = ComponentData.objtypesEnum.objtypePipe, "P", "J") & ToSTR(Number)
        Return String.Equals(ClosedBy.Trim, Own, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>The mass flow (lbm/s) of one fixed volumetric flow pump: Flow in Units times the density of the fluid reaching the pump.</summary>
    Friend Function CalculateFixedPumpFlow(ByVal Flow As Single, ByVal Units As String, ByVal JctIndex As Integer) As Single
        Return CSng(Flow * Convert_To_CFS(Units) * UpJctDensity(JctIndex))
    End Function

    ''' <summary>The mass flow (lbm/s) of one fixed mass flow pump: Flow in Units converted.</summary>
    Friend Function CalculateFixedPumpMASSFlow(ByVal Flow As Single, ByVal Units As String, ByVal JctIndex As Integer) As Single
        Return CSng(Flow * Convert_To_lbm_s(Units, -1))
    End Function

    ''' <summary>
    ''' Solution states of the isolated-leg pass (UpdateIsolatedRefPressures): the junction's pressure is known,
    ''' or the start / end junction or the end pipe of a transient run is solved. The codes come
    ''' after those of SolutionStatusEnum and SolStatusName.
    ''' </summary>
    Friend Enum SolverSolutionStatus
        KNOWN = 31
        LEG_START_JCT_SOLVED = 32
        LEG_END_JCT_SOLVED = 33
        ENDPIPE_OF_TRANS_SOLVED = 34
    End Enum

    ''' <summary>
    ''' Pump transient models (Pump.TransientModel; 0 none): trip and restart by rotating momentum
    ''' or a linear speed change, or a motor model (with start/trip damage, locked rotor, friction).
    ''' </summary>
    Friend Enum PumpTransientModelEnum
        RotMomentum = 1
        Linear = 2
        Motor = 3
        MotorStartTripDamage = 4
        MotorLocked = 5
        RotWithFriction = 6
    End Enum

    ''' <summary>Name of a matrix method (SolutionData.MatrixMethod): 0 standard Gaussian elimination, 1 with pivoting, 2 LU decomposition.</summary>
    Friend Function GetMatrixMethodText(ByVal Method As Integer) As String
        Select Case Method
            Case 1 : Return "Gaussian Elimination with Pivoting"
            Case 2 : Return "LU Decomposition"
            Case Else : Return "Gaussian Elimination"
        End Select
    End Function

    ''' <summary>
    ''' K of an orifice (on the velocity of the pipe) from its discharge coefficient Cd and the
    ''' ratio AreaRatio of the orifice area to the pipe area: K = (1 − AR²) / (Cd·AR)². A zero Cd
    ''' or ratio gives 0 (no loss is known).
    ''' </summary>
    Friend Function K_Orifice_From_Cd(ByVal Cd As Single, ByVal AreaRatio As Single) As Single
        If Cd <= 0 Or AreaRatio <= 0 Then Return 0
        If AreaRatio > 1 Then AreaRatio = 1
        Return CSng((1.0# - AreaRatio ^ 2) / (Cd * AreaRatio) ^ 2)
    End Function

    ''' <summary>Letter designation of an API 526 relief valve orifice (0 D, 1 E, … 13 T); empty outside the list.</summary>
    Friend Function Get_API526_DesignationText(ByVal Designation As Integer) As String
        Dim Letters() As String = {"D", "E", "F", "G", "H", "J", "K", "L", "M", "N", "P", "Q", "R", "T"}
        If Designation < 0 Or Designation > Letters.GetUpperBound(0) Then Return ""
        Return Letters(Designation)
    End Function

    ''' <summary>
    ''' Name of the result a goal-seek goal asks for: ParameterType is a pipe output parameter
    ''' ID when ObjectType is 0 (a pipe), a junction output parameter ID otherwise (a junction
    ''' type, a group or the junction type of a group maximum/minimum).
    ''' </summary>
    Friend Function GetGSCGoalText(ByVal ObjectType As Integer, ByVal ParameterType As Integer) As String
        If ObjectType = 0 Then Return PipeParameterText(ParameterType)
        Return JctParameterText(ParameterType)
    End Function

    ''' <summary>
    ''' Unit family (ParameterData.PreferredUnits) of a goal's value: that of its output
    ''' parameter (as GetGSCGoalText); 0 when the parameter is unknown. A difference of two
    ''' objects is in the same family; Location (the object end, -1 any) does not change it.
    ''' </summary>
    Friend Function GetGSCGoalUnitType(ByVal ObjectType As Integer, ByVal ParameterType As Integer, ByVal Differential As Boolean, ByVal Location As Integer) As Integer
        If ObjectType = 0 Then
            If ParameterType >= 1 And ParameterType <= UBound(PipeOutputParams) Then
                If PipeOutputParams(ParameterType) IsNot Nothing Then Return PipeOutputParams(ParameterType).UnitType
            End If
        ElseIf ParameterType >= 1 And ParameterType <= UBound(JctOutputParams) Then
            If JctOutputParams(ParameterType) IsNot Nothing Then Return JctOutputParams(ParameterType).UnitType
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Name of the input a goal-seek variable changes. Junctions that set a pressure (tanks,
    ''' assigned pressures) use solveValueEnum: 0 the elevation, 1 the pressure, 2 the
    ''' temperature; the percent inputs (a pipe's parameters 2 and 3, a valve's 3) are openings.
    ''' </summary>
    Friend Function GetGSCVarText(ByVal ObjectType As Integer, ByVal ParameterType As Integer) As String
        Select Case ObjectType
            Case 0
                Select Case ParameterType
                    Case 0 : Return "Diameter"
                    Case 1 : Return "Length"
                    Case 2, 3 : Return "Percent"
                End Select
            Case 2, 4
                Select Case ParameterType
                    Case solveValueEnum.solveElevation : Return "Elevation"
                    Case solveValueEnum.solvePressure : Return "Pressure"
                    Case solveValueEnum.solveTemperature : Return "Temperature"
                End Select
            Case 1, 3
                Return "Flow Rate"
            Case 8
                If ParameterType = 3 Then Return "Percent Open"
                Return "Loss Factor"
            Case 9
                Return "Setpoint"
            Case 17
                Return "Speed"
        End Select
        Return "Parameter " & CStr(ParameterType)
    End Function

    ''' <summary>
    ''' Reads the fluid FluidName of database DBSourceNum (0 the program's) into FluidObj, as for
    ''' a pipe's ambient fluid. ErrorCode is 0 when found, otherwise SetUpCustomData's error.
    ''' </summary>
    Friend Sub SetUpCustomFluidData(ByVal FluidName As String, ByRef FluidObj As Fluid, ByVal DBSourceNum As Integer, ByRef ErrorCode As Integer)
        ErrorCode = 0
        If FluidObj Is Nothing Then FluidObj = New Fluid
        FluidObj.FluidName = FluidName
        FluidObj.DBSourceNum = DBSourceNum
        FluidObj.SetUpCustomData(ErrorCode)
    End Sub

    ''' <summary>
    ''' The settling slurry data of every pipe that the solids friction (Wilson-Addie-Clift) reads:
    ''' the cosine of the pipe angle, cosh(60·d50/D) of the near-wall lift, the exponent M
    ''' (the solid's own when given, else 1/ln(d85/d50) up to 1.7, also SLROutput_M), the
    ''' relative densities Sf, Ss and Sm of carrier, solid and mixture (over water, 1000 kg/m3;
    ''' the mixture by volume fraction), d50 and d85 in mm, the fluid's drag coefficients, and
    ''' the solids density ratio function Sm − Sf that the solids gradient 0.22·(Sm − Sf)·(V50/V)^M
    ''' scales. Pipes without a solid keep the neutral values (1, 1, 1.7, 0).
    ''' </summary>
    Friend Sub SetSolidInformationInPipes()
        Dim i As Integer
        For i = 1 To MaxPipeIndex
            With PipeObj(i)
                .PipeCosineValue = CSng(Math.Cos(.PipeAngle * Math.PI / 180.0#))
                .cosh60d50D = 1.0F
                .Mwac = 1.7F
                .SolidsDensityRatioFunction = 0
                Dim FluidIndex As Integer = If(.FluidIndex > 0, .FluidIndex, 1)
                If FluidIndex > ComponentData.SystemData.NumberOfProjectFluids Then Continue For
                Dim Fld As Fluid = ComponentData.SystemData.ProjectFluid(FluidIndex)
                If Fld Is Nothing OrElse Fld.FluidSolid Is Nothing Then Continue For
                Dim Sld As Solid = Fld.FluidSolid
                Dim d50 As Double = Sld.d50Meters
                Dim d85 As Double = Sld.d85Meters
                Dim D As Double = .IDMeters(diaChangeEnum.diaSolverReduced)
                If d50 > 0 And D > 0 Then .cosh60d50D = CSng(Math.Cosh(60.0# * d50 / D))
                If Sld.MExponent > 0 Then
                    .Mwac = Sld.MExponent
                ElseIf d50 > 0 And d85 > d50 Then
                    .Mwac = CSng(Math.Min(1.7#, 1.0# / Math.Log(d85 / d50)))
                End If
                .SLROutput_M = .Mwac
                .SLROutput_d50 = d50 * 1000.0#
                .SLROutput_d85 = d85 * 1000.0#
                .SLROutput_Cd50 = Fld.Cd50
                .SLROutput_Cd85 = Fld.Cd85
                Dim RhoSolid As Double = Fld.DensitySolids
                If RhoSolid <= 0 And UnitsExist(Sld.DensityUnits) Then
                    Dim TSolid As Single = CSng(ConvertTemperature(.OutputTemperatureStag(1), "", Sld.CurveFitTemperatureUnits))
                    RhoSolid = Sld.GetDensityValue(TSolid) * Convert_To_lbm_ft3(Sld.DensityUnits) / 0.06242796548856326
                End If
                If RhoSolid > 0 And Fld.DensityPureFluid > 0 Then
                    .SLROutput_Sf = Fld.DensityPureFluid / 1000.0#
                    .SLROutput_Ss = RhoSolid / 1000.0#
                    .SLROutput_Sm = .SLROutput_Sf * (1 - Fld.SolidVolFraction) + .SLROutput_Ss * Fld.SolidVolFraction
                    .SolidsDensityRatioFunction = CSng(.SLROutput_Sm - .SLROutput_Sf)
                End If
            End With
        Next i
    End Sub

    ''' <summary>
    ''' Fills the junction library sources grid (FORMOutput.GRD_JunctionDBSource): one row per
    ''' cost database item (JunctionCommon.CostItem, 1-based) of each junction shown in output,
    ''' in row order (JctIndexFromRow), with the junction's number and name and the database. No such junction leaves only the
    ''' heading row, and the caller then removes the tab.
    ''' </summary>
    Friend Sub DisplayJctDBSources(ByVal JctIndexFromRow() As Integer)
        With FORMOutput.GRD_JunctionDBSource
            .Rows = 1
            .Cols = 2
            .FixedRows = 1
            .FixedCols = 0
            .TextMatrix(0, 0) = "Jct"
            .TextMatrix(0, 1) = "Cost Database"
            For Row As Integer = 1 To MaxJctIndex
                If Row > UBound(JctIndexFromRow) Then Exit For
                Dim j As Integer = JctIndexFromRow(Row)
                If j < 1 Or j > MaxJctIndex Then Continue For
                If Not JctObj(j).ShowInOutput Then Continue For
                For k As Integer = 1 To JctObj(j).CostItem.Count - 1
                    Dim Item As JctCostItem = JctObj(j).CostItem(k)
                    If Item Is Nothing OrElse String.IsNullOrEmpty(Item.CostDBDesc) Then Continue For
                    .Rows = .Rows + 1
                    .TextMatrix(.Rows - 1, 0) = JctObj(j).NumberAndName()
                    .TextMatrix(.Rows - 1, 1) = Item.CostDBDesc
                Next k
            Next Row
        End With
    End Sub

    ''' <summary>True when pipe PipeIndex has fittings or losses added to it (its own row in the cost report).</summary>
    Friend Function AddnlLossExist(ByVal PipeIndex As Integer) As Boolean
        If PipeIndex < 1 Or PipeIndex > MaxPipeIndex Then Return False
        Return PipeObj(PipeIndex).AddLossObj.NumAddLosses > 0
    End Function

    ''' <summary>
    ''' Pump reliability factor for the speed (a fraction, 1 = no loss of reliability): 1 up to
    ''' the rated speed; above it the bearing and seal life falls in proportion to the speed, so
    ''' the factor is 1 / SpeedRatio.
    ''' </summary>
    Friend Function CalcRFr(ByVal SpeedRatio As Double) As Double
        If SpeedRatio <= 1.0# Then Return 1.0#
        Return 1.0# / SpeedRatio
    End Function

    ''' <summary>
    ''' Pump reliability factor for the distance from the best efficiency point. FractionBEP is
    ''' the flow over the BEP flow and FlowGpm the flow in gal/min. Inside the preferred operating
    ''' region (70 % to 120 % of BEP) the factor is 1; below it falls linearly to 0.5 at no flow,
    ''' above it falls linearly to 0.5 at 150 % of BEP and stays there. A pump without flow
    ''' (FlowGpm 0 or less) gets the no-flow factor 0.5.
    ''' </summary>
    Friend Function CalcRFq(ByVal FractionBEP As Double, ByVal FlowGpm As Double) As Double
        If FlowGpm <= 0.0# Or FractionBEP <= 0.0# Then Return 0.5#
        If FractionBEP < 0.7# Then Return 0.5# + 0.5# * FractionBEP / 0.7#
        If FractionBEP <= 1.2# Then Return 1.0#
        If FractionBEP >= 1.5# Then Return 0.5#
        Return 1.0# - 0.5# * (FractionBEP - 1.2#) / 0.3#
    End Function

    ''' <summary>
    ''' Pump reliability factor for the impeller: an impeller trimmed below 90 % of its full
    ''' diameter (DiameterRatio) runs with a larger gap to the volute and more recirculation; the
    ''' factor falls linearly from 1 at 90 % to 0.5 at 70 % (and stays there), and a tip speed
    ''' (SpeedRatio times DiameterRatio) above the rated one divides it further by that tip speed
    ''' ratio.
    ''' </summary>
    Friend Function CalcRFd(ByVal SpeedRatio As Double, ByVal DiameterRatio As Double) As Double
        Dim Factor As Double
        If DiameterRatio >= 0.9# Then
            Factor = 1.0#
        ElseIf DiameterRatio <= 0.7# Then
            Factor = 0.5#
        Else
            Factor = 0.5# + 0.5# * (DiameterRatio - 0.7#) / 0.2#
        End If
        Dim TipSpeedRatio As Double = SpeedRatio * DiameterRatio
        If TipSpeedRatio > 1.0# Then Factor = Factor / TipSpeedRatio
        Return Factor
    End Function

    ''' <summary>The name of a heat exchanger's heat transfer model (HeatExchanger.HexType).</summary>
    Friend Function HeatExchTypeText(ByVal HexType As Integer) As String
        Select Case HexType
            Case HexTypeEnum.NoHeatTransfer
                Return "No Heat Transfer"
            Case HexTypeEnum.HeatRateFixed
                Return "Fixed Heat Rate"
            Case HexTypeEnum.HeatRateCurve
                Return "Heat Rate Curve"
            Case HexTypeEnum.OutletTempFixed
                Return "Fixed Outlet Temperature"
            Case HexTypeEnum.TempChangeFixed
                Return "Fixed Temperature Change"
            Case HexTypeEnum.TempChangeCurve
                Return "Temperature Change Curve"
            Case HexTypeEnum.ParallelFlowTypeSec
                Return "Parallel Flow (Thermal Link)"
            Case Else
                Return "Thermal Link"
        End Select
    End Function

    ''' <summary>The name of a cost unit style (ComponentData.unitstyleEnum) as FormatCostValue applies it: 1 thousands, 2 millions; "" for plain numbers.</summary>
    Friend Function GetUnitStyleText(ByVal UnitStyle As Integer) As String
        Select Case UnitStyle
            Case 1
                Return "Thousands"
            Case 2
                Return "Millions"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' The flow area (same units as PipeArea) of the orifice with discharge coefficient Cd that
    ''' gives the loss factor K based on a pipe of area PipeArea: the jet contracts to Cd times the
    ''' orifice area and expands again into the pipe, K = (PipeArea / (Cd Ao) - 1)^2, so
    ''' Ao = PipeArea / (Cd (1 + Sqrt(K))), never more than the pipe area. A special flag value of
    ''' K comes back as it is; a negative K gives the "not available" flag.
    ''' </summary>
    Friend Function Orifice_Area_From_K(ByVal K As Double, ByVal PipeArea As Double, ByVal Cd As Single) As Double
        If K <= GetSpecialOutputFlags(0, True) Then Return K
        If K < 0.0# Or Cd <= 0.0! Then Return GetSpecialOutputFlags(SpecialValueEnum.notAvailableValue, False)
        Return Math.Min(PipeArea / (Cd * (1.0# + Math.Sqrt(K))), PipeArea)
    End Function

End Module
