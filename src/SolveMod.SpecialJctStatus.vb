' Walks all junctions once and applies state changes to control valves (type 9), relief valves
' (21), check valves (10), sprays (16) and pumps (17). It writes those changes into the JctObj
' entries and reports them to the progress list, SpecialValveChange, the message manager or the
' transient log. The result starts True and most changes clear it, which tells the caller the
' network changed. On a new run or transient step 0, Solver3.WeakestControlValve may pick one
' control valve; then only that valve gets the full check, other type 9 junctions get only the
' regain check, and the other types get none. Flagged control-valve closures trigger
' UpdateClosedLegPressures after the loop.
Option Strict Off
Option Explicit On

Imports System.IO
Imports C1.Win.C1FlexGrid
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraEditors.Filtering.Templates

Partial Module SolveMod


#Region " FUNCTION SpecialJctStatus"
    ''' <summary>
    ''' RunSolverFlag is only read here. It decides when the weakest control valve is chosen and
    ''' keeps relief and check valves out of transient runs. CurrentTimeStep defaults to -1, which
    ''' puts CurrentEventTime one DeltaTime before StartTimeSeconds. Because the combined check
    ''' valve reopens only when the step is above 0, that default also keeps the valve shut.
    ''' </summary>
    Private Function SpecialJctStatus(ByRef RunSolverFlag As runsolverEnum, Optional ByRef CurrentTimeStep As Integer = -1) As Boolean

        'fOR CONTROL VALVES THIS ROUTINE DETERMINES IF THE VALVE IS STILL IN CONTROL

        Dim LastLeg As Integer
        ' MCLeg is the leg read for flow, in the pump pressure checks and the combined check
        ' valve. LastLeg is the leg whose closed state tells whether a control valve was already
        ' shut. Both are chosen per junction in the With block below.
        Dim MCLeg As Integer
        Dim PipeIndex1 As Integer
        Dim JctIndex As Integer
        Dim ValveState As Integer
        Dim ChangeFlag As Boolean
        ' ReliefCrack is passed to ReliefValveStateChange and then formatted, with its units, into
        ' every relief valve message built below.
        Dim ReliefCrack As Single
        Dim Dp As Single
        ' eventType is compared with JControlValve.SolverFailureState after each detected loss of
        ' control and then stored there, so a failure is logged only when its cause differs from
        ' the last stored one.
        Dim eventType As GlobalDeclarations.CVFailedCause         'Used for XTS : If the control valve is full open or full close.
        Dim i As Integer
        Dim Msg As String
        Dim fRunSolver As Boolean
        Dim ControlledJct As Integer
        Dim PressureIn As Single
        Dim pressurefinal As Single
        Dim Speed As Single
        Dim Flow0 As Double
        Dim PumpPower As Double

        '***************************************************************
        'Calculate the current event time
        'There seems to be a problem with the StartTimeSeconds from XTS (when running NewRUN rather than from the XTS file) - leave it here for now**************************
        Dim CurrentEventTime As Single = CurrentTimeStep * DeltaTime + ComponentData.TransientControl.StartTimeSeconds
        '***************************************************************
        Dim ControlValveClosedTimeStep As Boolean = False

        'Keep track of if any junctions have changed status
        Dim NumChangedJcts As Integer = 0
        ' NumChangedJcts counts detected changes and ChangedJctsState lists their junction indices
        ' from element 1 up. Each entry grows the array with ReDim Preserve, so after three
        ' changes it spans 0..3 with element 0 left at zero. When nothing changes, the array is
        ' never dimensioned.
        Dim ChangedJctsState() As Integer

        ' In optimization mode (sizing mode above 1 with optimize level 4 or more) no junction is
        ' checked. Leaving here returns True, since no junction changed state. Both sides of the
        ' And are always evaluated.
        If (GlobalDeclarations.FORMMDI.APS_ANS_SizingMode > 1) And (Optimization_Mod.OptimizationData.OptimizeLevel >= 4) Then
            'For network optimization, don't include junction status change.
            'This changes size margin in decision tree control procedure among other things.
            Return True
        End If

        'Stop looking at control valves if one failed
        If (RunSolverFlag = runsolverEnum.runsolverNewRun) Or ((RunSolverFlag = runsolverEnum.RunSolverTransient) And (CurrentTimeStep = 0)) Then
            ' This is evaluated only on a new run or the first transient step. On every other call
            ' ControlledJct keeps its default 0, which lets every control valve through, along
            ' with the relief, check, spray and pump checks. A nonzero result limits the full
            ' control-valve checks to that one junction and skips the other junction types
            ' entirely.
            ControlledJct = Solver3.WeakestControlValve()
        End If
        ' Starts True and is cleared by most branches that change a junction. Some state changes
        ' leave it alone: an AlwaysControl valve marked with status 11, a relief valve found
        ' cycling, and a steady-state status recomputed from JctClosedBy. A check valve or spray
        ' whose flag is set while its state is already nonzero also leaves it alone.
        fRunSolver = True

        ' Junctions are visited in index order from 1 to MaxJctIndex, so when several change in
        ' one pass their messages appear in that order. Nothing exits the loop early, so any
        ' number of junctions of any type can change in the same pass.
        For JctIndex = 1 To GlobalDeclarations.MaxJctIndex
            'Looks at all junctions
            'Don't look at mixturechambers (for now)
            If GlobalDeclarations.JctObj(JctIndex).SpecialCondition <> 5 Then
                'Search control valve legs of control valves to see if valve should be opened or closed
                ValveState = 0
                ' A one-leg junction uses its own leg for both MCLeg and LastLeg. For two legs,
                ' the first leg whose signed entry is positive becomes MCLeg and the other becomes
                ' LastLeg. Example: signed entries -4 and 7 fail the first test and pass the
                ' second, so entry 2 is MCLeg and entry 1 is LastLeg. With no positive entry, both
                ' fall back to JctInWhichLeg.
                With GlobalDeclarations.JctObj(JctIndex)
                    If .NumLegsAtJct = 1 Then
                        '  ***********************************************************
                        '  One leg at junction, so a one-pipe valve
                        MCLeg = .JctInWhichLeg
                        LastLeg = MCLeg
                    Else
                        '  ***********************************************************
                        '  A two-pipe valve
                        If .LegsAtJctSigned(1) > 0 Then
                            '    ***********************************************************
                            '    Leg 1 at Jct points downstream, so use it
                            MCLeg = .LegsAtJct(1)
                            LastLeg = .LegsAtJct(2)
                        ElseIf .LegsAtJctSigned(2) > 0 Then
                            '    ***********************************************************
                            '    Leg 2 at Jct points downstream, so use it
                            MCLeg = .LegsAtJct(2)
                            LastLeg = .LegsAtJct(1)
                        Else
                            MCLeg = .JctInWhichLeg
                            LastLeg = MCLeg
                        End If
                    End If
                    ' If the lookup gave 0, LastLeg falls back to the leg holding the junction's
                    ' second pipe, and MCLeg then takes LastLeg. Both are therefore nonzero
                    ' whenever that pipe lies in a leg, and both are used below to index
                    ' SolverLegObj.
                    If LastLeg = 0 Then LastLeg = GlobalDeclarations.PipeObj(.PipeIndex(2)).PipeInWhichLeg
                    If MCLeg = 0 Then MCLeg = LastLeg
                    PipeIndex1 = MCLeg
                End With
                ' Type 9 junctions are control valves. The ElseIf chain tests JctIsPRV, then
                ' JctIsPSV, then JctIsFCV, each only when ControlledJct is this junction or 0. A
                ' valve that fails its gate falls through to the later tests and, failing all of
                ' them, reaches the final Else, which only checks for regained control.
                If GlobalDeclarations.JctObj(JctIndex).JctType = 9 Then
                    With GlobalDeclarations.JctObj(JctIndex)
                        ' VB And evaluates both operands, so JctIsPRV runs for every type 9
                        ' junction even when ControlledJct excludes it.
                        If JctIsPRV(JctIndex) And ((ControlledJct = JctIndex) Or (ControlledJct = 0)) Then
                            ValveState = 0
                            ' A valve counts as already shut only when its LastLeg is a closed leg
                            ' and JControlValve.ValveState is 0. With a nonzero ValveState the
                            ' valve goes to the live check in the Else branch instead, even if its
                            ' leg is closed.
                            If SolverLegObj(LastLeg).LegType = SolverLegObject.legtypeEnum.legtypeClosed And .JControlValve.ValveState = 0 Then
                                'This leg previously closed and valve closed
                                If (.ModelStatus > 2) And (GlobalDeclarations.FORMMDI.AnalysisType = GlobalDeclarations.analysisTypeEnum.analysisTypeSteady) Then
                                    'Was closed by downstream valve closing legs
                                    .ModelStatus = GetStatusFromClosedBy(.JctClosedBy)
                                Else
                                    ' For a non-steady analysis, or when ModelStatus is 2 or
                                    ' lower, the inlet failure action decides the outcome.
                                    ' AlwaysControl wins over any failure action. The junction is
                                    ' then marked inadequate with status 11, but it is not added
                                    ' to ChangedJctsState and fRunSolver stays as it was.
                                    If .JControlValve.AlwaysControl Then
                                        'This Control Valve can't fail
                                        .PutJctState(jctstatusEnum.jctstatusInadequate)
                                        .ModelStatus = 11
                                        ' SpecialConditionSolver follows the outcome throughout
                                        ' this routine: 2 with the inadequate (opened) state, 1
                                        ' with the closed state, and 0 when a regain branch
                                        ' reopens the valve.
                                        .SpecialConditionSolver = 2
                                    ' FailureActionInletSolver 1 closes the valve and 0 marks it
                                    ' inadequate as opened. Any other value changes nothing here,
                                    ' though SolverFailureState is still set to 1 after the If.
                                    ElseIf .JControlValve.FailureActionInletSolver = 1 Then
                                        '  ***********************************************************
                                        '  Can't control, so closed it
                                        .PutJctState(jctstatusEnum.jctstatusClosed)
                                        .ModelStatus = 5
                                        .SpecialConditionSolver = 1
                                        'Record this change
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("Control valve " & .NumberAndName(True, 1, False) & " could Not control pressure And closed")
                                        ' Every reported change in this routine adds its text and
                                        ' then a blank entry to LST_Message.
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("")
                                        ' ControlValveClosedTimeStep is set only in this kind of
                                        ' branch: an already closed leg under a PRV or PSV with
                                        ' inlet action 0 or 1. It makes UpdateClosedLegPressures
                                        ' run once after the loop. The FCV branches and the
                                        ' live-check branches never set it.
                                        ControlValveClosedTimeStep = True
                                        fRunSolver = False
                                        NumChangedJcts = NumChangedJcts + 1
                                        ReDim Preserve ChangedJctsState(NumChangedJcts)
                                        ChangedJctsState(NumChangedJcts) = JctIndex
                                    ' Same bookkeeping as the close branch above, but the junction
                                    ' stays in the network as inadequate, with status 6 and
                                    ' SpecialConditionSolver 2.
                                    ElseIf .JControlValve.FailureActionInletSolver = 0 Then
                                        '  ***********************************************************
                                        '  Can't control, so opened it up
                                        .PutJctState(jctstatusEnum.jctstatusInadequate)
                                        .ModelStatus = 6
                                        .SpecialConditionSolver = 2
                                        'Record this change
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("Control valve " & .NumberAndName(True, 1, False) & " could Not control pressure And opened")
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("")
                                        ControlValveClosedTimeStep = True
                                        fRunSolver = False
                                        NumChangedJcts = NumChangedJcts + 1
                                        ReDim Preserve ChangedJctsState(NumChangedJcts)
                                        ChangedJctsState(NumChangedJcts) = JctIndex
                                    End If
                                    'Solver is not stuck at a solution
                                    .JControlValve.SolverFailureState = 1
                                End If
                                'Once closed, don't look at anymore
                            Else
                                'Not closed last time - check if should be closed this time
                                Dp = 0.0#    'Not used
                                ' This is the live check for a valve not already shut. ValveState
                                ' was reset to 0 just before the call. The tests that follow read
                                ' ValveState and eventType after it: ValveState 1 selects the
                                ' inlet failure action and 2 selects the outlet one.
                                ChangeFlag = ControlValveStateChange(JctIndex, ValveState, eventType, Dp)
                                If ChangeFlag = True Then
                                    'pressure detected as exceeded
                                    'Valve failed to control
                                    If .JControlValve.AlwaysControl Then
                                        'This Control Valve can't fail
                                        .ModelStatus = 11
                                        ' Logging happens only in XTS transient analysis, and only
                                        ' when eventType differs from the stored
                                        ' SolverFailureState, so a valve that stays failed for the
                                        ' same cause over many steps writes one entry. This
                                        ' AlwaysControl path sets status 11 without PutJctState
                                        ' and without clearing fRunSolver. CurrentEventTime is
                                        ' step × DeltaTime + StartTimeSeconds; for example, step
                                        ' 10 with DeltaTime 0.05 s and start 2 s gives 2.5 s.
                                        If (.JControlValve.SolverFailureState <> eventType) And (GlobalDeclarations.FORMMDI.AnalysisType = GlobalDeclarations.analysisTypeEnum.analysisTypeTransientXTS) Then
                                            'New failure condition - log it to status log file
                                            Msg = Solver3.BuildEventMessage(JctIndex, CurrentEventTime, "failed (pressure was added To achieve control pressure)")
                                            .AddTransientMessage(Msg, CurrentEventTime)
                                        End If
                                    ElseIf ((ValveState = 2 And .JControlValve.FailureActionOutletSolver = 1) Or   'Not always control valve & Failed Closed
                                            (ValveState = 1 And .JControlValve.FailureActionInletSolver = 1)) And                        'Not always control valve
                                            (.JControlValve.ValveState = 0) Then                                                                  'Not previously closed (by XTS)
                                        '  ***********************************************************
                                        '  Can't control, so closed it
                                        .PutJctState(jctstatusEnum.jctstatusClosed)    ' opencvclosed
                                        ' This branch is reached only when the valve is not
                                        ' AlwaysControl, JControlValve.ValveState is 0, and the
                                        ' reported state matches a close action: state 2 with
                                        ' outlet action 1, or state 1 with inlet action 1.
                                        ' Example: state 2 with outlet action 0 and inlet action 1
                                        ' skips this branch and takes the opened branch below.
                                        .ModelStatus = 5
                                        .SpecialConditionSolver = 1
                                        'Record this change
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("Control valve " & .NumberAndName(True, 1, False) & " could Not control pressure And closed")
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("")
                                        ' Unlike the already-shut branch, a live closure does not
                                        ' set ControlValveClosedTimeStep, so no
                                        ' UpdateClosedLegPressures call follows from it.
                                        fRunSolver = False
                                        'Not able to add more than one junction at a time?  Used to exit the loop as soon as the first was detected
                                        NumChangedJcts = NumChangedJcts + 1
                                        ReDim Preserve ChangedJctsState(NumChangedJcts)
                                        ChangedJctsState(NumChangedJcts) = JctIndex
                                        If (.JControlValve.SolverFailureState <> eventType) And (GlobalDeclarations.FORMMDI.AnalysisType = GlobalDeclarations.analysisTypeEnum.analysisTypeTransientXTS) Then
                                            'New failure condition - log it to status log file
                                            Msg = Solver3.BuildEventMessage(JctIndex, CurrentEventTime, "lost control And failed closed")
                                            .AddTransientMessage(Msg, CurrentEventTime)
                                        End If

                                    ElseIf ((ValveState = 2 And .JControlValve.FailureActionOutletSolver = 0) Or    'Not always control valve & Failed Open
                                            (ValveState = 1 And .JControlValve.FailureActionInletSolver = 0)) And                        'Not always control valve
                                            (.JControlValve.ValveState = 0) Then                                                                  'Not previously closed (by XTS)
                                        '  ***********************************************************
                                        '  Can't control, so opened
                                        .PutJctState(jctstatusEnum.jctstatusInadequate)    ' opencvopened
                                        ' This mirrors the close branch for action 0. If
                                        ' ValveState is neither 1 nor 2, or
                                        ' JControlValve.ValveState is nonzero, neither action
                                        ' branch runs and only SolverFailureState is updated
                                        ' below.
                                        .ModelStatus = 6
                                        .SpecialConditionSolver = 2
                                        'Record this change
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("Control valve " & .NumberAndName(True, 1, False) & " could Not control pressure And opened")
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("")
                                        fRunSolver = False
                                        'Not able to add more than one junction at a time?  Used to exit the loop as soon as the first was detected
                                        NumChangedJcts = NumChangedJcts + 1
                                        ReDim Preserve ChangedJctsState(NumChangedJcts)
                                        ChangedJctsState(NumChangedJcts) = JctIndex
                                        If (.JControlValve.SolverFailureState <> eventType) And (GlobalDeclarations.FORMMDI.AnalysisType = GlobalDeclarations.analysisTypeEnum.analysisTypeTransientXTS) Then
                                            'New failure condition - log it to status log file
                                            Msg = Solver3.BuildEventMessage(JctIndex, CurrentEventTime, "lost control And failed open")
                                            .AddTransientMessage(Msg, CurrentEventTime)
                                        End If
                                    End If
                                    ' This is stored on every ChangeFlag path, including
                                    ' AlwaysControl and the case where no action branch matched.
                                    ' The next call therefore compares against this cause before
                                    ' logging again.
                                    .JControlValve.SolverFailureState = eventType
                                Else
                                    'No ChangeFlag - check XTS 
                                    If ControlValveXTSRegainControl(JctIndex, CurrentEventTime) Then
                                        ' ControlValveXTSRegainControl is consulted only when no
                                        ' loss of control was detected. On True the valve returns
                                        ' to open with status 0. SolverFailureState is reset, so a
                                        ' later failure with any nonzero cause is logged again.
                                        ' The regain event goes to the transient log without the
                                        ' XTS analysis test that guards the failure messages.
                                        .PutJctState(jctstatusEnum.jctstatusOpen)   'Opencvopen
                                        .ModelStatus = 0
                                        .SpecialConditionSolver = 0
                                        'Record this change
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("Control valve " & .NumberAndName(True, 1, False) & " regained control")
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("")
                                        fRunSolver = False
                                        .JControlValve.SolverFailureState = 0
                                        Msg = Solver3.BuildEventMessage(JctIndex, CurrentEventTime, "regained control")
                                        .AddTransientMessage(Msg, CurrentEventTime)
                                    End If
                                End If

                            End If
                        ElseIf JctIsPSV(JctIndex) And ((ControlledJct = JctIndex) Or (ControlledJct = 0)) Then
                            ' PSV handling follows the PRV block step for step: the same
                            ' already-shut test, the same inlet-action outcomes (both of which set
                            ' ControlValveClosedTimeStep), and the same live check and regain
                            ' check. Only the valve-type test differs.
                            ValveState = 0
                            If SolverLegObj(LastLeg).LegType = SolverLegObject.legtypeEnum.legtypeClosed And .JControlValve.ValveState = 0 Then
                                'This leg previously closed and valve closed
                                If (.ModelStatus > 2) And (GlobalDeclarations.FORMMDI.AnalysisType = GlobalDeclarations.analysisTypeEnum.analysisTypeSteady) Then
                                    'Was closed by downstream valve closing legs
                                    .ModelStatus = GetStatusFromClosedBy(.JctClosedBy)
                                Else
                                    If .JControlValve.AlwaysControl Then
                                        'This Control Valve can't fail
                                        .PutJctState(jctstatusEnum.jctstatusInadequate)
                                        .ModelStatus = 11
                                        .SpecialConditionSolver = 2
                                    ElseIf .JControlValve.FailureActionInletSolver = 1 Then
                                        '  ***********************************************************
                                        '  Can't control, so closed it
                                        .PutJctState(jctstatusEnum.jctstatusClosed)
                                        .ModelStatus = 5
                                        .SpecialConditionSolver = 1
                                        'Record this change
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("Control valve " & .NumberAndName(True, 1, False) & " could Not control pressure And closed")
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("")
                                        ControlValveClosedTimeStep = True
                                        fRunSolver = False
                                        'Not able to add more than one junction at a time?  Used to exit the loop as soon as the first was detected
                                        NumChangedJcts = NumChangedJcts + 1
                                        ReDim Preserve ChangedJctsState(NumChangedJcts)
                                        ChangedJctsState(NumChangedJcts) = JctIndex
                                    ElseIf .JControlValve.FailureActionInletSolver = 0 Then
                                        '  ***********************************************************
                                        '  Can't control, so opened it up
                                        .PutJctState(jctstatusEnum.jctstatusInadequate)
                                        .ModelStatus = 6
                                        .SpecialConditionSolver = 2
                                        'Record this change
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("Control valve " & .NumberAndName(True, 1, False) & " could Not control pressure And opened")
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("")
                                        ControlValveClosedTimeStep = True
                                        fRunSolver = False
                                        'Not able to add more than one junction at a time?  Used to exit the loop as soon as the first was detected
                                        NumChangedJcts = NumChangedJcts + 1
                                        ReDim Preserve ChangedJctsState(NumChangedJcts)
                                        ChangedJctsState(NumChangedJcts) = JctIndex
                                    End If
                                    'Solver is not stuck at a solution
                                    .JControlValve.SolverFailureState = 1
                                End If
                                'Once closed, don't look at anymore
                            Else
                                'Not closed last time
                                Dp = 0.0#    'Not used
                                ' As in the PRV block, ValveState 1 or 2 after this call selects
                                ' the inlet or the outlet failure action, and eventType drives the
                                ' logging test.
                                ChangeFlag = ControlValveStateChange(JctIndex, ValveState, eventType, Dp)
                                If ChangeFlag = True Then
                                    'pressure detected as exceeded
                                    'Valve failed to control
                                    If .JControlValve.AlwaysControl Then
                                        'This Control Valve can't fail
                                        .ModelStatus = 11
                                        If (.JControlValve.SolverFailureState <> eventType) And (GlobalDeclarations.FORMMDI.AnalysisType = GlobalDeclarations.analysisTypeEnum.analysisTypeTransientXTS) Then
                                            'New failure condition - log it to status log file
                                            Msg = Solver3.BuildEventMessage(JctIndex, CurrentEventTime, "failed (pressure was added To achieve control pressure)")
                                            .AddTransientMessage(Msg, CurrentEventTime)
                                        End If
                                    ElseIf ((ValveState = 2 And .JControlValve.FailureActionOutletSolver = 1) Or   'Not always control valve & Failed Closed
                                            (ValveState = 1 And .JControlValve.FailureActionInletSolver = 1)) And                       'Not always control valve
                                            (.JControlValve.ValveState = 0) Then
                                        '  ***********************************************************
                                        '  Can't control, so closed it
                                        .PutJctState(jctstatusEnum.jctstatusClosed)
                                        .ModelStatus = 5
                                        .SpecialConditionSolver = 1
                                        'Record this change
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("Control valve " & .NumberAndName(True, 1, False) & " could Not control pressure And closed")
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("")
                                        fRunSolver = False
                                        'Not able to add more than one junction at a time?  Used to exit the loop as soon as the first was detected
                                        NumChangedJcts = NumChangedJcts + 1
                                        ReDim Preserve ChangedJctsState(NumChangedJcts)
                                        ChangedJctsState(NumChangedJcts) = JctIndex
                                        If (.JControlValve.SolverFailureState <> eventType) And (GlobalDeclarations.FORMMDI.AnalysisType = GlobalDeclarations.analysisTypeEnum.analysisTypeTransientXTS) Then
                                            'New failure condition - log it to status log file
                                            Msg = Solver3.BuildEventMessage(JctIndex, CurrentEventTime, "lost control And failed closed")
                                            .AddTransientMessage(Msg, CurrentEventTime)
                                        End If
                                    ElseIf (((ValveState = 2) And (.JControlValve.FailureActionOutletSolver = 0)) Or
                                            ((ValveState = 1) And (.JControlValve.FailureActionInletSolver = 0))) And
                                            (.JControlValve.ValveState = 0) Then
                                        '  ***********************************************************
                                        '  Can't control, so opened it up
                                        .PutJctState(jctstatusEnum.jctstatusInadequate)
                                        .ModelStatus = 6
                                        .SpecialConditionSolver = 2
                                        'Record this change
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("Control valve " & .NumberAndName(True, 1, False) & " could Not control pressure And opened")
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("")
                                        fRunSolver = False
                                        'Not able to add more than one junction at a time?  Used to exit the loop as soon as the first was detected
                                        NumChangedJcts = NumChangedJcts + 1
                                        ReDim Preserve ChangedJctsState(NumChangedJcts)
                                        ChangedJctsState(NumChangedJcts) = JctIndex
                                        If (.JControlValve.SolverFailureState <> eventType) And (GlobalDeclarations.FORMMDI.AnalysisType = GlobalDeclarations.analysisTypeEnum.analysisTypeTransientXTS) Then
                                            'New failure condition - log it to status log file
                                            Msg = Solver3.BuildEventMessage(JctIndex, CurrentEventTime, "lost control And failed open")
                                            .AddTransientMessage(Msg, CurrentEventTime)
                                        End If
                                    End If
                                    .JControlValve.SolverFailureState = eventType
                                Else
                                    'No ChangeFlag - check XTS 
                                    If ControlValveXTSRegainControl(JctIndex, CurrentEventTime) Then
                                        .PutJctState(jctstatusEnum.jctstatusOpen)
                                        .ModelStatus = 0
                                        .SpecialConditionSolver = 0
                                        'Record this change
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("Control valve " & .NumberAndName(True, 1, False) & " regained control")
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("")
                                        fRunSolver = False
                                        .JControlValve.SolverFailureState = 0
                                        Msg = Solver3.BuildEventMessage(JctIndex, CurrentEventTime, "regained control")
                                        .AddTransientMessage(Msg, CurrentEventTime)
                                    End If
                                End If
                            End If
                        ElseIf JctIsFCV(JctIndex) And ((ControlledJct = JctIndex) Or (ControlledJct = 0)) Then
                            ' FCV handling differs from PRV and PSV in three ways. The failure
                            ' action is always the inlet one, whatever ValveState reports. Each
                            ' action branch also requires JControlValve.ValveState to be 0. In the
                            ' already-shut branch, AlwaysControl sets only status 11 without
                            ' PutJctState, and no outcome sets ControlValveClosedTimeStep.
                            ValveState = 0
                            If SolverLegObj(LastLeg).LegType = SolverLegObject.legtypeEnum.legtypeClosed And .JControlValve.ValveState = 0 Then
                                'This leg previously closed
                                If (.ModelStatus > 2) And (GlobalDeclarations.FORMMDI.AnalysisType = GlobalDeclarations.analysisTypeEnum.analysisTypeSteady) Then
                                    'Was closed by downstream valve closing legs
                                    .ModelStatus = GetStatusFromClosedBy(.JctClosedBy)
                                Else
                                    If .JControlValve.AlwaysControl Then
                                        'This Control Valve can't fail
                                        .ModelStatus = 11
                                    ElseIf (.JControlValve.FailureActionInletSolver = 1) And (.JControlValve.ValveState = 0) Then
                                        '  ***********************************************************
                                        '  Can't control, so closed it
                                        .PutJctState(jctstatusEnum.jctstatusClosed)
                                        .ModelStatus = 5
                                        .SpecialConditionSolver = 1
                                        'Record this change
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("Control valve " & .NumberAndName(True, 1, False) & " could Not control pressure And closed")
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("")
                                        fRunSolver = False
                                        'Not able to add more than one junction at a time?  Used to exit the loop as soon as the first was detected
                                        NumChangedJcts = NumChangedJcts + 1
                                        ReDim Preserve ChangedJctsState(NumChangedJcts)
                                        ChangedJctsState(NumChangedJcts) = JctIndex
                                    ElseIf (.JControlValve.FailureActionInletSolver = 0) And (.JControlValve.ValveState = 0) Then
                                        '  ***********************************************************
                                        '  Can't control, so opened it up
                                        .PutJctState(jctstatusEnum.jctstatusInadequate)
                                        .ModelStatus = 6
                                        .SpecialConditionSolver = 2
                                        'Record this change
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("Control valve " & .NumberAndName(True, 1, False) & " could Not control pressure And opened")
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("")
                                        fRunSolver = False
                                        'Not able to add more than one junction at a time?  Used to exit the loop as soon as the first was detected
                                        NumChangedJcts = NumChangedJcts + 1
                                        ReDim Preserve ChangedJctsState(NumChangedJcts)
                                        ChangedJctsState(NumChangedJcts) = JctIndex
                                    End If
                                    'Solver is not stuck at a solution
                                    .JControlValve.SolverFailureState = 1
                                End If
                                'Once closed, don't look at anymore
                            Else
                                Dp = 0.0#    'Not used
                                ' Here the ValveState filled by the call is never read; only
                                ' ChangeFlag, eventType and the inlet failure action decide the
                                ' outcome. The AlwaysControl log text refers to control flow
                                ' rather than control pressure.
                                ChangeFlag = ControlValveStateChange(JctIndex, ValveState, eventType, Dp)
                                If ChangeFlag = True Then
                                    'Flowrate detected as exceeded
                                    If .JControlValve.AlwaysControl Then
                                        'This Control Valve can't fail
                                        .ModelStatus = 11
                                        If (.JControlValve.SolverFailureState <> eventType) And (GlobalDeclarations.FORMMDI.AnalysisType = GlobalDeclarations.analysisTypeEnum.analysisTypeTransientXTS) Then
                                            'New failure condition - log it to status log file
                                            Msg = Solver3.BuildEventMessage(JctIndex, CurrentEventTime, "failed (pressure was added To achieve control flow)")
                                            .AddTransientMessage(Msg, CurrentEventTime)
                                        End If
                                    ElseIf (.JControlValve.FailureActionInletSolver = 1) And (.JControlValve.ValveState = 0) Then
                                        '  ***********************************************************
                                        '  Can't control, so closed it
                                        .PutJctState(jctstatusEnum.jctstatusClosed)  ' opencvclosed
                                        .ModelStatus = 5
                                        .SpecialConditionSolver = 1
                                        'Record this change
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("Control valve " & .NumberAndName(True, 1, False) & " could Not control pressure And closed")
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("")
                                        fRunSolver = False
                                        'Not able to add more than one junction at a time?  Used to exit the loop as soon as the first was detected
                                        NumChangedJcts = NumChangedJcts + 1
                                        ReDim Preserve ChangedJctsState(NumChangedJcts)
                                        ChangedJctsState(NumChangedJcts) = JctIndex
                                        If (.JControlValve.SolverFailureState <> eventType) And (GlobalDeclarations.FORMMDI.AnalysisType = GlobalDeclarations.analysisTypeEnum.analysisTypeTransientXTS) Then
                                            'New failure condition - log it to status log file
                                            Msg = Solver3.BuildEventMessage(JctIndex, CurrentEventTime, "lost control And failed closed")
                                            .AddTransientMessage(Msg, CurrentEventTime)
                                        End If

                                    ElseIf (.JControlValve.FailureActionInletSolver = 0) And (.JControlValve.ValveState = 0) Then
                                        '  ***********************************************************
                                        '  Can't control, so opened it up
                                        .PutJctState(jctstatusEnum.jctstatusInadequate)  ' opencvopened
                                        .ModelStatus = 6
                                        .SpecialConditionSolver = 2
                                        'Record this change
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("Control valve " & .NumberAndName(True, 1, False) & " could Not control pressure And opened")
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("")
                                        fRunSolver = False
                                        'Not able to add more than one junction at a time?  Used to exit the loop as soon as the first was detected
                                        NumChangedJcts = NumChangedJcts + 1
                                        ReDim Preserve ChangedJctsState(NumChangedJcts)
                                        ChangedJctsState(NumChangedJcts) = JctIndex
                                        If (.JControlValve.SolverFailureState <> eventType) And (GlobalDeclarations.FORMMDI.AnalysisType = GlobalDeclarations.analysisTypeEnum.analysisTypeTransientXTS) Then
                                            'New failure condition - log it to status log file
                                            Msg = Solver3.BuildEventMessage(JctIndex, CurrentEventTime, "lost control And failed open")
                                            .AddTransientMessage(Msg, CurrentEventTime)
                                        End If
                                    End If
                                    .JControlValve.SolverFailureState = eventType
                                Else
                                    'No ChangeFlag - check XTS 
                                    If ControlValveXTSRegainControl(JctIndex, CurrentEventTime) Then
                                        ' Same regain handling as in the PRV and PSV blocks,
                                        ' including the reset of SolverFailureState and the
                                        ' unconditional transient log entry.
                                        .PutJctState(jctstatusEnum.jctstatusOpen)
                                        .ModelStatus = 0
                                        .SpecialConditionSolver = 0
                                        'Record this change
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("Control valve " & .NumberAndName(True, 1, False) & " regained control")
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("")
                                        fRunSolver = False
                                        .JControlValve.SolverFailureState = 0
                                        Msg = Solver3.BuildEventMessage(JctIndex, CurrentEventTime, "regained control")
                                        .AddTransientMessage(Msg, CurrentEventTime)
                                    End If
                                End If
                            End If
                        Else
                            ' This is reached by a type 9 junction that is not a PRV, PSV or FCV.
                            ' It is also reached by one that is, but is not ControlledJct when a
                            ' weakest valve was chosen. Such a junction is never failed here; it
                            ' can only regain control.
                            If ControlValveXTSRegainControl(JctIndex, CurrentEventTime) Then
                                .PutJctState(jctstatusEnum.jctstatusOpen)
                                .ModelStatus = 0
                                .SpecialConditionSolver = 0
                                'Record this change
                                GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("Control valve " & .NumberAndName(True, 1, False) & " regained control")
                                GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("")
                                fRunSolver = False
                                .JControlValve.SolverFailureState = 0
                                Msg = Solver3.BuildEventMessage(JctIndex, CurrentEventTime, "regained control")
                                .AddTransientMessage(Msg, CurrentEventTime)
                            End If
                        End If
                    End With
                ElseIf GlobalDeclarations.JctObj(JctIndex).JctType = 21 And RunSolverFlag <> runsolverEnum.RunSolverTransient And ControlledJct = 0 Then
                    ' Relief valves are checked only outside transient runs, and only when no
                    ' weakest control valve was chosen. ValveType 1 and 3 share one path.
                    ' ValveType 2 follows the same path but also resets the junction's
                    ' OutputPressureStag from P_Exit. Any other ValveType is ignored.
                    With JctObj(JctIndex).JReliefValve
                        Select Case .ValveType
                            Case 1, 3
                                ' When a change is reported, the current .ValveState picks the
                                ' outcome. A value of 1 is the switch itself: the state is set to
                                ' 0 and the valve is reported as opened. A value of 0 is reported
                                ' as a cycling valve with no unique solution.
                                ChangeFlag = ReliefValveStateChange(JctIndex, ReliefCrack)
                                If ChangeFlag = True Then
                                    Select Case .ValveState
                                        Case 1
                                            ' ModelStatus 7 is set and .ValveState goes to 0
                                            ' before any message is built. For OpeningType 2,
                                            ' RSpray is set to 1.0 at the same time.
                                            GlobalDeclarations.JctObj(JctIndex).ModelStatus = 7  'CharacteristicChange
                                            .ValveState = 0
                                            If GlobalDeclarations.JctObj(JctIndex).JReliefValve.OpeningType = 2 Then
                                                'Backpressure relief, so remove flow
                                                .RSpray = 1.0F
                                            End If
                                            'Record this change
                                            fRunSolver = False
                                            NumChangedJcts = NumChangedJcts + 1
                                            ReDim Preserve ChangedJctsState(NumChangedJcts)
                                            ChangedJctsState(NumChangedJcts) = JctIndex
                                            'Record this change
                                            NumSpecialValveChange = NumSpecialValveChange + 1
                                            ReDim Preserve SpecialValveChange(NumSpecialValveChange)
                                            ' valveName collects the MessageManager arguments in
                                            ' order: the junction name first, then either the
                                            ' formatted crack pressure, or the remote pipe number
                                            ' followed by the formatted setpoint, depending on the
                                            ' message type chosen below.
                                            Dim valveName As New List(Of String)
                                            valveName.Add(GlobalDeclarations.JctObj(JctIndex).NumberAndName(False, 1, True))
                                            ' An unbalanced valve reports the pressure difference
                                            ' across it. A balanced valve reports the remote pipe
                                            ' pressure when remote sensing is on, or the pressure
                                            ' at the valve otherwise. Every variant formats
                                            ' ReliefCrack with FormatStandard followed by a unit
                                            ' string.
                                            If Not .Balanced Then
                                                SpecialValveChange(NumSpecialValveChange) = "***" & GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "CAUTION", "", "", "", "", "", "") & "***" &
                                                      GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "Relief Valve at Junction xxxx opened because the pressure difference across valve When closed was yyyy", GlobalDeclarations.JctObj(JctIndex).NumberAndName(False, 1, True),
                                                                                                 CommonStrings.FormatStandard(ReliefCrack, True) & " " & .CrackPressureUnits, "", "", "", "")
                                                ' In the unbalanced case valveName receives one
                                                ' extra item, the crack pressure text, giving two
                                                ' items in all.
                                                valveName.Add(CommonStrings.FormatStandard(ReliefCrack, True) & " " & .CrackPressureUnits)
                                                GlobalDeclarations.MessageManager.addMessage(MessageMgr.messageTypeEnum.ReliefValveOpenedPressureDiffAcrossValve, valveName, GlobalDeclarations.JctObj(JctIndex).Number, False)
                                                GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("Relief valve " & GlobalDeclarations.JctObj(JctIndex).NumberAndName(True, 1, False) & " opened")
                                                GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("")
                                            Else

                                                ' RemoteLocationType 2 reports the outlet of the
                                                ' remote pipe, and every other value reports its
                                                ' inlet. Both use RemoteSetpointHighUnits as the
                                                ' unit text instead of CrackPressureUnits, and both
                                                ' add two items to valveName.
                                                If .UseRemoteSensing Then
                                                    'Valve is slaved to remote point
                                                    Select Case .RemoteLocationType
                                                        Case 2

                                                            SpecialValveChange(NumSpecialValveChange) = "***" & GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "CAUTION", "", "", "", "", "", "") & "***" &
                                                      GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "Relief Valve at Junction xxxx opened because the pressure at the outlet of Pipe yyyy was zzzz", GlobalDeclarations.JctObj(JctIndex).NumberAndName(False, 1, True),
                                                                                                 .RemotePipeNumber, CommonStrings.FormatStandard(ReliefCrack, True) & " " & .RemoteSetpointHighUnits, "", "", "")
                                                            valveName.Add(.RemotePipeNumber)
                                                            valveName.Add(CommonStrings.FormatStandard(ReliefCrack, True) & " " & .RemoteSetpointHighUnits)
                                                            GlobalDeclarations.MessageManager.addMessage(MessageMgr.messageTypeEnum.ReliefValveOpenedPressureAtPipeOutlet, valveName, GlobalDeclarations.JctObj(JctIndex).Number, False)
                                                            GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("Relief valve " & GlobalDeclarations.JctObj(JctIndex).NumberAndName(True, 1, False) & " opened")
                                                            GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("")
                                                        Case Else
                                                            SpecialValveChange(NumSpecialValveChange) = "***" & GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "CAUTION", "", "", "", "", "", "") & "***" &
                                                      GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "Relief Valve at Junction xxxx opened because the pressure at the inlet of Pipe yyyy was zzzz", GlobalDeclarations.JctObj(JctIndex).NumberAndName(False, 1, True),
                                                                                                 .RemotePipeNumber, CommonStrings.FormatStandard(ReliefCrack, True) & " " & .RemoteSetpointHighUnits, "", "", "")
                                                            valveName.Add(.RemotePipeNumber)
                                                            valveName.Add(CommonStrings.FormatStandard(ReliefCrack, True) & " " & .RemoteSetpointHighUnits)
                                                            GlobalDeclarations.MessageManager.addMessage(MessageMgr.messageTypeEnum.ReliefValveOpenedPressureAtPipeInlet, valveName, GlobalDeclarations.JctObj(JctIndex).Number, False)
                                                            GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("Relief valve " & GlobalDeclarations.JctObj(JctIndex).NumberAndName(True, 1, False) & " opened")
                                                            GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("")
                                                    End Select
                                                Else
                                                    'Valve is slaved to internal sensing
                                                    SpecialValveChange(NumSpecialValveChange) = "***" & GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "CAUTION", "", "", "", "", "", "") & "***" &
                                                      GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "Relief Valve at Junction xxxx opened because the pressure at the valve when closed was yyyy", GlobalDeclarations.JctObj(JctIndex).NumberAndName(False, 1, True),
                                                                                                 CommonStrings.FormatStandard(ReliefCrack, True) & " " & .CrackPressureUnits, "", "", "", "")
                                                    valveName.Add(CommonStrings.FormatStandard(ReliefCrack, True) & " " & .CrackPressureUnits)
                                                    GlobalDeclarations.MessageManager.addMessage(MessageMgr.messageTypeEnum.ReliefValveOpenedPressureAtValve, valveName, GlobalDeclarations.JctObj(JctIndex).Number, False)
                                                    GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("Relief valve " & GlobalDeclarations.JctObj(JctIndex).NumberAndName(True, 1, False) & " opened")
                                                    GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("")
                                                End If
                                            End If
                                        ' In the cycling case ModelStatus is set to 8, but there
                                        ' is no ChangedJctsState entry and no change to
                                        ' fRunSolver, so this case alone does not mark the network
                                        ' as changed.
                                        Case 0      'Already closed
                                            GlobalDeclarations.JctObj(JctIndex).ModelStatus = 8
                                            ' Four lines are appended at once. With
                                            ' NumSpecialValveChange at 2 on entry, it becomes 6,
                                            ' and slots 3, 4, 5 and 6 receive the warning, the two
                                            ' explanation lines and the pressure line, in that
                                            ' order.
                                            NumSpecialValveChange = NumSpecialValveChange + 4
                                            ReDim Preserve SpecialValveChange(NumSpecialValveChange)
                                            SpecialValveChange(NumSpecialValveChange - 3) = "***" & GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "WARNING", "", "", "", "", "", "") & "***" &
                                                  GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "Unique solution not possible - Relief valve cycles.", "", "", "", "", "", "")
                                            ' The continuation lines are prefixed with 15 spaces,
                                            ' produced by padding an empty string, while the first
                                            ' line carries the WARNING marker.
                                            SpecialValveChange(NumSpecialValveChange - 2) = "".PadLeft(15) & GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "If relief valve at Junction xxxx is closed the upstream pressure is higher than cracking pressure.", GlobalDeclarations.JctObj(JctIndex).NumberAndName(False, 1, True), "", "", "", "", "")
                                            SpecialValveChange(NumSpecialValveChange - 1) = "".PadLeft(15) & GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "But when the valve is open, the upstream pressure is lower than cracking pressure and the valve would close.", "", "", "", "", "", "")
                                            SpecialValveChange(NumSpecialValveChange) = "".PadLeft(15) & GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Pressure", "", "", "", "", "", "") & " = " & CommonStrings.FormatStandard(ReliefCrack, True) & " " & .CrackPressureUnits

                                            ' The message manager receives the same facts as a
                                            ' structured entry, keyed by the junction number: the
                                            ' junction name and the formatted crack pressure.
                                            Dim messageString As New List(Of String)
                                            messageString.Add(GlobalDeclarations.JctObj(JctIndex).NumberAndName(False, 1, True))
                                            messageString.Add(CommonStrings.FormatStandard(ReliefCrack, True) & " " & .CrackPressureUnits)
                                            GlobalDeclarations.MessageManager.addMessage(MessageMgr.messageTypeEnum.ReliefValveCyclesNoUniqueSolution, messageString, GlobalDeclarations.JctObj(JctIndex).Number, False)
                                            GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("Relief valve " & GlobalDeclarations.JctObj(JctIndex).NumberAndName(True, 1, False) & " cycles")
                                            GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("")
                                    End Select
                                End If
                            ' Type 2 relief valves repeat the handling of types 1 and 3, with one
                            ' addition at the switch and without the RSpray step.
                            Case 2
                                ChangeFlag = ReliefValveStateChange(JctIndex, ReliefCrack)
                                If ChangeFlag = True Then
                                    Select Case .ValveState
                                        Case 1
                                            GlobalDeclarations.JctObj(JctIndex).ModelStatus = 7  'CharacteristicChange
                                            .ValveState = 0
                                            ' Only this valve type copies P_Exit(JctIndex) into
                                            ' the junction's OutputPressureStag when it switches,
                                            ' and it does so before the change is recorded.
                                            GlobalDeclarations.JctObj(JctIndex).OutputPressureStag = P_Exit(JctIndex)
                                            'Record this change
                                            fRunSolver = False
                                            NumChangedJcts = NumChangedJcts + 1
                                            ReDim Preserve ChangedJctsState(NumChangedJcts)
                                            ChangedJctsState(NumChangedJcts) = JctIndex
                                            'Record this change

                                            NumSpecialValveChange = NumSpecialValveChange + 1
                                            ReDim Preserve SpecialValveChange(NumSpecialValveChange)
                                            Dim valveName As New List(Of String)
                                            valveName.Add(GlobalDeclarations.JctObj(JctIndex).NumberAndName(False, 1, True))
                                            If Not .Balanced Then
                                                SpecialValveChange(NumSpecialValveChange) = "***" & GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "CAUTION", "", "", "", "", "", "") & "***" &
                                                      GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "Relief Valve at Junction xxxx opened because the pressure difference across valve when closed was yyyy", GlobalDeclarations.JctObj(JctIndex).NumberAndName(False, 1, True),
                                                                                                 CommonStrings.FormatStandard(ReliefCrack, True) & " " & .CrackPressureUnits, "", "", "", "")
                                                valveName.Add(CommonStrings.FormatStandard(ReliefCrack, True) & " " & .CrackPressureUnits)
                                                GlobalDeclarations.MessageManager.addMessage(MessageMgr.messageTypeEnum.ReliefValveOpenedPressureDiffAcrossValve, valveName, GlobalDeclarations.JctObj(JctIndex).Number, False)
                                                GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("Relief valve " & GlobalDeclarations.JctObj(JctIndex).NumberAndName(True, 1, False) & " opened")
                                                GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("")
                                            Else
                                                If .UseRemoteSensing Then
                                                    'Valve is slaved to remote point
                                                    Select Case .RemoteLocationType
                                                        Case 2

                                                            SpecialValveChange(NumSpecialValveChange) = "***" & GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "CAUTION", "", "", "", "", "", "") & "***" &
                                                      GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "Relief Valve at Junction xxxx opened because the pressure at the outlet of Pipe yyyy was zzzz", GlobalDeclarations.JctObj(JctIndex).NumberAndName(False, 1, True),
                                                                                                 .RemotePipeNumber, CommonStrings.FormatStandard(ReliefCrack, True) & " " & .RemoteSetpointHighUnits, "", "", "")
                                                            valveName.Add(.RemotePipeNumber)
                                                            valveName.Add(CommonStrings.FormatStandard(ReliefCrack, True) & " " & .RemoteSetpointHighUnits)
                                                            GlobalDeclarations.MessageManager.addMessage(MessageMgr.messageTypeEnum.ReliefValveOpenedPressureAtPipeOutlet, valveName, GlobalDeclarations.JctObj(JctIndex).Number, False)
                                                            GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("Relief valve " & GlobalDeclarations.JctObj(JctIndex).NumberAndName(True, 1, False) & " opened")
                                                            GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("")
                                                        Case Else

                                                            SpecialValveChange(NumSpecialValveChange) = "***" & GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "CAUTION", "", "", "", "", "", "") & "***" &
                                                      GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "Relief Valve at Junction xxxx opened because the pressure at the inlet of Pipe yyyy was zzzz", GlobalDeclarations.JctObj(JctIndex).NumberAndName(False, 1, True),
                                                                                                 .RemotePipeNumber, CommonStrings.FormatStandard(ReliefCrack, True) & " " & .RemoteSetpointHighUnits, "", "", "")
                                                            valveName.Add(.RemotePipeNumber)
                                                            valveName.Add(CommonStrings.FormatStandard(ReliefCrack, True) & " " & .RemoteSetpointHighUnits)
                                                            GlobalDeclarations.MessageManager.addMessage(MessageMgr.messageTypeEnum.ReliefValveOpenedPressureAtPipeInlet, valveName, GlobalDeclarations.JctObj(JctIndex).Number, False)
                                                            GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("Relief valve " & GlobalDeclarations.JctObj(JctIndex).NumberAndName(True, 1, False) & " opened")
                                                            GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("")
                                                    End Select
                                                Else
                                                    'Valve is slaved to internal sensing
                                                    SpecialValveChange(NumSpecialValveChange) = "***" & GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "CAUTION", "", "", "", "", "", "") & "***" &
                                                      GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "Relief Valve at Junction xxxx opened because the pressure at the valve when closed was yyyy", GlobalDeclarations.JctObj(JctIndex).NumberAndName(False, 1, True),
                                                                                                 CommonStrings.FormatStandard(ReliefCrack, True) & " " & .CrackPressureUnits, "", "", "", "")
                                                    valveName.Add(CommonStrings.FormatStandard(ReliefCrack, True) & " " & .CrackPressureUnits)
                                                    GlobalDeclarations.MessageManager.addMessage(MessageMgr.messageTypeEnum.ReliefValveOpenedPressureAtValve, valveName, GlobalDeclarations.JctObj(JctIndex).Number, False)
                                                    GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("Relief valve " & GlobalDeclarations.JctObj(JctIndex).NumberAndName(True, 1, False) & " opened")
                                                    GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("")
                                                End If
                                            End If
                                        Case 0     '<--     At Zero flow state, could not close this time step
                                            GlobalDeclarations.JctObj(JctIndex).ModelStatus = 8
                                            NumSpecialValveChange = NumSpecialValveChange + 4
                                            ReDim Preserve SpecialValveChange(NumSpecialValveChange)
                                            SpecialValveChange(NumSpecialValveChange - 3) = "***" & GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "WARNING", "", "", "", "", "", "") & "***" &
                                                  GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "Unique solution not possible - Relief valve cycles.", "", "", "", "", "", "")
                                            SpecialValveChange(NumSpecialValveChange - 2) = "".PadLeft(15) & GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "If relief valve at Junction xxxx is closed the upstream pressure is higher than cracking pressure.", GlobalDeclarations.JctObj(JctIndex).NumberAndName(False, 1, True), "", "", "", "", "")
                                            SpecialValveChange(NumSpecialValveChange - 1) = "".PadLeft(15) & GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "But when the valve is open, the upstream pressure is lower than cracking pressure and the valve would close.", "", "", "", "", "", "")
                                            SpecialValveChange(NumSpecialValveChange) = "".PadLeft(15) & GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Pressure", "", "", "", "", "", "") & " = " & CommonStrings.FormatStandard(ReliefCrack, True) & " " & .CrackPressureUnits

                                            Dim messageString As New List(Of String)
                                            messageString.Add(GlobalDeclarations.JctObj(JctIndex).NumberAndName(False, 1, True))
                                            messageString.Add(CommonStrings.FormatStandard(ReliefCrack, True) & " " & .CrackPressureUnits)
                                            GlobalDeclarations.MessageManager.addMessage(MessageMgr.messageTypeEnum.ReliefValveCyclesNoUniqueSolution, messageString, GlobalDeclarations.JctObj(JctIndex).Number, False)
                                            GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("Relief valve " & GlobalDeclarations.JctObj(JctIndex).NumberAndName(True, 1, False) & " cycles")
                                            GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("")
                                    End Select
                                End If
                        End Select
                    End With
                ElseIf JctObj(JctIndex).JctType = 10 And RunSolverFlag <> runsolverEnum.RunSolverTransient And ControlledJct = 0 Then
                    ' Check valves follow the same gates as relief valves: they are skipped in
                    ' transient runs and checked only when ControlledJct is 0.
                    With JctObj(JctIndex).JCheckValve
                        ' When CheckValveStateChange reports a change, the junction is always
                        ' listed in ChangedJctsState. The ValveState change, ModelStatus 5, the
                        ' progress message and the cleared fRunSolver happen only when ValveState
                        ' was 0. A valve already at a nonzero state is therefore listed without
                        ' clearing the result.
                        ChangeFlag = CheckValveStateChange(JctIndex)
                        If ChangeFlag = True Then
                            If .ValveState = 0 Then
                                .ValveState = 1         '  ***********************************************************
                                'CharacteristicChange
                                GlobalDeclarations.JctObj(JctIndex).ModelStatus = 5
                                'Record this change
                                fRunSolver = False
                                ' ValveState is now 1, so a later call that reports a change for
                                ' this valve lists it but does not clear fRunSolver again.
                                GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("Check valve " & GlobalDeclarations.JctObj(JctIndex).NumberAndName(True, 1, False) & " closed")
                                GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("")
                                '  ***********************************************************
                            End If
                            NumChangedJcts = NumChangedJcts + 1
                            ReDim Preserve ChangedJctsState(NumChangedJcts)
                            ChangedJctsState(NumChangedJcts) = JctIndex
                        End If
                    End With
                ElseIf JctObj(JctIndex).JctType = 16 And ControlledJct = 0 Then
                    ' Sprays are checked in transient runs too; only ControlledJct must be 0. The
                    ' layout matches the check valve: the junction is always listed on a change,
                    ' but status 5, the message and the cleared fRunSolver come only when
                    ' FlowState is 0. FlowState itself is not changed here.
                    With JctObj(JctIndex).JSpray
                        ChangeFlag = SprayStateChange(JctIndex)
                        If ChangeFlag = True Then
                            If .FlowState = 0 Then
                                GlobalDeclarations.JctObj(JctIndex).ModelStatus = 5
                                'Record this change
                                fRunSolver = False
                                GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("Spray discharge " & GlobalDeclarations.JctObj(JctIndex).NumberAndName(True, 1, False) & " closed")
                                GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("")
                                '  ***********************************************************
                            End If
                            NumChangedJcts = NumChangedJcts + 1
                            ReDim Preserve ChangedJctsState(NumChangedJcts)
                            ChangedJctsState(NumChangedJcts) = JctIndex
                        End If
                    End With
                ElseIf GlobalDeclarations.JctObj(JctIndex).JctType = 17 And ControlledJct = 0 Then
                    ' Pumps are checked in all run types when ControlledJct is 0. Three
                    ' independent checks run in order on the same pump: pressure control for
                    ' PumpType 0, the integral check valve, and negative power for PumpCategory 4.
                    With JctObj(JctIndex).JPump
                        If .PumpType = 0 Then
                            ' Discharge-pressure control needs IsPumpControlling to be False and
                            ' JctClosedBy to be empty. It sets IsPumpControlling to True when it
                            ' triggers, so later calls skip it. Through the ElseIf, the discharge
                            ' test takes priority over the suction test.
                            If .IsControlDischargePressurePump And (.IsPumpControlling = False) And String.IsNullOrEmpty(JctObj(JctIndex).JctClosedBy) Then
                                'Only consider the downstream pipe
                                'Placed that for the case where the second leg is open but not the first one solved yet
                                If Not .SubmergedPump Then
                                    ' The pipe used for the dynamic pressure passed to
                                    ' PumpControlPressure is the downstream pipe, or the upstream
                                    ' one for a submerged pump.
                                    i = GlobalDeclarations.JctObj(JctIndex).PipeIndex(2)
                                Else
                                    i = GlobalDeclarations.JctObj(JctIndex).PipeIndex(1)
                                End If
                                ' ControlIfExceeded 1 triggers when the discharge pressure rises
                                ' above the control pressure; 2 triggers when it falls below. The
                                ' discharge pressure is OutputPressureStag plus PumpDP at the
                                ' MCLeg flow. Example: 50 plus 30 gives 80; against a control
                                ' pressure of 75, mode 1 triggers and mode 2 does not. Other
                                ' values do nothing.
                                If .ControlIfExceeded = 1 Then
                                    Dim PresOut As Double = GlobalDeclarations.JctObj(JctIndex).OutputPressureStag
                                    Dim Qcalc As Double = SolverLegObj(MCLeg).FlowLeg
                                    Dim PumpDischargePressure As Double = PresOut + PumpDP(JctIndex, Qcalc, False, False, -1.0F, False, False)
                                    ' The control pressure comes from PumpControlPressure, given
                                    ' the dynamic pressure of pipe i evaluated at that pipe's
                                    ' OutputFlowPipe.
                                    If PumpDischargePressure > .PumpControlPressure(DynPressureInPipe_Fathom(GlobalDeclarations.PipeObj(i).OutputFlowPipe, i)) Then
                                        ' IsPumpControlling is set before the change is reported,
                                        ' and nothing in this routine sets it back to False.
                                        .IsPumpControlling = True
                                        'Record this change
                                        fRunSolver = False
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("Pump " & GlobalDeclarations.JctObj(JctIndex).NumberAndName(True, 1, False) & " acted like a reverse PRV")
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("")
                                        NumChangedJcts = NumChangedJcts + 1
                                        ReDim Preserve ChangedJctsState(NumChangedJcts)
                                        ChangedJctsState(NumChangedJcts) = JctIndex
                                    End If
                                ElseIf .ControlIfExceeded = 2 Then
                                    Dim PresOut As Double = GlobalDeclarations.JctObj(JctIndex).OutputPressureStag
                                    Dim Qcalc As Double = SolverLegObj(MCLeg).FlowLeg
                                    Dim PumpDischargePressure As Double
                                    PumpDischargePressure = PresOut + PumpDP(JctIndex, Qcalc, False, False, -1.0F, False, False)
                                    If PumpDischargePressure < .PumpControlPressure(DynPressureInPipe_Fathom(GlobalDeclarations.PipeObj(i).OutputFlowPipe, i)) Then
                                        .IsPumpControlling = True
                                        'Record this change
                                        fRunSolver = False
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("Pump " & GlobalDeclarations.JctObj(JctIndex).NumberAndName(True, 1, False) & " acted like a reverse PRV")
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("")
                                        NumChangedJcts = NumChangedJcts + 1
                                        ReDim Preserve ChangedJctsState(NumChangedJcts)
                                        ChangedJctsState(NumChangedJcts) = JctIndex
                                    End If
                                End If
                            ' Suction control always uses the upstream pipe and compares the
                            ' junction's OutputPressureStag directly, without adding PumpDP. On a
                            ' trigger it also overwrites OutputPressureStag with the control
                            ' pressure, so the stored value equals the setpoint when the routine
                            ' returns.
                            ElseIf .IsControlSuctionPressurePump And (.IsPumpControlling = False) And String.IsNullOrEmpty(JctObj(JctIndex).JctClosedBy) Then
                                'Only consider the upstream pipe
                                i = GlobalDeclarations.JctObj(JctIndex).PipeIndex(1)
                                If .ControlIfExceeded = 1 Then
                                    If (GlobalDeclarations.JctObj(JctIndex).OutputPressureStag > .PumpControlPressure(DynPressureInPipe_Fathom(GlobalDeclarations.PipeObj(i).OutputFlowPipe, i))) Then
                                        .IsPumpControlling = True
                                        'Record this change
                                        fRunSolver = False
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("Pump " & GlobalDeclarations.JctObj(JctIndex).NumberAndName(True, 1, False) & " acted like a reverse PRV")
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("")
                                        NumChangedJcts = NumChangedJcts + 1
                                        ReDim Preserve ChangedJctsState(NumChangedJcts)
                                        ChangedJctsState(NumChangedJcts) = JctIndex
                                        ' The control pressure is evaluated a second time for this
                                        ' assignment rather than reused from the test above.
                                        GlobalDeclarations.JctObj(JctIndex).OutputPressureStag = .PumpControlPressure(DynPressureInPipe_Fathom(GlobalDeclarations.PipeObj(i).OutputFlowPipe, i))
                                    End If
                                ElseIf .ControlIfExceeded = 2 Then
                                    If (GlobalDeclarations.JctObj(JctIndex).OutputPressureStag < .PumpControlPressure(DynPressureInPipe_Fathom(GlobalDeclarations.PipeObj(i).OutputFlowPipe, i))) Then
                                        .IsPumpControlling = True
                                        ' In mode 2 the pressure is overwritten before the change
                                        ' is recorded. The order makes no difference to the
                                        ' result, since the recording steps do not read
                                        ' OutputPressureStag.
                                        GlobalDeclarations.JctObj(JctIndex).OutputPressureStag = .PumpControlPressure(DynPressureInPipe_Fathom(GlobalDeclarations.PipeObj(i).OutputFlowPipe, i))
                                        'Record this change
                                        fRunSolver = False
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("Pump " & GlobalDeclarations.JctObj(JctIndex).NumberAndName(True, 1, False) & " acted like a reverse PRV")
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("")
                                        NumChangedJcts = NumChangedJcts + 1
                                        ReDim Preserve ChangedJctsState(NumChangedJcts)
                                        ChangedJctsState(NumChangedJcts) = JctIndex
                                    End If

                                End If
                            End If
                        End If
                        'Combined check valves: 1) close if flow through the pump is bellow the close flowrate.
                        'in static solver, check valve stays closed once it is closed.
                        '2) open for transient only when DP across valve is higher than the DP open.
                        If .IntegralCheckValve Then
                            ' The integral check valve toggles through IntegralCheckValveClosed.
                            ' While open, it closes when the MCLeg flow drops below
                            ' CloseFlowrateSolver, which also catches negative flow. While closed,
                            ' it can reopen only in XTS transient analysis.
                            If Not .IntegralCheckValveClosed Then   'In situation where the check is closed, we do a static run and check again for the second time.
                                If SolverLegObj(MCLeg).FlowLeg < .CloseFlowrateSolver Then
                                    ' Closing sets the junction closed with ModelStatus 5, clears
                                    ' fRunSolver and lists the junction. Reopening further down
                                    ' clears fRunSolver too, but it does not add the junction to
                                    ' ChangedJctsState.
                                    GlobalDeclarations.JctObj(JctIndex).PutJctState(jctstatusEnum.jctstatusClosed)
                                    GlobalDeclarations.JctObj(JctIndex).ModelStatus = 5
                                    fRunSolver = False
                                    .IntegralCheckValveClosed = True
                                    'Record this change
                                    GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("Pump " & GlobalDeclarations.JctObj(JctIndex).NumberAndName(True, 1, False) & " combined check valve at discharge closed")
                                    GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("")
                                    NumChangedJcts = NumChangedJcts + 1
                                    ReDim Preserve ChangedJctsState(NumChangedJcts)
                                    ChangedJctsState(NumChangedJcts) = JctIndex
                                End If
                            Else
                                'For transient data, calculate delta pressure between pump outlet and pump suction.
                                'If the delta Pressure between the pump and the suction exceed the DeltaPressure Opening, the valve is opened.
                                If (GlobalDeclarations.FORMMDI.AnalysisType = GlobalDeclarations.analysisTypeEnum.analysisTypeTransientXTS) Then
                                    ' PressureIn is the pump inlet pressure plus PumpDP at zero
                                    ' flow. The inlet pressure is SubmergedPressureSolver for a
                                    ' submerged pump, otherwise the upstream pipe's
                                    ' OutputPressureStag(2). pressurefinal is the downstream
                                    ' pipe's OutputPressureStag(1).
                                    If .SubmergedPump <> 0 Then
                                        PressureIn = CSng(GlobalDeclarations.JctObj(JctIndex).JPump.SubmergedPressureSolver)
                                    Else
                                        PressureIn = CSng(GlobalDeclarations.PipeObj(GlobalDeclarations.JctObj(JctIndex).PipeIndex(1)).OutputPressureStag(2))
                                    End If
                                    PressureIn = PressureIn + PumpDP(JctIndex, 0.0#, False, False, -1.0F, False, False)
                                    pressurefinal = GlobalDeclarations.PipeObj(GlobalDeclarations.JctObj(JctIndex).PipeIndex(2)).OutputPressureStag(1)
                                    ' The valve reopens when PressureIn exceeds pressurefinal by
                                    ' more than DeltaPressureSolver and the step is past 0.
                                    ' Example: inlet 20 plus zero-flow PumpDP 60, against
                                    ' downstream 70, gives 80 − 70 = 10. With DeltaPressureSolver
                                    ' 5 the valve opens; with 15 it stays shut. At step 0, or with
                                    ' the default step of -1, it never reopens.
                                    If (PressureIn - pressurefinal > .DeltaPressureSolver) And (CurrentTimeStep > 0) Then
                                        GlobalDeclarations.JctObj(JctIndex).PutJctState(jctstatusEnum.jctstatusOpen)
                                        GlobalDeclarations.JctObj(JctIndex).ModelStatus = 0
                                        fRunSolver = False
                                        ' With IntegralCheckValveClosed back to False, the next
                                        ' call tests the close condition against the leg flow
                                        ' again.
                                        .IntegralCheckValveClosed = False
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("Pump " & GlobalDeclarations.JctObj(JctIndex).NumberAndName(True, 1, False) & " combined check valve at discharge opened")
                                        GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("")
                                    End If

                                End If

                            End If

                        End If

                        ' The variable speed check is skipped while ModelStatus is 12, the value
                        ' it sets itself. Power is taken from the downstream pipe's
                        ' OutputFlowPipe, converted to Single for GetPumpPower.
                        If (.PumpCategory = 4) And (GlobalDeclarations.JctObj(JctIndex).ModelStatus <> 12) Then
                            'variable speed pump.     
                            Speed = .SpeedSolver
                            Flow0 = GlobalDeclarations.PipeObj(GlobalDeclarations.JctObj(JctIndex).PipeIndex(2)).OutputFlowPipe
                            PumpPower = .GetPumpPower(CSng(Flow0))
                            ' A negative power marks the pump with status 12, clears fRunSolver
                            ' and lists the junction. In XTS transient analysis the event is also
                            ' added to the junction's transient log at CurrentEventTime.
                            If PumpPower < 0.0 Then
                                GlobalDeclarations.JctObj(JctIndex).ModelStatus = 12
                                fRunSolver = False
                                GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("Pump " & GlobalDeclarations.JctObj(JctIndex).NumberAndName(True, 1, False) & " had negative power")
                                GlobalDeclarations.FORMSolutionProgress.LST_Message.Items.Add("")
                                If GlobalDeclarations.FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then GlobalDeclarations.JctObj(JctIndex).AddTransientMessage(Solver3.BuildEventMessage(JctIndex, CurrentEventTime, "decoupled from generator"), CurrentEventTime)
                                NumChangedJcts = NumChangedJcts + 1
                                ReDim Preserve ChangedJctsState(NumChangedJcts)
                                ChangedJctsState(NumChangedJcts) = JctIndex
                            End If
                        End If
                    End With
                End If
            End If
        Next JctIndex
        ' UpdateClosedLegPressures runs at most once per call, after all junctions have been
        ' updated. It runs only when an already-shut PRV or PSV led to a closed or opened outcome.
        If ControlValveClosedTimeStep Then
            UpdateClosedLegPressures()
        End If
        ' The result is False if any branch cleared fRunSolver, and True otherwise.
        ' ChangedJctsState and NumChangedJcts are local and end with the call.
        Return fRunSolver
    End Function
#End Region


End Module
