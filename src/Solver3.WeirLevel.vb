' Computes a weir junction's upstream and downstream liquid levels from the solved leg flows, and
' reports pipes whose diameters fall outside the equivalent-length table range.
' UpdateWeirDownstreamLiqLevel turns the inflow leg's mass flow into a volumetric rate and inverts
' the chosen weir equation for the head over the crest. It then works out the downstream level
' from the outlet leg's pressure balance. If that level ends up above the upstream one, the weir
' is treated as drowned and one shared level is iterated. Both routines write into shared global
' junction objects or the message manager, and the weir routine reads leg flows and pressures the
' solver must already have set.
Option Strict Off
Imports System.Math

Partial Module Solver3

    ''' <summary>
    ''' Returns before writing any level if the junction is not a weir, or if the contracted Francis
    ''' solve fails; in the failure case SolverError is set, but WeirMassFlow and the tank rates
    ''' have already been written.
    ''' </summary>
    Friend Sub UpdateWeirDownstreamLiqLevel(ByVal JctIndex As Int32)
        'updates the weir's (including unit's) downstream liquid level

        Dim WeirFlow As Double, Rin As Double, TotalPressureLoss As Double, ElevA, ElevB, dP, SGin As Single, dQ As Double
        Dim PipeInIndex, DriverJWeirPipeIndex, LegIndexA, DriverJWeirLegIndex As Int32
        Dim HeadLossFactor As Single
        Dim TargetTotalDP As Double
        Dim PhiB As Single, DeltaPressureA, DeltaPressureB As Single
        ' Despite their names, FlowWeir holds the head over the crest in feet, and dPfriction
        ' holds the Newton or secant slope.
        Dim FlowA, FlowB, FlowGuess As Single, dPfriction As Double, FlowWeir As Double, FlowWeirSeg As Double
        Dim TotalDeltaPressure As Double
        Dim TankZA, TankZBin, TankZ, TankZKeep, TankZNew As Single, TankZB As Double
        Dim NumberIterations, MaxIterations As Int32
        With GlobalDeclarations.JctObj(JctIndex)
            If .JctType <> JunctionTypeEnum.Weir Then Exit Sub
            ' ElevA and ElevB keep the levels from before this call, so the drowned-weir balance
            ' below uses these old values, not the ones recomputed here.
            ElevA = .JWeir.LiquidUpElevationFt 'weir elev
            ElevB = .JWeir.LiquidDownElevationFt
            ' PipeIndex(1) is taken as the inlet pipe and PipeIndex(2) as the outlet; the leg that
            ' holds the inlet supplies the mass flow.
            PipeInIndex = GlobalDeclarations.JctObj(JctIndex).PipeIndex(1)
            LegIndexA = GlobalDeclarations.PipeObj(PipeInIndex).PipeInWhichLeg
            dQ = SolveMod.SolverLegObj(LegIndexA).FlowLeg
            SGin = SolveMod.GetRhoAtJct(JctIndex, PipeInIndex)
            ' Mass flow divided by the density at the junction gives the volumetric rate that the
            ' weir equations invert.
            Rin = dQ / SGin
            .JWeir.WeirMassFlow = dQ
            .JWeir.UpstreamTankMassAccRate = 0.0# 'not valid in Solve weir
            .JWeir.DownstreamTankMassAccRate = 0.0#
            ' Zero or reverse flow gives no head, so the upstream level falls to crest height.
            If dQ > 0.0# Then
                If .JWeir.WeirType = GlobalDeclarations.WeirTypeEnum.RectangularSharp Then
                    Select Case .JWeir.WeirEquation
                        ' KindsvaterCarter has no branch, so FlowWeir keeps its default zero and
                        ' the upstream level sits at the crest.
                        Case GlobalDeclarations.WeirEquationEnum.KindsvaterCarter
                        Case GlobalDeclarations.WeirEquationEnum.Francis
                            If .JWeir.NumContractions = 0 Then
                                ' Inverts Q = C·L·H^1.5 for H; for example Q = 10, C = 3.33 and L
                                ' = 2 give H = 1.5015^(2/3) ≈ 1.31.
                                FlowWeir = (Rin / .JWeir.DischargeCoeff / .JWeir.NotchWidthFt) ^ (2.0# / 3.0#)
                            Else
                                'first calc flow for no contractions
                                WeirFlow = 1.332 * .JWeir.NotchWidthFt * (6.0F * .JWeir.NotchWidthFt / .JWeir.NumContractions) ^ 1.5
                                ' 1.332·L·(6L/n)^1.5 is the peak of C·(L − 0.1·n·H)·H^1.5, reached
                                ' at H = 6L/n and evaluated with C = 3.33; a larger Rin has no
                                ' root, so the solve stops with an error.
                                If Rin > WeirFlow Then
                                    SolveMod.SolverError = SolveMod.SolverErrorEnum.WEIR_ITERATION_ERROR
                                    Exit Sub
                                Else
                                    MaxIterations = 100
                                    NumberIterations = 0
                                    ' The tolerance applies to the flow residual, not to the head.
                                    TargetTotalDP = 0.0000001
                                    FlowWeir = (Rin / .JWeir.DischargeCoeff / .JWeir.NotchWidthFt) ^ (2.0# / 3.0#)
                                    Do
                                        NumberIterations = NumberIterations + 1
                                        'resort to Newton's Method of iteration to refine the solution
                                        FlowWeirSeg = .JWeir.DischargeCoeff * (.JWeir.NotchWidthFt - 0.1 * .JWeir.NumContractions * FlowWeir) * FlowWeir ^ 1.5
                                        If FlowWeir > 0.0# Then
                                            ' This is the analytic derivative of C·L·H^1.5 −
                                            ' 0.1·C·n·H^2.5, giving 1.5·C·L·√H − 0.25·C·n·H^1.5.
                                            dPfriction = 1.5 * .JWeir.DischargeCoeff * .JWeir.NotchWidthFt * CommonNumbers.Sqrt(FlowWeir) - 0.25 * .JWeir.DischargeCoeff * .JWeir.NumContractions * (FlowWeir ^ 1.5)
                                        Else
                                            ' For a non-positive head, a unit slope keeps the
                                            ' Newton step finite.
                                            dPfriction = 1.0#
                                        End If
                                        TotalDeltaPressure = Rin - FlowWeirSeg
                                        If Abs(TotalDeltaPressure) < TargetTotalDP Then
                                            Exit Do
                                        Else
                                            FlowWeir = FlowWeir + TotalDeltaPressure / dPfriction
                                        End If
                                    Loop Until NumberIterations > MaxIterations
                                    ' More than 100 steps without meeting the tolerance flags the
                                    ' solver error and returns before any level is written.
                                    If NumberIterations > MaxIterations Then
                                        SolveMod.SolverError = SolveMod.SolverErrorEnum.WEIR_ITERATION_ERROR
                                        Exit Sub
                                    End If
                                End If
                            End If
                    End Select
                ElseIf .JWeir.WeirType = GlobalDeclarations.WeirTypeEnum.VNotchSharp Then
                    ' This is the factor k in Q = k·H^2.5 for a sharp V-notch,
                    ' C·(8/15)·√(2g)·tan(θ/2), with the angle converted from degrees to radians.
                    HeadLossFactor = .JWeir.DischargeCoeff * 0.5333333333333333 * CommonNumbers.Sqrt(2.0F * SolveMod.G) * Math.Tan(.JWeir.VNotchAngle / 2.0F * Units_Mod.Convert_From_DegreesAngle("radians"))
                    ' The exponent 0.4 = 1/2.5 inverts the V-notch law.
                    FlowWeir = (Rin / HeadLossFactor) ^ 0.4
                ElseIf .JWeir.WeirType = GlobalDeclarations.WeirTypeEnum.Cipolletti Then
                    ' Cipolletti uses the same inversion as the uncontracted rectangular weir.
                    FlowWeir = (Rin / .JWeir.DischargeCoeff / .JWeir.NotchWidthFt) ^ (2.0# / 3.0#)
                End If
            Else
                FlowWeir = 0.0#
                FlowWeirSeg = 0.0#
            End If
            ' DistToNotchUpstreamFt places the crest above the upstream area bottom, so head plus
            ' that distance gives the liquid height.
            .JWeir.LiquidUpHeightFt = FlowWeir + .JWeir.DistToNotchUpstreamFt
            .JWeir.LiquidUpElevationFt = .JWeir.LiquidUpHeightFt + .JWeir.UpAreaBottomElevationFt
            TankZB = 0.0#
            If .JWeir.UseDownstreamAreaData >= 0 Then
                DriverJWeirPipeIndex = .PipeIndex(2)
                DriverJWeirLegIndex = GlobalDeclarations.PipeObj(DriverJWeirPipeIndex).PipeInWhichLeg
                ' This is the hydrostatic term for downstream liquid above the outlet pipe, taken
                ' from the level stored before this call, so the result depends on the previous
                ' pass.
                dP = (GlobalDeclarations.JctObj(JctIndex).JWeir.LiquidDownElevationFt - GlobalDeclarations.JctObj(JctIndex).JWeir.PipeElevFt(2, False)) * .JWeir.TankDensity * SolveMod.G * 0.0002158399718807119
                ' A leg index of zero or less means the outlet pipe has no solved leg, so the
                ' downstream level is zeroed.
                If DriverJWeirLegIndex > 0 Then
                    With SolveMod.SolverLegObj(DriverJWeirLegIndex)
                        ' This is the pressure the pool must supply at the outlet: leg friction
                        ' R·Q² plus the far junction's stagnation pressure, minus the leg's
                        ' hydrostatic change, plus dP, minus the pool's surface pressure.
                        TotalPressureLoss = .RLeg * .FlowLeg ^ 2 + GlobalDeclarations.JctObj(.LastJctIndex).OutputPressureStag - .LegDP_Hydro + dP - GlobalDeclarations.JctObj(JctIndex).JWeir.SurfacePressureSolver
                    End With
                    ' Dividing by density and the same G·constant product used for dP turns the
                    ' pressure back into a liquid depth above the outlet pipe.
                    TankZB = TotalPressureLoss / .JWeir.TankDensity / (SolveMod.G * 0.0002158399718807119) 'includes hydrostatic press consistent w/ friction
                    ' A negative depth is clamped, so the pool never sits below the outlet pipe
                    ' elevation.
                    If TankZB < 0 Then
                        TankZB = 0.0#
                    End If
                    .JWeir.LiquidDownElevationFt = TankZB + .JWeir.PipeElevFt(2, False)
                    .JWeir.LiquidDownHeightFt = .JWeir.LiquidDownElevationFt - .JWeir.DownAreaBottomElevationFt
                Else
                    .JWeir.LiquidDownElevationFt = 0.0#
                    .JWeir.LiquidDownHeightFt = 0.0#
                End If
            Else
                .JWeir.LiquidDownElevationFt = 0.0#
                .JWeir.LiquidDownHeightFt = 0.0#
            End If
            If .JWeir.UseDownstreamAreaData >= 0 Then
                ' A downstream level above the upstream one means a drowned weir; both sides are
                ' then solved for one shared level at which the inflow and outflow leg flows
                ' match.
                If .JWeir.LiquidDownElevationFt > .JWeir.LiquidUpElevationFt Then
                    TankZA = .JWeir.LiquidUpElevationFt
                    TankZBin = .JWeir.LiquidDownElevationFt
                    TankZ = (TankZA + TankZBin) / 2.0F
                    PhiB = .JWeir.TankDensity * (SolveMod.G * 0.0069444438888889 / 32.17404)
                    FlowGuess = SolveMod.SolverLegObj(LegIndexA).FlowLeg
                    With SolveMod.SolverLegObj(LegIndexA)
                        ' The elevation term is folded in here, so DeltaPressureA − Z·PhiB equals
                        ' the leg A driving pressure at level Z used in the loop.
                        DeltaPressureA = GlobalDeclarations.JctObj(.FirstJctIndex).OutputPressureStag + .LegDP_Hydro - GlobalDeclarations.JctObj(JctIndex).JWeir.SurfacePressureSolver + ElevA * PhiB
                    End With
                    With SolveMod.SolverLegObj(DriverJWeirLegIndex)
                        DeltaPressureB = GlobalDeclarations.JctObj(.LastJctIndex).OutputPressureStag + .LegDP_Hydro - GlobalDeclarations.JctObj(JctIndex).JWeir.SurfacePressureSolver - ElevB * PhiB
                    End With
                    ' This starting level solves (ΔPA − Z·Φ)/R_A = (ΔPB + Z·Φ)/R_B, giving equal
                    ' unclamped squared flows, and it is kept as the fallback; for example R_A =
                    ' R_B = 1, ΔPA = 10, ΔPB = 2 and Φ = 1 give Z = 4, where both sides equal 6.
                    TankZKeep = (SolveMod.SolverLegObj(DriverJWeirLegIndex).RLeg * DeltaPressureA - SolveMod.SolverLegObj(LegIndexA).RLeg * DeltaPressureB) / ((SolveMod.SolverLegObj(LegIndexA).RLeg + SolveMod.SolverLegObj(DriverJWeirLegIndex).RLeg) * PhiB)
                    TankZ = TankZKeep
                    MaxIterations = 100
                    NumberIterations = 0
                    TargetTotalDP = 0.0001
                    Do
                        NumberIterations = NumberIterations + 1
                        TotalPressureLoss = (TankZ - ElevA) * PhiB
                        With SolveMod.SolverLegObj(LegIndexA)
                            If .RLeg > 0.0# Then
                                ' Q² = ΔP/R, and a pool above ElevA pushes back on the inflow; if
                                ' RLeg is not positive, FlowA keeps its previous value.
                                FlowA = (GlobalDeclarations.JctObj(.FirstJctIndex).OutputPressureStag + .LegDP_Hydro - GlobalDeclarations.JctObj(JctIndex).JWeir.SurfacePressureSolver - TotalPressureLoss) / .RLeg
                                If FlowA > 0 Then
                                    ' A negative driving pressure is clamped to zero flow rather
                                    ' than given a sign.
                                    FlowA = Sqrt(FlowA)
                                Else
                                    FlowA = 0.0
                                End If
                            End If
                        End With
                        TotalPressureLoss = (TankZ - ElevB) * PhiB
                        With SolveMod.SolverLegObj(DriverJWeirLegIndex)
                            If .RLeg > 0.0# Then
                                ' Outflow grows as the pool rises above ElevB, the opposite sign
                                ' to the leg A term.
                                FlowB = (GlobalDeclarations.JctObj(.LastJctIndex).OutputPressureStag + .LegDP_Hydro - GlobalDeclarations.JctObj(JctIndex).JWeir.SurfacePressureSolver + TotalPressureLoss) / .RLeg
                                If FlowB > 0.0# Then
                                    FlowB = Sqrt(Abs(FlowB))
                                Else
                                    FlowB = 0.0#
                                End If
                            End If
                        End With
                        TotalDeltaPressure = FlowB - FlowA
                        ' Convergence is reached on a tolerance of 1e-4 relative to FlowB, or 1e-4
                        ' absolute, whichever is met first.
                        If Abs(TotalDeltaPressure) < FlowB * TargetTotalDP Or Abs(TotalDeltaPressure) < TargetTotalDP Then
                            Exit Do
                        Else
                            If (TankZ - TankZBin) <> 0.0# Then
                                ' This secant slope uses FlowB alone; on the first pass FlowGuess
                                ' is leg A's solved flow and TankZBin the downstream level from
                                ' above.
                                dPfriction = (FlowB - FlowGuess) / (TankZ - TankZBin)
                            Else
                                dPfriction = 1.0#
                            End If
                            If dPfriction <> 0.0# Then
                                ' Only half of the secant correction is applied on each pass.
                                TankZNew = TankZ - TotalDeltaPressure / dPfriction * 0.5
                            Else
                                TankZNew = TankZ * 0.95
                            End If
                            ' A step that would drop the level below the crest (upstream bottom
                            ' plus notch distance) is replaced by a 5% cut of the current level.
                            If TankZNew < .JWeir.UpAreaBottomElevationFt + .JWeir.DistToNotchUpstreamFt Then
                                TankZNew = TankZ * 0.95
                            End If
                        End If
                        FlowGuess = FlowB
                        TankZBin = TankZ
                        TankZ = TankZNew
                    Loop Until NumberIterations > MaxIterations
                    ' If iteration does not converge, the level falls back to the linear estimate
                    ' TankZKeep.
                    If NumberIterations > MaxIterations Then
                        TankZ = TankZKeep
                    End If
                    .JWeir.LiquidDownElevationFt = TankZ
                    .JWeir.LiquidDownHeightFt = .JWeir.LiquidDownElevationFt - .JWeir.DownAreaBottomElevationFt
                    ' When drowned, both sides share one level, and each height is measured from
                    ' its own area bottom.
                    .JWeir.LiquidUpElevationFt = .JWeir.LiquidDownElevationFt
                    .JWeir.LiquidUpHeightFt = .JWeir.LiquidUpElevationFt - .JWeir.UpAreaBottomElevationFt
                End If
            End If
            ' This runs on every path that did not return early, after all levels are final.
            .JWeir.UpdatePipeDepthData()
        End With
    End Sub

    ''' <summary>
    ''' Counts pipes that show equivalent lengths, have at least one equivalent-length type and have
    ''' a solver inside diameter outside 1 to 12 inches, then issues a single message for the whole
    ''' set.
    ''' </summary>
    Friend Sub CheckEqLengthRange()
        Dim I As Int32, BadOut As Int32 = 0, KeepFirst As Int32 = 0

        For I = 1 To GlobalDeclarations.MaxPipeIndex
            With GlobalDeclarations.PipeObj(I)
                If .ShowEquivalentLengths Then
                    If .NumberOfEquivLengthTypes > 0 Then
                        ' IDFeet times 12 gives inches: 0.5 ft is 6 in and passes, 1.25 ft is 15
                        ' in and fails, and exactly 1 or 12 counts as in range.
                        If .IDFeet(GlobalDeclarations.diaChangeEnum.diaSolver) * 12.0# < 1.0# Or .IDFeet(GlobalDeclarations.diaChangeEnum.diaSolver) * 12.0# > 12.0# Then
                            BadOut = BadOut + 1
                            ' Only the lowest-index offending pipe is kept for the message.
                            If BadOut = 1 Then KeepFirst = I
                        End If
                    End If
                End If

            End With
        Next
        If BadOut > 0 Then
            Dim BadPipes As New List(Of String)
            If BadOut = 1 Then
                BadPipes.Add(GlobalDeclarations.PipeObj(KeepFirst).NumberAndName(True, 1, False))
            Else
                BadPipes.Add(GlobalDeclarations.PipeObj(KeepFirst).NumberAndName(True, 1, False))
                ' For example, three offending pipes give the first pipe's name followed by "2"
                ' for the others.
                BadPipes.Add(CStr(BadOut - 1))
            End If
            GlobalDeclarations.MessageManager.addMessage(MessageMgr.messageTypeEnum.PipeOutNFPAEquivLenTableRange, BadPipes, -1, False)
        End If
    End Sub

End Module
