Option Strict Off
Option Explicit On

Partial Module SolveMod

    ''' <summary>
    ''' Returns the loss coefficient for one pipe of a rounded tee, where Pattern 1 to 6 says which
    ''' pipe feeds the tee. The feeding pipe always gets 0, and a Pattern outside 1 to 6 returns 0.
    ''' FlowPipeTee(1 to 3) follow JctObj(JctIndex).PipeIndex(1 to 3), and entries may be rewritten
    ''' when a split falls below MinimumSplit.
    ''' </summary>
    Private Function TeeStraightLossRounded(ByRef FlowPipeTee() As Double,
                                            ByRef Pattern As Integer,
                                            ByRef JctIndex As Integer,
                                            ByRef PipeIndex As Integer,
                                            ByVal Angle As Single) As Single

        Dim QRatio, QRatioBase, RRatio As Single
        Dim VelRatioSqr, VelOutput As Single
        Dim Loss1, Loss2, LossCoefficient As Single
        Dim Counter As Integer = 0
        Dim MinimumSplit As Single 'must be less than 1.0

        ' MinimumSplit takes the user value only when it lies between 0 and 0.1 inclusive,
        ' otherwise 0.001. It puts a floor under the flow ratios so the loss tables are not read
        ' at a near-zero split.
        If UserMinFlowSplit >= 0 And UserMinFlowSplit <= 0.1 Then MinimumSplit = UserMinFlowSplit Else MinimumSplit = 1 / 1000

        ' With a user-specified loss, every pipe of the tee gets 0 here.
        If JctObj(JctIndex).JTeeWye.LossType = TeeWye_Mod.LossTypeEnum.UserSpecifiedLoss Then
            TeeStraightLossRounded = 0.0 'All the loss occurs in the segment pipe, not the tee

        Else

            Dim Pipe1 As Integer = JctObj(JctIndex).PipeIndex(1)
            Dim Pipe2 As Integer = JctObj(JctIndex).PipeIndex(2)
            Dim Pipe3 As Integer = JctObj(JctIndex).PipeIndex(3)
            Select Case Pattern
                Case 1 'pipe(1) is main and pipe(3) is branch. Pipe(2) carries an increasing share of pipe(1) flow as you go in +x direction (Qb/Qc > .5)
                    If PipeIndex = Pipe1 Then
                        TeeStraightLossRounded = 0.0

                    ElseIf PipeIndex = Pipe3 Then
                        ' Angle is ByVal, so mirroring it to 180 - Angle affects only this call.
                        ' Cases 1 and 4 mirror the angle, while Cases 2 and 3 only cap it at 90.
                        Angle = 180 - Angle
                        If Angle > 90 Then Angle = 90
                        ' The next line stores the input pipe's velocity, flow / (area * rho), not
                        ' a square. The ratio is squared only when the loss is returned.
                        Dim InputPipeIndex As Integer = Pipe1

                        'Calculate RED INPUT Velocity for Loss (junct-1 known)
                        VelRatioSqr = CSng(FlowPipeTee(1) / (PipeObj(InputPipeIndex).Area(diaChangeEnum.diaSolverReduced) * PipeObj(InputPipeIndex).rho)) '123,154
                        'Adding extra Reduced to a reduced pipe's velocity to scale the loss up to match
                        'the change of loss when compared to a larger sized pipe.
                        RRatio = (PipeObj(InputPipeIndex).rho / PipeObj(Pipe3).rho)
                        QRatioBase = CSng(System.Math.Abs((FlowPipeTee(3) / FlowPipeTee(1)) * RRatio))
                        ' Below the minimum split, the ratio is raised and FlowPipeTee(3) is
                        ' rewritten to match. FlowPipeTee is ByRef, so the caller's array changes.
                        ' Example: MinimumSplit 0.001, FlowPipeTee(1) = 100, RRatio = 1 and
                        ' FlowPipeTee(3) = 0.02 give a ratio of 0.0002, so FlowPipeTee(3) becomes
                        ' 0.1. A zero flow stays zero because its sign is 0, while the ratio still
                        ' becomes the minimum.
                        If QRatioBase < MinimumSplit Then QRatioBase = MinimumSplit : FlowPipeTee(3) = System.Math.Sign(FlowPipeTee(3)) * QRatioBase * System.Math.Abs(FlowPipeTee(1) / RRatio)
                        If QRatioBase > 1 Then QRatioBase = 1
                        ' RRatio is reused. Above this line it is the input-to-branch density
                        ' ratio used for the flow split. From here on it is the branch-to-input
                        ' area ratio passed to the loss tables. Moving these lines mixes the two
                        ' meanings.
                        RRatio = PipeObj(Pipe3).Area(diaChangeEnum.diaSolverReduced) / PipeObj(InputPipeIndex).Area(diaChangeEnum.diaSolverReduced)

                        Loss1 = TeeWye_Mod.TeeDivergeRoundData(QRatioBase, RRatio, Angle)
                        VelOutput = CSng(FlowPipeTee(3) / (PipeObj(PipeIndex).Area(diaChangeEnum.diaSolverReduced) * PipeObj(PipeIndex).rho)) '123,154
                        ' The table coefficient is based on the input velocity. Multiplying by
                        ' (Vin/Vout)^2 rebases it on the outlet pipe's own velocity. Example:
                        ' Loss1 = 0.5, Vin = 10 and Vout = 5 give 2.0. An outlet velocity of 1E-10
                        ' or less in size returns 0.
                        If System.Math.Abs(VelOutput) > 0.0000000001 Then TeeStraightLossRounded = CSng(Loss1 * (VelRatioSqr / VelOutput) ^ 2) Else TeeStraightLossRounded = 0
                    ElseIf PipeIndex = Pipe2 Then
                        ' The straight-through pipe uses the unrounded method, with Angle as
                        ' received.
                        TeeStraightLossRounded = TeeStraightLoss(FlowPipeTee, Pattern, JctIndex, PipeIndex, Angle)
                    End If
                Case 2 'pipe(1) is branch and pipe(3) is main. Pipe(2) carries an decreasing share of pipe(3) flow as you go in +x direction
                    If PipeIndex = Pipe2 Then
                        TeeStraightLossRounded = 0.0
                    Else
                        Dim InputPipeIndex As Integer = Pipe2
                        'Need to get QRatio using velocities, not flowrates
                        RRatio = (PipeObj(InputPipeIndex).rho / PipeObj(Pipe3).rho) 'This is NOT SQUARED to conform to reality.
                        QRatio = CSng(System.Math.Abs((FlowPipeTee(3) / FlowPipeTee(2)) * RRatio))

                        If QRatio < MinimumSplit Then QRatio = MinimumSplit : FlowPipeTee(3) = System.Math.Sign(FlowPipeTee(3)) * QRatio * System.Math.Abs(FlowPipeTee(2) / RRatio)
                        If QRatio > 1 Then QRatio = 1
                        RRatio = PipeObj(Pipe3).Area(diaChangeEnum.diaSolverReduced) / PipeObj(InputPipeIndex).Area(diaChangeEnum.diaSolverReduced)
                        If Angle > 90 Then Angle = 90
                        ' The input pipe's dynamic pressure is the reference for both outlet
                        ' coefficients below.
                        Dim DynPressureJunct As Single = DynPressureInPipe_Fathom(FlowPipeTee(2), InputPipeIndex) '125 check
                        ' A PipeIndex matching none of the three pipes leaves the function at its
                        ' default value, 0.
                        If PipeIndex = Pipe1 Then
                            LossCoefficient = TeeWye_Mod.TeeConvergeStraightRoundData(QRatio, RRatio, Angle)
                            ' Scaling by the input dynamic pressure over this pipe's makes the
                            ' coefficient apply to this pipe's own dynamic pressure. A zero flow
                            ' in this pipe returns 0 instead of dividing by zero.
                            If FlowPipeTee(1) <> 0.0# Then Loss2 = LossCoefficient * DynPressureJunct / DynPressureInPipe_Fathom(FlowPipeTee(1), Pipe1) Else Loss2 = 0.0
                            TeeStraightLossRounded = Loss2
                        ElseIf PipeIndex = Pipe3 Then
                            LossCoefficient = TeeWye_Mod.TeeConvergeBranchRoundData(QRatio, RRatio, Angle)
                            If FlowPipeTee(3) <> 0.0# Then Loss1 = LossCoefficient * DynPressureJunct / DynPressureInPipe_Fathom(FlowPipeTee(3), Pipe3) Else Loss1 = 0.0
                            TeeStraightLossRounded = Loss1
                        End If
                    End If

                Case 3 'pipe(1) is main as you go in +x direction. (case 3) pipe(2) is branch. Pipe(3) carries both pipe(1) and pipe(2) flow.
                    If PipeIndex = Pipe2 Then
                        TeeStraightLossRounded = 0.0

                    ElseIf PipeIndex = Pipe3 Then
                        If Angle > 90 Then Angle = 90


                        'Calculate RED INPUT Velocity for Loss
                        Dim InputPipeIndex As Integer = Pipe2
                        VelRatioSqr = CSng(FlowPipeTee(2) / (PipeObj(InputPipeIndex).Area(diaChangeEnum.diaSolverReduced) * PipeObj(InputPipeIndex).rho)) '123,154
                        'Adding extra Reduced to a reduced pipe's velocity to scale the loss up to match
                        'the change of loss when compared to a larger sized pipe.
                        RRatio = (PipeObj(InputPipeIndex).rho / PipeObj(Pipe3).rho)
                        QRatioBase = CSng(System.Math.Abs((FlowPipeTee(3) / FlowPipeTee(2)) * RRatio))
                        If QRatioBase < MinimumSplit Then QRatioBase = MinimumSplit : FlowPipeTee(3) = System.Math.Sign(FlowPipeTee(3)) * QRatioBase * System.Math.Abs(FlowPipeTee(2) / RRatio)
                        If QRatioBase > 1 Then QRatioBase = 1
                        RRatio = PipeObj(Pipe3).Area(diaChangeEnum.diaSolverReduced) / PipeObj(InputPipeIndex).Area(diaChangeEnum.diaSolverReduced)
                        Loss1 = TeeWye_Mod.TeeDivergeRoundData(QRatioBase, RRatio, Angle)
                        VelOutput = CSng(FlowPipeTee(3) / (PipeObj(PipeIndex).Area(diaChangeEnum.diaSolverReduced) * PipeObj(PipeIndex).rho)) '123,154
                        If System.Math.Abs(VelOutput) > 0.0000000001 Then TeeStraightLossRounded = CSng(Loss1 * (VelRatioSqr / VelOutput) ^ 2) Else TeeStraightLossRounded = 0
                    ElseIf PipeIndex = Pipe1 Then
                        TeeStraightLossRounded = TeeStraightLoss(FlowPipeTee, Pattern, JctIndex, PipeIndex, Angle)
                    End If

                Case 4 'pipe 3 is the merge of pipes 1 and 2. Pipe 1 is the branch. Pipe 2 is the main. Pat3 us super similar.
                    If PipeIndex = Pipe1 Then
                        TeeStraightLossRounded = 0.0

                    Else
                        Dim InputPipeIndex As Integer = Pipe1
                        Angle = 180 - Angle
                        If Angle > 90 Then Angle = 90
                        RRatio = (PipeObj(InputPipeIndex).rho / PipeObj(Pipe3).rho)
                        QRatio = CSng(System.Math.Abs((FlowPipeTee(3) / FlowPipeTee(1)) * RRatio))
                        If QRatio < MinimumSplit Then QRatio = MinimumSplit : FlowPipeTee(3) = System.Math.Sign(FlowPipeTee(3)) * QRatio * System.Math.Abs(FlowPipeTee(1) / RRatio)
                        If QRatio > 1 Then QRatio = 1
                        RRatio = PipeObj(Pipe3).Area(diaChangeEnum.diaSolverReduced) / PipeObj(InputPipeIndex).Area(diaChangeEnum.diaSolverReduced)

                        If Angle > 90 Then Angle = 90
                        Dim DynPressureJunct As Single = DynPressureInPipe_Fathom(FlowPipeTee(1), InputPipeIndex) '125 check
                        If PipeIndex = Pipe2 Then
                            LossCoefficient = TeeWye_Mod.TeeConvergeStraightRoundData(QRatio, RRatio, Angle)
                            If FlowPipeTee(2) <> 0.0# Then Loss2 = LossCoefficient * DynPressureJunct / DynPressureInPipe_Fathom(FlowPipeTee(2), Pipe2) Else Loss2 = 0.0
                            TeeStraightLossRounded = Loss2
                        ElseIf PipeIndex = Pipe3 Then
                            LossCoefficient = TeeWye_Mod.TeeConvergeBranchRoundData(QRatio, RRatio, Angle)
                            If FlowPipeTee(3) <> 0.0# Then Loss1 = LossCoefficient * DynPressureJunct / DynPressureInPipe_Fathom(FlowPipeTee(3), Pipe3) Else Loss1 = 0.0
                            TeeStraightLossRounded = Loss1
                        End If
                    End If

                Case 5
                    If PipeIndex = Pipe3 Then
                        TeeStraightLossRounded = 0.0
                    Else
                        Dim InputPipeIndex As Integer = Pipe3
                        VelRatioSqr = CSng(FlowPipeTee(3) / (PipeObj(InputPipeIndex).Area(diaChangeEnum.diaSolverReduced) * PipeObj(InputPipeIndex).rho))
                        Dim rPlace As Integer = FindPipeEndpoint(PipeIndex, JctIndex)

                        If PipeIndex = Pipe1 Then
                            ' Because of the ElseIf, only one flow of each pair is raised per
                            ' call. Whichever of this outlet's flow and the Pipe3 flow is below
                            ' MinimumSplit times the other is reset to that fraction, corrected by
                            ' density and keeping its own sign. The comparison uses signed flows.
                            If FlowPipeTee(1) < MinimumSplit * FlowPipeTee(3) Then
                                QRatio = MinimumSplit
                                RRatio = (PipeObj(InputPipeIndex).rho / PipeObj(Pipe1).rho)
                                FlowPipeTee(1) = System.Math.Sign(FlowPipeTee(1)) * QRatio * System.Math.Abs(FlowPipeTee(3) / RRatio)
                            ElseIf FlowPipeTee(3) < MinimumSplit * FlowPipeTee(1) Then
                                QRatio = MinimumSplit
                                RRatio = (PipeObj(Pipe1).rho / PipeObj(InputPipeIndex).rho)
                                FlowPipeTee(3) = System.Math.Sign(FlowPipeTee(3)) * QRatio * System.Math.Abs(FlowPipeTee(1) / RRatio)
                            End If
                            ' RRatio holds this pipe's density here, not a ratio, so VelOutput is
                            ' a velocity.
                            RRatio = PipeObj(Pipe1).rho
                            VelOutput = CSng(FlowPipeTee(1) / (PipeObj(Pipe1).Area(diaChangeEnum.diaSolverReduced) * RRatio))
                        Else
                            If FlowPipeTee(2) < MinimumSplit * FlowPipeTee(3) Then
                                QRatio = MinimumSplit
                                RRatio = (PipeObj(InputPipeIndex).rho / PipeObj(Pipe2).rho)
                                FlowPipeTee(2) = System.Math.Sign(FlowPipeTee(2)) * QRatio * System.Math.Abs(FlowPipeTee(3) / RRatio)
                            ElseIf FlowPipeTee(3) < MinimumSplit * FlowPipeTee(2) Then
                                QRatio = MinimumSplit
                                RRatio = (PipeObj(Pipe2).rho / PipeObj(InputPipeIndex).rho)
                                FlowPipeTee(3) = System.Math.Sign(FlowPipeTee(3)) * QRatio * System.Math.Abs(FlowPipeTee(2) / RRatio)
                            End If
                            RRatio = PipeObj(Pipe2).rho
                            VelOutput = CSng(FlowPipeTee(2) / (PipeObj(Pipe2).Area(diaChangeEnum.diaSolverReduced) * RRatio))
                        End If

                        If PipeIndex = Pipe1 Then
                            ' The ratio is read after the clamps above, so it reflects any
                            ' adjusted flow. Case 5 passes 2 and Case 6 passes 4 as the first
                            ' argument; otherwise the two cases match.
                            Loss1 = TeeWye_Mod.MillerTeeBranchFlow(2, FlowPipeTee(1) / FlowPipeTee(3))
                        ElseIf PipeIndex = Pipe2 Then
                            Loss1 = TeeWye_Mod.MillerTeeBranchFlow(2, FlowPipeTee(2) / FlowPipeTee(3))
                        Else
                            Loss1 = TeeWye_Mod.MillerTeeBranchFlow(2, 1.0)
                        End If
                        ' Unlike Cases 1 and 3, only an exactly zero outlet velocity returns 0.
                        If VelOutput <> 0 Then TeeStraightLossRounded = CSng(Loss1 * (VelRatioSqr / VelOutput) ^ 2) Else TeeStraightLossRounded = 0
                    End If

                Case 6
                    If PipeIndex = Pipe3 Then
                        TeeStraightLossRounded = 0.0
                    Else
                        Dim InputPipeIndex As Integer = Pipe3
                        VelRatioSqr = CSng(FlowPipeTee(3) / (PipeObj(InputPipeIndex).Area(diaChangeEnum.diaSolverReduced) * PipeObj(InputPipeIndex).rho))
                        If PipeIndex = Pipe1 Then
                            If FlowPipeTee(1) < MinimumSplit * FlowPipeTee(3) Then
                                QRatio = MinimumSplit
                                RRatio = (PipeObj(InputPipeIndex).rho / PipeObj(Pipe1).rho)
                                FlowPipeTee(1) = System.Math.Sign(FlowPipeTee(1)) * QRatio * System.Math.Abs(FlowPipeTee(3) / RRatio)
                            ElseIf FlowPipeTee(3) < MinimumSplit * FlowPipeTee(1) Then
                                QRatio = MinimumSplit
                                RRatio = (PipeObj(Pipe1).rho / PipeObj(InputPipeIndex).rho)
                                FlowPipeTee(3) = System.Math.Sign(FlowPipeTee(3)) * QRatio * System.Math.Abs(FlowPipeTee(1) / RRatio)
                            End If
                            RRatio = PipeObj(Pipe1).rho
                            VelOutput = CSng(FlowPipeTee(1) / (PipeObj(Pipe1).Area(diaChangeEnum.diaSolverReduced) * RRatio))
                        Else
                            If FlowPipeTee(2) < MinimumSplit * FlowPipeTee(3) Then
                                QRatio = MinimumSplit
                                RRatio = (PipeObj(InputPipeIndex).rho / PipeObj(Pipe2).rho)
                                FlowPipeTee(2) = System.Math.Sign(FlowPipeTee(2)) * QRatio * System.Math.Abs(FlowPipeTee(3) / RRatio)
                            ElseIf FlowPipeTee(3) < MinimumSplit * FlowPipeTee(2) Then
                                QRatio = MinimumSplit
                                RRatio = (PipeObj(Pipe2).rho / PipeObj(InputPipeIndex).rho)
                                FlowPipeTee(3) = System.Math.Sign(FlowPipeTee(3)) * QRatio * System.Math.Abs(FlowPipeTee(2) / RRatio)
                            End If
                            RRatio = PipeObj(Pipe2).rho
                            VelOutput = CSng(FlowPipeTee(2) / (PipeObj(Pipe2).Area(diaChangeEnum.diaSolverReduced) * RRatio))
                        End If

                        If PipeIndex = Pipe1 Then
                            Loss1 = TeeWye_Mod.MillerTeeBranchFlow(4, FlowPipeTee(1) / FlowPipeTee(3))

                        ElseIf PipeIndex = Pipe2 Then
                            Loss1 = TeeWye_Mod.MillerTeeBranchFlow(4, FlowPipeTee(2) / FlowPipeTee(3))

                        Else
                            Loss1 = TeeWye_Mod.MillerTeeBranchFlow(4, 1.0)
                        End If

                        If VelOutput <> 0 Then TeeStraightLossRounded = CSng(Loss1 * (VelRatioSqr / VelOutput) ^ 2) Else TeeStraightLossRounded = 0
                    End If

            End Select
        End If

    End Function

    ''' <summary>
    ''' FlowType 0 divides each pipe flow by its density. FlowType 1 uses the stored flow and also
    ''' counts pump junction flow FlowJct. Any other value uses the stored flow without FlowJct.
    ''' </summary>
    Private Function TotalInFlow(ByRef FlowType As Integer,
                                 ByVal Direction As Integer) As Single
        'This function gets the sum of all flows in pipes going into
        'junctions ( Actually it calculates the INFLOW pipe flow minus the OUTFLOW pipe flow for
        'all pipes attached to a junction.  It than is summed for
        ' all junctions.
        'this is needed to get external flows and resulting inflows
        'into the system(accumulators, pumps added, reservoirs, etc.)

        Dim TotalInFlow_Renamed As Single
        Dim J As Integer
        Dim TotalFlow As Single

        TotalInFlow_Renamed = 0.0#
        For J = 1 To MaxJctIndex
            TotalFlow = 0.0#
            Dim K As Integer
            'Calculate all pipe flow out
            For K = 1 To JctObj(J).NumberOfPipes
                Dim PipeIndexX As Integer = JctObj(J).PipeIndexSigned(K)
                ' The sign of PipeIndexSigned sets whether this pipe's flow counts positive or
                ' negative in the junction's net total.
                If FlowType = 0 Then TotalFlow = TotalFlow - System.Math.Sign(PipeIndexX) * PipeObj(System.Math.Abs(PipeIndexX)).OutputFlowPipe / PipeObj(System.Math.Abs(PipeIndexX)).rho Else TotalFlow = TotalFlow - System.Math.Sign(PipeIndexX) * PipeObj(System.Math.Abs(PipeIndexX)).OutputFlowPipe
            Next K

            If JctObj(J).JctType = ComponentType.CJunctionWithPUMP Then
                If FlowType = 1 Then TotalFlow = TotalFlow - System.Math.Sign(Direction) * JctObj(J).FlowJct
            End If
            ' Only junctions whose net has the same sign as Direction are added, always as a
            ' positive amount. Example: nets of +3 and -2 give 3 for Direction 1 and 2 for
            ' Direction -1. Direction 0 always returns 0.
            If System.Math.Sign(Direction) * TotalFlow > 0 Then TotalInFlow_Renamed = TotalInFlow_Renamed + System.Math.Sign(Direction) * TotalFlow
        Next J

        Return TotalInFlow_Renamed

    End Function

    ''' <summary>
    ''' Applies the same sign rule as TotalInFlow to flow times enthalpy. Pump FlowJct is always
    ''' included here, regardless of any flow type.
    ''' </summary>
    Private Function TotalInFlowEnergy(ByVal Direction As Integer) As Single
        'This function returns the Power of all flows in pipes
        'going INTO junctions; all out flowing mass flow pipes
        'are subtracted from all in flowing mass flow pipes; then
        'summed.
        'One must also account for ACTUAL power into a system
        'as from a pump because extra mass flow is not involved.
        'An adjustment is stored at JctObj(Jct).FlowJct.  it must
        ' be used in these cases
        'this is needed to find external flows and external power
        'into system (e.g. pump power).

        Dim J As Integer
        Dim I As Integer
        Dim TotalInFlowEnergy_Renamed As Single = 0.0#
        Dim PipeIndex As Integer
        Dim TotalInFlow1 As Single = 0.0#
        Dim PlaceP As Integer
        Dim TLocal As Single
        Dim CPLocal As Single


        For J = 1 To MaxJctIndex
            For I = 1 To JctObj(J).NumberOfPipes
                PipeIndex = JctObj(J).PipeIndexSigned(I)
                ' The endpoint at junction J selects which stagnation temperature of the pipe is
                ' used.
                PlaceP = FindPipeEndpoint(System.Math.Abs(PipeIndex), J)
                TLocal = CSng(PipeObj(System.Math.Abs(PipeIndex)).OutputTemperatureStag(PlaceP)) 'Identify a JctObj(J) temperature for use in determining enthalpy to add to Power


                CPLocal =
                    CP_Fathom(TLocal, PipeObj(System.Math.Abs(PipeIndex)).OutputPipePressureAverage(-1), JctObj(J).FluidIndex) 'get a CP value to
                'use for all fluid in junction J.
                'CANNOT use density because the temperature is too big a swing
                ' and not representative of the full body of fluid.
                'Ideally use h not CP, and t_accum instead of T_jct
                TotalInFlow1 = TotalInFlow1 -
                    System.Math.Sign(PipeIndex) * PipeObj(System.Math.Abs(PipeIndex)).OutputFlowPipe *
                    Enthalpy(CPLocal, TLocal,
                             PipeObj(System.Math.Abs(PipeIndex)).OutputPipePressureAverage(-1), JctObj(J).FluidIndex)
                'In the energy eq flowing heat in must be BTU/ hr
                'SO the convert both E and H to BTU/HR
                'IDEALLY one would use the homogeneous H as in PROPUT.
                'However, to do this all over again is too cumbersome and
                ' right now (9/24/98) desparate need for quick fix.
            Next I
            If JctObj(J).JctType = ComponentType.CJunctionWithPUMP Then
                PipeIndex = JctObj(J).PipeIndex(1)
                ' Pump flow is valued at the junction's own temperature and the pressure of its
                ' first pipe.
                TLocal = CSng(JctObj(J).OutputTemperatureStag) 'Identify a JctObj(J) temperature for
                'use in determining enthalpy to add to Power
                CPLocal =
                    CP_Fathom(TLocal, PipeObj(PipeIndex).OutputPipePressureAverage(-1), JctObj(J).FluidIndex) 'get a CP value to use for all fluid in junction J.  CANNOT
                'use density because the temperature is too big a swing
                ' and not representative of the full body of fluid.
                'Ideally use h not CP, and t_accum instead of T_jct
                TotalInFlow1 = TotalInFlow1 -
                    System.Math.Sign(Direction) * JctObj(J).FlowJct *
                    Enthalpy(CPLocal, TLocal, PipeObj(PipeIndex).OutputPipePressureAverage(-1), JctObj(J).FluidIndex)
            End If

            If System.Math.Sign(Direction) * TotalInFlow1 > 0 Then TotalInFlowEnergy_Renamed = TotalInFlowEnergy_Renamed + System.Math.Sign(Direction) * TotalInFlow1

            ' TotalInFlow1 is declared outside the loop, and resetting it here keeps one
            ' junction's total from carrying into the next.
            TotalInFlow1 = 0.0#
        Next J

        Return TotalInFlowEnergy_Renamed
    End Function
    Private Sub TransferCompleteToForm()

        With FORMSolutionProgress
            ' The view buttons are enabled first and then disabled again in batch mode. Pause is
            ' always disabled.
            .BTN_ViewOutput.Enabled = True
            .BTN_ViewWorkspace.Enabled = True
            .BTN_ViewGraphs.Enabled = True
            .BTN_Pause.Enabled = False
            If BatchMode Then
                .BTN_ViewOutput.Enabled = False
                .BTN_ViewWorkspace.Enabled = False
                .BTN_ViewGraphs.Enabled = False
            End If

            ' A status other than 0, 1 or 2 leaves the title and messages unchanged, but the stage
            ' is still set to complete below.
            Select Case CurrentOptimizationStatus

                Case 0 'Not optimizing
                    .Text = "Solution Progress - Complete"
                    .LST_Message.Items.Add(" ")
                    ' A control/check valve change replaces the normal completion text in every
                    ' status.
                    If NumSpecialValveChange > 0 Then
                        AddMessageToIterateForm("Calculations complete. Check for control/check valve status in General Output")
                    Else
                        AddMessageToIterateForm("Calculations complete.")
                    End If

                Case 1 'Continuous Optimization
                    .Text = "Solution Progress - Continuous Sizing Complete"
                    .LST_Message.Items.Add(" ")
                    If NumSpecialValveChange > 0 Then
                        AddMessageToIterateForm("Calculations complete. Check for control/check valve status in General Output")
                    Else
                        AddMessageToIterateForm("Continuous sizing calculations complete.")
                    End If

                Case 2 'Discrete Optimization
                    .Text = "Solution Progress - Discrete Sizing Complete"
                    .LST_Message.Items.Add(" ")
                    If NumSpecialValveChange > 0 Then
                        AddMessageToIterateForm("Calculations complete. Check for control/check valve status in General Output")
                    Else
                        AddMessageToIterateForm("Discrete sizing calculations complete.")
                    End If

            End Select
            SolutionStage = SolutionStageEnum.SolutionComplete
        End With
    End Sub
    ''' <summary>
    ''' Flag 0 copies every solver leg from 1 to NumSolverLegObjs. Any other value copies only that
    ''' leg, so it must be a valid leg number. Flag itself is not changed.
    ''' </summary>
    Friend Sub TransferLegFlowToPipe(ByRef Flag As Integer)
        'Implementation of new method.  must take of running output
        'carefull with "solver" leg (to propogate from beginning to end)
        Dim LegBeg, LegEnd, I, K As Integer
        If Flag = 0 Then 'part of solveall
            LegBeg = 1
            LegEnd = NumSolverLegObjs
        Else
            LegBeg = Flag
            LegEnd = Flag
        End If

        For K = LegBeg To LegEnd
            With SolverLegObj(K) 'NOT Leg

                For I = 1 To .NumPipes

                    Dim Pipe As Integer = .PipeIndex(I)

                    ' Every pipe in a leg gets the same leg flow, oriented by the sign of
                    ' PipeIndexSigned.
                    PipeObj(Pipe).OutputFlowPipe = System.Math.Sign(.PipeIndexSigned(I)) * .FlowLeg
                Next I
            End With
        Next K
    End Sub
    ''' <summary>
    ''' TempProfile needs indexes 0 to 6: 0 is the fluid, 6 is ambient, and 1 to 5 are the layer
    ''' nodes. The caller's TempProfile, U_Overall, SumQSumR, hInternalLocal, hExternallocal and a
    ''' zero P1_Fluid are all overwritten.
    ''' </summary>
    Friend Sub CalcWallTemperatureProfile(ByRef Pipe As Integer, ByVal mdot1 As Double,
                                          ByRef T1_Fluid As Double, ByRef P1_Fluid As Double,
                                          ByRef TAmb As Double, ByRef TempProfile() As Double,
                                          ByRef U_Overall As Single, ByRef SumQSumR As Double,
                                          ByRef hInternalLocal As Single,
                                          ByRef hExternallocal As Single, ByRef Updatehexternal As Boolean)
        'This method iterates to find the wall and other layer temperature profile gradient.
        'OUTPUT:
        '1. new temperature profile for point under consideration.
        '2. heat applied to the point for solution used
        '3. information to be used/expanded in algorithm to address
        ' heat into ingoing next point

        'The resistance of each layer is found from the conductivity at the average
        'temperature of the layer, the convective resistances are added, and the
        'profile is recalculated until the profile and the external h converge.

        Dim Ri, Ro, RLayerIn, RLayerOut As Single
        Dim DeltaT1, U_Overall_Previous As Single
        Dim Rij() As Double
        Dim i As Integer
        Dim ConductivityLocal As Single
        Dim TProfilePrevious As Single
        Dim K As Single
        Dim Tx, Denom As Double
        Dim BuriedFactor, BuriedDist As Single
        Dim Counter As Integer
        Dim SumRij As Double
        Dim WallK As Double

        ReDim Rij(6) 'pipe resistance array, 0-5 concentric layers, 6 external to pipe
        K = 0.0001 'Convergence criteria
        Dim MaxIterations As Integer
        MaxIterations = 1000
        ' mdot1 is ByVal, so only the local copy becomes a magnitude.
        mdot1 = System.Math.Abs(mdot1)
        Tx = TAmb

        ' A zero inlet pressure is replaced by the pipe's average pressure and written back
        ' through ByRef.
        If P1_Fluid = 0 Then P1_Fluid = PipeObj(Pipe).OutputPipePressureAverage(-1)
        SumQSumR = 0.0#

        With PipeObj(Pipe)
            If .HTResistance(6).ConductivitySourceType <> GlobalDeclarations.CompCategory Then
                ' This clears the coefficient stored on PipeObj(Pipe), so the reset persists after
                ' this call.
                If Updatehexternal Then .AmbientConvectionCoef = 0 'So that this is a guess.
            End If
            hExternallocal = .AmbientConvectionCoef 'setting an initial guess

            'Main Iteration loop for entire local SEGMENT
            Counter = 0
            ' Denom and U_Overall_Previous start at 1 so the loop runs at least once. After each
            ' pass they hold the relative changes of DeltaT1 and hExternallocal, both tested
            ' against K.
            Denom = 1
            U_Overall_Previous = 1
            DeltaT1 = 1
            Dim X As Single
            ' The loop stops when both relative changes fall under K, or after 1001 passes.
            While Not ((Denom < K And U_Overall_Previous < K) Or Counter > MaxIterations)
                X = hExternallocal
                ' TProfilePrevious holds the previous pass's DeltaT1, not a temperature.
                TProfilePrevious = DeltaT1
                Counter = Counter + 1
                SumRij = 0
                'This is a layer (remember that the film/deposition is at RIJ(1)
                If .HTResistance(1).Applied <> False Then
                    hInternalLocal = hc_internal(Pipe, mdot1, T1_Fluid, P1_Fluid)
                    If hInternalLocal > 0 Then
                        ' SumRij is set, not added, to the inner film resistance. If
                        ' hInternalLocal is not positive, SumRij stays 0.
                        Rij(.HTResistanceOrder(1)) = 1 / hInternalLocal / .HTResistance(.HTResistanceOrder(1)).HTAreaRatio
                        SumRij = Rij(.HTResistanceOrder(1))
                    End If

                End If

                Select Case .ResistanceGeometry
                    Case 0
                        'assume first layer is at D=0
                        Ri = .IDFeet(diaChangeEnum.diaSolverReduced) / 2
                        ' Ro is the inner radius plus the thickness in order slot 2, and only the
                        ' heat-trace flux uses it.
                        Ro = Ri + .HTResistance(.HTResistanceOrder(2))(GlobalDeclarations.diaChangeEnum.diaSolver)
                        RLayerOut = Ri

                        For i = 2 To 5 'there are only 5 layers(starts at i+1).
                            If .HTResistance(.HTResistanceOrder(i)).Applied <> False Then
                                ' WallK is passed to WallConductivity as the layer temperature,
                                ' taken from the two nodes bounding the layer in the last profile.
                                WallK = CommonNumbers.Avg_D(TempProfile(i - 1), TempProfile(i))

                                RLayerIn = RLayerOut
                                ' Layers stack outward, each starting at the previous outer
                                ' radius. A layer without positive thickness adds no resistance.
                                RLayerOut = RLayerOut + .HTResistance(.HTResistanceOrder(i))(GlobalDeclarations.diaChangeEnum.diaSolver)
                                'This occurs frequently enough to be checked before the conductivity
                                'is computed...but it can happen for many other reasons.  Good checkpoint.
                                If RLayerOut > RLayerIn Then
                                    ConductivityLocal = .WallConductivity(.HTResistanceOrder(i), WallK)
                                    If ConductivityLocal > 0 Then
                                        ' This is the cylindrical resistance referenced to the
                                        ' inner radius, Ri / k * ln(rout/rin). Example: Ri = 0.5
                                        ' ft, a layer from 0.5 to 0.6 ft and k = 1 give 0.091,
                                        ' before dividing by the area ratio and design factor.
                                        Rij(.HTResistanceOrder(i)) = Ri / ConductivityLocal * System.Math.Log(RLayerOut / RLayerIn) / .HTResistance(.HTResistanceOrder(i)).HTAreaRatio / .DesignFactorHeatTransfer
                                        SumRij = SumRij + Rij(.HTResistanceOrder(i))
                                    End If
                                End If
                            End If
                        Next i
                        'User can specify TrueBuriedPipe as a choice for buried pipes instead of an ambient convection coefficient
                        'Code "else", will follow any other choice besides TrueBuriedPipe as if the ambient heat is by convection.
                        If .HTResistance(.HTResistanceOrder(6)).Applied <> False Then
                            If .HeatTransferModel = HT.BuriedPipe Then
                                ' The layer-6 Thickness holds the burial depth here, so BuriedDist
                                ' is depth over outer diameter.
                                BuriedDist = Units_Mod.Convert_To_Feet(.PipeSoilDepthUnits) * .HTResistance(.HTResistanceOrder(6)).Thickness / (2 * RLayerOut) 'Distance from pipe surface
                                ' ln(2x + sqrt(4x^2 - 1)) is arccosh(2x), the buried-cylinder
                                ' conduction shape factor. It needs x >= 0.5, meaning a depth of
                                ' at least the outer radius, or the square root gives NaN.
                                ' Example: depth 3 ft and outer radius 0.5 ft give x = 3 and ln(6
                                ' + sqrt(35)) = 2.48.
                                BuriedFactor = CSng(System.Math.Log(2 * BuriedDist + System.Math.Sqrt(4 * BuriedDist ^ 2 - 1)))
                                ConductivityLocal = Units_Mod.Convert_To_Btu_p_hr_ft_R(.ConductivityUnits) * .HTResistance(.HTResistanceOrder(6)).Conductivity 'K natural in Btu/(hr-ft-R)
                                Rij(.HTResistanceOrder(6)) = Ri * BuriedFactor / ConductivityLocal / .HTResistance(.HTResistanceOrder(6)).HTAreaRatio / .DesignFactorHeatTransfer
                                SumRij = SumRij + Rij(.HTResistanceOrder(6))
                            Else
                                ' When updating, hc_external uses Tx, the outer node from the
                                ' previous pass (TAmb on the first pass), so h and the profile
                                ' converge together.
                                If Updatehexternal Then hExternallocal = hc_external(Pipe, Tx, Updatehexternal) Else hExternallocal = .AmbientConvectionCoef * .DesignFactorHeatTransfer 'retrieve last hExternallocal value (should give faster convergence)
                                If hExternallocal > 0 Then
                                    ' Ri / RLayerOut rebases the outer film resistance to the
                                    ' inner area, like the layer terms.
                                    Rij(.HTResistanceOrder(6)) = Ri / RLayerOut / hExternallocal / .HTResistance(.HTResistanceOrder(6)).HTAreaRatio
                                    SumRij = SumRij + Rij(.HTResistanceOrder(6))
                                End If
                            End If
                        End If
                    Case 1 'slab
                        ' Flat layers have no area change, so Ro equals Ri for the heat-trace flux.
                        Ri = .IDFeet(diaChangeEnum.diaSolverReduced) / 2
                        Ro = Ri
                        For i = 2 To 5
                            If .HTResistance(.HTResistanceOrder(i)).Applied <> False Then
                                WallK = CommonNumbers.Avg_D(TempProfile(i - 1), TempProfile(i))

                                ConductivityLocal = .WallConductivity(.HTResistanceOrder(i), WallK)

                                If ConductivityLocal > 0 Then
                                    Rij(.HTResistanceOrder(i)) = .HTResistance(.HTResistanceOrder(i))(diaChangeEnum.diaSolver) / ConductivityLocal / .HTResistance(.HTResistanceOrder(i)).HTAreaRatio / .DesignFactorHeatTransfer
                                    SumRij = SumRij + Rij(.HTResistanceOrder(i))
                                End If
                            End If
                        Next i

                        If .HTResistance(.HTResistanceOrder(6)).Applied <> False Then
                            If .AmbientConvectionCoef > 0 Then
                                ' In slab geometry the stored coefficient is used as is, and
                                ' hc_external is never called.
                                hExternallocal = .AmbientConvectionCoef 'retrieve last hExternallocal value (should give faster convergence)
                                Rij(.HTResistanceOrder(6)) = 1 / .AmbientConvectionCoef / .HTResistance(.HTResistanceOrder(6)).HTAreaRatio / .DesignFactorHeatTransfer
                                SumRij = SumRij + Rij(.HTResistanceOrder(6))
                            End If
                        End If
                End Select
                TempProfile(0) = T1_Fluid 'In convection, B.C. is known
                TempProfile(6) = TAmb 'initial guess

                'Using the heat flux associated with the inner node
                If SumRij > 0 Then

                    U_Overall = CSng(1 / SumRij)
                    If .HeatTransferModel = HT.Convection_HeatFlux And .PipeHeatFluxWithConvection <> 0 Then
                        SumQSumR = .PipeHeatFluxWithConvection / (hExternallocal / .DesignFactorHeatTransfer) / .HTResistance(.HTResistanceOrder(6)).HTAreaRatio

                        'the temperature profile is extrapolated.
                        DeltaT1 = CSng((TAmb - T1_Fluid + SumQSumR) / SumRij)

                        Denom = DeltaT1
                    Else

                        If .HeatTransferModel = HT.Convection_HeatTrace Then
                            Dim SumR As Double = 0
                            ' Only slots 3 to 6 lie between trace and ambient. Multiplying by
                            ' HTAreaRatio removes the area scaling from each.
                            For i = 3 To 6
                                If .HTResistance(.HTResistanceOrder(i)).Applied <> False Then SumR = SumR + Rij(.HTResistanceOrder(i)) * .HTResistance(.HTResistanceOrder(i)).HTAreaRatio
                            Next
                            Dim SegHeatFlux As Single
                            Select Case .TraceType
                                Case TraceTypeEnum.Flux
                                    SegHeatFlux = .PipeHeatFluxWithConvection
                                Case Else
                                    'assume watts trace
                                    Dim TurnsPerLen, Z As Double
                                    Z = .PowerPerLen * Units_Mod.Convert_To_Btu_p_s_ft(.PowerPerLenUnits) / Units_Mod.Convert_To_hrs("seconds")
                                    TurnsPerLen = .NumTurnsPerLen / Units_Mod.Convert_To_Feet(.NumTurnsPerLenUnits)

                                    ' Z * sqrt(1/(2*pi*Ro)^2 + n^2) equals Z * sqrt(1 +
                                    ' (2*pi*Ro*n)^2) / (2*pi*Ro). That is the trace power per pipe
                                    ' length for a helix of n turns per foot, spread over the
                                    ' circumference at Ro. With n = 0 it reduces to Z / (2*pi*Ro).
                                    SegHeatFlux = CSng(Z * System.Math.Sqrt(1 / (2 * Math.PI * Ro) ^ 2 + TurnsPerLen ^ 2))
                            End Select
                            ' Ro / Ri rebases the flux from the outer surface to the inner area
                            ' used by Rij.
                            SumQSumR = SegHeatFlux * (Ro / Ri) * SumR / .DesignFactorHeatTransfer
                            DeltaT1 = CSng((TAmb - T1_Fluid + SumQSumR) / SumRij)
                            ' Here Denom is the gradient for layers beyond slot 2, which carry the
                            ' trace heat. The profile loop reads it before it is overwritten as a
                            ' convergence error, so these two uses must stay in this order.
                            Denom = DeltaT1 - SegHeatFlux * (Ro / Ri)


                        Else

                            SumQSumR = 0
                            DeltaT1 = CSng((TAmb - T1_Fluid + SumQSumR) / SumRij)
                            Denom = DeltaT1 'the temperature profile extrapolated.
                        End If
                    End If

                    'the temperature profile is extrapolated.
                    Dim TProfilePrevRij As Integer = 0
                    ' Each applied layer's node is the last applied node plus gradient times
                    ' resistance, and a skipped layer copies the node before it. Layers 1 and 2
                    ' use DeltaT1 while outer layers use Denom; the two differ only with heat
                    ' trace.
                    For i = 1 To 5
                        If .HTResistance(.HTResistanceOrder(i)).Applied <> False Then
                            If i <= 2 Then
                                TempProfile(i) = TempProfile(TProfilePrevRij) + DeltaT1 * Rij(.HTResistanceOrder(i))
                            Else
                                TempProfile(i) = TempProfile(TProfilePrevRij) + Denom * Rij(.HTResistanceOrder(i))
                            End If
                            TProfilePrevRij = i
                        Else
                            TempProfile(i) = TempProfile(i - 1)
                        End If
                    Next i
                Else
                    'This is wrong if there is a fluid bc on the outside of the pipe...convection.
                    U_Overall = 10000000000.0#
                    ' DeltaT1 = 0 makes the temperature test count as converged on this pass.
                    DeltaT1 = 0
                    For i = 1 To 5

                        If .HTResistance(.HTResistanceOrder(i)).Applied <> False Then
                            TempProfile(i) = T1_Fluid 'don't care about entire temp profile...it is redone in interp section
                        Else
                            TempProfile(i) = TempProfile(i - 1)
                        End If
                    Next i
                End If

                'Note, that the DeltaT CAN actually be negative for "reverse
                ' heat continuations.
                Tx = TempProfile(5)

                'Now compare the change in the T profile and the change in hext.
                'Both are convergent errors.
                'When both go within the convergence criteria, the loop stops.
                If Not DeltaT1 = 0 Then Denom = Math.Abs((DeltaT1 - TProfilePrevious) / DeltaT1) Else Denom = 0

                ' Both tests are relative changes from the previous pass, and a zero value counts
                ' as converged. Example: DeltaT1 going from 20.000 to 20.001 gives 5E-5, under K.
                If Not hExternallocal = 0 Then U_Overall_Previous = Math.Abs((hExternallocal - X) / hExternallocal) Else U_Overall_Previous = 0

            End While
        End With
        ' Non-convergence is only flagged in SolverError, and the outputs keep the last pass's
        ' values.
        If Counter > MaxIterations Then
            'There is an error because can't find a constant wall temp profile input
            SolverError = SolverErrorEnum.PIPE_HEAT_FLUX_ERROR
        End If
    End Sub

End Module
