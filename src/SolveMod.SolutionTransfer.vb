Option Strict Off
Option Explicit On

Partial Module SolveMod

    ''' <summary>
    ''' Runs a wave pass that fills junction pressures outward from legs whose pressures are already
    ''' known. It then walks each open leg pipe by pipe from its upstream junction, setting pipe end
    ''' pressures, intermediate junction pressures and R values. Junction SolutionStatus is saved
    ''' and restored only when RestoreSolutionStatus is True.
    ''' </summary>
    Public Sub XferSolutionVars(ByVal TargetLeg As Integer, Optional ByRef UpdatePipeResistance As Boolean = True, Optional ByRef RestoreSolutionStatus As Boolean = False, Optional ByRef CalcDPDeficit As Boolean = False, Optional ByRef DPDeficit As Single = 0)
        'Copies all output pressures, temperatures, heat loss, flowtype, R values, etc, back into the Jct and Pipe
        'objects from the calculated SolverLeg object output variables.
        'TargetLeg is leg to solve for (all legs if TargetLeg = 0)
        'Updates jct relative heights, distance branched, MDSB values, Ftd factors, flow direction and numpipes
        'UpdatePipeResistance = whether to copy the pipe output resistance back to the pipe object.
        '  If the Solve Mode is STEP_THROUGH, set to False
        'RestoreEnteredJctData = Restore the junction data, always the same except for
        '   the case of SteamManual... the P2 guesses are overwritten by the calculated solution
        '   ... to allow restoration of these guesses, junction data must be copied back.
        '   True if this Solution is a SteamManual Solution
        'CalcDPDeficit => need to know why pressure deficit is non-zero (if it is)
        'DPDeficit => the deficit (only valid when CalcDPDeficit = True)

        Dim i, p, j, LegFlowStatus, FirstLegIndex, LastLegIndex As Integer
        Dim ThisPipe, DownJctIndex, UpJctIndex, ThisJunctionIndex As Integer
        Dim dIn, dOut As Double
        Dim FirstExitLegFirstJct, FirstExitLegLastJct, NextLegLoopDirection, EndCheck As Integer
        Dim PressureDone, LegIsDone As Boolean
        Dim UpJctLegNum, Startside, MidSide, EndSide, JctIndex1, JctIndex2, LegNum, DonorPipe As Integer
        ' Indexed 1 to MaxJctIndex; element 0 is unused.
        Dim SaveJctSolnStatus(MaxJctIndex) As Integer
        Dim HydroChange As Double
        Dim ValveDp, ValveHydroChange As Double
        Dim i1, i2 As Integer
        Dim PipeEndpoint, PipeOpposingEndpoint, LegJctFirstSide, LastLegJctFirstSide, TankWeirJctSide As Integer
        Dim StartPipeGrade, EndPipeGrade, LegJctStartElev, LegJctEndElev As Single
        Dim LastLegPipe As Boolean

        'Save solution status of jcts, if restoring solution
        If RestoreSolutionStatus = True Then
            For ThisJunctionIndex = 1 To MaxJctIndex
                SaveJctSolnStatus(ThisJunctionIndex) = JctObj(ThisJunctionIndex).SolutionStatus
            Next
        End If

        If TargetLeg = 0 Then
            'If [FromLeg] = 0, transfer back information from all legs
            FirstLegIndex = 1
            LastLegIndex = NumSolverLegObjs
        Else
            'else only transfer from [FromLeg]
            FirstLegIndex = TargetLeg
            LastLegIndex = TargetLeg
        End If

        'Transfer pipe flows back to pipe variables
        TransferLegFlowToPipe(0)

        'Set leg done status to -1 for variable legs, and 0 otherwise
        For i = 1 To NumSolverLegObjs
            ' All legs are reset even when only TargetLeg is processed. Variable legs start as
            ' done (-1) so they seed the wave; every other leg starts pending (0).
            With SolverLegObj(i)
                If .LegType = SolverLegObject.legtypeEnum.legtypeVariable Then
                    .LegDoneStatus = -1
                Else
                    .LegDoneStatus = 0
                End If
            End With
        Next i

        'Start at the exit point and work across in a wave
        EndCheck = -1
        ' Repeats whole passes until one completes no leg. Each completed leg gets LegDoneStatus
        ' -1 and is skipped afterwards, so the loop ends after at most one pass per leg plus one.
        ' Legs the wave cannot reach keep status 0 and are left untouched.
        Do While EndCheck <> 0
            EndCheck = 0
            For i = FirstLegIndex To LastLegIndex 'for each leg...
                With SolverLegObj(i)
                    ' Only pending legs with a positive LegType are processed.
                    If .LegType > 0 And .LegDoneStatus = 0 Then
                        ' Pass 1 computes the first junction from the last, and pass 2 the
                        ' reverse. Set and dependent legs stop after pass 1 because their
                        ' orientation is fixed by the swaps below.
                        For LegFlowStatus = 1 To 2
                            'For first pass, enter leg at first node
                            'For second pass, enter leg at last node
                            If LegFlowStatus = 1 Then
                                FirstExitLegFirstJct = .FirstJctIndex
                                FirstExitLegLastJct = .LastJctIndex
                                ' Sign applied to dPAddLeg and LegDP_Hydro. It is -1 when the
                                ' computed junction is the leg's first junction, and it flips
                                ' whenever the ends are swapped.
                                NextLegLoopDirection = -1
                            Else
                                FirstExitLegFirstJct = .LastJctIndex
                                FirstExitLegLastJct = .FirstJctIndex
                                NextLegLoopDirection = 1
                            End If
                            'pressures in FCV and flow pump legs are calculated elsewhere in GetRatedFlowValue_FCV and GetRatedFlowPump
                            If .LegType = SolverLegObject.legtypeEnum.legtypeSet Then
                                'VARIABLE FLOW Leg, ONE end must have KnownFlow
                                If IsKnownFlow(FirstExitLegLastJct) Then
                                    'flip ends
                                    CommonNumbers.SwapIntegers(FirstExitLegFirstJct, FirstExitLegLastJct)
                                    NextLegLoopDirection = -NextLegLoopDirection
                                End If
                            ElseIf .LegType = SolverLegObject.legtypeEnum.legtypeDependent Then
                                'DEPENDENT Leg, end that is PRV or PSV or control pump must be first node
                                If JctIsPRV(FirstExitLegLastJct) Or JctIsPSV(FirstExitLegLastJct) Or JctIsControlOrFlowPump(FirstExitLegLastJct, True) Then
                                    CommonNumbers.SwapIntegers(FirstExitLegFirstJct, FirstExitLegLastJct) 'flip ends
                                    NextLegLoopDirection = -NextLegLoopDirection
                                End If
                            End If

                            ' The known end (FirstExitLegLastJct) counts as solved if it can set
                            ' the leg pressure itself, or if another leg meeting there is already
                            ' done.
                            PressureDone = False
                            'Deternine if LegPressure can be calculated based on i leg done status
                            If JctCanSetLegPressure(i, FirstExitLegLastJct) Then
                                PressureDone = True
                            Else
                                For p = 1 To JctObj(FirstExitLegLastJct).NumLegsAtJct 'the number of legs at the last jct of the exit leg i
                                    LegNum = JctObj(FirstExitLegLastJct).LegsAtJct(p)
                                    If i <> LegNum Then 'if the leg being checked is not the exit leg
                                        If SolverLegObj(LegNum).LegDoneStatus = -1 Then 'if the other leg is done,
                                            PressureDone = True 'set pressure done to true
                                            Exit For
                                        End If
                                    End If
                                Next p
                            End If

                            'If the exit leg is terminated with a Jct(fluid) with a user determined pressure value
                            If JctIsPSV(FirstExitLegFirstJct) Or JctIsFCV(FirstExitLegFirstJct) Or JctIsFlowPump(FirstExitLegFirstJct) Then
                                ' The junction's second pipe lies on this leg, so its pressure is
                                ' set by the device and must not be overwritten here.
                                If JctObj(FirstExitLegFirstJct).PipeIndex(2) = .PipeIndex(1) Then
                                    PressureDone = False
                                ElseIf JctObj(FirstExitLegFirstJct).PipeIndex(2) = .LastPipeIndex(False) Then
                                    PressureDone = False
                                End If
                            ElseIf JctObj(FirstExitLegFirstJct).JctType = JctTypeEnum.jctWeir Then
                                If JctObj(FirstExitLegFirstJct).PipeIndex(2) = .PipeIndex(1) Then
                                    PressureDone = False
                                ElseIf JctObj(FirstExitLegFirstJct).PipeIndex(2) = .LastPipeIndex(False) Then
                                    PressureDone = False
                                End If
                            End If

                            ' Stops the wave from crossing a controlling device from its known
                            ' side, because the control sets that pressure. PRVs and
                            ' discharge-control pumps block when this leg is listed with a
                            ' positive sign. PSVs, closed relief valves and suction-control pumps
                            ' block when it is listed as -i.
                            With JctObj(FirstExitLegLastJct)
                                If JctIsPRV(FirstExitLegLastJct) Then
                                    If .LegsAtJctSigned(1) = i Then
                                        PressureDone = False
                                    ElseIf .LegsAtJctSigned(2) = i Then
                                        PressureDone = False
                                    End If
                                ElseIf JctIsPSV(FirstExitLegLastJct) Then
                                    If .LegsAtJctSigned(1) = -i Then
                                        PressureDone = False
                                    ElseIf .LegsAtJctSigned(2) = -i Then
                                        PressureDone = False
                                    End If
                                ElseIf .JctType = JctTypeEnum.jctPRValve Then
                                    If .JReliefValve.ValveType = ReliefValve.CrackStateEnum.ValveClosed Then
                                        If .LegsAtJctSigned(1) = -i Then
                                            PressureDone = False
                                        ElseIf .LegsAtJctSigned(2) = -i Then
                                            PressureDone = False
                                        End If
                                    End If
                                ElseIf JctIsControlDischargePressurePump(FirstExitLegLastJct) Then
                                    If .LegsAtJctSigned(1) = i Then
                                        PressureDone = False
                                    ElseIf .LegsAtJctSigned(2) = i Then
                                        PressureDone = False
                                    End If
                                ElseIf JctIsControlSuctionPressurePump(FirstExitLegLastJct) Then
                                    If .LegsAtJctSigned(1) = -i Then
                                        PressureDone = False
                                    ElseIf .LegsAtJctSigned(2) = -i Then
                                        PressureDone = False
                                    End If
                                End If
                            End With

                            'Start with first exit leg: use exit pressure at last jct for order 1
                            '                           use exit pressure at 1st jct for order 2.
                            'if the pressure done flag is set to true,
                            If PressureDone And Not (.LegType = SolverLegObject.legtypeEnum.legtypeClosed) = True Then
                                ' The computed junction keeps its own pressure, but the leg is
                                ' still marked done below.
                                If JctCanSetLegPressure(i, FirstExitLegFirstJct) Then
                                    'Case of free outlet pressure on exit
                                    'Pressure remains as that stored in the junction data
                                ElseIf .FlowLeg = 0 Then
                                    'closed leg, exit pressure = exit pressure + dpTotal - dpElevation  + ValveChangeP
                                    'FullPropertyHeadLossCalc = True so dpto (dp due to inertia) does not need to be included
                                    JctObj(FirstExitLegFirstJct).OutputPressureStag = JctObj(FirstExitLegLastJct).OutputPressureStag + NextLegLoopDirection * .dPAddLeg
                                ElseIf JctIsPRV(FirstExitLegLastJct) And JctObj(FirstExitLegLastJct).GetJctState() = jctstatusEnum.jctstatusOpen Then
                                    ' An open PRV fixes the pressure regardless of the known end:
                                    ' set point (or override value) minus leg friction plus
                                    ' dPAddLeg.
                                    If JctObj(FirstExitLegLastJct).JControlValve.OverrideState = cvoverrideStateEnum.cvoverrideStateNormal Then
                                        JctObj(FirstExitLegFirstJct).OutputPressureStag =
                                        JctObj(FirstExitLegLastJct).JControlValve.PrSet - .RLeg * Math.Abs(.FlowLeg) ^ 2 +
                                            .dPAddLeg
                                    Else
                                        JctObj(FirstExitLegFirstJct).OutputPressureStag =
                                        JctObj(FirstExitLegLastJct).JControlValve.OverrideControlSolver - .RLeg * Math.Abs(.FlowLeg) ^ 2 +
                                            .dPAddLeg
                                    End If
                                ElseIf JctIsControlDischargePressurePump(FirstExitLegLastJct) Then
                                    ' Submerged pumps take their dynamic pressure from pipe 1,
                                    ' other pumps from pipe 2.
                                    If IsSubmergedPump(FirstExitLegLastJct) = False Then
                                        DonorPipe = JctObj(FirstExitLegLastJct).PipeIndex(2)
                                    Else
                                        DonorPipe = JctObj(FirstExitLegLastJct).PipeIndex(1)
                                    End If
                                    JctObj(FirstExitLegFirstJct).OutputPressureStag =
                                        JctObj(FirstExitLegLastJct).JPump.
                                            PumpControlPressure(DynPressureInPipe_Fathom(PipeObj(DonorPipe).OutputFlowPipe, DonorPipe)) - .RLeg * Math.Abs(.FlowLeg) ^ 2 +
                                                .dPAddLeg
                                ElseIf JctIsControlSuctionPressurePump(FirstExitLegFirstJct) Then
                                    DonorPipe = JctObj(FirstExitLegFirstJct).PipeIndex(1)
                                    JctObj(FirstExitLegFirstJct).OutputPressureStag =
                                        JctObj(FirstExitLegFirstJct).JPump.
                                            PumpControlPressure(DynPressureInPipe_Fathom(PipeObj(DonorPipe).OutputFlowPipe, DonorPipe))
                                ' "And" binds tighter than "Or": (flow > 0 and computed jct is
                                ' FirstJctIndex) or (flow < 0 and computed jct is LastJctIndex).
                                ' In both cases the computed junction is the upstream end, so
                                ' friction is added and pump boosts are subtracted. Example: known
                                ' end 50, RLeg 0.2, FlowLeg 10, no pumps or hydro gives 50 +
                                ' 0.2*100 = 70.
                                ElseIf .FlowLeg > 0 And FirstExitLegFirstJct = .FirstJctIndex Or .FlowLeg < 0 And FirstExitLegFirstJct = .LastJctIndex Then
                                    'flow into first jct on first leg
                                    JctObj(FirstExitLegFirstJct).OutputPressureStag = JctObj(FirstExitLegLastJct).OutputPressureStag + NextLegLoopDirection * .LegDP_Hydro + .RLeg * Math.Abs(.FlowLeg) ^ 2 - .PumpDPArray - .JetPumpDPArray - .AddedTYPressureInLeg 'for the exit leg, include flow dp based on TY values
                                Else
                                    ' The computed junction is the downstream end, so friction is
                                    ' subtracted and pump, jet pump and TY boosts are added.
                                    JctObj(FirstExitLegFirstJct).OutputPressureStag = JctObj(FirstExitLegLastJct).OutputPressureStag + NextLegLoopDirection * .LegDP_Hydro - .RLeg * Math.Abs(.FlowLeg) ^ 2 + .PumpDPArray + .JetPumpDPArray + .AddedTYPressureInLeg
                                End If

                                ' Overwritten here; it is restored at the end when
                                ' RestoreSolutionStatus is True.
                                JctObj(FirstExitLegFirstJct).SolutionStatus = 0
                                'flag leg as completed so it's not done again
                                .LegDoneStatus = -1
                                EndCheck = -1 'Set the EndCheck variable to indicate that this leg was done
                            End If

                            'check if solution should be repeated for that leg
                            LegIsDone = False
                            ' Set and dependent legs get a single attempt per pass even if not
                            ' completed.
                            If .LegDoneStatus <> 0 Then
                                'if this leg is calculated
                                LegIsDone = True
                            ElseIf .LegType = SolverLegObject.legtypeEnum.legtypeDependent Then
                                'if this leg is a dependent variable leg
                                LegIsDone = True
                            ElseIf .LegType = SolverLegObject.legtypeEnum.legtypeSet Then
                                'if this leg is a variable flow leg
                                LegIsDone = True
                            End If
                            If LegIsDone Then Exit For
                        Next LegFlowStatus
                    End If
                End With
            Next i
        Loop

        'Set pipe resistance back to pipe object if needed
        If UpdatePipeResistance Then
            'if updatepipe resistance,
            For i = FirstLegIndex To LastLegIndex 'go through each leg
                For j = 1 To SolverLegObj(i).NumPipes 'for the number of pipes in each leg,
                    ThisPipe = SolverLegObj(i).PipeIndex(j)
                    'if the pipe is not deadended,
                    If PipeObj(ThisPipe).OutputFlowPipe <> 0 Then
                        'get the upstream downstream junctions
                        GetPipeUpDownJcts(ThisPipe, UpJctIndex, DownJctIndex)

                        ' Rebuilds R so that dp = R*Q^2, with R = (f*(L + Le)/D + K) * 0.5 / 144 /
                        ' (32.17404 * rho * A^2). The rho*A^2 term matches Q being a mass flow (V
                        ' = Q/(rho*A)), 32.17404 is gc, and the factor near 1/144 turns lb/ft^2
                        ' into psi. Pipes with zero flow keep their previous R.
                        PipeObj(ThisPipe).OutputRPipe =
                            (f_factor(ThisPipe, PipeObj(ThisPipe).OutputFlowPipe, -1, False, -1, True, -1) * (PipeObj(ThisPipe).LengthTotalFeet + PipeObj(ThisPipe).PipeTotalEquivLengthFeet) /
                            PipeObj(ThisPipe).IDFeet(diaChangeEnum.diaSolverReduced) +
                                GetPipeKFactor(ThisPipe, -1.2201901E+20F)) * 0.5 * 0.0069444438888889 / (32.17404 * PipeObj(ThisPipe).rho *
                                                                                PipeObj(ThisPipe).Area(diaChangeEnum.diaSolverReduced) ^ 2)

                        'set pipe slroutput
                        If IsSettlingSlurryMode() = True Then
                            ' Parsed as (pipe-properties-only mode and pipe adh = 0) or (system
                            ' adh = 0).
                            If SystemData.VariableProperties = GlobalDeclarations.SystemDataEnum.PipePropertiesOnly And PipeObj(ThisPipe).ViscosityData.adh = 0 Or SystemData.ViscosityData.adh = 0 Then
                                With PipeObj(ThisPipe)
                                    ' Frictional head loss per foot of pipe length.
                                    .SLROutput_if = .OutputRPipe * .OutputFlowPipe ^ 2 * PToH(ThisPipe, G) / .LengthTotalFeet
                                End With
                            End If
                        End If
                    End If
                Next j
            Next i
        End If

        ' Closed legs get Startside = EndSide = 0 and are skipped. Zero flow counts as forward.
        For i = FirstLegIndex To LastLegIndex
            With SolverLegObj(i)
                If .LegType = SolverLegObject.legtypeEnum.legtypeClosed Then 'if leg is closed
                    Startside = 0
                    EndSide = 0
                ElseIf .FlowLeg >= 0 Then 'if the leg is open,
                    UpJctLegNum = .FirstJctIndex
                    Startside = 1
                    EndSide = .NumPipes
                ElseIf .FlowLeg < 0 Then 'if the leg is flowing in the other direction,
                    UpJctLegNum = .LastJctIndex
                    Startside = .NumPipes
                    EndSide = 1
                End If
            End With

            'for open legs
            If Startside > 0 And EndSide > 0 Then
                JctIndex1 = UpJctLegNum
                ' MidSide is the loop step, +1 or -1.
                If EndSide >= Startside Then MidSide = 1 Else MidSide = -1
                For j = Startside To EndSide Step MidSide
                    ' The leg-end junction already has its solved pressure, so the last pipe must
                    ' not overwrite it. Only the pipe's outlet end is back-filled from it.
                    If j = EndSide Then LastLegPipe = True Else LastLegPipe = False
                    ThisPipe = SolverLegObj(i).PipeIndex(j)
                    ' JctIndex1 advances to JctIndex2 at the end of each pipe, so the walk follows
                    ' the leg's junction chain.
                    JctIndex2 = PipeObj(ThisPipe).GetOtherJctIndex(JctIndex1)
                    ' dOut is the pressure rise of a pump at the entry junction; it stays 0 for
                    ' all other junction types.
                    dOut = 0
                    If JctObj(JctIndex1).JctType = JctTypeEnum.jctFlowPump Then
                        With JctObj(JctIndex1).JPump
                            'For a pump, ensure that we're treating it as a source and not a reciever
                            If .IsControlDischargePressurePump And .IsPumpControlling Then
                                If Not .SubmergedPump Then
                                    i2 = JctObj(JctIndex1).PipeIndex(2)
                                Else
                                    i2 = JctObj(JctIndex1).PipeIndex(1)
                                    If .SubmergedPumpSurfaceType = SubmergedPumpSurfaceTypeEnum.Head Then
                                        ' Submerged pumps first reset the entry junction pressure
                                        ' from the surface specification (head, surface
                                        ' conditions, or plain pressure), then compute the rise
                                        ' from it.
                                        JctObj(UpJctLegNum).OutputPressureStag = _
                                            HToP(i2, G, True, False) * (Convert_To_Feet(.SubmergedPumpPressureUnits) * .SubmergedPumpPressure - JctObj(UpJctLegNum).JctElevation(1))
                                        JctObj(UpJctLegNum).OutputPressureStag = JctObj(UpJctLegNum).OutputPressureStag + GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(UpJctLegNum).JctElevation(1), 0)
                                    ElseIf .SubmergedPumpSurfaceType = SubmergedPumpSurfaceTypeEnum.SurfaceConditions Then
                                        JctObj(UpJctLegNum).OutputPressureStag = _
                                            ConvertPressure(.SubmergedPumpPressure, .SubmergedPumpPressureUnits, "", -1) + HToP(ThisPipe, G, True, False) * (Convert_To_Feet(.SubmergedPumpDepthUnits) * .SubmergedPumpDepth)
                                    Else
                                        JctObj(UpJctLegNum).OutputPressureStag = ConvertPressure(.SubmergedPumpPressure, .SubmergedPumpPressureUnits, "", -1)
                                    End If
                                End If
                                dOut = .PumpControlPressure(DynPressureInPipe_Fathom(PipeObj(i2).OutputFlowPipe, i2)) - JctObj(JctIndex1).OutputPressureStag + DP_JctHydro(JctIndex1)
                            ElseIf .IsControlSuctionPressurePump And .IsPumpControlling Then
                                i1 = JctObj(JctIndex1).PipeIndex(1) 'Suction pipe
                                If Not .SubmergedPump Then
                                    i2 = JctObj(JctIndex1).PipeIndex(2) 'Discharge side pipe
                                Else
                                    i2 = JctObj(JctIndex1).PipeIndex(1) 'Discharge side pipe
                                End If
                                ' The rise is the discharge pipe's stored inlet pressure minus the
                                ' suction control pressure.
                                dOut = PipeObj(i2).OutputPressureStag(1) - .PumpControlPressure(DynPressureInPipe_Fathom(PipeObj(i1).OutputFlowPipe, i1))
                            ElseIf JctObj(JctIndex1).JctType = JctTypeEnum.jctFlowPump And Not JctIsFlowPump(JctIndex1) Then
                                'pump
                                If JctObj(JctIndex1).JPump.PumpCategory = PumpCategoryEnum.pumptypeTurbine Then
                                    dOut = PumpAsTurbineDP(JctIndex1, PipeObj(ThisPipe).OutputFlowPipe, -1, False)
                                Else
                                    dOut = PumpDP(JctIndex1, PipeObj(ThisPipe).OutputFlowPipe, False, False, -1, False, False)
                                End If

                                ' A fixed pump's rise changes sign on a reversed leg.
                                If SolverLegObj(i).FlowLeg < 0 Then dOut = -dOut
                            ElseIf JctIsFlowPump(JctIndex1) Then
                                With SolverLegObj(i)
                                    If .FlowLeg >= 0 Then
                                        dOut =
                                        JctObj(UpJctLegNum).OutputPressureStag - JctObj(.LastJctIndex).OutputPressureStag +
                                        .dPAddLeg - .RLeg * Math.Abs(.FlowLeg) ^ 2 - DP_JctHydro(UpJctLegNum)
                                    Else
                                        dOut =
                                        JctObj(UpJctLegNum).OutputPressureStag - JctObj(.FirstJctIndex).OutputPressureStag +
                                        .dPAddLeg - .RLeg * Math.Abs(.FlowLeg) ^ 2 - DP_JctHydro(UpJctLegNum)
                                    End If
                                    ' For flow pumps the rise is backed out of the leg pressure
                                    ' balance rather than taken from a curve.
                                    dOut = -dOut
                                End With
                            End If
                        End With
                    Else
                        dOut = 0
                    End If

                    'determine if the first enter/exit side of pipe on the leg is 1 or 2
                    PipeEndpoint = FindPipeEndpoint(ThisPipe, JctIndex1)
                    PipeOpposingEndpoint = FindPipeEndpoint(ThisPipe, JctIndex2)
                    LegJctFirstSide = FindJctEndPoint(JctIndex1, ThisPipe)
                    LastLegJctFirstSide = FindJctEndPoint(JctIndex2, ThisPipe)
                    ' PipeElevationFeet and PipeConnectedAt are keyed by the pipe's Number, not
                    ' its array index.
                    Dim ThisPipeNum As Integer = PipeObj(ThisPipe).Number
                    'determine the start and end hydraulic grade of the entering and exiting jct
                    StartPipeGrade = CSng(JctObj(JctIndex1).PipeElevationFeet(ThisPipeNum))
                    EndPipeGrade = CSng(JctObj(JctIndex2).PipeElevationFeet(ThisPipeNum))
                    LegJctStartElev = JctObj(JctIndex1).JctElevation(LegJctFirstSide)
                    LegJctEndElev = JctObj(JctIndex2).JctElevation(LastLegJctFirstSide)
                    With PipeObj(ThisPipe)
                        ThisPipeNum = .Number
                        ' ValveDp is the pressure drop across the entry junction and
                        ' ValveHydroChange its hydrostatic change. The pipe inlet pressure is the
                        ' junction pressure minus both.
                        ValveDp = 0
                        ValveHydroChange = 0
                        'If pipe enters a flow control valve,
                        If JctIsFCV(JctIndex1) Then
                            With SolverLegObj(i)
                                ValveDp = JctObj(JctIndex1).OutputPressureStag - JctObj(.LastJctIndex).OutputPressureStag + .dPAddLeg - .RLeg * Math.Abs(.FlowLeg) ^ 2
                                ValveHydroChange = DP_JctHydro(JctIndex1)
                            End With
                            'if pipe enters a pressure reducing valve with flow into the leg
                        ElseIf JctIsPRV(JctIndex1) And SolverLegObj(i).FlowLeg >= 0 Then
                            If SolverLegObj(i).FlowLeg > 0 Then
                                'Flow direction of PRV has not been reversed
                                With JctObj(JctIndex1).JControlValve
                                    If .OverrideState = cvoverrideStateEnum.cvoverrideStateNormal Then
                                        ValveDp = JctObj(JctIndex1).OutputPressureStag - .PrSet - DP_JctHydro(JctIndex1)
                                    ElseIf .OverrideFunction = cvoverrideFunctionEnum.cvoverrideFunctionHighOutletPressure Then
                                        ValveDp = JctObj(JctIndex1).OutputPressureStag - .OverrideControlSolver - DP_JctHydro(JctIndex1)
                                    Else
                                        ValveDp = 0
                                    End If
                                End With
                            Else
                                'Flow direction of PRV has been reversed
                                ValveDp = JctObj(JctIndex1).OutputPressureStag - JctObj(SolverLegObj(i).LastJctIndex).OutputPressureStag
                            End If
                            ValveHydroChange = DP_JctHydro(JctIndex1)
                            'if pipe enters a pressure sustaining valve with flow into the leg
                        ElseIf JctIsPSV(JctIndex1) And SolverLegObj(i).FlowLeg >= 0 Then
                            If SolverLegObj(i).FlowLeg > 0 Then
                                'Flow direction of PSV has not been reversed
                                ValveDp = DP_PSV(JctIndex1, i)
                            Else
                                'Flow direction of PSV has been reversed
                                ValveDp = JctObj(JctIndex1).OutputPressureStag - JctObj(SolverLegObj(i).LastJctIndex).OutputPressureStag
                            End If
                            ValveHydroChange = DP_JctHydro(JctIndex1)
                        ElseIf JctIsControlSuctionPressurePump(JctIndex1) And SolverLegObj(i).FlowLeg >= 0 Then
                            'Forward Flow
                            If SolverLegObj(i).FlowLeg > 0 Then
                                'Flow direction of pump has not been reversed
                                ValveDp = DP_PumpSuctionControl(JctIndex1, i)
                            Else
                                'Flow direction of pump has been reversed
                                ValveDp = JctObj(JctIndex1).OutputPressureStag - JctObj(SolverLegObj(i).LastJctIndex).OutputPressureStag
                            End If
                            ValveHydroChange = DP_JctHydro(JctIndex1)
                        ElseIf JctObj(JctIndex1).JctType = JctTypeEnum.jctPRValve And SolverLegObj(i).LegType = SolverLegObject.legtypeEnum.legtypeClosed Then
                            ' ValveDp is set only when the next junction is the downstream
                            ' junction of the valve's pipe 2; otherwise it stays 0.
                            If JctIndex2 = PipeObj(JctObj(JctIndex1).PipeIndex(2)).DownstreamJctIndex Then
                                ValveDp =
                                JctObj(JctIndex1).OutputPressureStag - JctObj(SolverLegObj(i).LastJctIndex).OutputPressureStag - PartialLegHydroPress(i, JctObj(JctIndex1).PipeIndexSigned(2), SolverLegObj(i).LastPipeIndex(True))
                            End If
                            ValveHydroChange = DP_JctHydro(JctIndex1)
                        ElseIf JctObj(JctIndex1).JctType = JctTypeEnum.jctFSLV And SolverLegObj(i).LegType = SolverLegObject.legtypeEnum.legtypeClosed Then
                            If JctIndex2 = PipeObj(JctObj(JctIndex1).PipeIndex(2)).DownstreamJctIndex Then
                                ValveDp =
                                JctObj(JctIndex1).OutputPressureStag - JctObj(SolverLegObj(i).LastJctIndex).OutputPressureStag - PartialLegHydroPress(i, JctObj(JctIndex1).PipeIndexSigned(2), SolverLegObj(i).LastPipeIndex(True))
                            End If
                            ValveHydroChange = DP_JctHydro(JctIndex1)
                        ElseIf JctObj(JctIndex1).JctType = JctTypeEnum.jctFlowPump And JctObj(JctIndex1).GetJctState = jctstatusEnum.jctstatusClosed Then
                            'closed leg for pump junction
                            If JctIndex2 = PipeObj(JctObj(JctIndex1).PipeIndex(2)).DownstreamJctIndex Then
                                ValveDp =
                                JctObj(JctIndex1).OutputPressureStag - JctObj(SolverLegObj(i).LastJctIndex).OutputPressureStag - PartialLegHydroPress(i, JctObj(JctIndex1).PipeIndexSigned(2), SolverLegObj(i).LastPipeIndex(True))
                            End If
                            ValveHydroChange = DP_JctHydro(JctIndex1)
                        ElseIf JctObj(JctIndex1).JctType = JctTypeEnum.jctTank Then
                            ValveDp =
                                RJct(JctIndex1, ThisPipe, .OutputFlowPipe, 0, -1, 0, False, False) * Math.Abs(.OutputFlowPipe) ^ 2
                            TankWeirJctSide = JctObj(JctIndex1).PipeConnectedAt(ThisPipeNum)
                            ' Sign is opposite to the exit-side tank term below.
                            ValveHydroChange = -JctObj(JctIndex1).JTank.HydroPressAtPipe(TankWeirJctSide)
                        ElseIf JctObj(JctIndex1).JctType = JctTypeEnum.jctWeir Then
                            ValveDp = RJct(JctIndex1, ThisPipe, .OutputFlowPipe, 0, -1, 0, False, False) * Math.Abs(.OutputFlowPipe) ^ 2
                            TankWeirJctSide = JctObj(JctIndex1).PipeConnectedAt(ThisPipeNum)
                            ValveHydroChange = -JctObj(JctIndex1).JWeir.HydroPressAtPipe(TankWeirJctSide)
                        ElseIf JctObj(JctIndex1).JctType = JctTypeEnum.jctPipeExchanger Or JctObj(JctIndex1).JctType = JctTypeEnum.jctDeadEnd Or JctObj(JctIndex1).JctType = JctTypeEnum.jctPressureTank Or JctObj(JctIndex1).JctType = JctTypeEnum.jctFilter Then
                            ValveDp = RJct(JctIndex1, ThisPipe, .OutputFlowPipe, 0, -1, 0, False, False) * Math.Abs(.OutputFlowPipe) ^ 2
                            ValveHydroChange = HToP(ThisPipe, G, True, False) * (StartPipeGrade - LegJctStartElev)
                        ElseIf JctObj(JctIndex1).JctType = JctTypeEnum.jctJetPump Then
                            ValveDp = -JetPumpDP(JctIndex1)
                            ValveHydroChange = DP_JctHydro(JctIndex1)
                        ElseIf SolverLegObj(i).FlowLeg <> 0 Then
                            ' Under CalcDPDeficit the entry fitting loss is left out, so only the
                            ' pump rise affects the inlet.
                            If Not CalcDPDeficit Then
                                If ReliefValveType(JctIndex1) > 0 Then
                                    ValveDp = GetReliefValveDP(JctIndex1, 0, False)
                                Else
                                    ValveDp = 0
                                End If
                                'If pipe enters an pressure boosting device with flow into the leg (ie flowing in correct direction)
                                ValveDp = RJct(JctIndex1, ThisPipe, .OutputFlowPipe, ValveDp, -1, 0, False, False) * Math.Abs(.OutputFlowPipe) ^ 2
                            Else
                                ValveDp = 0
                            End If
                            ' Subtracting dOut makes a pump rise increase the pipe inlet pressure.
                            ValveDp = ValveDp - dOut
                            ' Hydrostatic change applies only when the pipe connects at endpoint
                            ' 1.
                            If PipeEndpoint = 1 Then
                                'set the current jct pressure
                                ValveHydroChange = DP_JctHydro(JctIndex1)
                            End If
                        Else 'valve is closed
                            ValveDp = -dOut
                            If PipeEndpoint = 1 Then
                                'set the current jct pressure
                                ValveHydroChange = DP_JctHydro(JctIndex1)
                            Else
                                ValveHydroChange = -DP_JctHydro(JctIndex1) 'Hydraulic Change equals opposite sign of Hydro at the opposite end
                            End If
                        End If
                        'determine the start pressure of the exiting jct based on the above solution
                        .OutputPressureStag(PipeEndpoint) = JctObj(JctIndex1).OutputPressureStag - ValveDp - ValveHydroChange
                        ' For the last pipe, the outlet pressure is instead back-calculated from
                        ' the already known leg-end junction (see below). Under CalcDPDeficit it
                        ' is propagated forward so the mismatch at the end junction becomes the
                        ' deficit.
                        If LastLegPipe = False Or CalcDPDeficit = True Then 'Have to do this for each pipe if we are CalcDPDeficit
                            If .OutputFlowPipe <> 0 Then
                                'solve for the pressure at the exit end of the leg based on the pump/fcv/prv/psv solution
                                .OutputPressureStag(PipeOpposingEndpoint) = .OutputPressureStag(PipeEndpoint) - HToP(ThisPipe, G, True, False) * (EndPipeGrade - StartPipeGrade) - .OutputRPipe * Math.Abs(.OutputFlowPipe) ^ 2
                            Else
                                .OutputPressureStag(PipeOpposingEndpoint) = .OutputPressureStag(PipeEndpoint) - HToP(ThisPipe, G, True, False) * (EndPipeGrade - StartPipeGrade)
                            End If
                        End If
                        'determine flow type
                        dIn = 0
                        HydroChange = 0
                        ' dIn and HydroChange are the entry loss and hydrostatic change into the
                        ' exit junction.
                        Select Case JctObj(JctIndex2).JctType
                            Case JctTypeEnum.jctTank
                                dIn =
                                    RJct(JctIndex2, ThisPipe, .OutputFlowPipe, 0, -1, 0, False, False) * Math.Abs(.OutputFlowPipe) ^ 2
                                TankWeirJctSide = JctObj(JctIndex2).PipeConnectedAt(ThisPipeNum)
                                HydroChange = JctObj(JctIndex2).JTank.HydroPressAtPipe(TankWeirJctSide)
                            Case JctTypeEnum.jctWeir
                                dIn = 0
                                TankWeirJctSide = JctObj(JctIndex2).PipeConnectedAt(ThisPipeNum)
                                HydroChange = JctObj(JctIndex2).JWeir.HydroPressAtPipe(TankWeirJctSide)
                            Case JctTypeEnum.jctDeadEnd, JctTypeEnum.jctPipeExchanger, JctTypeEnum.jctPressureTank, JctTypeEnum.jctFilter
                                dIn =
                                    RJct(JctIndex2, ThisPipe, .OutputFlowPipe, 0, -1, 0, False, False) * Math.Abs(.OutputFlowPipe) ^ 2
                                HydroChange = HToP(ThisPipe, G, True, False) * (LegJctEndElev - EndPipeGrade)
                            Case Else
                                ' ValveDp is reused here as the relief valve term for the exit
                                ' junction. An open internal variable relief valve adds no loss.
                                If JctIsInternalReliefValveCvVariableOpen(JctIndex2) Then
                                    ValveDp = 0
                                ElseIf ReliefValveType(JctIndex2) > 0 Then
                                    ValveDp = GetReliefValveDP(JctIndex2, 0, False)
                                Else
                                    ValveDp = 0
                                End If
                                dIn =
                                    RJct(JctIndex2, ThisPipe, .OutputFlowPipe, ValveDp, -1, 0, False, False) * Math.Abs(.OutputFlowPipe) ^ 2
                                ' For other exit junctions, HydroChange is nonzero only when the
                                ' pipe's far end is endpoint 1 and the pipe flow is negative.
                                If PipeOpposingEndpoint = 1 Then
                                    ValveHydroChange = DP_JctHydro(JctIndex2)
                                    If .OutputFlowPipe < 0 Then HydroChange = -ValveHydroChange
                                End If
                        End Select

                        If Not LastLegPipe Then
                            ' Intermediate junction pressure follows from the pipe outlet
                            ' pressure.
                            JctObj(JctIndex2).OutputPressureStag = PipeObj(ThisPipe).OutputPressureStag(PipeOpposingEndpoint) - dIn - HydroChange
                        Else 'lastlegpipe is true
                            If Not CalcDPDeficit Then
                                ' For a reverse-flowing control valve at the leg end, both
                                ' branches give the upstream junction pressure minus leg friction
                                ' and dPAddLeg.
                                If JctObj(JctIndex2).JctType = JctTypeEnum.jctControlValve And SolverLegObj(i).FlowLeg < 0 Then
                                    'This sections IS for PRVs flowing in the opposite direction
                                    If JctObj(JctIndex2).JControlValve.ValveType <= ControlValve.cvTypeEnum.FCV And JctObj(JctIndex2).JControlValve.AlwaysControl Then
                                        'for cvvalvetype 0, 1, and 2 (see valve table for clarification), the output pressure is the input pressure (on the opposite side) minus the capacity of the leg
                                        PipeObj(ThisPipe).OutputPressureStag(PipeOpposingEndpoint) = JctObj(UpJctLegNum).OutputPressureStag - SolverLegObj(i).RLeg * SolverLegObj(i).FlowLeg ^ 2 - SolverLegObj(i).dPAddLeg
                                    Else
                                        'This sections IS for PRVs flowing in the opposite direction. any other negative valve type
                                        PipeObj(ThisPipe).OutputPressureStag(PipeOpposingEndpoint) = JctObj(UpJctLegNum).OutputPressureStag - SolverLegObj(i).RLeg * SolverLegObj(i).FlowLeg ^ 2 - SolverLegObj(i).dPAddLeg
                                    End If
                                Else
                                    ' Outlet pressure is back-calculated from the known end
                                    ' junction.
                                    PipeObj(ThisPipe).OutputPressureStag(PipeOpposingEndpoint) = JctObj(JctIndex2).OutputPressureStag + dIn + HydroChange
                                End If

                                'update pipe R values
                                If UpdatePipeResistance Then
                                    'This leg part only occurs for Psv and Prv
                                    If SolverLegObj(i).FlowLeg <> 0 Then
                                        'STEADYSTATE_STEPTHRU is excluded since Pipe resistance depends on whether STEADYSTATE_ALL or STEADYSTATE_ALL
                                        '    In STEADYSTATE_STEPTHRU, Rpipe's are modified during initialize so that the PRV behaves as an ideal FCV
                                        'R is calculated from the headloss across the pipe
                                        PipeObj(ThisPipe).OutputRPipe =
                                            Math.Abs(
                                        (PipeObj(ThisPipe).OutputPressureStag(PipeEndpoint) - PipeObj(ThisPipe).OutputPressureStag(PipeOpposingEndpoint) + HToP(ThisPipe, G, True, False) * (StartPipeGrade - EndPipeGrade)) /
                                        PipeObj(ThisPipe).OutputFlowPipe ^ 2)
                                    End If
                                End If
                            End If
                        End If

                        'set pressure at next jct
                        JctIndex1 = JctIndex2
                    End With
                Next j
            End If
        Next i
        For i = FirstLegIndex To LastLegIndex
            With SolverLegObj(i)
                ' Flow-known junctions at the end of a leg take the outlet temperature of the
                ' leg's last pipe.
                If JctObj(.LastJctIndex).JctType = JctTypeEnum.jctFlowKnown Then
                    If JctObj(.LastJctIndex).JFlowKnown.Position = FlowKnownPositionEnum.jctEndOfLeg Then
                        'For stagnant legs that end into the same pipe, F temp rise is enforced in the pipe solver
                        JctObj(.LastJctIndex).OutputTemperatureStag = PipeObj(.LastPipeIndex(False)).OutputTemperatureStag(2)
                    End If
                End If
            End With
        Next i

        ' ThisPipe, PipeOpposingEndpoint and JctIndex1 still hold the target leg's last pipe and
        ' its end junction from the walk above. The deficit is the propagated pipe-end pressure
        ' minus the junction pressure. Example: 55 against 50 gives 5. A surplus such as 45
        ' against 50 is reported as 0. DPDeficit is not assigned when TargetLeg = 0.
        If CalcDPDeficit And TargetLeg > 0 Then
            DPDeficit = CSng(PipeObj(ThisPipe).OutputPressureStag(PipeOpposingEndpoint) - JctObj(JctIndex1).OutputPressureStag)
            If DPDeficit < 0 Then DPDeficit = 0
        End If
        ' Closed-leg pressures are updated only after a full transfer.
        If TargetLeg = 0 Then UpdateClosedLegPressures()

        'Restore JctObj.SolutionStatus value
        If RestoreSolutionStatus = True Then
            For ThisJunctionIndex = 1 To MaxJctIndex
                JctObj(ThisJunctionIndex).SolutionStatus = SaveJctSolnStatus(ThisJunctionIndex)
            Next
        End If
    End Sub
End Module
