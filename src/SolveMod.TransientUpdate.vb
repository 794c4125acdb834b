' Advances every junction's solver inputs, or a single junction's, to the time at the end of the
' next step, then rebuilds whatever solver state those changes affect. TransientUpdate visits each
' junction in the chosen range. For each one it evaluates its time-dependent control value, writes
' the result into the junction's solver fields, and may switch its SpecialConditionSolver. Local
' flags collect what changed during the loop. After the loop those flags choose between a full
' rebuild of model status, leg status, hydrostatic pressures and known-flow mapping, or a lighter
' refresh. A last pass then adjusts spray junctions whose state switched during the step.
Partial Module SolveMod

    ''' <summary>
    ''' CurrentTime is the start of the step, and the values written here are evaluated at
    ''' CurrentTime + DeltaTime. LocalJctIndex = 0 means all junctions 1 to MaxJctIndex; a positive
    ''' index limits the loop to that one junction. StopTimeStep is handed only to the tank routine.
    ''' CalledDuringTankUpdate is handed only to MapKnownFlows.
    ''' </summary>
    Private Sub TransientUpdate(ByRef CurrentTime As Single, ByRef CurrentTimeStep As Integer, Optional ByVal LocalJctIndex As Integer = 0, Optional ByVal StopTimeStep As Integer = -1, Optional ByVal CalledDuringTankUpdate As Boolean = False)
        Dim LocalValue As Single
        Dim FCGPipeIndex As Integer
        Dim FirstJctIndex As Integer
        Dim LastJctIndex As Integer
        Dim FCGJctIndex As Integer
        Dim k1 As Single
        Dim k2 As Single
        Dim TimeStep As Single

        Dim ComponentchangeFlag As Boolean
        Dim TankStateChanged As Boolean
        Dim JctStatusChanged As Boolean
        Dim SpecialConditionChanged As Boolean
        Dim SuctionPressureChanged As Boolean
        Dim SolverLegIndex As Integer
        Dim StagnationFlagTemp As Boolean 'for reading from temporary variable StagnationFlag
        Dim FlowChangeDueToStagChange As Boolean

        ' There is one flag per junction index, and all start False. Only the spray branch sets
        ' them. The final pass reads them to pick out the spray junctions whose state switched
        ' during this call.
        Dim JctStatusChangedDuringTimeStep(MaxJctIndex) As Boolean

        ComponentchangeFlag = False
        TankStateChanged = False
        JctStatusChanged = False
        SpecialConditionChanged = False
        SuctionPressureChanged = False
        StagnationFlagTemp = False
        FlowChangeDueToStagChange = False

        Dim PreviousSpecialCondition As Integer
        Dim LaggedK As Double
        Dim VariableLegFound As Boolean
        Dim j As Integer
        Dim TimeVal As Single

        ' A step other than the first forces the full rebuild when SpecialJctStatus returns False
        ' for the next step number. The first step (CurrentTimeStep = 0) skips this check.
        If CurrentTimeStep > 0 Then
            If Not SpecialJctStatus(runsolverEnum.RunSolverTransient, CurrentTimeStep + 1) Then
                ComponentchangeFlag = True
            End If
        End If

        ' Despite its name, TimeStep holds a time value, not a step count. Every
        ' GetControlParameterValue call and every event message below uses it. For example,
        ' CurrentTime 2.0 and DeltaTime 0.01 give TimeStep 2.01.
        TimeStep = CurrentTime + DeltaTime

        ' For example, LocalJctIndex = 7 makes the loop run from 7 to 7, so only junction 7 is
        ' updated. The rebuild after the loop still runs over the whole model.
        If LocalJctIndex > 0 Then
            FirstJctIndex = LocalJctIndex
            LastJctIndex = LocalJctIndex
        Else
            FirstJctIndex = 1
            LastJctIndex = MaxJctIndex
        End If

        For FCGJctIndex = FirstJctIndex To LastJctIndex
            With JctObj(FCGJctIndex)
                Select Case JctObj(FCGJctIndex).JctType

                    Case 1 'Boundary flow
                        With .JBranch
                            ' A boundary flow is only driven by its schedule while
                            ' SpecialConditionSolver is 0. In any other condition the solver flow
                            ' is left as it is.
                            If .TransientExists And JctObj(FCGJctIndex).SpecialConditionSolver = 0 Then
                                ' The old flow is kept so the change test below can compare it
                                ' against the new scheduled value.
                                LocalValue = CSng(.BoundaryFlowSolver)
                                .BoundaryFlowSolver = GetControlParameterValue(FCGJctIndex, TimeStep, .SteadyFlow, .BoundaryFlowType, -1, False, False, False, 1, 0)
                                JctObj(FCGJctIndex).FlowJct = .BoundaryFlowSolver
                                VariableLegFound = False
                                ' A changed flow only marks suction pressures for refresh when no
                                ' leg at this junction is of the variable type. If such a leg is
                                ' found, the loop stops early and the flag is not set.
                                If Not NearRealNumbers(LocalValue, .BoundaryFlowSolver, 0.99999) Then
                                    'check to see if downstream side of Jct is a variable pressure source
                                    For j = 1 To JctObj(FCGJctIndex).NumLegsAtJct
                                        If SolverLegObj(JctObj(FCGJctIndex).LegsAtJct(j)).LegType = SolverLegObject.legtypeEnum.legtypeVariable Then
                                            VariableLegFound = True
                                            Exit For
                                        End If
                                    Next
                                    If Not VariableLegFound Then SuctionPressureChanged = True
                                End If
                            End If
                        End With

                    Case 2 'Tank
                        JctStatusChanged = False
                        ' JctStatusChanged is cleared just before the call, so the value the tank
                        ' routine leaves behind is the one merged into SpecialConditionChanged at
                        ' the end of this iteration. The tank routine is also handed the shared
                        ' TankStateChanged and ComponentchangeFlag flags.
                        TransientUpdateTank(FCGJctIndex, CurrentTime, CurrentTimeStep, TimeStep, TankStateChanged, JctStatusChanged, ComponentchangeFlag, StopTimeStep)

                    Case 3 'Known flow
                        With .JFlowKnown
                            If .TransientExists Then
                                .FlowSolver = GetControlParameterValue(FCGJctIndex, TimeStep, .SteadyFlow, .FlowType, -1, False, False, False, 1, 0)
                                ' The scheduled flow is scaled by the slurry multiplier. For
                                ' example, 10 scaled by 1.05 gives 10.5.
                                .FlowSolver = .FlowSolver * .SlurryFlowMultiplier
                                ' Position 1 reverses the sign, so a solver flow of 10.5 is stored
                                ' as FlowJct -10.5. FlowJct and the suction flag are only updated
                                ' when the new value falls outside the NearRealNumbers tolerance
                                ' of the current one.
                                Select Case .Position
                                    Case 0
                                        If Not NearRealNumbers(JctObj(FCGJctIndex).FlowJct, .FlowSolver, 0.99999) Then
                                            JctObj(FCGJctIndex).FlowJct = .FlowSolver
                                            SuctionPressureChanged = True
                                        End If
                                    Case 1
                                        If Not NearRealNumbers(JctObj(FCGJctIndex).FlowJct, -.FlowSolver, 0.99999) Then
                                            JctObj(FCGJctIndex).FlowJct = -.FlowSolver
                                            SuctionPressureChanged = True
                                        End If
                                End Select
                                ' An exactly zero junction flow moves the junction into special
                                ' condition 1, and a nonzero flow moves it back to 0. Either
                                ' switch forces the full rebuild after the loop. The other special
                                ' condition values are left untouched.
                                If JctObj(FCGJctIndex).FlowJct = 0.0# And JctObj(FCGJctIndex).SpecialConditionSolver = 0 Then
                                    JctObj(FCGJctIndex).SpecialConditionSolver = 1
                                    ComponentchangeFlag = True
                                ElseIf (JctObj(FCGJctIndex).FlowJct <> 0.0#) And (JctObj(FCGJctIndex).SpecialConditionSolver = 1) Then
                                    JctObj(FCGJctIndex).SpecialConditionSolver = 0
                                    ComponentchangeFlag = True
                                End If
                            End If
                        End With

                    Case 4 'Known pressure
                        With .JPresKnown
                            If .TransientExists Then
                                ' The previous pressure is saved before the new scheduled pressure
                                ' overwrites it. The scheduled pressure also becomes the
                                ' junction's stagnation output pressure.
                                .LastPressure = .PressureSolver
                                .PressureSolver = CSng(GetControlParameterValue(FCGJctIndex, TimeStep, .PressureSteady, -1, -1, False, False, False, 1, 0))
                                JctObj(FCGJctIndex).OutputPressureStag = .PressureSolver
                            End If
                        End With

                    Case 8 'Valve
                        With .JValve
                            If .TransientExists Then
                                ' The pipe used for the Cv/K conversions is PipeIndex(1) when the
                                ' first signed pipe index is positive, and PipeIndex(2) otherwise.
                                If JctObj(FCGJctIndex).PipeIndexSigned(1) > 0 Then
                                    FCGPipeIndex = JctObj(FCGJctIndex).PipeIndex(1)
                                Else
                                    FCGPipeIndex = JctObj(FCGJctIndex).PipeIndex(2)
                                End If
                                ' LastCv and LastKv are derived from JctConstant before it is
                                ' overwritten below, so they describe the value from the previous
                                ' step.
                                .LastCv = Cv_From_K_Fathom(FCGPipeIndex, JctConstant(FCGJctIndex, 0), GlobalDeclarations.diaChangeEnum.diaSolverReduced)
                                .LastKv = Units_Mod.Cv_To_Kv(.LastCv)
                                Select Case .LossType
                                    Case 0 'Cv
                                        ' With PctDependentValues = 2 the schedule drives open
                                        ' percent rather than Cv itself. The steady open percent
                                        ' is passed in as a fraction and the result is scaled back
                                        ' to percent. For example, 50% goes in as 0.5, a returned
                                        ' 0.4 becomes 40, and 40 is then looked up in OpenPctInfo
                                        ' to get the Cv.
                                        If .PctDependentValues = 2 Then
                                            TimeVal = GetControlParameterValue(FCGJctIndex, TimeStep, .GetOpenPctFromCV(.SteadyCv, False) / 100, -1, -1, False, False, False, 1, 0) * 100
                                            k1 = .OpenPctInfo.GetInterpolatedValue(TimeVal, 1, True, False, 0)
                                        Else
                                            k1 = GetControlParameterValue(FCGJctIndex, TimeStep, .SteadyCv, -1, -1, False, False, False, 1, 0)
                                        End If

                                        JctConstant(FCGJctIndex, 0) = K_From_Cv_Fathom(FCGPipeIndex, k1)

                                    Case 1 'K
                                        ' In the K case the schedule returns the loss coefficient
                                        ' directly. This is the only valve call that passes True
                                        ' in the seventh and eighth arguments.
                                        JctConstant(FCGJctIndex, 0) = GetControlParameterValue(FCGJctIndex, TimeStep, .SteadyK, -1, -1, False, True, True, 1, 0)
                                    Case 7 'Kv
                                        ' The Kv case follows the same open-percent route as the
                                        ' Cv case, starting from SteadyKv.
                                        If .PctDependentValues = 2 Then
                                            TimeVal = GetControlParameterValue(FCGJctIndex, TimeStep, .GetOpenPctFromCV(.SteadyKv, False) / 100, -1, -1, False, False, False, 1, 0) * 100
                                            k2 = .OpenPctInfo.GetInterpolatedValue(TimeVal, 1, True, False, 0)
                                        Else
                                            k2 = GetControlParameterValue(FCGJctIndex, TimeStep, .SteadyKv, -1, -1, False, False, False, 1, 0)
                                        End If

                                        JctConstant(FCGJctIndex, 0) = K_From_Kv_Fathom(FCGPipeIndex, k2)
                                End Select

                                ' The multiplier applies to whichever loss form was chosen. For
                                ' example, K 2.0 with multiplier 1.5 stores 3.0. A negative result
                                ' switches the valve into special condition 1.
                                JctConstant(FCGJctIndex, 0) = JctConstant(FCGJctIndex, 0) * .LossMultiplierValue
                                If JctConstant(FCGJctIndex, 0) < 0.0# And JctObj(FCGJctIndex).SpecialConditionSolver = 0 Then
                                    JctObj(FCGJctIndex).SpecialConditionSolver = 1
                                    ComponentchangeFlag = True
                                ElseIf (JctConstant(FCGJctIndex, 0) >= 0.0#) And (JctObj(FCGJctIndex).SpecialConditionSolver = 1) Then
                                    JctObj(FCGJctIndex).SpecialConditionSolver = 0
                                    ComponentchangeFlag = True
                                    If Is_Exit_Type(FCGJctIndex) = True Then
                                        If .BackPressureType = 0 Then
                                            JctObj(FCGJctIndex).OutputPressureStag = HToP(FCGPipeIndex, G, True, False) * (Units_Mod.Convert_To_Feet(.BackPressureUnits) * .BackPressure - JctObj(FCGJctIndex).JctElevation(1))
                                            JctObj(FCGJctIndex).OutputPressureStag = JctObj(FCGJctIndex).OutputPressureStag + GetPAmbientAt(GlobalDeclarations.PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(FCGJctIndex).JctElevation(1), 0)
                                        Else
                                            JctObj(FCGJctIndex).OutputPressureStag = Units_Mod.ConvertPressure(.BackPressure, .BackPressureUnits, "", -1)
                                        End If
                                    End If
                                End If
                            End If
                        End With

                    Case 9 'Control valve
                        With .JControlValve
                            Select Case .ValveType
                                Case 0 'pressure control valve
                                    If .TransientExists Then
                                        ' Each time this control valve has a schedule, its set
                                        ' pressure is recomputed from the scheduled value. With
                                        ' Stagnation = 1, the dynamic pressure of the flow in the
                                        ' PipeIndex(2) pipe is added on top.
                                        .LastPressure = .PressureControlSolver
                                        .PressureControlSolver = CSng(GetControlParameterValue(FCGJctIndex, TimeStep, .PressureControlSteady, -1, .ControlType, False, False, False, 1, 0))
                                        .PrSet = .PressureControlSolver

                                        If .Stagnation = 1 Then
                                            FCGPipeIndex = JctObj(FCGJctIndex).PipeIndex(2)
                                            .PrSet = .PrSet + DynPressureInPipe_Fathom(PipeObj(FCGPipeIndex).OutputFlowPipe, FCGPipeIndex)
                                        End If
                                        ' Setting this flag makes the lighter post-loop path call
                                        ' ResetControlledDischargePressureJcts. The full path
                                        ' always calls it.
                                        StagnationFlagTemp = True
                                        JctObj(FCGJctIndex).OutputPressureStag = .PrSet
                                    Else
                                        ' Without a schedule, the existing set pressure is still
                                        ' copied to the stagnation output pressure on every call.
                                        JctObj(FCGJctIndex).OutputPressureStag = .PrSet
                                    End If

                                ' This mirrors case 0 but adds the dynamic pressure of the
                                ' PipeIndex(1) pipe. It leaves StagnationFlagTemp unchanged, and
                                ' it writes nothing when there is no schedule.
                                Case 1 'pressure control valve, upstream pipe
                                    If .TransientExists Then
                                        .LastPressure = .PressureControlSolver
                                        .PressureControlSolver = CSng(GetControlParameterValue(FCGJctIndex, TimeStep, .PressureControlSteady, -1, .ControlType, False, False, False, 1, 0))

                                        .PrSet = .PressureControlSolver

                                        If .Stagnation = 1 Then
                                            FCGPipeIndex = JctObj(FCGJctIndex).PipeIndex(1)
                                            .PrSet = .PrSet + DynPressureInPipe_Fathom(PipeObj(FCGPipeIndex).OutputFlowPipe, FCGPipeIndex)
                                        End If

                                        JctObj(FCGJctIndex).OutputPressureStag = .PrSet
                                    End If

                                Case 2 'flow control valve
                                    ' LaggedK holds the current flow in the PipeIndex(1) pipe. It
                                    ' is forced to zero while the valve is in special condition 1.
                                    ' LastFlow records it before the setpoint is refreshed.
                                    If JctObj(FCGJctIndex).SpecialConditionSolver = 1 Then
                                        LaggedK = 0.0#
                                    Else
                                        FCGPipeIndex = JctObj(FCGJctIndex).PipeIndex(1)
                                        LaggedK = PipeObj(FCGPipeIndex).OutputFlowPipe
                                    End If
                                    If .TransientExists Then
                                        .LastFlow = LaggedK
                                        LocalValue = GetControlParameterValue(FCGJctIndex, TimeStep, .FlowControlSteady, .ControlType, -1, False, False, False, 1, 0)
                                        ' A setpoint change outside the tolerance updates FlowJct
                                        ' and marks both suction pressures and special conditions
                                        ' as changed. The second of these is enough to force the
                                        ' full rebuild.
                                        If Not NearRealNumbers(JctObj(FCGJctIndex).FlowJct, LocalValue, 0.99999) Then
                                            JctObj(FCGJctIndex).FlowJct = LocalValue
                                            SuctionPressureChanged = True
                                            SpecialConditionChanged = True
                                        End If
                                    End If
                                    ' A valve in special condition 2 regains control when the
                                    ' lagged flow exceeds the setpoint by more than the tolerance.
                                    ' For example, a setpoint of 10 with an upstream flow of 12
                                    ' reopens it. This also requires SpecialCondition 0 or an
                                    ' active schedule. The event message is stamped with
                                    ' CurrentTime, not TimeStep.
                                    If LaggedK > JctObj(FCGJctIndex).FlowJct And Not NearRealNumbers(JctObj(FCGJctIndex).FlowJct, LaggedK, 0.99999) And JctObj(FCGJctIndex).SpecialConditionSolver = 2 And (JctObj(FCGJctIndex).SpecialCondition = 0 Or .TransientExists) Then
                                        JctObj(FCGJctIndex).SpecialConditionSolver = 0
                                        JctObj(FCGJctIndex).PutJctState(GlobalDeclarations.jctstatusEnum.jctstatusOpen)
                                        ComponentchangeFlag = True
                                        JctObj(FCGJctIndex).AddTransientMessage(BuildEventMessage(FCGJctIndex, CurrentTime, "regained control"), CurrentTime)
                                    ElseIf JctObj(FCGJctIndex).FlowJct = 0.0# And JctObj(FCGJctIndex).SpecialConditionSolver = 0 And .TransientExists Then
                                        JctObj(FCGJctIndex).SpecialConditionSolver = 1
                                        JctObj(FCGJctIndex).PutJctState(GlobalDeclarations.jctstatusEnum.jctstatusClosed)
                                        ComponentchangeFlag = True
                                    ElseIf (JctObj(FCGJctIndex).FlowJct <> 0.0#) And JctObj(FCGJctIndex).SpecialConditionSolver = 1 And .TransientExists Then
                                        JctObj(FCGJctIndex).SpecialConditionSolver = 0
                                        JctObj(FCGJctIndex).PutJctState(GlobalDeclarations.jctstatusEnum.jctstatusOpen)
                                        ComponentchangeFlag = True
                                    End If

                                Case 3
                                    If .TransientExists Then
                                        ' Here the schedule writes straight into JctConstant,
                                        ' after the previous constant is saved as LastPressure.
                                        ' This is the only control valve call with True in the
                                        ' sixth argument.
                                        .LastPressure = JctConstant(FCGJctIndex, 0)
                                        JctConstant(FCGJctIndex, 0) = CSng(GetControlParameterValue(FCGJctIndex, TimeStep, .PressureControlSteady, -1, .ControlType, True, False, False, 1, 0))
                                    End If

                            End Select
                        End With

                    Case 10 'Check valve
                        With .JCheckValve
                            ' CheckValveStateChange decides whether the valve flips. The Select
                            ' then toggles ValveState between 0 and 1 and sets ModelStatus to 5
                            ' when closing or 0 when reopening, logging the event at TimeStep.
                            JctStatusChanged = CheckValveStateChange(FCGJctIndex)

                            If JctStatusChanged Then
                                Select Case .ValveState
                                    Case 0
                                        .ValveState = 1
                                        JctObj(FCGJctIndex).ModelStatus = 5
                                        JctObj(FCGJctIndex).AddTransientMessage(BuildEventMessage(FCGJctIndex, TimeStep, "closed on reverse flow"), TimeStep)
                                    Case 1
                                        .ValveState = 0
                                        JctObj(FCGJctIndex).ModelStatus = 0
                                        JctObj(FCGJctIndex).AddTransientMessage(BuildEventMessage(FCGJctIndex, TimeStep, "reopened on forward flow"), TimeStep)
                                End Select
                            End If
                        End With

                    Case 15

                    Case 16 'Spray
                        With .JSpray
                            ' A spray is recomputed when it has a schedule or when
                            ' SprayStateChange reports a flip. The previous CdA is saved before
                            ' either loss form updates CdASolver.
                            JctStatusChanged = SprayStateChange(FCGJctIndex)
                            If .TransientExists Or JctStatusChanged Then
                                .LastCdA = .CdASolver
                                Select Case .LossType
                                    Case 0
                                        .CdASolver = CSng(GetControlParameterValue(FCGJctIndex, TimeStep, CSng(.SteadyCdA), -1, -1, False, False, False, 1, 0))
                                    Case 1
                                        .KFireSolver = CSng(GetControlParameterValue(FCGJctIndex, TimeStep, CSng(.SteadyKFire), -1, -1, False, False, False, 1, 0))
                                        ' For the KFire loss form, CdA is derived from the
                                        ' scheduled KFire value scaled by a fixed factor and
                                        ' KFireFactor.
                                        .CdASolver = CSng(.KFireSolver * Sqrt(0.006731509123029702#) * .KFireFactor)
                                End Select
                                ' LocalValue is only recomputed for a positive CdA. It varies as
                                ' one over the square of CdA times the number of sparger holes,
                                ' and as one over the average density at the junction.
                                If .CdASolver > 0.0# Then
                                    LocalValue = CSng(1.0# / (2.0# * (.CdASolver * .SpargerHolesSolver) ^ 2 * AvgRhoAtJct(FCGJctIndex) * 32.17404 / 0.0069444438888889))
                                End If
                                ' Only the first true branch of this chain runs, so the order sets
                                ' priority. The checks come in this order: leaving special
                                ' condition 1, entering it when CdA is not positive, a
                                ' reverse-flow close, a forward-flow reopen, a closed-by owner,
                                ' and normal open flow. RSpray is -1 in every closed or
                                ' non-flowing branch.
                                If .CdASolver > 0.0# And JctObj(FCGJctIndex).SpecialConditionSolver = 1 Then
                                    JctObj(FCGJctIndex).SpecialConditionSolver = 0
                                    ComponentchangeFlag = True
                                    FlowChangeDueToStagChange = True
                                    ' Each switch here, or a flow state flip below, marks the
                                    ' junction for the final spray pass and sets
                                    ' FlowChangeDueToStagChange.
                                    JctStatusChangedDuringTimeStep(FCGJctIndex) = True
                                    .RSpray = LocalValue

                                ElseIf .CdASolver <= 0.0# And JctObj(FCGJctIndex).SpecialConditionSolver = 0 Then
                                    JctObj(FCGJctIndex).SpecialConditionSolver = 1
                                    ComponentchangeFlag = True
                                    FlowChangeDueToStagChange = True
                                    JctStatusChangedDuringTimeStep(FCGJctIndex) = True
                                    .RSpray = -1
                                ElseIf JctStatusChanged And .FlowState = 0 Then
                                    .FlowState = 1
                                    JctObj(FCGJctIndex).ModelStatus = 5
                                    FlowChangeDueToStagChange = True
                                    JctStatusChangedDuringTimeStep(FCGJctIndex) = True
                                    .RSpray = -1
                                    JctObj(FCGJctIndex).AddTransientMessage(BuildEventMessage(FCGJctIndex, TimeStep, "closed on reverse flow"), TimeStep)
                                ElseIf JctStatusChanged And .FlowState = 1 Then
                                    .FlowState = 0
                                    JctObj(FCGJctIndex).ModelStatus = 0
                                    FlowChangeDueToStagChange = True
                                    JctStatusChangedDuringTimeStep(FCGJctIndex) = True
                                    .RSpray = LocalValue
                                    JctObj(FCGJctIndex).AddTransientMessage(BuildEventMessage(FCGJctIndex, TimeStep, "reopened on forward flow"), TimeStep)

                                ElseIf Not String.IsNullOrEmpty(JctObj(FCGJctIndex).JctClosedBy) Then
                                    .RSpray = -1

                                ElseIf .CdASolver > 0.0# And JctObj(FCGJctIndex).SpecialConditionSolver = 0 Then
                                    .RSpray = LocalValue

                                Else
                                    .RSpray = -1
                                End If
                            End If
                        End With

                    Case 17 'Pump
                        With .JPump
                            If .TransientExists Then
                                Select Case .PumpType
                                    Case 0
                                        Select Case .ControlType
                                            Case 0 'Speed Control
                                                ' A speed of exactly zero moves the pump into
                                                ' special condition 2, and any nonzero speed returns
                                                ' it from 2 to 0. A change either way forces the
                                                ' full rebuild.
                                                .SpeedSolver = CSng(GetControlParameterValue(FCGJctIndex, TimeStep, .SteadySpeed, -1, -1, False, False, False, 1, 0))

                                                If .SpeedSolver = 0.0# And JctObj(FCGJctIndex).SpecialConditionSolver = 0 Then
                                                    JctObj(FCGJctIndex).SpecialConditionSolver = 2
                                                    ComponentchangeFlag = True
                                                ElseIf .SpeedSolver <> 0.0# And JctObj(FCGJctIndex).SpecialConditionSolver = 2 Then
                                                    JctObj(FCGJctIndex).SpecialConditionSolver = 0
                                                    ComponentchangeFlag = True
                                                End If
                                            Case 1 'Suction Flow Control
                                                ' The scheduled flow is per pump, so it is
                                                ' multiplied by the number of parallel pumps and
                                                ' then by the slurry multiplier. For example, 100
                                                ' per pump with 3 pumps and a multiplier of 1 gives
                                                ' 300.
                                                .PumpFlowSolver = GetControlParameterValue(FCGJctIndex, TimeStep, .SteadyFlowOnePump, 0, -1, False, False, False, 1, 0) * .NumberParallelPumps
                                                .PumpFlowSolver = .PumpFlowSolver * .SlurryFlowMultiplier

                                                If Not NearRealNumbers(JctObj(FCGJctIndex).FlowJct, .PumpFlowSolver, 0.99999) Then
                                                    JctObj(FCGJctIndex).FlowJct = .PumpFlowSolver
                                                    SuctionPressureChanged = True
                                                End If

                                                If .PumpFlowSolver = 0.0# And JctObj(FCGJctIndex).SpecialConditionSolver = 0 Then
                                                    JctObj(FCGJctIndex).SpecialConditionSolver = 1
                                                    ComponentchangeFlag = True
                                                ElseIf .PumpFlowSolver <> 0.0# And JctObj(FCGJctIndex).SpecialConditionSolver = 1 Then
                                                    JctObj(FCGJctIndex).SpecialConditionSolver = 0
                                                    ComponentchangeFlag = True
                                                End If
                                            ' This is the same as suction flow control except for
                                            ' the fourth argument passed to the schedule (1
                                            ' instead of 0). Zero flow toggles special condition 1
                                            ' in the same way.
                                            Case 2 'Discharge Flow Control
                                                .PumpFlowSolver = GetControlParameterValue(FCGJctIndex, TimeStep, .SteadyFlowOnePump, 1, -1, False, False, False, 1, 0) * .NumberParallelPumps
                                                .PumpFlowSolver = .PumpFlowSolver * .SlurryFlowMultiplier
                                                If Not NearRealNumbers(JctObj(FCGJctIndex).FlowJct, .PumpFlowSolver, 0.99999) Then
                                                    JctObj(FCGJctIndex).FlowJct = .PumpFlowSolver
                                                    SuctionPressureChanged = True
                                                End If
                                                If .PumpFlowSolver = 0.0# And JctObj(FCGJctIndex).SpecialConditionSolver = 0 Then
                                                    JctObj(FCGJctIndex).SpecialConditionSolver = 1
                                                    ComponentchangeFlag = True
                                                ElseIf .PumpFlowSolver <> 0.0# And JctObj(FCGJctIndex).SpecialConditionSolver = 1 Then
                                                    JctObj(FCGJctIndex).SpecialConditionSolver = 0
                                                    ComponentchangeFlag = True
                                                End If
                                            ' A discharge pressure that moves outside the
                                            ' tolerance sets StagnationFlagTemp. The new value is
                                            ' stored either way.
                                            Case 3 'Discharge Pressure control
                                                LocalValue = GetControlParameterValue(FCGJctIndex, TimeStep, .SteadyPressureDownstream, -1, 0, False, False, False, 1, 0)
                                                If Not NearRealNumbers(LocalValue, .DischargePressureSolver, 0.99999) Then
                                                    StagnationFlagTemp = True
                                                End If
                                                .DischargePressureSolver = LocalValue
                                            Case 4 'Discharge Pressure control with regulators
                                                LocalValue = GetControlParameterValue(FCGJctIndex, TimeStep, .SteadyPressureDownstream, -1, 1, False, False, False, 1, 0)
                                                If Not NearRealNumbers(LocalValue, .DischargePressureSolver, 0.99999) Then
                                                    StagnationFlagTemp = True
                                                End If
                                                .DischargePressureSolver = LocalValue

                                            Case 5 'Upstream pressure control with no regulators
                                                ' For upstream pressure control, the scheduled
                                                ' suction pressure also becomes the stagnation
                                                ' output pressure. Cases 5 and 6 differ only in the
                                                ' fifth argument passed to the schedule.
                                                .SuctionPressureSolver = GetControlParameterValue(FCGJctIndex, TimeStep, .SteadyPressureUpstream, -1, 0, False, False, False, 1, 0)
                                                JctObj(FCGJctIndex).OutputPressureStag = .SuctionPressureSolver

                                            Case 6 'Upstream pressure control with regulators
                                                .SuctionPressureSolver = GetControlParameterValue(FCGJctIndex, TimeStep, .SteadyPressureUpstream, -1, 1, False, False, False, 1, 0)
                                                JctObj(FCGJctIndex).OutputPressureStag = .SuctionPressureSolver
                                        End Select

                                    Case 1
                                        ' Pump types 1 and 2 repeat the suction and discharge flow
                                        ' control logic of pump type 0, including the parallel
                                        ' pump and slurry scaling and the special condition 1
                                        ' toggle on zero flow.
                                        .PumpFlowSolver = GetControlParameterValue(FCGJctIndex, TimeStep, .SteadyFlowOnePump, 0, -1, False, False, False, 1, 0) * .NumberParallelPumps
                                        .PumpFlowSolver = .PumpFlowSolver * .SlurryFlowMultiplier

                                        If Not NearRealNumbers(JctObj(FCGJctIndex).FlowJct, .PumpFlowSolver, 0.99999) Then
                                            JctObj(FCGJctIndex).FlowJct = .PumpFlowSolver
                                            SuctionPressureChanged = True
                                        End If
                                        If .PumpFlowSolver = 0.0# And JctObj(FCGJctIndex).SpecialConditionSolver = 0 Then
                                            JctObj(FCGJctIndex).SpecialConditionSolver = 1
                                            ComponentchangeFlag = True
                                        ElseIf .PumpFlowSolver <> 0.0# And JctObj(FCGJctIndex).SpecialConditionSolver = 1 Then
                                            JctObj(FCGJctIndex).SpecialConditionSolver = 0
                                            ComponentchangeFlag = True
                                        End If

                                    Case 2
                                        .PumpFlowSolver = GetControlParameterValue(FCGJctIndex, TimeStep, .SteadyFlowOnePump, 1, -1, False, False, False, 1, 0) * .NumberParallelPumps
                                        .PumpFlowSolver = .PumpFlowSolver * .SlurryFlowMultiplier

                                        If Not NearRealNumbers(JctObj(FCGJctIndex).FlowJct, .PumpFlowSolver, 0.99999) Then
                                            JctObj(FCGJctIndex).FlowJct = .PumpFlowSolver
                                            SuctionPressureChanged = True
                                        End If
                                        If .PumpFlowSolver = 0.0# And JctObj(FCGJctIndex).SpecialConditionSolver = 0 Then
                                            JctObj(FCGJctIndex).SpecialConditionSolver = 1
                                            ComponentchangeFlag = True
                                        ElseIf .PumpFlowSolver <> 0.0# And JctObj(FCGJctIndex).SpecialConditionSolver = 1 Then
                                            JctObj(FCGJctIndex).SpecialConditionSolver = 0
                                            ComponentchangeFlag = True
                                        End If
                                    Case 3
                                        ' Pump types 3 to 5 scale the scheduled pressure rise by
                                        ' the number of pumps in series. For example, 20 with 2
                                        ' pumps in series gives 40. They differ only in the fifth
                                        ' argument passed to the schedule.
                                        .PressureRiseSolver = GetControlParameterValue(FCGJctIndex, TimeStep, .SteadyPressureRise, -1, 0, True, False, False, 1, 0) * .NumberSeriesPumps
                                    Case 4
                                        .PressureRiseSolver = GetControlParameterValue(FCGJctIndex, TimeStep, .SteadyPressureRise, -1, 1, True, False, False, 1, 0) * .NumberSeriesPumps
                                    Case 5
                                        .PressureRiseSolver = GetControlParameterValue(FCGJctIndex, TimeStep, .SteadyPressureRise, -1, 8, True, False, False, 1, 0) * .NumberSeriesPumps
                                End Select
                            End If
                        End With

                    Case 21 'Relief valve
                        With .JReliefValve
                            ' ReliefValveStateChange decides whether the valve flips. Going from
                            ' ValveState 0 to 1 is logged as closed, with ModelStatus 0. Going
                            ' from 1 to 0 is logged as opened, with ModelStatus 7.
                            JctStatusChanged = ReliefValveStateChange(FCGJctIndex, 0)
                            If JctStatusChanged Then
                                Select Case .ValveState
                                    Case 0
                                        .ValveState = 1
                                        JctObj(FCGJctIndex).ModelStatus = 0
                                        FCGPipeIndex = JctObj(FCGJctIndex).PipeIndex(1)
                                        ' On closing at an exit-type junction, the stagnation
                                        ' output pressure is reset from the back pressure. The two
                                        ' CrackPressureType values mirror the two back-pressure
                                        ' forms used for the valve above.
                                        If Is_Exit_Type(FCGJctIndex) Then
                                            Select Case .CrackPressureType
                                                Case 0
                                                    JctObj(FCGJctIndex).OutputPressureStag = HToP(FCGPipeIndex, G, True, False) * (Units_Mod.Convert_To_Feet(.BackPressureUnits) * .BackPressure - JctObj(FCGJctIndex).JctElevation(1))
                                                    JctObj(FCGJctIndex).OutputPressureStag = JctObj(FCGJctIndex).OutputPressureStag + GetPAmbientAt(GlobalDeclarations.PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(FCGJctIndex).JctElevation(1), 0)
                                                Case 1
                                                    JctObj(FCGJctIndex).OutputPressureStag = Units_Mod.ConvertPressure(.BackPressure, .BackPressureUnits, "", -1)
                                            End Select
                                        End If
                                        JctObj(FCGJctIndex).AddTransientMessage(BuildEventMessage(FCGJctIndex, TimeStep, "closed"), TimeStep)
                                    Case 1
                                        .ValveState = 0
                                        JctObj(FCGJctIndex).ModelStatus = 7
                                        ' On opening, ValveType 2 takes its outlet pressure from
                                        ' P_Exit. A balanced ValveType 1 averages the blowdown
                                        ' pressure with the current output pressure, so PrBlowdown
                                        ' 40 and 60 give 50. Otherwise, OpeningType 2 sets RSpray
                                        ' to 1.
                                        If .ValveType = 2 Then
                                            JctObj(FCGJctIndex).OutputPressureStag = P_Exit(FCGJctIndex)
                                        ElseIf .ValveType = 1 AndAlso .Balanced Then
                                            JctObj(FCGJctIndex).OutputPressureStag = 0.5 * (.PrBlowdown + JctObj(FCGJctIndex).OutputPressureStag)
                                        ElseIf JctObj(FCGJctIndex).JReliefValve.OpeningType = 2 Then
                                            .RSpray = 1
                                        End If
                                        JctObj(FCGJctIndex).AddTransientMessage(BuildEventMessage(FCGJctIndex, TimeStep, "opened"), TimeStep)
                                End Select
                            End If
                        End With

                    Case 27 'Three way valve
                        With .JThreeWayValve
                            If .TransientExists Then
                                ' The schedule is evaluated with a steady value of 0, and
                                ' SetSolverLossValue turns the result into Cv1Solver and
                                ' Cv2Solver.
                                .SetSolverLossValue(GetControlParameterValue(FCGJctIndex, TimeStep, 0, -1, -1, False, False, False, 1, 0))
                                PreviousSpecialCondition = JctObj(FCGJctIndex).SpecialConditionSolver
                                ' The special condition is derived from which paths are shut: both
                                ' shut gives 1, only path 1 gives 3, only path 2 gives 4, and
                                ' neither gives 0. The full rebuild is only forced when this
                                ' differs from the previous condition.
                                If .Cv1Solver = 0.0# And .Cv2Solver = 0.0# Then
                                    JctObj(FCGJctIndex).SpecialConditionSolver = 1
                                ElseIf .Cv1Solver = 0.0# Then
                                    JctObj(FCGJctIndex).SpecialConditionSolver = 3
                                ElseIf .Cv2Solver = 0.0# Then
                                    JctObj(FCGJctIndex).SpecialConditionSolver = 4
                                Else
                                    JctObj(FCGJctIndex).SpecialConditionSolver = 0
                                End If
                                If Not JctObj(FCGJctIndex).SpecialConditionSolver = PreviousSpecialCondition Then
                                    ComponentchangeFlag = True
                                End If
                            End If
                        End With

                End Select

                ' Every junction's status flip is merged into the shared flag before the junction
                ' object's own TransientUpdate runs. This happens for all types, including those
                ' not handled above.
                SpecialConditionChanged = SpecialConditionChanged Or JctStatusChanged
                .TransientUpdate()
            End With
        Next FCGJctIndex

        ' A switched component or special condition triggers the full rebuild. ClearClosedByFlags
        ' runs first, then model status is set twice with different arguments, and then leg status
        ' and configuration are rebuilt before any leg types are read below.
        If ComponentchangeFlag Or SpecialConditionChanged Then
            ClearClosedByFlags()

            SetModelStatus(False, False, False)
            SetModelStatus(True, False, True)

            DetermineLegStatus(False)
            ChkConfig(False)

            ResetControlledDischargePressureJcts()

            ' Leg hydrostatic pressures are recomputed, and then every leg of the set type gets
            ' its flow from FindKnownFlowInLeg. This runs after the status and configuration
            ' passes, so it sees the leg types those passes leave.
            CalcLegHydroPress()

            For SolverLegIndex = 1 To NumSolverLegObjs
                If SolverLegObj(SolverLegIndex).LegType = SolverLegObject.legtypeEnum.legtypeSet Then
                    SolverLegObj(SolverLegIndex).FlowLeg = FindKnownFlowInLeg(SolverLegIndex)
                End If
            Next SolverLegIndex

            MapKnownFlows(CalledDuringTankUpdate)

            ' The pump pressure-difference arrays are only refreshed when the model contains any
            ' components of type 17 or 18.
            If ComponentData.NumberOfComponentTypes(17) + ComponentData.NumberOfComponentTypes(18) > 0 Then UpdatePumpDPArrays(False)

        Else
            ' The lighter path still refreshes model and leg status. Hydrostatic pressures are
            ' only recomputed after a tank change, and set-leg flows only after a suction-side
            ' change, which also clears the sum-dependent leg types.
            SetModelStatus(True, False, True)
            DetermineLegStatus(False)
            If TankStateChanged Then CalcLegHydroPress()

            If SuctionPressureChanged Then
                For SolverLegIndex = 1 To NumSolverLegObjs
                    If SolverLegObj(SolverLegIndex).LegType = SolverLegObject.legtypeEnum.legtypeSet Then
                        SolverLegObj(SolverLegIndex).FlowLeg = FindKnownFlowInLeg(SolverLegIndex)
                    End If
                Next SolverLegIndex
                ClearSumDependentLegTypes()
            End If
            If StagnationFlagTemp Then ResetControlledDischargePressureJcts()
            MapKnownFlows(CalledDuringTankUpdate)
        End If

        ' This final pass runs after MapKnownFlows. It scans every junction, but only spray
        ' junctions flagged in this call are touched. A spray with an equation number has a
        ' positive RSpray scaled by DesignFactor, so 0.02 with a factor of 1.1 gives 0.022, while
        ' -1 stays -1. A spray without an equation number takes its exit pressure as its
        ' stagnation output pressure.
        If FlowChangeDueToStagChange Then
            For FCGJctIndex = 1 To MaxJctIndex
                If JctObj(FCGJctIndex).JctType = 16 And JctStatusChangedDuringTimeStep(FCGJctIndex) Then
                    With JctObj(FCGJctIndex).JSpray
                        If JctObj(FCGJctIndex).JctEqnNumber <> 0 Then
                            If .RSpray > 0.0# Then
                                .RSpray = .RSpray * JctObj(FCGJctIndex).DesignFactor
                            End If
                        Else
                            JctObj(FCGJctIndex).OutputPressureStag = .ExitPressureSolver
                        End If
                    End With
                End If
            Next
        End If

    End Sub
End Module
