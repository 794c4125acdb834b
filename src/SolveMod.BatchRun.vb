Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO
Imports CodeBase.CompareTools

Partial Module SolveMod

    '***
    '***
    '***  VARIABLES
    '***  ********

    ''' <summary>
    ''' Runs each entry of BatchFiles (1-based) in turn as a project file, a scenario or an
    ''' automatic valve timing variation, collects status lines, and shows them in a summary window
    ''' at the end.
    ''' </summary>
    Sub RunBatch()

        'run all batch files
        'check if code crashed (no readers were left open, errors reported, etc)
        '*************************************************************************
        Dim MousePointer As Cursor
        Dim ProjFileName As String
        Dim FileNumber As Integer
        Dim FailedBatchRun As Boolean
        Dim ModelCrashed As Boolean
        Dim ScenarioIndex As Integer
        Dim ValveNum As Integer
        Dim FORMInfo As General_Info_Form

        Dim ProgForm As New General_ProgressBar_Form          'Declare the progress bar form object (only if needed)

        If ErrorTrap Then On Error GoTo ErrorHandler

        BatchMode = True      'indicator that job submitted in batch mode
        MousePointer = Cursor.Current

        ' Each batch starts with a fresh status list; entries are appended through
        ' AddStringToBatchErrorArray.
        ReDim BatchErrorArray(1)
        NumBatchErrorArray = 0

        BatchFlagPrintOutput = False

        'save current state of save output file check box so it can be restored at the end of the batch run
        'these settings checked (and perhaps changed) in Automatic file naming function
        'these are global settings controlled by the Batch Settings dialog box
        BatchFlagSaveOutputFile = IsCheckBoxChecked(FormBatchManager.CHK_File)

        BatchFlagSavePDFFile = IsCheckBoxChecked(FormBatchManager.CHK_PDFFile)

        'batch file options

        BatchFlagExportOutput = False 'if an output window/or report is printed or saved it will not be used in an export
        BatchFlagConvertFiles = False
        BatchFlagDebugCreateCheckpointFiles = False
        BatchFlagDebugRunFromCheckpointFiles = False
        BatchFlagJSONExport = False
        BatchJSONObject = New Compare_Export

        If ErrorTrap Then On Error GoTo ErrorHandler

        'set selected contol to true
        If BatchRunTypeSelected = BatchRunTypeEnum.SelectedScenarios Then
            ' Every scenario's batch flag is cleared first, so only the scenarios listed for this
            ' batch are marked.
            ScenarioMgr.ClearBatchFlag()
            For FileNumber = 1 To NumberOfBatchFiles
                ScenarioIndex = ScenarioMgr.GetScenarioIndex(BatchFiles(FileNumber))
                ScenarioMgr.Scenario(ScenarioIndex).IncludeInBatchFile = True
            Next FileNumber
        End If

        ' Initializing for automatic variation batch runs
        FailedBatchRun = False

        If SilentBatchRun Then
            ' The bar's maximum is the entry count, and it is advanced with the entry number after
            ' each entry.
            ProgForm.SetUpProgressBarForm("", "        Batch Run Progress", NumberOfBatchFiles, True)
            ProgForm.Show()
        End If

        For FileNumber = 1 To NumberOfBatchFiles
            ' ModelCrashed is reset for every entry but FailedBatchRun is not, so one failure
            ' marks the whole batch while the remaining jobs still run.
            ModelCrashed = False  'default so model can crash only once and still try the other jobs
            SolverError = SolverErrorEnum.NO_ERRORS
            If BatchRunTypeSelected = BatchRunTypeEnum.ProjectFileList Then
                ProjectName = BatchFiles(FileNumber)
                ProjectName = ProjectName.Trim
            Else ' Must be selected scenarios or an automatic variation batch
                ProjFileName = BatchFiles(FileNumber)
            End If

            ' The entry name goes in first as a header, and that entry's status lines follow it in
            ' the summary.
            BatchErrorArrayString = BatchFiles(FileNumber)
            AddStringToBatchErrorArray(BatchErrorArrayString)

            ' Keyword entries only set flags. Those flags stay on for every later entry, because
            ' they are cleared only at the start and end of the whole batch.
            If ToUpperAFT(ProjectName).Trim = "EXPORT" Then
                BatchFlagExportOutput = True
            ElseIf ToUpperAFT(ProjectName).Trim = "CONVERT" Then
                BatchFlagConvertFiles = True
            ElseIf ToUpperAFT(ProjectName).Trim = "CHECKPOINTCREATE" Then
                BatchFlagDebugCreateCheckpointFiles = True
            ElseIf ToUpperAFT(ProjectName).Trim = "CHECKPOINTRUN" Then
                BatchFlagDebugRunFromCheckpointFiles = True
            ElseIf ToUpperAFT(ProjectName).Trim.Split("=")(0) = "JSON_EXPORT" Then
                BatchFlagExportOutput = True
                BatchFlagJSONExport = True
                BatchJSONObject.Application = My.Application.Info.ProductName
                BatchJSONObject.Version = My.Application.Info.Version
                BatchJSONObject.DateTime = DateTime.Now()
                ' Path.GetDirectoryName drops the file part before the split, so an entry
                ' "JSON_EXPORT=C:\Results\run.txt" gives "JSON_EXPORT=C:\Results" and then
                ' "C:\Results" after the "=".
                BatchJSONObject.OriginalResultDirectory = Path.GetDirectoryName(ProjectName).Trim.Split("=")(1)
            Else
                ' A blank entry leaves only its header line and runs nothing.
                If ProjectName.Trim.Length = 0 Then
                    'ignore bogus project names
                Else
                    BatchMode = True

                    If BatchRunTypeSelected = BatchRunTypeEnum.ProjectFileList Then
                        OldProject()
                    Else
                        FORMWorkspace.ClearLastView()
                        ScenarioMgr.CurrentPathName = ProjFileName
                        ScenarioMgr.LoadNewScenario(ProjFileName, False, False)
                    End If

                    'supress printing while batch running
                    If BatchFlagExportOutput Then
                        'dont print any output
                        OutputData.OutputToPrinter = DialogResult.None
                        ' Both printer and file output are turned off, so export batches produce
                        ' only the export.
                        OutputData.OutputToFile = DialogResult.None
                    End If

                    If BatchRunTypeSelected = BatchRunTypeEnum.AutomaticVariation Then
                        AutoVaryBatchError = False
                        For ValveNum = 1 To NumAutoVaryValves
                            AutoVaryValveSetup(AutoVaryValveJctIndex(ValveNum))
                        Next ValveNum

                        'Check for error here and skip this candidate if error occurs.
                        If AutoVaryBatchError Then
                            AutoVaryBatchError = False
                            FailedBatchRun = True
                            Err.Clear()
                            ' A candidate whose valve setup failed still goes through the valve
                            ' finish step and the progress update.
                            GoTo CloseBatchCandidate
                        End If

                        ' The cycle time walks from min to max in steps of the increment; with min
                        ' 100, incr 50 and max 200 the passes run at 100, 150 and 200 ms.
                        AutoVaryCurrentCycleTime_ms = AutoVaryValveSearchMinTime_ms

                    End If
                    ' For any other run type the Until condition is already true, so the body runs
                    ' exactly once.
                    Do

                        'If running in Batch Mode and an AutoVary Job, then update the CycleTime for the valves and
                        '   put this value in the FORMAutoVary_CloseTime_Enabled form text box
                        'Such that StartSolver does not open this dialog box.  Also set the flag AutoVaryComplete if the
                        '    search max time is reached.
                        If BatchRunTypeSelected = BatchRunTypeEnum.AutomaticVariation Then
                            AutoVaryValveUpdate(AutoVaryCurrentCycleTime_ms)
                            ' Set before solving on the pass whose next step would pass the max
                            ' (200 + 50 > 200 in the example), so the success lines and the blank
                            ' separator are written only once per candidate.
                            If (AutoVaryCurrentCycleTime_ms + AutoVaryValveSearchIncrTime_ms) > AutoVaryValveSearchMaxTime_ms _
                            Then
                                AutoVaryComplete = True
                            End If
                        End If

                        'Determine if the Batch Job is to run some actions on file or is it actually running the solver.
                        If BatchFlagConvertFiles Then

                            ' Convert entries never start the solver; clearing the cancel flag
                            ' keeps a stale cancel from sending the batch to the error handler.
                            SolverCancelFlag = False
                        Else
                            'if u are supposed to pass the solver to run

                            If FORMMDI.ModelReady And ProjectName <> "Untitled" Then


                                If BatchExportOnly Then
                                    'Export Only Option is checked.
                                    'Check to see if a .out file exists for this scenario.

                                    If ScenarioMgr.Scenario(ScenarioMgr.CurrentNumber).DoesOutFileExist Then
                                        'If Yes, then just export its contents
                                        GlobalDeclarations.ExcelExportMgr.ExportBatchRun()
                                    Else
                                        'Out file does not exist, continue running the solver.  An out file will be made for this
                                        ' scenario, and the settings will be ExportOnly, but the scenario can be run again without being changed.
                                        GlobalDeclarations.ExcelExportMgr.ExportBatchRun()
                                        BatchErrorArrayString = "  - The .out file does not exist or could not be opened. Please rerun this scenario."
                                        AddStringToBatchErrorArray(BatchErrorArrayString)
                                        FailedBatchRun = True
                                        ModelCrashed = True
                                    End If
                                Else
                                    If BatchFlagDebugRunFromCheckpointFiles Then
                                    Else
                                        If BatchFlagDebugCreateCheckpointFiles Then
                                            StartSolver(False)
                                            ' When checkpoint files are being created, a cancel
                                            ' that keeps output counts as success, so the entry is
                                            ' neither failed nor reported as cancelled.
                                            If SolverError = SolverErrorEnum.CANCEL_SOLVER_KEEP_OUTPUT Then
                                                SolverError = SolverErrorEnum.NO_ERRORS
                                                SolverCancelFlag = False
                                            End If
                                        Else 'normal
                                            StartSolver(False)
                                        End If
                                    End If


                                    ' With Option Strict Off the enum is tested as a Boolean, so
                                    ' any nonzero SolverError counts as a failed run.
                                    If SolverError Then
                                        FailedBatchRun = True
                                        ModelCrashed = True
                                    Else
                                        'save modified file here to get output info
                                        SaveBuildFile(0, 0, True, False, True, Nothing)
                                        GlobalDeclarations.ExcelExportMgr.ExportBatchRun()

                                    End If
                                End If
                            Else
                                If ProjectName = "Untitled" Then
                                    BatchErrorArrayString = "  - Model must be saved before running in Batch Mode - unable to run model."
                                    AddStringToBatchErrorArray(BatchErrorArrayString)
                                    FailedBatchRun = True
                                    ModelCrashed = True
                                Else
                                    BatchErrorArrayString = "  - Model could not be run because it is not defined."
                                    AddStringToBatchErrorArray(BatchErrorArrayString)
                                    FailedBatchRun = True
                                    ModelCrashed = True
                                End If

                            End If
                        End If

                        ' Clears error state left by called routines that handled their own
                        ' errors, so the final Err.Number check reflects only errors trapped here.
                        Err.Clear()

                        'check for error occurred while solving model

                        'set default error messages
                        'check for user canceled
                        If SolverError AndAlso SolverError <> SolverErrorEnum.CANCEL_SOLVER Then
                            BatchErrorArrayString = "  - Error occurred while running Solver. " & GetErrorMessage(SolverError)
                            AddStringToBatchErrorArray(BatchErrorArrayString)
                        ElseIf SolverCancelFlag Then
                            BatchErrorArrayString = "  - Cancelled"
                            AddStringToBatchErrorArray(BatchErrorArrayString)
                            FailedBatchRun = True
                            ' Cancelling abandons every remaining entry; the jump bypasses
                            ' CloseBatchCandidate, so neither the valve finish step nor the
                            ' progress update runs for this entry.
                            GoTo ErrorHandler
                        ElseIf Not ModelCrashed And Not BatchFlagConvertFiles Then
                            If (BatchRunTypeSelected = BatchRunTypeEnum.AutomaticVariation And AutoVaryComplete) _
                               Or (BatchRunTypeSelected <> BatchRunTypeEnum.AutomaticVariation) Then

                                BatchErrorArrayString = "  - Run Completed Successfully"
                                AddStringToBatchErrorArray(BatchErrorArrayString)

                                BatchErrorArrayString = "  - Scenario had " & MessageManager.NumMessages & " Warnings and " & MessageManager.NumDesignAlerts & " Design Alerts"
                                AddStringToBatchErrorArray(BatchErrorArrayString)

                                ' Scenario runs store their results through the scenario settings,
                                ' while file-list runs save the build file here.
                                If BatchRunTypeSelected = BatchRunTypeEnum.ProjectFileList Then
                                    'Placed here to prevent overwiting the OUT file each time
                                    SaveBuildFile(0, 0, True, False, True, Nothing)
                                Else
                                    ScenarioMgr.ActiveScenario.UpdateCurrentScenarioSettings(True)
                                End If
                            End If
                        End If 'end of checking for CONVERT flag

                        'save model if convert flag is set (see decision block above) - Use dialog box file to get output info
                        If BatchFlagConvertFiles Then
                            'write out global dialog box data
                            SaveBuildFile(0, 0, True, False, True, Nothing)
                            BatchErrorArrayString = "  - Model Converted and Saved Successfully"
                            AddStringToBatchErrorArray(BatchErrorArrayString)
                            If ModelLoadError = ModelLoadErrorEnum.FluidsHaveBeenUpdated Then
                                BatchErrorArrayString = "  - ** Fluids have been updated **"
                                AddStringToBatchErrorArray(BatchErrorArrayString)
                            End If
                        End If

                        BatchErrorArrayString = " "
                        ' One blank separator per entry: on the last variation pass, on a crash,
                        ' or on the single pass of other run types.
                        If (BatchRunTypeSelected = BatchRunTypeEnum.AutomaticVariation And AutoVaryComplete) Or _
                        (BatchRunTypeSelected <> BatchRunTypeEnum.AutomaticVariation) Or ModelCrashed Then
                            AddStringToBatchErrorArray(BatchErrorArrayString)
                        End If
                        ''Start of the code to write the AutoVary.orf file from the Output of the batch run.
                        If BatchRunTypeSelected = BatchRunTypeEnum.AutomaticVariation Then
                            ' Currently only supports one valve setup
                            FormGlobalMesssage = New Cancel_Form
                            FormGlobalMesssage.ShowGenericMessage(AFTAppName, "Writing output report file. Please wait.", False)
                            FormGlobalMesssage.Show()
                            ' Lets the message form paint before the output writing blocks the UI
                            ' thread.
                            System.Windows.Forms.Application.DoEvents()
                            For ValveNum = 1 To NumAutoVaryValves
                                AutoVaryWriteOutput(AutoVaryValveJctIndex(ValveNum), True)

                            Next ValveNum
                            AutoVaryCurrentCycleTime_ms = AutoVaryCurrentCycleTime_ms + AutoVaryValveSearchIncrTime_ms

                            FormGlobalMesssage.Close()
                        End If

                        'End Do Loop iteration when not on the automatic valve close batch run.

                    Loop Until (AutoVaryCurrentCycleTime_ms > AutoVaryValveSearchMaxTime_ms) Or _
                               (BatchRunTypeSelected <> BatchRunTypeEnum.AutomaticVariation)
                End If

            End If
CloseBatchCandidate:
            ' Runs for every candidate in an automatic variation batch, including the ones skipped
            ' after a setup error.
            If BatchRunTypeSelected = BatchRunTypeEnum.AutomaticVariation Then
                AutoVaryValveFinish()
            End If
            If SilentBatchRun Then ProgForm.UpdateProgressBar(FileNumber)
        Next FileNumber


ErrorHandler:

        ' From here on errors are ignored so that cleanup and the summary window still happen.
        If Err.Number <> 0 Then FailedBatchRun = True
        If ErrorTrap Then On Error Resume Next
        If BatchRunTypeSelected = BatchRunTypeEnum.ProjectFileList Then
            ' In file-list mode the last batch model is unloaded and an empty project is set up,
            ' so the workspace is not left holding that model.
            ClearModelObjects()           'Clear model objects (also closes all input files for now)
            ClearOutputWindows(False, False, False, False, False)          'Close the output windows (if any open)
            InitializeProjectObjects()    'Initialize a project objects (sets number to zero)

            SetupNewProject()

        End If

        'write last status message
        BatchErrorArrayString = " "
        AddStringToBatchErrorArray(BatchErrorArrayString)
        ' A nonzero Err.Number here means the loop was left through a trapped runtime error.
        If Err.Number = 0 And Not FailedBatchRun Then
            BatchErrorArrayString = "All batch runs completed without errors!"
            AddStringToBatchErrorArray(BatchErrorArrayString)
        Else
            BatchErrorArrayString = "Errors encountered during batch runs..."
            AddStringToBatchErrorArray(BatchErrorArrayString)

        End If 'do not show status messages if old errors


        'set mouse pointer back to default
        Cursor.Current = Cursors.Default

        If SilentBatchRun Then ProgForm.Close()

        If BatchFlagExportOutput Then
            If BatchFlagJSONExport Then
                BatchJSONObject.BatchErrors = BatchErrorArray.ToList()
                Tools.WriteBatchToJSON(BatchJSONObject)
            End If

        End If
        FORMInfo = New General_Info_Form
        With FORMInfo
            If (.HelpTopic = HelpSource.HelpEnum.Home) Then .HelpTopic = HelpSource.HelpEnum.Running_Models_in_Batch_Mode
            .Text = "Batch Run Status"
            .LBL_Header.Text = "Batch Run Status Messages:"
            .ShowDataWithArray(0, 0, BatchErrorArray, NumBatchErrorArray, True, True)
            .ShowDialog(FORMMDI)
        End With
        ' The status list and the flags are emptied so the next batch starts from a clean state.
        ReDim BatchErrorArray(1)
        NumBatchErrorArray = 0
        Cursor.Current = MousePointer
        BatchMode = False
        BatchFlagExportOutput = False
        BatchFlagConvertFiles = False
        BatchFlagDebugCreateCheckpointFiles = False
        BatchFlagDebugRunFromCheckpointFiles = False

    End Sub

    ''' <summary>
    ''' Reads the cost from the saved output file MSOutputTransFile(TransFileIndex) when the index
    ''' is above 0, otherwise from the live pipe or junction object. PipeCostType picks the pipe
    ''' cost report or the additional loss cost report, and any other object type gives 0.
    ''' </summary>
    Friend Function GetObjCostValue(ByRef TransFileIndex As Integer, ByRef ObjType As objtypesEnum, ByRef ObjIndex As Integer, ByRef CostType As optobjCostTypeEnum, Optional ByRef PipeCostType As objtypesEnum = objtypesEnum.objtypePipe) As Single
        'returns the cost of the ObjCostType_PumpCapitalCost type of object
        Dim TransObjType As TransObjTypeEnum
        Dim IVal1 As Integer
        Dim RVal1 As Single
        Dim IVal2 As Integer
        Dim IVal3 As Integer
        Dim CVal As String
        Dim LVal As Boolean

        If TransFileIndex > 0 Then
            Select Case ObjType

                Case objtypesEnum.objtypePipe
                    If PipeCostType = objtypesEnum.objtypePipe Then
                        With MSOutputTransFile(TransFileIndex)
                            TransObjType = TransObjTypeEnum.TransObjTypePipeCostReport
                            IVal1 = ObjIndex
                            IVal2 = CInteger(CostType, False)
                            RVal1 = 0
                            IVal3 = -1
                            CVal = "None"
                            LVal = True

                            GetObjCostValue = .GetSingleValue(TransObjType, ObjIndex, IVal2, RVal1, IVal3, CVal, LVal, 0)
                        End With
                    Else

                        With MSOutputTransFile(TransFileIndex)
                            TransObjType = TransObjTypeEnum.TransObjTypeAddLossCostReport
                            IVal1 = ObjIndex
                            IVal2 = CInteger(CostType, False)
                            RVal1 = 0
                            IVal3 = -1
                            CVal = "None"
                            LVal = True

                            GetObjCostValue = .GetSingleValue(TransObjType, ObjIndex, IVal2, RVal1, IVal3, CVal, LVal, 0)
                        End With
                    End If

                Case objtypesEnum.objtypeJct
                    With MSOutputTransFile(TransFileIndex)
                        TransObjType = TransObjTypeEnum.TransObjTypeJctCostReport
                        IVal1 = ObjIndex
                        IVal2 = CInteger(CostType, False)
                        RVal1 = 0
                        IVal3 = -1
                        CVal = "None"
                        LVal = True

                        GetObjCostValue = .GetSingleValue(TransObjType, ObjIndex, IVal2, RVal1, IVal3, CVal, LVal, 0)
                    End With

            End Select

        Else
            Select Case ObjType

                Case objtypesEnum.objtypePipe
                    GetObjCostValue = PipeObj(ObjIndex).GetCostForType(CostType, PipeCostType)

                Case objtypesEnum.objtypeJct
                    GetObjCostValue = JctObj(ObjIndex).GetCostForType(CostType)

            End Select
        End If

        ' Written as Not (x > flag) rather than x <= flag so that a NaN also comes back as 0,
        ' since any comparison with NaN is false.
        If Not (GetObjCostValue > GetSpecialOutputFlags(0, True)) Then
            GetObjCostValue = 0
        End If
    End Function

End Module
