' Runs one solver request from model checks through setup, solving, optional goal seek or
' automated sizing, and writing or discarding the output. It first rejects bad input (heat
' transfer data, multi-condition events, remote-sensing relief valves, interstage bleeds, cost and
' sizing setup, pump curves, reference pressure), then builds an initial guess and steps through
' the time loop, calling Solver once for a steady run and once or more per time step for a
' transient run. Labels carry control between stages: Continuous, StartDiscrete and
' ContinueDiscrete are also resume targets chosen by the module-level CurrentOptimizationStatus.
' The module-level SolverError carries the outcome between the called routines and the four exit
' paths: normal finish, Cleanup, ExitProc and the graph-only ErrorHandler.
Option Strict Off
Option Explicit On

Partial Module SolveMod

    ''' <summary>
    ''' RunSolverFlag picks the mode: graph runs skip the output file, cost checks and time loop and
    ''' make a single Solver call; resume runs jump to the stage saved in CurrentOptimizationStatus;
    ''' archive runs load archived data after the initial guess and return. ErrorFlag is only reset
    ''' and set on the graph path, and IterationInfo is cleared for every non-graph run but is
    ''' appended to the graph error message.
    ''' </summary>
    Sub RunSolver(ByVal RunSolverFlag As runsolverEnum, Optional ByRef ErrorFlag As Boolean = False, Optional ByRef IterationInfo As String = "")

        Dim Status As Integer
        Dim Cost As Single
        Dim StartTimeSeconds As Single
        Dim NumIter As Integer
        Dim NumTransPoints As Integer
        Dim TimeStepsAccumToWrite As Integer
        Dim TransientSolverOn As Boolean
        Dim DoGSCSim As Boolean
        Dim NeedConsistentQ As Boolean
        Dim MessageText As String
        Dim Tmp As Integer
        Dim jPipe As Integer
        Dim SolutionRefined As Boolean
        Dim CheckTime As Single
        Dim DiscreteMessage As String
        Dim J As Integer
        Dim JI As Integer
        Dim RemoteVlvMessage As String
        Dim ShortErrorMessageCondition As Boolean

        ' Stays SolverInitialized through all checks and setup, and only becomes SolverRunning
        ' just before the Continuous label.
        SolutionStage = SolutionStageEnum.SolverInitialized

        If GeneralDebugFlag = gendebugEnum.gendebugModelRun Then
            CommonFiles.WriteDebugLineToFile("Starting RunSolver", 0, "", 1, 0, False)
        End If

        ' With the feature off, gscAccess can never equal gscAccessUse, so DoGSCSim below is
        ' forced False.
        If GSCEnabled = False Then FORMMDI.gscAccess = gscAccessEnum.gscAccessUnavailable
        ' With XTS off, the analysis is forced to steady, so the transient branch and its
        ' time-step checks are never taken.
        If XTSEnabled = False Then FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady

        ' ExitProc turns a still-clear SolverError into GENERAL_ERROR, so a failed check is always
        ' reported as a failure.
        If Not CheckHeatTransferData() Then GoTo ExitProc

        ' Only graph runs erase the solver arrays before setup; other modes rebuild them through
        ' SetupModelToRun later.
        If RunSolverFlag = runsolverEnum.runsolverGraph Then EraseSolverArrays()

        SetupSystemData(True)
        SetupAmbientFluids()

        ' Both transient analysis types require the multi-condition events to agree before any
        ' solver data is set up.
        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH Or FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
            If Not TransientEventMod.CheckMultiEventsConsistent() Then
                SolverError = SolverErrorEnum.MULTI_CONDITION_EVENT_ERROR
                GoTo Cleanup
            End If
        End If

        ' A steady run keeps NumTransPoints at 0, so the time loop below runs exactly once with J
        ' = 0.
        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
            TransientSolverOn = False
            NumIter = 0
            NumTransPoints = 0
            SetupInitialSolverData(analysisTypeEnum.analysisTypeSteady, True)
            If FatalSolverErrorExists() Then
                GoTo Cleanup
            End If
        Else
            ' Zero time steps would leave nothing to solve after J = 0, so the run is cancelled
            ' with a message; ExitProc keeps CANCEL_SOLVER because it is not NO_ERRORS.
            If (ComponentData.TransientControl.TotalTimeSteps = 0) Then
                MessageText = "There are no time steps defined. Please enter a valid Start Time, Stop Time and Time Step in Analysis Setup."
                ShowMessage(MessageText)
                SolverError = SolverErrorEnum.CANCEL_SOLVER
                GoTo ExitProc
            Else
                TransientSolverOn = True
                NumIter = 0
                ' The loop runs J from 0 to NumTransPoints inclusive, so 10 time steps give 11
                ' solves: the J = 0 initial state plus one per step.
                NumTransPoints = ComponentData.TransientControl.TotalTimeSteps
                ' Both transient analysis types are set up with the XTS analysis type argument.
                SetupInitialSolverData(analysisTypeEnum.analysisTypeTransientXTS, True)
            End If
            If Not CheckEventPipes() Then GoTo ExitProc
            ' Counts the steps solved since output was last written; compared with the output
            ' Frequency inside the loop.
            TimeStepsAccumToWrite = 0
        End If

        ' Goal seek and control only runs when access is set to use it and the run is not a graph
        ' run.
        If FORMMDI.gscAccess <> gscAccessEnum.gscAccessUse Or RunSolverFlag = runsolverEnum.runsolverGraph Then
            DoGSCSim = False
        Else
            DoGSCSim = True
            NeedConsistentQ = False
        End If

        'First, check to make sure that all relief valves that use remote pressure sensing are OK
        Dim NumInvalidRemoteVlvs As Integer
        ' Collects every relief valve whose remote-sensing pipe tag maps to index 0, treating that
        ' as a pipe that no longer exists, so all bad valves are reported together rather than one
        ' at a time.
        NumInvalidRemoteVlvs = 0
        Dim InvalidRemoteVlvList() As String
        For JI = 1 To ComponentData.NumberOfComponentTypes(ComponentTagEnum.ComponentTypeJunctionReliefv)
            Dim RV As ReliefValve = JctReliefValve(JI).JReliefValve
            If RV.UseRemoteSensing Then
                If PipeIndexFromTag(RV.RemotePipeNumber) = 0 Then
                    NumInvalidRemoteVlvs += 1
                    ' The list is grown to the new count, so entries sit at
                    ' 1..NumInvalidRemoteVlvs and element 0 is never filled.
                    ReDim Preserve InvalidRemoteVlvList(NumInvalidRemoteVlvs)
                    InvalidRemoteVlvList(NumInvalidRemoteVlvs) = JctReliefValve(JI).NumberAndName(True, 1, False)
                End If
            End If
            RV = Nothing
        Next JI

        ' Any invalid valve stops the run through Cleanup with GENERAL_ERROR, after one message
        ' naming all of them.
        If NumInvalidRemoteVlvs > 0 Then
            RemoteVlvMessage = "The folowing Relief Valves use Remote Sensing, and refer to pipes that no longer exist:" & vbCrLf & vbCrLf
            For JI = 1 To NumInvalidRemoteVlvs
                RemoteVlvMessage = RemoteVlvMessage & "    " & InvalidRemoteVlvList(JI) & vbCrLf
            Next JI
            RemoteVlvMessage = RemoteVlvMessage & vbCrLf & "Please make the necessary corrections."
            ShowMessage(RemoteVlvMessage)
            SolverError = SolverErrorEnum.GENERAL_ERROR
            GoTo Cleanup
        End If

        'Check for interstage bleed problems
        Dim ProblemsExist As Boolean
        Dim ProblemList As String
        ProblemList = ""
        ProblemsExist = False
        ' Both arguments are filled by reference; the run stops only when the flag comes back
        ' True, with the collected text as the message.
        CheckInterstageBleedConfigurations(ProblemsExist, ProblemList)
        If ProblemsExist Then
            ShowMessage(ProblemList)
            SolverError = SolverErrorEnum.GENERAL_ERROR
            GoTo Cleanup
        End If

        'Set the Object Indices of ALL Objects in the Workspace Groups
        ComponentData.WkspGroups.SetObjectIndices()

        ' Sizing at level 4 or 5 takes over the optimization machinery, so goal seek is switched
        ' off even when it was requested.
        If IsAutomatedSizingUsedAny() Then
            If OptimizationData.OptimizeLevel >= 4 Then
                OptimizationUse = OptimizationUseEnum.OptimizationUseOptimize
                DoGSCSim = False
            End If
        End If

        ' Incremented at StartSolve, so the first pass sees 1; that value gates output file
        ' creation and the single retry in Cleanup.
        numErrorTraps = 0

        TotalOptimizationCalls = 0
        NumSpecialValveChange = 0

        ' Carries over the cancel state of an existing progress form; the form's own flag is
        ' cleared only on a fresh (non-resume) start below.
        If FORMSolutionProgress IsNot Nothing Then
            SolverCancelFlag = FORMSolutionProgress.Cancelled
        Else
            SolverCancelFlag = False
        End If

        ' A resume restarts the existing stopwatch instead of replacing it, so elapsed time keeps
        ' accumulating, and skips every setup step from here to the chosen label. A status outside
        ' 0 to 2 falls through to a fresh start.
        If RunSolverFlag = runsolverEnum.runsolverResume Then
            SolverTimeElapsed.Start()

            Select Case CurrentOptimizationStatus
                Case 0
                    GoTo Continuous
                Case 1
                    GoTo StartDiscrete
                Case 2
                    GoTo ContinueDiscrete
            End Select
        End If

        ' Reset to -1 on every fresh run so values lowered in an earlier run are not carried over.
        FlowRelaxLoweredVal = -1
        FlowTolLoweredVal = -1
        ' A new Stopwatch per fresh run; Cleanup checks for Nothing in case it is reached before
        ' one exists.
        SolverTimeElapsed = New Stopwatch
        SolverTimeElapsed.Start()

        ' Timer gives seconds since midnight as a Single.
        ProtectCheckTime = CSng(Microsoft.VisualBasic.DateAndTime.Timer)

        If FORMSolutionProgress IsNot Nothing Then
            FORMSolutionProgress.Cancelled = False
        End If

        If GeneralDebugFlag = gendebugEnum.gendebugModelRun Then
            CommonFiles.WriteDebugLineToFile("RunSolver: Starting loop", 0, "", 1, 0, False)
        End If

' Retry target: Cleanup jumps back here once, so everything from here on must be safe to run
' twice.
StartSolve:

        numErrorTraps = numErrorTraps + 1

        ' Cleared on each pass so a retry starts without the error that caused it.
        SolverError = SolverErrorEnum.NO_ERRORS

        If RunSolverFlag <> runsolverEnum.runsolverGraph Then
            IterationInfo = ""
            'Initialize min and max values
            For jPipe = 1 To MaxPipeIndex
                PipeObj(jPipe).ResetPipeIDandArea()
            Next jPipe

            ' Transient runs must have steady and transient data consistent before the model is
            ' set up.
            If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Or FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH Then
                SteadyTransientConsistent()
                If FatalSolverErrorExists() Then GoTo Cleanup
            End If

            SetupModelToRun(True, True, True)

            ' Fatal setup errors only stop the run when ErrorTrap is set; otherwise execution
            ' continues to the later checks.
            If (FatalSolverErrorExists() And ErrorTrap) Then
                GoTo Cleanup
            End If

            ' The output file is created only on the first pass, so a retry from Cleanup reuses
            ' the same file.
            If RunSolverFlag <> runsolverEnum.runsolverGraph And numErrorTraps = 1 Then
                TransOutFile.CreateAndOpenFile()
                If FatalSolverErrorExists() Then GoTo Cleanup
            End If

            DetermineIsolatedLoops()
        Else
            ' Graph runs start with ErrorFlag False and clear the model status, so a flag left by
            ' an earlier graph run does not stick.
            ErrorFlag = False
            ClearModelStatus(True)
            SetupModelToRun(True, False, True)
            If (FatalSolverErrorExists() And ErrorTrap) Then
                GoTo Cleanup
            End If
        End If

        ' Sizing setup is checked only when sizing is used with level above 0 on a non-graph run;
        ' levels 2, 4 and 5 first need something chosen for the cost report or objective.
        If IsAutomatedSizingUsedAny() Then
            If OptimizationData.OptimizeLevel > 0 And RunSolverFlag <> runsolverEnum.runsolverGraph Then

                CheckTime = CSng(Microsoft.VisualBasic.DateAndTime.Timer)

                Select Case OptimizationData.OptimizeLevel
                    Case 2
                        If OptimizationData.InfoOnlyCostTypes.Count = 0 Then
                            ShowMessage("Nothing has been selected to show in the Cost Report. Please choose items to show in the Cost Report on Sizing Objective panel of the Sizing window.")
                            SolverError = SolverErrorEnum.OPTIMIZATION_SETUP_ERROR
                            GoTo Cleanup
                        End If
                    Case 4, 5
                        If OptimizationData.NumObjectiveCostTypes = 0 Then
                            ShowMessage("No objective has been set for sizing. Please select an item in the ‘Include in Sizing Objective’ column on Sizing Objective panel of the Sizing window.")
                            SolverError = SolverErrorEnum.OPTIMIZATION_SETUP_ERROR
                            GoTo Cleanup
                        End If
                End Select

                AddMessageToIterateForm("Checking sizing setup...")

                ' Each check stores its result in SolverError and the run stops at the first fatal
                ' one, so later checks can rely on earlier ones having passed.
                SolverError = CheckForUserPipeMaterials()
                If FatalSolverErrorExists() Then GoTo Cleanup

                SolverError = ChkPipeAndJctCostDBs()
                If FatalSolverErrorExists() Then GoTo Cleanup
                ' Unique pipes, pipe costs and tag-sorted output are prepared before the cost
                ' checks, which read through PipeIndexFromRow and JctIndexFromRow.
                SetUniquePipes()
                SetPipeCosts()
                SortOutputByTag()

                CheckTime = CSng(Microsoft.VisualBasic.DateAndTime.Timer)
                SolverError = CheckForPipeCosts(PipeIndexFromRow, True)
                If FatalSolverErrorExists() Then GoTo Cleanup
                SolverError = SetAndCheckJctCosts(JctIndexFromRow, True)

                If FatalSolverErrorExists() Then GoTo Cleanup

                SolverError = CheckModelSetup(PipeIndexFromRow, JctIndexFromRow, True)
                If FatalSolverErrorExists() Then
                    ' A fatal model setup result is replaced by OPTIMIZATION_SETUP_ERROR, which
                    ' also keeps Cleanup from adding its short error message.
                    SolverError = SolverErrorEnum.OPTIMIZATION_SETUP_ERROR
                    GoTo Cleanup
                End If

                'Check for non-critical model problems. Leave the result in Tmp in case we need it.  
                Tmp = CheckModelSetupNonCritical(PipeIndexFromRow, JctIndexFromRow, True)

                CheckCostReportConsistency()

                SolverTimeElapsed.Start()
            End If
        Else
            ' Without sizing, cost level 2 or more runs the same cost database, pipe and junction
            ' cost and model setup checks, but not the user pipe material or non-critical checks.
            If CostSettings.CostLevel >= 2 And RunSolverFlag <> runsolverEnum.runsolverGraph Then

                ' The optimization cost consistency check runs only when full cost information is
                ' not being shown.
                If Not ShowFullCostInfo() Then CheckOptCostConsistency()

                SolverError = ChkPipeAndJctCostDBs()
                If FatalSolverErrorExists() Then GoTo Cleanup
                SetUniquePipes()
                SetPipeCosts()
                SortOutputByTag()

                CheckTime = CSng(Microsoft.VisualBasic.DateAndTime.Timer)
                SolverError = CheckForPipeCosts(PipeIndexFromRow, True)
                If FatalSolverErrorExists() Then GoTo Cleanup
                SolverError = SetAndCheckJctCosts(JctIndexFromRow, True)

                If FatalSolverErrorExists() Then GoTo Cleanup

                SolverError = CheckModelSetup(PipeIndexFromRow, JctIndexFromRow, True)
                If FatalSolverErrorExists() Then
                    SolverError = SolverErrorEnum.OPTIMIZATION_SETUP_ERROR
                    GoTo Cleanup
                End If

                'More cost checks non Automated Sizing
                CheckCostReportConsistency()

                SolverTimeElapsed.Start()
            End If
        End If

        ' ChkConfig gets True for normal runs and False for graph runs; a result of 0 ends the run
        ' through ExitProc.
        If RunSolverFlag <> runsolverEnum.runsolverGraph Then
            Tmp = ChkConfig(True)
        Else
            Tmp = ChkConfig(False)
        End If

        If Tmp = 0 Then GoTo ExitProc

        If RunSolverFlag <> runsolverEnum.runsolverGraph Then
            'Initialize pump curves
            SolverTimeElapsed.Stop()

            Tmp = ChkPumpCurves()
            If Tmp = 0 Then GoTo ExitProc
            SolverTimeElapsed.Start()

            ' A result of 0 means no usable reference pressure; existing output is marked unusable
            ' before leaving through ExitProc.
            Tmp = ChkSysPress(True, False, False, False)

            If Tmp = 0 Then
                ComponentData.OutputData.IsThereOutput = 0 'Mark output files as unusable
                SolverError = SolverErrorEnum.NO_REF_PRESSURE_ERROR
                GoTo ExitProc
            End If

            ' Normal runs stop through Cleanup on a fatal initial guess error; graph runs instead
            ' go to ErrorHandler on any nonzero SolverError or a failed pressure check.
            InitialGuess(True)

            If FatalSolverErrorExists() Then GoTo Cleanup
        Else
            InitialGuess(False)

            If SolverError <> 0 Then GoTo ErrorHandler

            Tmp = ChkSysPress(False, ErrorFlag, True, False)
            If Tmp = 0 Then GoTo ErrorHandler
        End If

        MapKnownFlows(False)

        ' An archive run ends here after the initial guess and known flows: no solve, no output
        ' writing and no file closing.
        If RunSolverFlag = runsolverEnum.runsolverArchive Then
            ReadArchiveDataIntoSolver()
            Exit Sub
        End If

        If RunSolverFlag <> runsolverEnum.runsolverGraph Then
            AdjHeadsEqual()
        End If

        Status = 0

        ' Setup problems are shown as a list with OK and Cancel; the run continues only when the
        ' form reports Cancelled as 0. Inconsistent variables and goals always stop the run.
        If DoGSCSim Then
            OptimizationUse = OptimizationUseEnum.OptimizationUseGSC
            Dim GSCMsg As String
            If GSCManager.SetupSolver(GSCMsg) = False Then
                Dim QuestionForm As New General_Info_Form
                With QuestionForm
                    .Text = "Goal Seek and Control Initialization Problems"
                    .LBL_Question.Text = "The information listed below describes potential problems with the Goal Seek and Control input data. Do you want to continue the run?"
                    CommonControls.AddStringArrayToListBox(.LST_Info, GSCMsg, True)
                    .ShowOKCancel()
                    QuestionForm.ShowDialog()
                    Tmp = .Cancelled
                End With
                If Tmp <> 0 Then
                    SolverError = SolverErrorEnum.GSC_SETUP_ERROR
                    GoTo Cleanup
                End If
            End If
            If GSCManager.CheckVariablesAndGoals(GSCMsg, -1, True) = False Then
                Dim ListForm As New General_Info_Form
                With ListForm
                    .Text = "Goal Seek and Control Inconsistencies"
                    CommonControls.AddStringArrayToListBox(.LST_Info, GSCMsg, True)
                    .ShowData(0, 0, True)
                End With
                ListForm.ShowDialog()
                SolverError = SolverErrorEnum.GSC_SETUP_ERROR
                GoTo Cleanup
            End If
        End If

        If IsAutomatedSizingUsedAny() Then
            ' Level 4 and 5 sizing needs at least one pipe to size, and method 4 also needs at
            ' least one constraint, before any solve is attempted.
            If OptimizationData.OptimizeLevel >= 4 And RunSolverFlag <> runsolverEnum.runsolverGraph Then
                InitializeDOT(0)
                If GetNumDesignVariables() = 0 Then
                    MessageText = "Cannot size. There are no pipes selected to size."
                    ShowMessage(MessageText)
                    SolverError = SolverErrorEnum.OPTIMIZATION_SETUP_ERROR
                    GoTo Cleanup
                End If

                If GetNumConstraints() = 0 And OptimizationData.Method = 4 Then 'no constraints for mp
                    MessageText = "Cannot size. There are no design requirements. The Modern Penalty Method requires at least one design requirement."
                    ShowMessage(MessageText)
                    SolverError = SolverErrorEnum.OPTIMIZATION_SETUP_ERROR
                    GoTo Cleanup
                End If

                ' For an engineering objective, the first pipe flagged to cost zero when its size
                ' stays at the initial value triggers a Yes/No prompt; answering No stops the run.
                If OptimizationData.ObjectiveCategory = optobjCategoryEnum.optobjCatEngineering Then
                    Dim ObjectiveNotSet As Boolean
                    ObjectiveNotSet = False
                    For i As Integer = 1 To MaxPipeIndex
                        If PipeObj(i).ZeroCostIfOptIsInitial Then
                            ObjectiveNotSet = True
                            Exit For
                        End If
                    Next

                    If ObjectiveNotSet Then
                        MessageText = "Some pipes are set to be included in the objective only if the initial size changes. This option is only meaningful for Monetary sizing, and may not behave as expected for sizing based on a physical parameter like weight. Would you like to continue?"
                        Select Case ShowMessage(MessageText, MessageBoxButtons.YesNo, MessageBoxIcon.Information, , , MessageBoxDefaultButton.Button1)
                            Case DialogResult.No
                                SolverError = SolverErrorEnum.OPTIMIZATION_SETUP_ERROR
                                GoTo Cleanup
                        End Select
                    End If
                End If

            End If

            ' For any sizing level on a non-graph run, the model size check runs with the
            ' stopwatch stopped, and a fatal result is reported as OPTIMIZATION_SETUP_SIZE.
            If RunSolverFlag <> runsolverEnum.runsolverGraph Then
                SolverTimeElapsed.Stop()
                SolverError = CheckModelSize()
                If FatalSolverErrorExists() Then
                    SolverError = SolverErrorEnum.OPTIMIZATION_SETUP_SIZE
                    GoTo Cleanup
                End If
                SolverTimeElapsed.Start()
            End If

        Else

            If DoGSCSim And RunSolverFlag <> runsolverEnum.runsolverGraph Then

                ' Goal seek without sizing needs at least one applied variable, or there is
                ' nothing for it to adjust.
                If GSCManager.NumAppliedUniqueVariables(False) = 0 Then
                    MessageText = "Cannot perform goal seek. There are no variable parameters set."
                    ShowMessage(MessageText)
                    SolverError = SolverErrorEnum.GSC_SETUP_ERROR
                    GoTo Cleanup
                End If

            End If
        End If

        SolutionStage = SolutionStageEnum.SolverRunning

' Resume target for status 0; with goal seek active the refinement flag and stage are reset before
' the time loop.
Continuous:
        If DoGSCSim Then
            SolutionRefined = False
            CurrentOptimizationStatus = 0
        End If

        ' A graph run makes one Solver call with step -1 and reports errors through ErrorHandler
        ' rather than Cleanup.
        If RunSolverFlag = runsolverEnum.runsolverGraph Then
            Solver(RunSolverFlag, ErrorFlag, IterationInfo, -1, False)
            If (FatalSolverErrorExists() Or ErrorFlag) Then
                GoTo ErrorHandler
            End If
        Else

            ' Solve problem at all time steps
            AddMessageToIterateForm("Running Solver...")

            ' NumIter is 0, so J starts at -1 and becomes 0 on the first pass through the loop.
            J = NumIter - 1
            Do

                ' Each time step restarts the goal seek status and best objective so goals are
                ' sought afresh at every step.
                If DoGSCSim Then
                    Status = 0
                    ClearBestObjective()
                End If

                J = J + 1
                If TransientSolverOn Then
                    ' The step time is the start time plus J steps: a start of 0 s with DeltaTime
                    ' 0.5 gives 2.0 s at J = 4. Relaxation is reset from J = 1 onward, and the
                    ' tank iteration count restarts at 1 for each step.
                    StartTimeSeconds = TransientStartTimeSeconds + J * DeltaTime
                    TimeStepsAccumToWrite = TimeStepsAccumToWrite + 1

                    If J > 0 Then SetRelaxationParams(True)
                    NumTransientIterations = 1
                    NeedConsistentQ = False
                End If

' Tank iteration re-enters here at the same J; resetting TotalOptimizationCalls makes goal seek
' repeat its setup solve on each re-solve.
LoopForConstraints:
                TotalOptimizationCalls = 0

' Goal seek inner loop: call 0 is a plain setup solve with Status 1; later calls let
' OptimizeContinuous set Status, with Status forced to 0 before the first of them. The loop
' repeats while Status is above 0 and ends the run through Cleanup when Status is 3.
LoopForDiscSolve:
                If DoGSCSim Then
                    If TotalOptimizationCalls > 0 Then
                        If TotalOptimizationCalls = 1 Then
                            Status = 0
                        End If
                        OptimizeContinuous(Status, False)
                        If (FatalSolverErrorExists()) Then
                            GoTo ExitTransientLoop
                        End If
                        UpdateDesignVariables()
                        UpdateSolverDataAffectedByDesignVariables(0, NeedConsistentQ, False)
                        SetRelaxationParams(True)
                        ResetControlledDischargePressureJcts()
                        NonConvergedFlowSolutionFound = False
                        NumTriesToFindNonConvergedFlowSolution = 0
                    Else
                        Status = 1   'Setup
                    End If
                Else
                    Status = 0
                End If

                ' Only steps after J = 0 of a transient run use the transient solver mode; the
                ' initial state and steady runs use the caller's mode.
                If TransientSolverOn = True And J > 0 Then
                    ' Solve problem at current time step
                    Solver(runsolverEnum.RunSolverTransient, False, "", J, NeedConsistentQ)
                Else
                    ' Solve problem at current time step
                    Solver(RunSolverFlag, False, "", J, NeedConsistentQ)
                End If

                ' A user cancel skips all remaining steps and goes straight to the finishing code.
                If SolverError = SolverErrorEnum.CANCEL_SOLVER Then
                    GoTo ExitTransientLoop
                End If

                If DoGSCSim Then
                    ' After the setup solve, the optimizer, initial values and goals are
                    ' initialized from that first solution.
                    If TotalOptimizationCalls = 0 Then
                        InitializeDOT(J)
                        UpdateInitialRPRM()
                        GSCManager.InitializeGoals()
                        UpdateOptimizationParameters(True)
                    Else
                        If Not FatalSolverErrorExists() Then
                            'Save recent output in case the next iteration causes a fatal solver error and we need to drop to designs found previously
                            SaveRecentOutputToTempVars()
                        End If
                        ' A fatal error other than cancel from the update is cleared and the
                        ' output saved before it is reloaded, so the search goes on from the last
                        ' good design.
                        UpdateOptimizationParameters(False)
                    End If
                    If FatalSolverErrorExists() Then
                        If SolverError = SolverErrorEnum.CANCEL_SOLVER Then
                            GoTo ExitTransientLoop
                        Else
                            SolverError = SolverErrorEnum.NO_ERRORS
                            LoadRecentOutputFromTempVars()
                        End If
                    End If
                    TotalOptimizationCalls = TotalOptimizationCalls + 1
                    ' The progress fields are updated and DoEvents lets the form repaint and
                    ' register a cancel between optimization calls.
                    FORMSolutionProgress.TXT_Opt_Iter.Text = ToSTR(TotalOptimizationCalls)
                    FORMSolutionProgress.TXT_Cost.Text = GetObjectiveString(2)
                    FORMSolutionProgress.TXT_BestCost.Text = GetBestObjective(1)
                    My.Application.DoEvents()

                    If Status = 3 Then
                        WriteLog()
                        GoTo Cleanup
                    End If
                    If Status > 0 Then GoTo LoopForDiscSolve
                End If

                If RunSolverFlag <> runsolverEnum.runsolverGraph Then
                    UpdatePipeNonDimNumbersHT()
                End If

                If DoGSCSim Then
                    GSCManager.UpdateFinalValues(False)
                End If

                ' Transient steps update tank pressures and review control valve failure at the
                ' step time; steady runs review failure once with -1 below.
                If TransientSolverOn And RunSolverFlag <> runsolverEnum.runsolverGraph Then
                    UpdateTankNonRefPressure(0, False)
                    ReviewControlValveFailure(StartTimeSeconds)
                End If

                ' A fatal error here deletes the output file, since partial results should not be
                ' kept.
                If FatalSolverErrorExists() Then
                    TransOutFile.CloseAndDeleteFile()
                    GoTo ExitTransientLoop
                End If

                If ComponentData.NumberOfComponentTypes(ComponentTagEnum.ComponentTypePump) > 0 Then
                    CalcPDPumpAccHead()
                End If

                If RunSolverFlag = runsolverEnum.runsolverGraph Then GoTo NextTransLoop

                ' A steady run finishes here: final costs, original objective costs when sizing,
                ' final pressure drops and K values, then output, which sizing runs write only
                ' after optimization. Jumping to NextTransLoop ends the loop because
                ' NumTransPoints is 0.
                If Not TransientSolverOn Then
                    ReviewControlValveFailure(-1)

                    If CostOrSizingLevel() > 0 And RunSolverFlag <> runsolverEnum.runsolverGraph Then
                        CalcFinalCosts()
                    End If

                    'Set the original costs
                    If IsAutomatedSizingUsedAny() Then SetOriginalObjCosts()

                    CalcFinalDP(False, -1)

                    CalcFinalKPipe(False, -1)

                    If Not IsAutomatedSizingUsedAny() Then
                        'Finish up output
                        AddMessageToIterateForm("Writing output to file...")
                        TransOutFile.WriteCurrentOutput()
                    End If

                    GoTo NextTransLoop
                End If

                ' Intializing Arrays for Results only for transient run
                If J = 0 Then
                    ' Per-junction transient result storage is set up once, on the initial step
                    ' only.
                    For jjj As Integer = 1 To MaxJctIndex
                        JctObj(jjj).SetupTransientData(True)
                    Next
                End If

                ' With difference method 1, tanks are updated and the step is re-solved until they
                ' converge; the count starting at 1 forces at least one re-solve per step after J
                ' = 0. With MaxIterations 20, the error is raised on the pass that would raise the
                ' count to 20, after 19 solves of that step.
                If J > 0 And (Not FiniteTanksConverged() Or NumTransientIterations <= 1) And ComponentData.TransientControl.DifferenceMethod = 1 Then
                    TankUpdate(0)
                End If

                If J > 0 And (Not FiniteTanksConverged() Or NumTransientIterations <= 1) And ComponentData.TransientControl.DifferenceMethod = 1 Then
                    NumTransientIterations = NumTransientIterations + 1
                    If NumTransientIterations >= ComponentData.TransientControl.MaxIterations Then
                        TransOutFile.CloseAndDeleteFile()
                        SolverError = SolverErrorEnum.TRANSIENT_ITERATION_ERROR
                        GoTo ExitTransientLoop
                    End If
                    SetRelaxationParams(True)
                    GoTo LoopForConstraints
                End If

                ' Accumulated data is updated only once the step has passed the tank iteration, so
                ' re-solves are not counted twice.
                If J > 0 Then
                    UpdateAccumulatedData()
                End If

                Dim WroteTransient As Boolean
                WroteTransient = False

                ' Output is written at J = 0 and then every Frequency steps: with Frequency 5 the
                ' counter reaches 1 at J = 0, resets, and output follows at J = 5, 10 and so on.
                If TimeStepsAccumToWrite >= ComponentData.TransientControl.Frequency Or J = 0 Then

                    CalcFinalDP(False, -1)

                    CalcFinalKPipe(False, J)

                    TransOutFile.WriteCurrentOutput()
                    TimeStepsAccumToWrite = 0
                    WroteTransient = True

                End If

                'Update events
                If EventsExist Then UpdateEvents(StartTimeSeconds)

                ' Steps before the last prepare the next step's transient state; the final step
                ' only updates tanks to the end time.
                If J < NumTransPoints Then
                    ' Transient Update
                    TransientUpdate(StartTimeSeconds, J, 0, NumTransPoints, True)

                    'Reset controlled dischage pressure junctions for next time step
                    ResetControlledDischargePressureJcts()
                Else
                    'Last time step, so carry out last update then continue
                    TransientUpdateTank(0, StartTimeSeconds, J, StartTimeSeconds + DeltaTime, False, False, False, 0)
                End If

                'Update output for finite tanks
                If WroteTransient And J > 0 And NumFiniteTanks > 0 And ComponentData.TransientControl.DifferenceMethod = 1 Then
                    ' Tank output is updated only for steps just written, so it matches the rows
                    ' in the output file.
                    TransOutFile.UpdateTankOutput(J)
                End If

                If FatalSolverErrorExists() Then
                    TransOutFile.CloseAndDeleteFile()
                    GoTo ExitTransientLoop
                End If

                ' Percent complete is rounded up: J = 2 of 8 points gives ceiling(37.5) = 38.
                If J + 1 <= NumTransPoints Then
                    UpdateFormIterateTimeStep(CInt(System.Math.Ceiling((J + 1) / NumTransPoints * 100)))
                End If

' Reached directly by steady runs; the loop ends once J equals NumTransPoints.
NextTransLoop:
            Loop While J < NumTransPoints

        End If

        ' Graph runs stop after their single solve and skip sizing and output handling.
        If RunSolverFlag = runsolverEnum.runsolverGraph Then Exit Sub

        ' For level 4 and 5 sizing the solve just done is the initial design; its feasibility and
        ' objective value are recorded and reported before optimization starts.
        If IsAutomatedSizingUsedAny() Then
            If OptimizationData.OptimizeLevel >= 4 Then
                UpdateOptimizationParameters(True)
                UpdateInitialRPRM()

                'determines which cost to get the initial cost in the header
                MessageText = "Initial design is"
                If ConstraintViolated(Cost, True) Then
                    MessageText = MessageText & " infeasible."
                    InitialObjectiveFeasible = False
                Else
                    MessageText = MessageText & " feasible."
                    InitialObjectiveFeasible = True
                End If
                InitialObjectiveValue = GetObjectiveValue(2, True)
                MessageText = MessageText & " Cost of initial design is " & GetObjectiveString(2) & " (" & GetCustomDisplayUnit(CostSettings.UserCostUnits) & ") ..."
                AddMessageToIterateForm(MessageText)
            Else
                If OptimizationData.OptimizeLevel = 2 Then
                    OriginalDesignInitalCost = CalcInitalCostOnly() 'one last thing to do for an Objective run  
                End If
            End If
        End If

' Resume target for status 1. Continuous sizing runs for level 4 or 5 with method 3 or below or a
' continuous-type GA, and for level 4 with method 4; the start message is shown only on a fresh
' start.
StartDiscrete:
        If IsAutomatedSizingUsedAny() Then
            If (OptimizationData.OptimizeLevel >= 4 And (OptimizationData.Method <= 3 Or IsGAContinuousTypeMethod())) Or
               (OptimizationData.OptimizeLevel = 4 And OptimizationData.Method = 4) Then
                If CurrentOptimizationStatus = 0 Then
                    AddMessageToIterateForm("Performing continuous sizing...")
                End If

                SolutionRefined = False

                ' Recorded before the loop so a resumed run re-enters here instead of redoing the
                ' initial solve.
                CurrentOptimizationStatus = 1
StartContinuous:
                ' Each pass takes a design from OptimizeContinuous, rebuilds diameter-dependent
                ' solver arrays, solves and feeds the result back; Status above 0 repeats and
                ' Status 3 ends the run through Cleanup.
                OptimizeContinuous(Status, SolutionRefined)

                If FatalSolverErrorExists() Then
                    GoTo ExitTransientLoop
                End If

                UpdateLinkedParameters()
                SetupSolverOnlyArrays_DiameterDependent()
                SetRelaxationParams(True)

                Solver(runsolverEnum.runsolverNewRun, False, "", -1, False)

                If SolverError = SolverErrorEnum.CANCEL_SOLVER Then GoTo ExitTransientLoop

                UpdateOptimizationParameters(False)

                ' Fatal errors other than cancel are cleared so one bad design does not end the
                ' search.
                If FatalSolverErrorExists() Then
                    If SolverError = SolverErrorEnum.CANCEL_SOLVER Then
                        GoTo ExitTransientLoop
                    Else
                        SolverError = SolverErrorEnum.NO_ERRORS
                    End If
                End If

                TotalOptimizationCalls = TotalOptimizationCalls + 1
                FORMSolutionProgress.TXT_Opt_Iter.Text = ToSTR(TotalOptimizationCalls)
                FORMSolutionProgress.TXT_Cost.Text = GetObjectiveString(2)
                FORMSolutionProgress.TXT_BestCost.Text = GetBestObjective(1)
                Application.DoEvents()

                If Status = 3 Then
                    GoTo Cleanup
                End If

                If Status > 0 Then
                    GoTo StartContinuous
                End If

                ' A final continuous design that violates constraints ends sizing with
                ' CONTINUOUS_INFEASIBLE_ERROR, which makes the finishing code discard the output.
                If ConstraintViolated(Cost, False) Then
                    SolverError = SolverErrorEnum.CONTINUOUS_INFEASIBLE_ERROR
                    GoTo ExitTransientLoop
                End If
            End If

        End If

' Resume target for status 2; only level 5 sizing does discrete or GA optimization, and a resumed
' run skips the initialization below.
ContinueDiscrete:
        If IsAutomatedSizingUsedAny() Then
            If OptimizationData.OptimizeLevel = 5 Then

                Status = 0   'Setup

                ' The continuous cost is reported only when continuous sizing ran above; method 4
                ' still reports continuous sizing here because its continuous phase runs inside
                ' OptimizeDiscrete.
                If CurrentOptimizationStatus <= 1 Then
                    If OptimizationData.Method <= 3 Or IsGAContinuousTypeMethod() Then
                        DiscreteMessage = "Continuous cost was... " & GetObjectiveString(2) & " (" & GetCustomDisplayUnit(CostSettings.UserCostUnits) & ")"
                        DiscreteMessage = DiscreteMessage & "  (Solver Calls = " & FORMSolutionProgress.TXT_Opt_Iter.Text & ", Time = " & FORMSolutionProgress.TXT_Time.Text & ") ..."
                        AddMessageToIterateForm(DiscreteMessage)
                    End If
                    If OptimizationData.Method <> 4 Then
                        AddMessageToIterateForm("Performing discrete sizing...")
                    Else
                        AddMessageToIterateForm("Performing continuous sizing...")
                    End If

                    ' Methods up to 4 use the discrete optimizer; higher methods use the GA.
                    If OptimizationData.Method <= 4 Then
                        InitializeDOC()
                    Else
                        InitializeGA()
                    End If

                    Application.DoEvents()
                End If

                CurrentOptimizationStatus = 2
                SolutionRefined = False

                Dim GA_Output As Integer
                GA_Output = 0

StartGA:
                'Perform discrete optimization
                If OptimizationData.Method <= 4 Then
                    OptimizeDiscrete(Status, SolutionRefined)

                    ' Phase 1 to 2 is reported once by setting PenaltyPhase to 2 immediately after
                    ' the messages.
                    If PenaltyPhase = 1 Then
                        ' Penalty method is about to go from phase 1 (unconstrained minimization) to phase 2 (conversion to discrete and constrained minimimization).
                        DiscreteMessage = "Continuous cost was... " & GetObjectiveString(2)
                        DiscreteMessage = DiscreteMessage & "  (Solver Calls = " & FORMSolutionProgress.TXT_Opt_Iter.Text & ", Time = " & FORMSolutionProgress.TXT_Time.Text & ") ..."
                        AddMessageToIterateForm(DiscreteMessage)
                        AddMessageToIterateForm("Performing discrete sizing...")
                        PenaltyPhase = 2
                    End If

                    'Perform GA optimization
                ElseIf OptimizationData.Method >= 5 Then
                    OptimizeGA(Status, GA_Output)
                End If

                'NOTE: for a type 3 solution (solution at a lower bound), the solver will return a solver error but we need to keep that solution.
                If FatalSolverErrorExists() Then
                    ' A cancel ends sizing; any other fatal error is cleared so the design can
                    ' still be solved and judged.
                    If SolverError = SolverErrorEnum.CANCEL_SOLVER Then
                        GoTo ExitTransientLoop
                    Else
                        SolverError = SolverErrorEnum.NO_ERRORS
                    End If
                End If

                UpdateLinkedParameters()
                SetupSolverOnlyArrays_DiameterDependent()
                SetRelaxationParams(True)

                ' Run Solver to see how good solution is
                Solver(runsolverEnum.runsolverNewRun, False, "", -1, False)

                'If solution requires a user break-in, do not continue. Otherwise, continue discrete optimization.
                If SolverError = SolverErrorEnum.CANCEL_SOLVER Then
                    GoTo ExitTransientLoop
                End If

                UpdateOptimizationParameters(False)

                If FatalSolverErrorExists() Then
                    If SolverError = SolverErrorEnum.CANCEL_SOLVER Then
                        GoTo ExitTransientLoop
                    Else
                        ' For GA methods a cleared fatal error is also recorded in GAFailed.
                        If OptimizationData.Method = 5 Or IsGAContinuousTypeMethod() Then
                            SolverError = SolverErrorEnum.NO_ERRORS
                            GAFailed = True
                        Else
                            SolverError = SolverErrorEnum.NO_ERRORS
                        End If
                    End If
                End If

                TotalOptimizationCalls = TotalOptimizationCalls + 1

                With FORMSolutionProgress
                    .TXT_Opt_Iter.Text = ToSTR(TotalOptimizationCalls)
                    .TXT_Cost.Text = GetObjectiveString(2)
                    ' Method 4 still in phase 0 reads the best objective with argument 1; every
                    ' other case uses argument 2.
                    If OptimizationData.Method = 4 And PenaltyPhase = 0 Then
                        .TXT_BestCost.Text = GetBestObjective(1)
                    Else
                        .TXT_BestCost.Text = GetBestObjective(2)
                    End If
                    Application.DoEvents()
                End With

                If Status > 0 Then
                    GoTo StartGA
                End If

                ' An infeasible final discrete design sets DISCRETE_INFEASIBLE_ERROR and falls
                ' into the finishing code, which then discards the output.
                If ConstraintViolated(Cost, False) Then
                    ' Constraints are violated due to up hill solve.  No futher change being made.
                    SolverError = SolverErrorEnum.DISCRETE_INFEASIBLE_ERROR
                End If
            End If
        End If

' Common finish for every non-graph, non-archive run that was not sent to Cleanup, including
' cancels and infeasible sizing results.
ExitTransientLoop:

        If GeneralDebugFlag = gendebugEnum.gendebugModelRun Then
            CommonFiles.WriteDebugLineToFile("RunSolver: Finishing up", 0, "", 1, 0, False)
        End If

        If IsAutomatedSizingUsedAny() Then
            If CostOrSizingLevel() > 0 Then
                CalcFinalCosts()
            End If

            SendFinalMessages()

            'Save the best variables to optimization data:
            If OptimizationData.OptimizeLevel >= 4 And FORMSolutionProgress.Cancelled = False And SolverError = SolverErrorEnum.NO_ERRORS Then
                TransferContinuousDataToPipes()
                For jPipe = 1 To MaxPipeIndex
                    PipeObj(jPipe).UpdateOptimizedParams()
                Next jPipe
                TransOutFile.WriteCurrentOutput()
                TransOutFile.WriteCostReportData()
                FindMaxMinDia()
                TransOutFile.CloseFile(False)

            ElseIf FORMSolutionProgress.Cancelled = False And SolverError = SolverErrorEnum.NO_ERRORS Then
                TransOutFile.WriteCurrentOutput()
                TransOutFile.WriteCostReportData()
                TransOutFile.CloseFile(False)
            Else
                TransOutFile.CloseAndDeleteFile()
                'User clicked (X) button on form to cancel run
                ResetModelToOnCancel()
            End If
        Else
            ' Without sizing, step and steady output was already written in the loop, so only
            ' costs and the cost report are added before closing.
            If FORMSolutionProgress.Cancelled = False And SolverError = SolverErrorEnum.NO_ERRORS Then
                If TransientSolverOn And CostSettings.CostLevel > 0 Then
                    CalcFinalCosts()
                End If
                TransOutFile.WriteCostReportData()
                TransOutFile.CloseFile(False)

            Else
                TransOutFile.CloseAndDeleteFile()
                'User clicked (X) button on form to cancel run
                ResetModelToOnCancel()
            End If
            SendFinalMessages()
        End If

        ' With auto transfer on, a clean run saves its results as the next initial guess, except
        ' after level 4 or 5 sizing.
        If SolverError = SolverErrorEnum.NO_ERRORS And ComponentData.OutputData.AutoTransfer = 1 And FORMSolutionProgress.Cancelled = False Then
            If OptimizationData.OptimizeLevel < 4 OrElse Not IsAutomatedSizingUsedAny() Then
                SaveResultsAsInitialGuess(False)
            End If
        End If

        CurrentOptimizationStatus = 0

        With FORMSolutionProgress.BTN_ViewOutput
            If .Enabled And .Visible Then .Focus()
        End With

        'Finished run 
        If SolverError <> SolverErrorEnum.CANCEL_SOLVER Then
            If Not BatchMode Then
                If ComponentData.OutputData.OutputToPrinter = 1 Or ComponentData.OutputData.OutputToFile = 1 Then
                    FORMSolutionProgress.UseTimer = True
                    FORMSolutionProgress.StartTimer(5)
                End If
            Else
                FORMSolutionProgress.UseTimer = True
                FORMSolutionProgress.StartTimer(1)
            End If
        End If

        ' The optimization file is closed whenever goal seek or sizing was in use.
        If DoGSCSim Then
            CloseOptFile()
        Else
            If IsAutomatedSizingUsedAny() Then
                CloseOptFile()
            End If
        End If

        ' A cancel that keeps output opens the results and expands all output panels.
        If SolverError = SolverErrorEnum.CANCEL_SOLVER_KEEP_OUTPUT Then
            ViewResults(False, True, True, 0)
            'Auto-Expand All Panels in Output Form
            AFTPanelXpand.ExpandAllPanels(FORMOutput.pnlTabs, False)
        End If

        'leave sub if no problem encountered
        Exit Sub

' Error exit for failures during setup, goal seek or sizing; it discards the output file unless
' the run is retried.
Cleanup:

        If GeneralDebugFlag = gendebugEnum.gendebugModelRun Then
            CommonFiles.WriteDebugLineToFile("RunSolver: Error occurred, cleaning up", 0, "", 1, 0, False)
        End If

        ' When SolverError is 9 on the first pass, the error is cleared, the extended view menu
        ' state is changed and setup restarts at StartSolve; numErrorTraps is then 2, so a second
        ' occurrence does not retry.
        If SolverError = 9 And numErrorTraps <= 1 Then
            Err.Clear()
            FORMMDI.MNU_ViewExtended(False)
            GoTo StartSolve
        End If

        TransOutFile.CloseAndDeleteFile()

        CurrentOptimizationStatus = 0

        ' The short error dialog is skipped for cancel, optimization setup and goal seek setup
        ' errors, and whenever the transient error is supersonic flow detection.
        If Not (SolverError <> SolverErrorEnum.CANCEL_SOLVER AndAlso SolverError <> SolverErrorEnum.OPTIMIZATION_SETUP_ERROR AndAlso SolverError <> SolverErrorEnum.GSC_SETUP_ERROR) OrElse TransientSolverError = SolverErrorEnum.GASTRAN_SUPERSONIC_FLOW_DETECTION Then
            ShortErrorMessageCondition = False
        Else
            ShortErrorMessageCondition = True
        End If

        If ShortErrorMessageCondition Then
            ' The elapsed time is recorded for the message; a missing stopwatch counts as 0.
            If SolverTimeElapsed Is Nothing Then
                Exec_Time = 0.0
            Else
                Exec_Time = GetElapsedRunTimeSeconds(SolverTimeElapsed)
            End If

            MessageText = "Error occurred while running Solver." & vbCrLf & GetErrorMessage(SolverError)
            ' Interactive runs show the error, mark the progress form and disable Pause; batch
            ' runs just close the form.
            If BatchMode = False Then
                ShowMessage(MessageText, , MessageBoxIcon.Information, , HelpSource.HelpEnum.SolverErrors)
                AddMessageToIterateForm("Error occurred running solver. " & GetErrorMessage(SolverError))
                FORMSolutionProgress.Text = "Error"

                FORMSolutionProgress.BTN_Pause.Enabled = False

                Application.DoEvents()
            Else
                FORMSolutionProgress.Close()
            End If

        End If

        If DoGSCSim Then
            CloseOptFile()
        Else
            If IsAutomatedSizingUsedAny() Then
                CloseOptFile()
            End If
        End If

        Exit Sub
' Exit for failed checks that ended the run before solving; a still-clear SolverError becomes
' GENERAL_ERROR, and the progress form is closed and released.
ExitProc:

        If GeneralDebugFlag = gendebugEnum.gendebugModelRun Then
            CommonFiles.WriteDebugLineToFile("RunSolver: Exiting", 0, "", 1, 0, False)
        End If

        CurrentOptimizationStatus = 0

        Err.Clear()

        If SolverError = SolverErrorEnum.NO_ERRORS Then
            SolverError = SolverErrorEnum.GENERAL_ERROR
        End If

        If FORMSolutionProgress IsNot Nothing Then
            FORMSolutionProgress.Close()
            FORMSolutionProgress = Nothing
        End If
        TransOutFile.CloseAndDeleteFile()

        If DoGSCSim Then
            CloseOptFile()
        Else
            If IsAutomatedSizingUsedAny() Then
                CloseOptFile()
            End If
        End If
        Exit Sub

' Graph-only exit: shows the error with the iteration text and sets ErrorFlag for the caller,
' without touching the output file.
ErrorHandler:
        MessageText = "Error occurred while running Solver." & IterationInfo & vbCrLf & GetErrorMessage(SolverError)
        ShowMessage(MessageText, , MessageBoxIcon.Information)
        ErrorFlag = True

    End Sub

End Module
