' Propagates stagnation pressures and temperatures, junction by junction, along one solver leg,
' and flags the elements of a leg as selected. SetLegPressures starts at a given junction and
' walks pipe to pipe toward the leg's other end. At each step it adds a pressure change across
' pumps and jet pumps, carries pressure through each pipe by elevation difference, and writes the
' results into the shared PipeObj and JctObj arrays. It also advances SolutionStatus flags on
' pipes and end junctions, so that a later walk from the opposite end can tell when the leg is
' finished, and reports this through AtEnd. SetLegSelected walks the same leg's pipes in order and
' marks pipes, junctions or both according to ObjectType.
Option Strict Off
Option Explicit On

Partial Module SolveMod
#Region "Set pressures along leg and junction"
    ''' <summary>
    ''' Start at JctIndex and proceed out pipe toward SecondJctIndex.  JctIndex can be negative.
    ''' DO NOT flow through closed junction.
    ''' </summary>
    ''' <param name="LegEnd">if 1 then first jct input, otherwise input is last jct</param>
    ''' <param name="AtEnd">return -1 if solution is complete along leg</param>
    ''' <remarks>'These procedures set the pressure starting at Jct InitialJctIndex, setting the pressure at the 
    ''' end we get there for all junctions and pipes along this leg.  If we go through a closed junction, 
    ''' changing AtEnd to -1.
    '''</remarks>
    Sub SetLegPressures(ByRef Leg As Integer, ByRef InitialJctIndex As Integer, ByRef LegEnd As Integer, ByRef AtEnd As Integer)
        Dim NextJct As Integer, JctIndex As Integer, PipeIndex As Integer, StepPipe As Integer, PriorPipe As Integer, ClosedPriorToGolfCartJct As Integer, PipeXPIndex As Integer, OnPipeIndex As Integer
        Dim InEndpoint As Integer, OutEndpoint As Integer, LastJct As Integer
        Dim dp As Double ' adiabatic dp
        ' Declared once for the whole walk, so its value carries over from one pass of the loop to
        ' the next.
        Dim BaseLeakTankPressure As Double
        ' AtEnd is reset on entry and becomes -1 only when a status flag shows the leg is
        ' finished, when no next pipe is found, or when the last pipe is left at NotSet. Every
        ' Exit Do at a closed junction leaves it at 0.
        AtEnd = 0
        JctIndex = InitialJctIndex
        With SolverLegObj(Leg)
            ' LegEnd = 1 walks forward from the leg's first pipe and stops at LastJctIndex. Any
            ' other value walks backward from the last pipe and stops at FirstJctIndex. LastJct is
            ' therefore the walk's target, not necessarily the leg's last junction.
            If LegEnd = 1 Then
                PipeIndex = SolverLegObj(Leg).PipeIndex(1)
                LastJct = .LastJctIndex
            Else
                PipeIndex = SolverLegObj(Leg).LastPipeIndex(False)
                LastJct = .FirstJctIndex
            End If
        End With

        Dim PortConnectedAtSourceTank As Integer
        ' Each pass handles one pipe: JctIndex is the junction already known, PipeIndex is the
        ' pipe leaving it along the leg, and NextJct is that pipe's far end. The walk ends on
        ' reaching LastJct, when no further pipe of this leg is found, or by Exit Do at a closed
        ' or special junction. After any no-flow branch it also stops if the far junction uses the
        ' closed-pump solver, has undefined pressure or is closed.
        Do
            'We have the PipeIndex and the JctIndex that the pipe index connects to. Now we find out what the
            'other end of the pipe connects to (on the next leg).
            NextJct = PipeObj(PipeIndex).GetOtherJctIndex(JctIndex)
            ' Closed flow or pressure control valves stop the walk before anything is written for
            ' this pipe, so nothing beyond them is set by this call.
            If JctObj(JctIndex).JctType = JunctionType.FCV_JCT And JctObj(JctIndex).GetJctState = jctstatusEnum.jctstatusClosed Then Exit Do
            If JctObj(JctIndex).JctType = JunctionType.PCV_JCT And JctObj(JctIndex).GetJctState = jctstatusEnum.jctstatusClosed Then Exit Do
            ' A closed valve junction blocks the walk only when it is a rupture disc or check
            ' valve. Other closed valve types fall through and are handled like an ordinary
            ' junction, with no pressure change of their own.
            If JctObj(JctIndex).JctType = JunctionType.VALVE_JCT And JctObj(JctIndex).GetJctState = jctstatusEnum.jctstatusClosed Then
                Select Case JctObj(JctIndex).JReliefValve.ValveType
                    Case JunctionCommon.ReliefValveTypes.RuptureDisc, JunctionCommon.ReliefValveTypes.CheckValve 'Rupture disc or check valve
                        Exit Do
                End Select
            ElseIf JctObj(JctIndex).JctType = JunctionType.PUMP_JCT And JctObj(JctIndex).SpecialConditionSolver = clsJunction.SpecialConditionSolverEnum.PerformClosedPumpSolver Then
                ' Pumps flagged for the closed-pump solver end the walk here, leaving AtEnd at 0.
                Exit Do
            End If

            'Find downstream pressure, assuming for now there is no heuristic
            Select Case JctObj(JctIndex).JctType
                ' dp is the pressure change added across the starting junction when leaving it.
                ' For a pump whose control state is beyond running, the value from
                ' DP_FCV_or_PumpFlow is used with its sign reversed.
                Case JunctionType.PUMP_JCT
                    If Pump_Mod.PumpCtrlState(JctIndex) > PumpStatusEnum.PumpRunning Then
                        dp = -DP_FCV_or_PumpFlow(JctIndex, True)
                    Else
                        ' Otherwise the pump curve is evaluated at the pipe's flow and multiplied
                        ' by the sign of that flow, so a negative flow turns the rise into a drop.
                        ' Centrifugal pumps modelled as generic use PumpAsTurbineDP instead of
                        ' PumpDP.
                        If JctObj(JctIndex).JPump.PumpCategory = FthPumpCategory.petCentrifugalPumpModeledAsGeneric Then
                            dp = PumpAsTurbineDP(JctIndex, PipeObj(PipeIndex).OutputFlowPipe, -1, False) * CommonNumbers.Sign(PipeObj(PipeIndex).OutputFlowPipe, True)
                        Else
                            dp = PumpDP(JctIndex, PipeObj(PipeIndex).OutputFlowPipe, False, False, -1, False, False) * CommonNumbers.Sign(PipeObj(PipeIndex).OutputFlowPipe, True)
                        End If
                        ' When this junction is the pipe's downstream end, the walk runs against
                        ' the pipe's own direction, so the change is negated again. For example, a
                        ' rise of 20 with positive flow is applied as -20 at the pipe end touching
                        ' the pump.
                        If PipeObj(PipeIndex).DownstreamJctIndex = JctIndex Then dp = -dp
                    End If 'not running
                Case JunctionType.JET_PUMP
                    dp = JetPumpDP(JctIndex)
                ' Only pumps and jet pumps set dp; every other junction type contributes zero.
                Case Else
                    dp = 0.0#
            End Select

            ' These are the pipe end numbers at the current and next junctions. The branches below
            ' treat them as 1 or 2 and apply DP_JctHydro differently at each end.
            InEndpoint = FindPipeEndpoint(PipeIndex, JctIndex)
            OutEndpoint = FindPipeEndpoint(PipeIndex, NextJct)
            With PipeObj(PipeIndex)
                ' A pipe that is already solved means the walk has met earlier work, possibly from
                ' a walk that started at the other end. UsingLastJunction advances to WasReversed
                ' or AndOpposite, depending on which end is outgoing. The matching second visit
                ' (AndOpposite going forward, WasReversed going backward) marks the pipe OK and
                ' sets AtEnd to -1.
                If .ModelStatus = ObjectSolutionStatus.Solved Then
                    If .SolutionStatus = SolutionStatusEnum.StatusPipeLastJunctionNotSolved_UsingLastJunction Then
                        If OutEndpoint = 2 Then
                            .SolutionStatus = SolutionStatusEnum.StatusPipeLastJunctionNotSolved_UsingLastJunctionWasReversed
                        Else
                            .SolutionStatus = SolutionStatusEnum.StatusPipeLastJunctionNotSolved_UsingLastJunctionAndOpposite
                        End If
                    ElseIf .SolutionStatus = SolutionStatusEnum.StatusPipeLastJunctionNotSolved_UsingLastJunctionAndOpposite And LegEnd = 1 Then
                        .SolutionStatus = SolutionStatusEnum.StatusPipe_OK_Solved
                        AtEnd = -1
                    ElseIf .SolutionStatus = SolutionStatusEnum.StatusPipeLastJunctionNotSolved_UsingLastJunctionWasReversed And LegEnd = 2 Then
                        .SolutionStatus = SolutionStatusEnum.StatusPipe_OK_Solved
                        AtEnd = -1
                    End If
                    ' Only the inlet end pressure is refreshed from the junction before the walk
                    ' stops; the pipe's other results are kept as they were.
                    If InEndpoint = 2 Then
                        .OutputPressureStag(InEndpoint) = JctObj(JctIndex).OutputPressureStag - DP_JctHydro(JctIndex)
                    Else
                        .OutputPressureStag(InEndpoint) = JctObj(JctIndex).OutputPressureStag
                    End If
                    Exit Do
                Else 'The pipe has not been solved. This occurs when a jct has a no flow condition in front of it.
                    ' The check after the loop reads this reset status to decide whether a pipe at
                    ' the target junction was left without a flow solution.
                    .SolutionStatus = SolutionStatusEnum.StatusNotSet
                End If
            End With

            'We are currently in a jct on a leg (a valve, for example). We know it is in
            ' a leg that is being solved now since we are starting at a jct and working out
            If Not (Solver3.CanFlowGoThroughJct(NextJct)) Then
                'this jct is no flow, usually because next jct is undefined press tank, so try to find press there
                If JctObj(NextJct).NumLegsAtJct = 1 Then
                    'if undefined press jct there is no leg on the other side, just propagate pressure away
                    JctObj(NextJct).SolutionStatus = SolutionStatusEnum.StatusNotSet
                    ' The inlet pressure depends on the kind of starting junction. A reservoir
                    ' adds its tank's hydrostatic term at the connecting port.
                    ' ClosedPriorToGolfCartJct holds the pipe's Number, which is the key for the
                    ' junction's per-pipe lookups.
                    Select Case JctObj(JctIndex).JctType
                        Case JunctionType.RESERVOIR_JCT
                            ClosedPriorToGolfCartJct = PipeObj(PipeIndex).Number
                            StepPipe = JctObj(JctIndex).PipeConnectedAt(ClosedPriorToGolfCartJct)
                            PipeObj(PipeIndex).OutputPressureStag(InEndpoint) = JctObj(JctIndex).OutputPressureStag + JctObj(JctIndex).JTank.HydroPressAtPipe(StepPipe)
                        ' Pressure, assigned-flow and source junctions subtract the HToP factor
                        ' times the height of the pipe connection above the junction elevation.
                        ' For example, a connection 3 ft above the junction gives the junction
                        ' pressure minus 3 times the factor.
                        Case JunctionType.PRESSURE_JCT, JunctionType.ASSIGNED_FLOW_JCT, JunctionType.SOURCE_JCT
                            ClosedPriorToGolfCartJct = PipeObj(PipeIndex).Number
                            PipeObj(PipeIndex).OutputPressureStag(InEndpoint) = JctObj(JctIndex).OutputPressureStag - HToP(PipeIndex, G, True, False) * (JctObj(JctIndex).PipeElevationFeet(ClosedPriorToGolfCartJct) - JctObj(JctIndex).JctElevation(1))
                        Case JunctionType.LINK_LEVEL_JCT
                            ' With only one open leg, a link-level junction takes its base
                            ' pressure from a connected pipe. It reads that pipe at the end
                            ' touching this junction: end 2 when this junction is its downstream
                            ' end, otherwise end 1.
                            If JctObj(JctIndex).NumOpenLegsAtJct = 1 Then
                                PipeXPIndex = 0
                                ' The scan stops at the first positive pipe index whose
                                ' PipeClosedBy is null or empty, and takes that pipe as the open
                                ' one.
                                For OnPipeIndex = 1 To JctObj(JctIndex).NumberOfPipes
                                    PipeXPIndex = JctObj(JctIndex).PipeIndex(OnPipeIndex)
                                    If PipeXPIndex > 0 Then
                                        If String.IsNullOrEmpty(PipeObj(PipeXPIndex).PipeClosedBy) Then Exit For
                                    End If
                                Next OnPipeIndex
                                If PipeXPIndex > 0 Then
                                    If PipeObj(PipeXPIndex).DownstreamJctIndex = JctIndex Then
                                        BaseLeakTankPressure = PipeObj(PipeXPIndex).OutputPressureStag(2)
                                    Else
                                        BaseLeakTankPressure = PipeObj(PipeXPIndex).OutputPressureStag(1)
                                    End If
                                End If
                                ClosedPriorToGolfCartJct = PipeObj(PipeIndex).Number
                                PipeObj(PipeIndex).OutputPressureStag(InEndpoint) = BaseLeakTankPressure - HToP(PipeIndex, G, True, False) * (JctObj(JctIndex).PipeElevationFeet(ClosedPriorToGolfCartJct) - JctObj(JctIndex).JctElevation(1))
                            Else
                                ' With more than one open leg, the junction's own pressure is used
                                ' with the same elevation correction as for pressure junctions.
                                ClosedPriorToGolfCartJct = PipeObj(PipeIndex).Number
                                PipeObj(PipeIndex).OutputPressureStag(InEndpoint) = JctObj(JctIndex).OutputPressureStag - HToP(PipeIndex, G, True, False) * (JctObj(JctIndex).PipeElevationFeet(ClosedPriorToGolfCartJct) - JctObj(JctIndex).JctElevation(1))
                            End If
                        Case Else
                            ' Ordinary junctions add dp. At pipe end 1 the junction's DP_JctHydro
                            ' is also taken off, so end 1 sits that much below the junction while
                            ' end 2 does not.
                            If InEndpoint = 1 Then
                                PipeObj(PipeIndex).OutputPressureStag(InEndpoint) = JctObj(JctIndex).OutputPressureStag + dp - DP_JctHydro(JctIndex)
                            Else
                                PipeObj(PipeIndex).OutputPressureStag(InEndpoint) = JctObj(JctIndex).OutputPressureStag + dp
                            End If
                    End Select
                    ' Here the pipe changes pressure by elevation only: outlet = inlet + HToP
                    ' factor × (inlet height − outlet height). With the inlet at 10 ft and the
                    ' outlet at 4 ft, the outlet gains 6 times the factor; a rising pipe loses
                    ' pressure the same way.
                    PipeObj(PipeIndex).OutputPressureStag(OutEndpoint) = PipeObj(PipeIndex).OutputPressureStag(InEndpoint) + HToP(PipeIndex, G, True, True) * (PipeObj(PipeIndex).PipeElevationFeet(InEndpoint) - PipeObj(PipeIndex).PipeElevationFeet(OutEndpoint))
                    ' Converting back to the next junction mirrors the inlet rule: end 2 takes the
                    ' pipe pressure as is, and end 1 adds the next junction's DP_JctHydro.
                    If OutEndpoint = 2 Then
                        JctObj(NextJct).OutputPressureStag = PipeObj(PipeIndex).OutputPressureStag(OutEndpoint)
                    Else
                        JctObj(NextJct).OutputPressureStag = PipeObj(PipeIndex).OutputPressureStag(OutEndpoint) + DP_JctHydro(NextJct)
                    End If

                    'Now let's do the temperature in the pipe
                    If PipeObj(PipeIndex).HeatTransferModel = HT.Convection Then
                        PipeObj(PipeIndex).OutputTemperatureStag(InEndpoint) = PipeObj(PipeIndex).AmbientTemperatureDegR
                    Else
                        PipeObj(PipeIndex).OutputTemperatureStag(InEndpoint) = JctObj(JctIndex).OutputTemperatureStag
                    End If
                    PipeObj(PipeIndex).OutputTemperatureStag(OutEndpoint) = PipeObj(PipeIndex).OutputTemperatureStag(InEndpoint)
                    JctObj(NextJct).OutputTemperatureStag = PipeObj(PipeIndex).OutputTemperatureStag(OutEndpoint)

                ElseIf LegEnd = 1 Then
                    ' This is the forward walk into a no-flow junction that sits on several legs.
                    ' Pressures follow the same rules as the single-leg case, and afterwards the
                    ' far junction's status is advanced instead of reset.
                    Select Case JctObj(JctIndex).JctType
                        Case JunctionType.RESERVOIR_JCT
                            ClosedPriorToGolfCartJct = PipeObj(PipeIndex).Number
                            StepPipe = JctObj(JctIndex).PipeConnectedAt(ClosedPriorToGolfCartJct)
                            PipeObj(PipeIndex).OutputPressureStag(InEndpoint) = JctObj(JctIndex).OutputPressureStag + JctObj(JctIndex).JTank.HydroPressAtPipe(StepPipe)
                        Case JunctionType.PRESSURE_JCT, JunctionType.ASSIGNED_FLOW_JCT, JunctionType.SOURCE_JCT
                            ClosedPriorToGolfCartJct = PipeObj(PipeIndex).Number
                            PipeObj(PipeIndex).OutputPressureStag(InEndpoint) = JctObj(JctIndex).OutputPressureStag - HToP(PipeIndex, G, True, False) * (JctObj(JctIndex).PipeElevationFeet(ClosedPriorToGolfCartJct) - JctObj(JctIndex).JctElevation(1))
                        Case JunctionType.LINK_LEVEL_JCT
                            If JctObj(JctIndex).NumOpenLegsAtJct = 1 Then
                                PipeXPIndex = 0
                                For OnPipeIndex = 1 To JctObj(JctIndex).NumberOfPipes
                                    PipeXPIndex = JctObj(JctIndex).PipeIndex(OnPipeIndex)
                                    If PipeXPIndex > 0 Then
                                        If String.IsNullOrEmpty(PipeObj(PipeXPIndex).PipeClosedBy) Then Exit For
                                    End If
                                Next OnPipeIndex
                                If PipeXPIndex > 0 Then
                                    If PipeObj(PipeXPIndex).DownstreamJctIndex = JctIndex Then
                                        BaseLeakTankPressure = PipeObj(PipeXPIndex).OutputPressureStag(2)
                                    Else
                                        BaseLeakTankPressure = PipeObj(PipeXPIndex).OutputPressureStag(1)
                                    End If
                                End If
                                ClosedPriorToGolfCartJct = PipeObj(PipeIndex).Number
                                PipeObj(PipeIndex).OutputPressureStag(InEndpoint) = BaseLeakTankPressure - HToP(PipeIndex, G, True, False) * (JctObj(JctIndex).PipeElevationFeet(ClosedPriorToGolfCartJct) - JctObj(JctIndex).JctElevation(1))
                            Else
                                ClosedPriorToGolfCartJct = PipeObj(PipeIndex).Number
                                PipeObj(PipeIndex).OutputPressureStag(InEndpoint) = JctObj(JctIndex).OutputPressureStag - HToP(PipeIndex, G, True, False) * (JctObj(JctIndex).PipeElevationFeet(ClosedPriorToGolfCartJct) - JctObj(JctIndex).JctElevation(1))
                            End If
                        Case Else
                            If InEndpoint = 1 Then
                                PipeObj(PipeIndex).OutputPressureStag(InEndpoint) = JctObj(JctIndex).OutputPressureStag + dp - DP_JctHydro(JctIndex)
                            Else
                                PipeObj(PipeIndex).OutputPressureStag(InEndpoint) = JctObj(JctIndex).OutputPressureStag + dp
                            End If
                    End Select
                    PipeObj(PipeIndex).OutputPressureStag(OutEndpoint) = PipeObj(PipeIndex).OutputPressureStag(InEndpoint) + HToP(PipeIndex, G, True, True) * (PipeObj(PipeIndex).PipeElevationFeet(InEndpoint) - PipeObj(PipeIndex).PipeElevationFeet(OutEndpoint))
                    If OutEndpoint = 2 Then
                        JctObj(NextJct).OutputPressureStag = PipeObj(PipeIndex).OutputPressureStag(OutEndpoint)
                    Else
                        JctObj(NextJct).OutputPressureStag = PipeObj(PipeIndex).OutputPressureStag(OutEndpoint) + DP_JctHydro(NextJct)
                    End If

                    'Now let's do the temperature in the pipe
                    If PipeObj(PipeIndex).HeatTransferModel = HT.Convection Then
                        PipeObj(PipeIndex).OutputTemperatureStag(InEndpoint) = PipeObj(PipeIndex).AmbientTemperatureDegR
                    Else
                        PipeObj(PipeIndex).OutputTemperatureStag(InEndpoint) = JctObj(JctIndex).OutputTemperatureStag
                    End If
                    PipeObj(PipeIndex).OutputTemperatureStag(OutEndpoint) = PipeObj(PipeIndex).OutputTemperatureStag(InEndpoint)
                    JctObj(NextJct).OutputTemperatureStag = PipeObj(PipeIndex).OutputTemperatureStag(OutEndpoint)
                    With JctObj(NextJct)
                        ' A two-pipe end junction still at UsingLastPipe moves to WasReversed if
                        ' this pipe is its first pipe, otherwise to AndOtherPipe. A junction
                        ' already at AndOtherPipe is being reached for the second time, so it is
                        ' reset to NotSet and the walk reports AtEnd -1.
                        If .SolutionStatus = SolutionStatusEnum.StatusJctLastPipeNotSolved_UsingLastPipe And .NumberOfPipes = 2 Then
                            If .PipeIndex(1) = PipeIndex Then .SolutionStatus = SolutionStatusEnum.StatusJctLastPipeNotSolved_UsingLastPipeWasReversed Else .SolutionStatus = SolutionStatusEnum.StatusJctLastPipeNotSolved_UsingLastPipeAndOtherPipe
                        ElseIf .SolutionStatus = SolutionStatusEnum.StatusJctLastPipeNotSolved_UsingLastPipeAndOtherPipe Then
                            If .PipeIndexSigned(1) < 0 Then
                                PortConnectedAtSourceTank = .PipeIndex(1)
                            ElseIf .PipeIndexSigned(2) < 0 Then
                                PortConnectedAtSourceTank = .PipeIndex(2)
                            End If
                            .SolutionStatus = SolutionStatusEnum.StatusNotSet
                            AtEnd = -1
                        End If
                    End With
                Else
                    ' On the backward walk the far junction's status is advanced before any
                    ' pressures are set. WasReversed completes the leg with AtEnd -1. A two-pipe
                    ' junction at UsingLastPipe becomes AndOtherPipe if this pipe is its second
                    ' pipe, otherwise WasReversed.
                    If JctObj(NextJct).SolutionStatus = SolutionStatusEnum.StatusJctLastPipeNotSolved_UsingLastPipeWasReversed Then
                        JctObj(NextJct).SolutionStatus = SolutionStatusEnum.StatusNotSet
                        AtEnd = -1
                    ElseIf JctObj(NextJct).SolutionStatus = SolutionStatusEnum.StatusJctLastPipeNotSolved_UsingLastPipe And JctObj(NextJct).NumberOfPipes = 2 Then
                        If JctObj(NextJct).PipeIndex(2) = PipeIndex Then
                            JctObj(NextJct).SolutionStatus = SolutionStatusEnum.StatusJctLastPipeNotSolved_UsingLastPipeAndOtherPipe
                        Else
                            JctObj(NextJct).SolutionStatus = SolutionStatusEnum.StatusJctLastPipeNotSolved_UsingLastPipeWasReversed
                        End If
                    End If
                    ' The inlet rules match those above with two differences: ordinary junctions
                    ' ignore dp here, and RES_TEE_JCT adds its weir's hydrostatic term at the
                    ' connecting port. In this branch the next junction's pressure is not written,
                    ' only its temperature.
                    Select Case JctObj(JctIndex).JctType
                        Case JunctionType.RESERVOIR_JCT
                            ClosedPriorToGolfCartJct = PipeObj(PipeIndex).Number
                            StepPipe = JctObj(JctIndex).PipeConnectedAt(ClosedPriorToGolfCartJct)
                            PipeObj(PipeIndex).OutputPressureStag(InEndpoint) = JctObj(JctIndex).OutputPressureStag + JctObj(JctIndex).JTank.HydroPressAtPipe(StepPipe)
                        Case JunctionType.PRESSURE_JCT, JunctionType.ASSIGNED_FLOW_JCT, JunctionType.SOURCE_JCT
                            ClosedPriorToGolfCartJct = PipeObj(PipeIndex).Number
                            PipeObj(PipeIndex).OutputPressureStag(InEndpoint) = JctObj(JctIndex).OutputPressureStag - HToP(PipeIndex, G, True, False) * (JctObj(JctIndex).PipeElevationFeet(ClosedPriorToGolfCartJct) - JctObj(JctIndex).JctElevation(1))
                        Case JunctionType.LINK_LEVEL_JCT
                            If JctObj(JctIndex).NumOpenLegsAtJct = 1 Then
                                PipeXPIndex = 0
                                For OnPipeIndex = 1 To JctObj(JctIndex).NumberOfPipes
                                    PipeXPIndex = JctObj(JctIndex).PipeIndex(OnPipeIndex)
                                    If PipeXPIndex > 0 Then
                                        If String.IsNullOrEmpty(PipeObj(PipeXPIndex).PipeClosedBy) Then Exit For
                                    End If
                                Next OnPipeIndex
                                If PipeXPIndex > 0 Then
                                    If PipeObj(PipeXPIndex).DownstreamJctIndex = JctIndex Then
                                        BaseLeakTankPressure = PipeObj(PipeXPIndex).OutputPressureStag(2)
                                    Else
                                        BaseLeakTankPressure = PipeObj(PipeXPIndex).OutputPressureStag(1)
                                    End If
                                End If
                                ClosedPriorToGolfCartJct = PipeObj(PipeIndex).Number
                                PipeObj(PipeIndex).OutputPressureStag(InEndpoint) = BaseLeakTankPressure - HToP(PipeIndex, G, True, False) * (JctObj(JctIndex).PipeElevationFeet(ClosedPriorToGolfCartJct) - JctObj(JctIndex).JctElevation(1))
                            Else
                                ClosedPriorToGolfCartJct = PipeObj(PipeIndex).Number
                                PipeObj(PipeIndex).OutputPressureStag(InEndpoint) = JctObj(JctIndex).OutputPressureStag - HToP(PipeIndex, G, True, False) * (JctObj(JctIndex).PipeElevationFeet(ClosedPriorToGolfCartJct) - JctObj(JctIndex).JctElevation(1))
                            End If
                        Case JunctionType.RES_TEE_JCT
                            ClosedPriorToGolfCartJct = PipeObj(PipeIndex).Number
                            StepPipe = JctObj(JctIndex).PipeConnectedAt(ClosedPriorToGolfCartJct)
                            PipeObj(PipeIndex).OutputPressureStag(InEndpoint) = JctObj(JctIndex).OutputPressureStag + JctObj(JctIndex).JWeir.HydroPressAtPipe(StepPipe)
                        Case Else
                            If InEndpoint = 1 Then
                                PipeObj(PipeIndex).OutputPressureStag(InEndpoint) = JctObj(JctIndex).OutputPressureStag - DP_JctHydro(JctIndex)
                            Else
                                PipeObj(PipeIndex).OutputPressureStag(InEndpoint) = JctObj(JctIndex).OutputPressureStag
                            End If
                    End Select
                    PipeObj(PipeIndex).OutputPressureStag(OutEndpoint) = PipeObj(PipeIndex).OutputPressureStag(InEndpoint) + HToP(PipeIndex, G, True, True) * (PipeObj(PipeIndex).PipeElevationFeet(InEndpoint) - PipeObj(PipeIndex).PipeElevationFeet(OutEndpoint))

                    'Now let's do the temperature in the pipe
                    If PipeObj(PipeIndex).HeatTransferModel = HT.Convection Then
                        PipeObj(PipeIndex).OutputTemperatureStag(InEndpoint) = PipeObj(PipeIndex).AmbientTemperatureDegR
                    Else
                        PipeObj(PipeIndex).OutputTemperatureStag(InEndpoint) = JctObj(JctIndex).OutputTemperatureStag
                    End If
                    PipeObj(PipeIndex).OutputTemperatureStag(OutEndpoint) = PipeObj(PipeIndex).OutputTemperatureStag(InEndpoint)
                    JctObj(NextJct).OutputTemperatureStag = PipeObj(PipeIndex).OutputTemperatureStag(OutEndpoint)
                End If

                'Hit a con object
                If JctObj(NextJct).SpecialConditionSolver = clsJunction.SpecialConditionSolverEnum.PerformClosedPumpSolver Or JctObj(NextJct).ModelStatus = ObjectSolutionStatus.UndefinedPressure Or JctObj(NextJct).GetJctState = jctstatusEnum.jctstatusClosed Then Exit Do

            Else
                ' Flow can pass the next junction. If that junction's pressure is already known,
                ' nothing is written for this pipe and the walk simply moves on. Otherwise the
                ' inlet, outlet and next-junction values are derived below.
                If Not (IsKnownPressure(NextJct)) Then
                    'Next Jct element is not a known pressure jct but is a pipe
                    Select Case JctObj(JctIndex).JctType
                        Case JunctionType.RESERVOIR_JCT
                            ClosedPriorToGolfCartJct = PipeObj(PipeIndex).Number
                            StepPipe = JctObj(JctIndex).PipeConnectedAt(ClosedPriorToGolfCartJct)
                            PipeObj(PipeIndex).OutputPressureStag(InEndpoint) = JctObj(JctIndex).OutputPressureStag + JctObj(JctIndex).JTank.HydroPressAtPipe(StepPipe)
                        Case JunctionType.PRESSURE_JCT, JunctionType.ASSIGNED_FLOW_JCT, JunctionType.SOURCE_JCT
                            ClosedPriorToGolfCartJct = PipeObj(PipeIndex).Number
                            PipeObj(PipeIndex).OutputPressureStag(InEndpoint) = JctObj(JctIndex).OutputPressureStag + dp - HToP(PipeIndex, G, True, False) * (JctObj(JctIndex).PipeElevationFeet(ClosedPriorToGolfCartJct) - JctObj(JctIndex).JctElevation(1))

                        Case JunctionType.LINK_LEVEL_JCT
                            If JctObj(JctIndex).NumOpenLegsAtJct = 1 Then
                                PipeXPIndex = 0
                                For OnPipeIndex = 1 To JctObj(JctIndex).NumberOfPipes
                                    PipeXPIndex = JctObj(JctIndex).PipeIndex(OnPipeIndex)
                                    If PipeXPIndex > 0 Then
                                        If String.IsNullOrEmpty(PipeObj(PipeXPIndex).PipeClosedBy) Then Exit For
                                    End If
                                Next OnPipeIndex
                                If PipeXPIndex > 0 Then
                                    If PipeObj(PipeXPIndex).DownstreamJctIndex = JctIndex Then
                                        BaseLeakTankPressure = PipeObj(PipeXPIndex).OutputPressureStag(2)
                                    Else
                                        BaseLeakTankPressure = PipeObj(PipeXPIndex).OutputPressureStag(1)
                                    End If
                                End If
                                ClosedPriorToGolfCartJct = PipeObj(PipeIndex).Number
                                PipeObj(PipeIndex).OutputPressureStag(InEndpoint) = BaseLeakTankPressure - HToP(PipeIndex, G, True, False) * (JctObj(JctIndex).PipeElevationFeet(ClosedPriorToGolfCartJct) - JctObj(JctIndex).JctElevation(1))
                            Else
                                ClosedPriorToGolfCartJct = PipeObj(PipeIndex).Number
                                PipeObj(PipeIndex).OutputPressureStag(InEndpoint) = JctObj(JctIndex).OutputPressureStag - HToP(PipeIndex, G, True, False) * (JctObj(JctIndex).PipeElevationFeet(ClosedPriorToGolfCartJct) - JctObj(JctIndex).JctElevation(1))
                            End If
                        Case Else
                            ' PressureAtJunction is normally the junction's stagnation pressure.
                            ' With UseStaticPressureAtDeadTee on, leaving a dead-end three-leg tee
                            ' through its third pipe with TYType at most 2, it becomes pipe 1's
                            ' pressure at the tee minus that pipe's dynamic pressure at its
                            ' absolute flow.
                            Dim PressureAtJunction As Double = JctObj(JctIndex).OutputPressureStag
                            If UseStaticPressureAtDeadTee Then
                                If JctObj(JctIndex).JctType = JunctionType.X_3LEG_DEADEND_JCT And JctObj(JctIndex).PipeIndex(3) = PipeIndex Then
                                    If JctObj(JctIndex).JTeeWye.TYType <= 2 Then
                                        Dim OtherPipeIndex As Integer = JctObj(JctIndex).PipeIndex(1)
                                        With PipeObj(OtherPipeIndex)
                                            PressureAtJunction = .OutputPressureStag(FindPipeEndpoint(OtherPipeIndex, JctIndex)) - DynPressureInPipe_Fathom(Math.Abs(.OutputFlowPipe), OtherPipeIndex)
                                        End With
                                    End If
                                End If
                            End If
                            If InEndpoint = 1 Then
                                PipeObj(PipeIndex).OutputPressureStag(InEndpoint) = PressureAtJunction + dp - DP_JctHydro(JctIndex)
                            Else
                                ' In this branch dp is added at either inlet endpoint; at endpoint 1
                                ' DP_JctHydro is also taken off.
                                PipeObj(PipeIndex).OutputPressureStag(InEndpoint) = PressureAtJunction + dp
                            End If
                    End Select
                    PipeObj(PipeIndex).OutputPressureStag(OutEndpoint) = PipeObj(PipeIndex).OutputPressureStag(InEndpoint) + HToP(PipeIndex, G, True, True) * (PipeObj(PipeIndex).PipeElevationFeet(InEndpoint) - PipeObj(PipeIndex).PipeElevationFeet(OutEndpoint))

                    'Now let's do the temperature in the pipe
                    If PipeObj(PipeIndex).HeatTransferModel = HT.Convection Then
                        PipeObj(PipeIndex).OutputTemperatureStag(InEndpoint) = PipeObj(PipeIndex).AmbientTemperatureDegR
                    Else
                        PipeObj(PipeIndex).OutputTemperatureStag(InEndpoint) = JctObj(JctIndex).OutputTemperatureStag
                    End If
                    PipeObj(PipeIndex).OutputTemperatureStag(OutEndpoint) = PipeObj(PipeIndex).OutputTemperatureStag(InEndpoint)

                    ' The next junction's temperature is copied only when both the pipe and the
                    ' junction have non-empty ClosedBy text; otherwise it keeps its own value.
                    If Not String.IsNullOrEmpty(PipeObj(PipeIndex).PipeClosedBy) And Not String.IsNullOrEmpty(JctObj(NextJct).JctClosedBy) Then
                        JctObj(NextJct).OutputTemperatureStag = PipeObj(PipeIndex).OutputTemperatureStag(OutEndpoint)
                    End If
                    ' For a P_COMP_JCT entered through pipe 2 under the X65 solver, or through
                    ' pipe 3 under the Y65 solver, the walk leaves the junction's pressure and
                    ' status untouched.
                    If JctObj(NextJct).JctType = JunctionType.P_COMP_JCT And ((JctObj(NextJct).PipeIndex(2) = PipeIndex And JctObj(NextJct).SpecialConditionSolver = clsJunction.SpecialConditionSolverEnum.PerformPCompX65Solver) Or (JctObj(NextJct).PipeIndex(3) = PipeIndex And JctObj(NextJct).SpecialConditionSolver = clsJunction.SpecialConditionSolverEnum.PerformPCompY65Solver)) Then
                        'get gauge pressure of actual nozzle by adding dynamic pressure and gauge pressure at pcomp solver
                    Else
                        ' Next junction pressure = outlet pressure + HToP factor × (pipe
                        ' connection height − junction elevation). This is the reverse of the
                        ' correction used when leaving a pressure junction.
                        JctObj(NextJct).OutputPressureStag = PipeObj(PipeIndex).OutputPressureStag(OutEndpoint) + HToP(PipeIndex, G, True, False) * (JctObj(NextJct).PipeElevationFeet(PipeObj(PipeIndex).Number) - JctObj(NextJct).JctElevation(1))

                        If Not String.IsNullOrEmpty(PipeObj(PipeIndex).PipeClosedBy) And Not String.IsNullOrEmpty(JctObj(NextJct).JctClosedBy) Then
                            JctObj(NextJct).OutputTemperatureStag = PipeObj(PipeIndex).OutputTemperatureStag(OutEndpoint)
                        End If
                        ' Only the backward walk arriving at its target junction advances that
                        ' junction's status; every other junction reached here is reset to NotSet.
                        ' WasReversed completes the leg with AtEnd -1, and a two-pipe junction at
                        ' UsingLastPipe becomes AndOtherPipe.
                        If LegEnd = 2 And NextJct = LastJct Then
                            'paired with setting of enthalpyofthisjct
                            If JctObj(NextJct).SolutionStatus = SolutionStatusEnum.StatusJctLastPipeNotSolved_UsingLastPipeWasReversed Then
                                JctObj(NextJct).SolutionStatus = SolutionStatusEnum.StatusNotSet
                                AtEnd = -1
                            ElseIf JctObj(NextJct).SolutionStatus = SolutionStatusEnum.StatusJctLastPipeNotSolved_UsingLastPipe And JctObj(NextJct).NumberOfPipes = 2 Then
                                JctObj(NextJct).SolutionStatus = SolutionStatusEnum.StatusJctLastPipeNotSolved_UsingLastPipeAndOtherPipe
                            Else
                                JctObj(NextJct).SolutionStatus = SolutionStatusEnum.StatusNotSet
                            End If
                        Else
                            JctObj(NextJct).SolutionStatus = SolutionStatusEnum.StatusNotSet
                        End If
                    End If
                End If 'NextJct can have undefined press
            End If 'Next jct can have undefined press follow pipe

            'Now, get set up for next location, next pipe, etc.
            JctIndex = NextJct

            'This will set up the next element for the next pass, or exit
            If Not (NextJct = LastJct) Then
                'This picks the other pipe attached to a jct with exactly 2 pipes (splitters). If last pipe was saved,
                'return an undefined value (0) and the enumeration will take care of being in a closed leg case
                If JctObj(NextJct).NumberOfPipes = 2 Then
                    ' A two-pipe junction always continues into the pipe that was not just used.
                    If JctObj(NextJct).PipeIndex(1) = PipeIndex Then
                        PipeIndex = JctObj(NextJct).PipeIndex(2)
                    Else
                        PipeIndex = JctObj(NextJct).PipeIndex(1)
                    End If
                Else 'we have a jct with more than 2 pipes (the next jct). We want to find out which is the next pipe to solve. 
                    ' At a junction with three or more pipes, the walk takes the first other pipe
                    ' assigned to this same leg. If there is none, PipeIndex stays 0 and the loop
                    ' ends.
                    PriorPipe = PipeIndex
                    PipeIndex = 0
                    With JctObj(NextJct)
                        For OnPipeIndex = 1 To .NumberOfPipes
                            If .PipeIndex(OnPipeIndex) <> PriorPipe Then 'The last pipe solved is not this pipe
                                If PipeObj(.PipeIndex(OnPipeIndex)).PipeInWhichLeg = Leg Then
                                    PipeIndex = .PipeIndex(OnPipeIndex)
                                    Exit For
                                End If
                            End If
                        Next OnPipeIndex
                    End With

                End If
            End If

        Loop Until NextJct = LastJct Or PipeIndex = 0

        ' Finding no next pipe, or ending at the target junction with its pipe still at NotSet,
        ' both report AtEnd -1 to the caller.
        If PipeIndex = 0 Then
            AtEnd = -1 'We went into a closed leg and had to roll back. This was when a pipe with no flow preceded 
            'a closed or undefined pressure junction
        ElseIf NextJct = LastJct Then
            If PipeObj(PipeIndex).SolutionStatus = SolutionStatusEnum.StatusNotSet Then
                'Denoting that it is at the end but did not solve because of no flow in the pipe at the end
                'the leg where there is no flow.
                'in set ref press this means that we should return 100 in refpress to indicate the preceding jct has to change status. This is done in procedure setpressinleg
                'therefore leave atend=false since 1 or more pipes will not have flow assigned
                AtEnd = -1
            End If
        End If
    End Sub
#End Region
#Region "Flag each element on the leg to be solved next as selected"
    ''' <summary>
    ''' Marks a leg's pipes, junctions or both as Selected. It walks the pipes in leg order,
    ''' visiting the leg's first junction once and then, for each pipe, the end that differs from
    ''' the previous junction.
    ''' </summary>
    Private Sub SetLegSelected(ByRef LegIndex As Integer, ByRef ObjectType As Integer)
        'objecttype = 1,2,3 only pipes, only junctions, junctions and pipes
        Dim p As Integer, PN As Integer, JN As Integer, y As Integer

        For p = 1 To SolverLegObj(LegIndex).NumPipes
            PN = SolverLegObj(LegIndex).PipeIndex(p)
            If ObjectType <> 2 Then PipeObj(PN).Selected = True
            ' y is 0 only before the first junction, then 1 for that junction, then 2. Because y
            ' keeps its value across pipes, from the second pipe on each pass of this loop visits
            ' exactly one junction, the far end of the current pipe.
            Do
                If y = 0 Then
                    y = 1
                    JN = SolverLegObj(LegIndex).FirstJctIndex
                ElseIf PipeObj(PN).UpstreamJctIndex = JN Then
                    y = 2
                    JN = PipeObj(PN).DownstreamJctIndex
                Else
                    y = 2
                    JN = PipeObj(PN).UpstreamJctIndex
                End If
                ' A pipe end with junction index 0 ends the whole procedure, so any later pipes in
                ' the leg are not marked.
                If JN = 0 And y = 2 Then Exit Sub
                If JN > 0 And ObjectType <> 1 Then
                    If ObjectType = 3 Then
                        JctObj(JN).Selected = True
                    Else 'not pipes, so set selected all jcts that are available to be solved
                        ' For ObjectType 2, only junctions on at most two legs are candidates.
                        ' Reservoirs and assigned-flow junctions whose SystemCurveIsFixedFlow is
                        ' false are skipped. Continue Do jumps to the Loop Until test, so the walk
                        ' itself carries on normally.
                        If JctObj(JN).NumLegsAtJct <= 2 Then
                            If (JctObj(JN).JctType = JunctionType.RESERVOIR_JCT Or JctObj(JN).JctType = JunctionType.ASSIGNED_FLOW_JCT) And Not JctObj(JN).SystemCurveIsFixedFlow Then
                                Continue Do
                            End If
                            If JctObj(JN).JctType = JunctionType.PRESSURE_JCT Then
                                ' A pressure junction whose boundary flow units are set and whose
                                ' boundary flow is nonzero is left unselected; any other pressure
                                ' junction is selected.
                                If (CommonStrings.UnitsExist(JctObj(JN).JBranch.BoundaryFlowUnits)) And JctObj(JN).JBranch.BoundaryFlow <> 0 Then
                                Else 'Pressure jct not defined or not fixed flow
                                    JctObj(JN).Selected = True
                                End If
                            Else
                                JctObj(JN).Selected = True
                            End If
                        End If
                    End If
                End If
            Loop Until y = 2
        Next
    End Sub
#End Region

End Module
