Option Strict Off
Option Explicit On

Partial Module Solver3
    ''' <summary>
    ''' Converts the junction's current transient parameter into the same units or ratio as its
    ''' transient table, then reads the table backwards to find the time at which that value occurs.
    ''' </summary>
    Friend Function GetEventStartTime(ByRef JctIndex As Integer, ByRef EventIndex As Integer) As Single
        'UPGRADE_NOTE: SDiff was upgraded to SDiff_Renamed.
        Dim SDiff_Renamed As Double
        Dim OK As Boolean
        Dim CurrentIndex As Integer
        Dim ThisJct As JunctionCommon
        Dim StartTime As Single

        OK = False
        ThisJct = JctObj(JctIndex)

        With ThisJct
            ' Types with nothing to apply leave SDiff_Renamed at 0, so the lookup is done for a
            ' value of 0.
            Select Case .JctType
                Case JctTypeEnum.jTpFHGLKnown
                    SDiff_Renamed = .JBranch.BoundaryFlowSolver
                    ' A PctDependentValues of 0 means the table holds absolute values. Otherwise
                    ' the current value is divided by its steady value to give a ratio, e.g. 50
                    ' over a steady 200 gives 0.25.
                    If .JBranch.PctDependentValues = 0 Then
                        ' Mass flow is compared as volumetric flow, so the solver flow is divided
                        ' by density.
                        If .JBranch.BoundaryFlowType = GlobalDeclarations.BoundaryFlowEnum.BoundMassFlow Then
                            'Must divide by density
                            SDiff_Renamed = SDiff_Renamed / .rho
                        End If
                    Else
                        'Must divide by steady state flow
                        SDiff_Renamed = SDiff_Renamed / .JBranch.SteadyFlow
                    End If

                Case JctTypeEnum.jTpCheckValve
                    'nothing to apply here

                Case JctTypeEnum.jTpSource
                    SDiff_Renamed = .JFlowKnown.FlowSolver
                    If .JFlowKnown.PctDependentValues = 0 Then
                        If .JFlowKnown.FlowType = BoundaryFlowEnum.BoundMassFlow Then 'If mass flow, must divide by density.
                            SDiff_Renamed = SDiff_Renamed / .rho
                        End If
                    Else
                        ' The percent comparison uses steady flow scaled by the slurry multiplier,
                        ' e.g. 30 over 20 × 1.5 gives 1.0.
                        SDiff_Renamed = .JFlowKnown.FlowSolver / (.JFlowKnown.SteadyFlow * .JFlowKnown.SlurryFlowMultiplier)
                    End If

                Case JctTypeEnum.jTpHandValve
                    Select Case .JValve.LossType
                        Case ValveLossEnum.vlCV
                            ' Cv is scaled by the square root of DesignFactor before comparison,
                            ' e.g. Cv 10 with DesignFactor 4 gives 20.
                            If .JValve.PctDependentValues = 0.0 Then
                                SDiff_Renamed = .JValve.LastCv * (.DesignFactor ^ 0.5)
                            ElseIf .JValve.PctDependentValues = 1 Then
                                SDiff_Renamed = .JValve.LastCv * (.DesignFactor ^ 0.5) / .JValve.SteadyCv
                            Else
                                ' Any PctDependentValues other than 0 or 1 maps the current Cv
                                ' back to percent open on the valve's curve, and dividing by 100
                                ' turns it into a fraction.
                                SDiff_Renamed = .JValve.GetOpenPctFromCV(.JValve.LastCv, False) * (.DesignFactor ^ 0.5) / 100
                            End If
                        Case ValveLossEnum.vlKV
                            If .JValve.PctDependentValues = 0.0 Then
                                SDiff_Renamed = .JValve.LastKv * (.DesignFactor ^ 0.5)
                            ElseIf .JValve.PctDependentValues = 1 Then
                                SDiff_Renamed = .JValve.LastKv * (.DesignFactor ^ 0.5) / .JValve.SteadyKv
                            Else
                                ' Same as the Cv branch, with LastKv passed to GetOpenPctFromCV.
                                SDiff_Renamed = .JValve.GetOpenPctFromCV(.JValve.LastKv, False) * (.DesignFactor ^ 0.5) / 100
                            End If
                        Case ValveLossEnum.vlK
                            If .JValve.PctDependentValues = 0.0 Then 'if entered properly
                                SDiff_Renamed = .JValve.LastCv * (.DesignFactor ^ 0.5)
                            Else
                                SDiff_Renamed = .JValve.LastCv * (.DesignFactor ^ 0.5) / .JValve.SteadyCv
                            End If
                            ' Only the K loss type sets OK before the lookup, and OK is passed
                            ' into GetInterpolatedXValueFromY.
                            OK = True
                            ' A zero Cv is looked up as -1 instead of being converted to K.
                            If SDiff_Renamed = 0.0 Then
                                SDiff_Renamed = -1
                            Else
                                ' A nonzero scaled Cv is converted to K using the valve's first
                                ' pipe.
                                SDiff_Renamed = K_From_Cv_Fathom(.PipeIndex(1), CSng(SDiff_Renamed))
                            End If
                    End Select

                Case JctTypeEnum.jTpControlValve
                    ' A nonzero TransientParameter_Cv means the table holds Cv, so LastCv is used
                    ' directly; otherwise the parameter depends on the valve type.
                    If .JControlValve.TransientParameter_Cv = 0 Then 'not CV
                        Select Case .JControlValve.ValveType
                            Case ControlValveEnum.FlowControlValve
                                If (.JControlValve.PctDependentValues = 0) And (.JControlValve.TransientParameter_Cv = 0) Then
                                    SDiff_Renamed = .JControlValve.LastFlow
                                    If .JControlValve.ControlType = BoundaryFlowEnum.BoundMassFlow Then
                                        'Must divide by density
                                        SDiff_Renamed = SDiff_Renamed / .rho
                                    End If
                                Else
                                    SDiff_Renamed = .JControlValve.LastFlow / .JControlValve.FlowControlSolver
                                End If
                            Case ControlValveEnum.PressureControlValve
                                If .JControlValve.PctDependentValues = 0 Then
                                    SDiff_Renamed = .JControlValve.LastPressure
                                    If .JControlValve.ControlType = BoundaryFlowEnum.BoundMassFlow Then
                                        SDiff_Renamed = SDiff_Renamed / (.rho * 0.0069444438888889)
                                    End If
                                Else
                                    ' Percent mode divides by the solver target pressure, e.g. 80
                                    ' over 100 gives 0.8.
                                    SDiff_Renamed = .JControlValve.LastPressure / .JControlValve.PressureControlSolver
                                End If
                            Case ControlValveEnum.DP_JunctionControlValve
                                If .JControlValve.PctDependentValues = 0 Then
                                    SDiff_Renamed = .JControlValve.LastPressure
                                    ' For mass-based control, the pressure less ambient at the
                                    ' downstream elevation is turned into head and the elevation
                                    ' is added. A zero G uses a single fixed factor in place of G
                                    ' times the other factor.
                                    Dim AmbP As Single = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, .JctElevation(JunctionPressureLocationEnum.DwnStrm), 0)
                                    If .JControlValve.ControlType = BoundaryFlowEnum.BoundMassFlow Then
                                        If SolveMod.G <> 0.0# Then
                                            SDiff_Renamed = (SDiff_Renamed - AmbP) / (.rho * SolveMod.G * 0.0002158399718807119) + .JctElevation(JunctionPressureLocationEnum.DwnStrm)
                                        Else
                                            SDiff_Renamed = (SDiff_Renamed - AmbP) / (.rho * 0.0069444438888889) + .JctElevation(JunctionPressureLocationEnum.DwnStrm)
                                        End If
                                    End If
                                Else
                                    SDiff_Renamed = .JControlValve.LastPressure / .JControlValve.PressureControlSolver
                                End If
                            Case ControlValveEnum.DP_JunctionControlValveUpstream
                                If .JControlValve.PctDependentValues = 0 Then
                                    SDiff_Renamed = .JControlValve.LastPressure
                                    ' Same conversion as the downstream case, taken at the
                                    ' upstream elevation.
                                    Dim AmbP As Single = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, .JctElevation(JunctionPressureLocationEnum.UpStrm), 0)
                                    If .JControlValve.ControlType = BoundaryFlowEnum.BoundMassFlow Then
                                        If SolveMod.G <> 0.0# Then
                                            SDiff_Renamed = (SDiff_Renamed - AmbP) / (.rho * SolveMod.G * 0.0002158399718807119) + .JctElevation(JunctionPressureLocationEnum.UpStrm)
                                        Else
                                            SDiff_Renamed = (SDiff_Renamed - AmbP) / (.rho * 0.0069444438888889) + .JctElevation(JunctionPressureLocationEnum.UpStrm)
                                        End If
                                    End If
                                Else
                                    SDiff_Renamed = .JControlValve.LastPressure / .JControlValve.PressureControlSolver
                                End If
                        End Select
                    Else
                        SDiff_Renamed = .JControlValve.LastCv
                    End If

                Case JctTypeEnum.jTpPump
                    If .JPump.PumpType = PumpTypeEnum.PumpCentrifugal Then
                        ' A pressure-controlling pump that is not controlling the transient
                        ' returns 0 at once and skips the table lookup.
                        If (.JPump.IsControlDischargePressurePump Or .JPump.IsControlSuctionPressurePump) And (.JPump.PumpIsControllingTransient = False) Then 'Not controlling; output zero
                            GetEventStartTime = 0 'put zero in to set parameter
                            Exit Function
                        Else
                            Select Case .JPump.ControlType
                                Case PumpControlEnum.PmCntrlTCH
                                    If .JPump.PctDependentValues = 0 Then
                                        SDiff_Renamed = .JPump.SpeedSolver
                                    Else
                                        SDiff_Renamed = .JPump.SpeedSolver / .JPump.SteadySpeed
                                    End If
                                Case PumpControlEnum.PmCntrlDP
                                    If .JPump.PctDependentValues = 0 Then
                                        SDiff_Renamed = .JPump.DischargePressureSolver
                                    Else
                                        SDiff_Renamed = .JPump.DischargePressureSolver / .JPump.SteadyPressureDownstream
                                    End If
                                Case PumpControlEnum.PmCntrlDH
                                    SDiff_Renamed = .JPump.DischargePressureSolver
                                    Dim AmbP As Single = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, .JctElevation(JunctionPressureLocationEnum.DwnStrm), 0)
                                    If .JPump.PctDependentValues = 0 Then
                                        If SolveMod.G <> 0.0# Then
                                            SDiff_Renamed = (SDiff_Renamed - AmbP) / (.rho * SolveMod.G * 0.0002158399718807119) + .JctElevation(JunctionPressureLocationEnum.DwnStrm)
                                        Else
                                            SDiff_Renamed = (SDiff_Renamed - AmbP) / (.rho * 0.0069444438888889) + .JctElevation(JunctionPressureLocationEnum.DwnStrm)
                                        End If
                                    Else
                                        ' In percent mode the current head is divided by the
                                        ' steady head and multiplied by 100, e.g. 90 over 120
                                        ' gives 75. This branch uses the fixed factor whatever the
                                        ' value of G.
                                        SDiff_Renamed = ((SDiff_Renamed - AmbP) / (.rho * 0.0069444438888889) + .JctElevation(JunctionPressureLocationEnum.DwnStrm)) / ((.JPump.SteadyPressureDownstream - AmbP) / (.rho * 0.0069444438888889) + .JctElevation(JunctionPressureLocationEnum.DwnStrm)) * 100
                                    End If
                                Case PumpControlEnum.PmCntrlFTCH
                                    SDiff_Renamed = .JPump.PumpFlowSolver
                                    If .JPump.PctDependentValues = 0 Then
                                        'Must divide by density
                                        SDiff_Renamed = SDiff_Renamed / .rho
                                    Else
                                        SDiff_Renamed = SDiff_Renamed / (.JPump.SteadyFlowOnePump * .JPump.SlurryFlowMultiplier)
                                    End If
                                Case PumpControlEnum.PmCntrlFLOW
                                    If .JPump.PctDependentValues = 0 Then
                                        SDiff_Renamed = .JPump.PumpFlowSolver
                                    Else
                                        SDiff_Renamed = .JPump.PumpFlowSolver / (.JPump.SteadyFlowOnePump * .JPump.SlurryFlowMultiplier)
                                    End If
                                Case PumpControlEnum.PmCntrlSP
                                    If .JPump.PctDependentValues = 0 Then
                                        SDiff_Renamed = .JPump.SuctionPressureSolver
                                    Else
                                        SDiff_Renamed = .JPump.SuctionPressureSolver / .JPump.SteadyPressureUpstream
                                    End If
                                Case PumpControlEnum.PmCntrlSH
                                    SDiff_Renamed = .JPump.SuctionPressureSolver
                                    Dim AmbP As Single = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, .JctElevation(JunctionPressureLocationEnum.UpStrm), 0)
                                    If .JPump.PctDependentValues = 0 Then
                                        If SolveMod.G <> 0.0# Then
                                            SDiff_Renamed = (SDiff_Renamed - AmbP) / (.rho * SolveMod.G * 0.0002158399718807119) + .JctElevation(JunctionPressureLocationEnum.UpStrm)
                                        Else
                                            SDiff_Renamed = (SDiff_Renamed - AmbP) / (.rho * 0.0069444438888889) + .JctElevation(JunctionPressureLocationEnum.UpStrm)
                                        End If
                                    Else
                                        SDiff_Renamed = ((SDiff_Renamed - AmbP) / (.rho * 0.0069444438888889) + .JctElevation(JunctionPressureLocationEnum.UpStrm)) / ((.JPump.SteadyPressureUpstream - AmbP) / (.rho * 0.0069444438888889) + .JctElevation(JunctionPressureLocationEnum.UpStrm)) * 100
                                    End If
                            End Select
                        End If
                    Else
                        'PD Pump
                        SDiff_Renamed = .JPump.PumpFlowSolver
                        If .JPump.PctDependentValues = 0 Then
                            If .JPump.PumpType = PumpTypeEnum.PumpPositiveDisp Then
                                ' Only a positive displacement pump with PD_FlowrateType 0 divides
                                ' by density; other non-centrifugal types use the solver flow as
                                ' it is.
                                If .JPump.PD_FlowrateType = 0 Then
                                    'Must divide by density
                                    SDiff_Renamed = SDiff_Renamed / .rho
                                End If
                            End If
                        Else
                            ' Percent mode here divides by steady flow without the slurry
                            ' multiplier used for centrifugal pumps.
                            SDiff_Renamed = SDiff_Renamed / (.JPump.SteadyFlowOnePump)
                        End If
                    End If

                Case JctTypeEnum.jTpPressureKnown
                    If .JPresKnown.PctDependentValues = 0 Then
                        SDiff_Renamed = .JPresKnown.LastPressure
                    Else
                        SDiff_Renamed = .JPresKnown.LastPressure / .JPresKnown.PressureSolver
                    End If
                Case JctTypeEnum.jTpRVN
                    'DO NOTHING
                Case JctTypeEnum.jTpReservoir
                    With .JTank
                        Select Case .TransientModel
                            Case TransientTankEnum.TankTransLiqLevel
                                If .PctDependentValues = 0 Then
                                    SDiff_Renamed = .LiquidElevationFt(LiqLevelEnum.LiqLevelInitial)
                                Else
                                    ' Percent mode divides the initial liquid elevation by the
                                    ' steady elevation, e.g. 45 over 50 gives 0.9.
                                    SDiff_Renamed = .LiquidElevationFt(LiqLevelEnum.LiqLevelInitial) / .LiquidElevationSteady
                                End If
                            ' Gas pressure models use the surface pressure as it is, with no
                            ' percent scaling.
                            Case TransientTankEnum.TankTransGasPressure, TransientTankEnum.TankTransIsentropic
                                SDiff_Renamed = .SurfacePressureSolver
                        End Select
                    End With
                Case JctTypeEnum.jTpSpray
                    If .JSpray.PctDependentValues = 0 Then
                        SDiff_Renamed = .JSpray.LastCdA
                    Else
                        SDiff_Renamed = .JSpray.LastCdA / .JSpray.SteadyCdA
                    End If
                Case JctTypeEnum.jTpStartPoint
                    'DO NOTHING
                Case JctTypeEnum.jTpAnalysisEnd
                    'DO NOTHING
                Case JctTypeEnum.jTpThermalMix
                    'DO NOTHING
                Case JctTypeEnum.jTpHeatExchanger
                    'DO NOTHING
                Case JctTypeEnum.jTpHoldCharlieTransvalve
                    'DO NOTHING
                Case JctTypeEnum.jTpGADValve
                    'DO NOTHING
                Case JctTypeEnum.jTpCentGADValve
                    'DO NOTHING
                Case JctTypeEnum.jTpFHGLKnown2PhaseMix
                    'DO NOTHING
                Case JctTypeEnum.jTpFHGLKnown3PhaseMix
                    'DO NOTHING
            End Select

            ' EventIndex selects table 0, 1 or 2; any other index leaves the start time at 0.
            Select Case EventIndex
                Case 0
                    StartTime = .TransientData0.GetInterpolatedXValueFromY(CSng(SDiff_Renamed), 1, True, 0, OK)
                Case 1
                    StartTime = .TransientData1.GetInterpolatedXValueFromY(CSng(SDiff_Renamed), 1, True, 0, OK)
                Case 2
                    StartTime = .TransientData2.GetInterpolatedXValueFromY(CSng(SDiff_Renamed), 1, True, 0, OK)
            End Select

            If ThisJct.JctType = JctTypeEnum.jTpControlValve Then 'not CV needs to return negative values for slam point detection
                ' A negative start time is clamped to 0 only when the table holds Cv.
                If ThisJct.JControlValve.TransientParameter_Cv = 1 And StartTime < 0.0 Then StartTime = 0.0
            End If
        End With

        GetEventStartTime = StartTime
    End Function

    ''' <summary>
    ''' Finds the speed ratio at which the pump's pressure difference, at the current pipe flow,
    ''' equals the control target. It brackets the target and interpolates once a result on each
    ''' side is known, and returns the last trial speed.
    ''' </summary>
    Friend Function CalcCtrlPumpSpeed(ByRef JctIndex As Integer, Optional ByRef SolverMode As Integer = 0) As Single

        'Use secant method to solve implicitly for discharge pressure.  (similar to the secant in
        'Solve.vb but not the same.)
        'Also similar to the method used in the PumpSpeedSet for the speed solver.

        'Jan. 2006: Added SolverMode to indicate that we want to make
        'the current DP at current speed into the solver's output flow.
        '          SolverMode = 0  Current action
        '          SolverMode = 1  DP target value to go in PumpFlow

        Dim DP_Target As Single 'detects control goal stored in a tech change target
        Dim DP_Prev As Single 'total DP developed from the control goal at the last speed tested
        Dim DP_Current As Single 'total DP developed from control goal at current speed
        Dim K_dP As Single
        Dim PipeX As Integer
        Dim QA As Double 'to simulate side flow, must do at solver flow
        Dim iter As Integer
        Dim c_target As Single
        Dim c_max As Integer
        Dim Speed_Prev As Single
        Dim RelativeTolerance As Single

        Dim LowestSpeedPossible As Single 'smallest speed value that still gives positive discharge pressure
        Dim HighestSpeedPossible As Single 'largest speed value that still gives positive discharge pressure
        Dim InfinityValue As Single
        Dim DP_LowestSpeedPossible As Single
        Dim DP_HighestSpeedPossible As Single

        ' InfinityValue is a sentinel of -1e20 that marks a bound as not yet found.
        InfinityValue = -CSng(10 ^ 20)
        RelativeTolerance = 0.00001! 'We want the speed to converge to 5 significant figures
        c_max = 10000 ' maximum number of iterations
        'Set pipe index which holds this pump.
        PipeX = JctObj(JctIndex).PipeIndex(1)
        QA = PipeObj(PipeX).OutputFlowPipe
        If SolverMode = 0 Then
            QA = PipeObj(PipeX).OutputFlowPipe
        End If

        With JctObj(JctIndex).JPump

            ' With any SolverMode other than 0, DP_Target keeps its default of 0, so the search
            ' looks for the speed giving a zero pressure difference.
            If SolverMode = 0 Then

                If (.IsControlDischargePressurePump) And (.IsPumpControlling) Then
                    'this pump is adjusting speed based on a target DP
                    DP_Target = PumpDP(JctIndex, QA, False, False, -1, False, False)
                ElseIf (.IsControlSuctionPressurePump) And (.IsPumpControlling) Then
                    'this pump is adjusting speed based on a target SP
                    'Use discharge pressure to detect control goal, by specifying DP_TARGET
                    DP_Target = PumpDP(JctIndex, QA, False, False, -1, False, False)
                ElseIf (.IsControlFlowPump) Then
                    If .SubmergedPump Then
                        ' For a submerged pump the hydrostatic part is removed from the junction
                        ' pressure difference before the sign is reversed.
                        DP_Target = -(DP_Jct(JctIndex) - DP_JctHydro(JctIndex))
                    Else
                        DP_Target = -DP_FCV_or_PumpFlow(JctIndex, True)
                    End If
                Else
                    DP_Target = PumpDP(JctIndex, QA, False, False, -1, False, False) 'don't this type of pump, assume that control is always occuring
                End If
            End If
            'We want to preserve viscosity for current solution
            UpdateViscConst(False, JctIndex, QA, False, -1, False) 'We DO add the connected pipe leg to connected list
            'Get the current DP for one pump at current speed.
            'UpdateViscConst will compensate the viscosity to Reynolds' based on the speed value.
            DP_Current = PumpDP(JctIndex, QA, True, False, 1, False, False)
            'Find DP per speed ratio for a small increase in speed, used as starting derivative value
            If DP_Current = 0.0 Then
                ' A zero current pressure difference would divide by zero below, so the search
                ' starts at a speed of 1.
                K_dP = 1.0#
            ElseIf DP_Target < 0.0 Then
                ' A negative target starts the search from a speed near zero.
                K_dP = 0.00001
            Else
                If .SpeedSolver <= 0.0 Then
                    ' The starting guess treats pressure difference as scaling with the square of
                    ' speed, e.g. target 100 and current 25 give sqrt(4) = 2. A SpeedSolver of
                    ' zero or less is treated as a speed of 1.
                    K_dP = CSng(System.Math.Sqrt(System.Math.Abs(DP_Target / DP_Current)))
                Else
                    ' The same ratio scales the last solved speed, e.g. SpeedSolver 0.8 with
                    ' target 100 and current 25 gives 1.6.
                    K_dP = CSng(.SpeedSolver * System.Math.Sqrt(System.Math.Abs(DP_Target / DP_Current)))
                End If
            End If
            DP_Prev = 0.0#
            iter = 0
            c_target = 1.0
            DP_HighestSpeedPossible = 0.0#
            DP_LowestSpeedPossible = 0.0#
            HighestSpeedPossible = CSng(1.1 * InfinityValue)
            LowestSpeedPossible = CSng(1.1 * InfinityValue)
            ' The loop ends when the speed changes by less than 1 part in 100,000 between trials,
            ' or after 10,000 trials.
            Do Until (c_target < RelativeTolerance) Or (iter > c_max)
                iter = iter + 1

                DP_Prev = DP_Current
                ' UpdateViscConst is called with the trial speed before PumpDP, in the same order
                ' as the first evaluation, so the pressure difference is computed after the
                ' viscosity update for that speed.
                UpdateViscConst(False, JctIndex, QA, False, K_dP, False)
                DP_Current = PumpDP(JctIndex, QA, True, False, K_dP, True, False)
                Speed_Prev = K_dP 'Hang onto last speed
                ' Both bounds start at 1.1 times InfinityValue, which is below InfinityValue, so
                ' this test is true only once a result above and a result below the target have
                ' both been stored. HighestSpeedPossible and LowestSpeedPossible hold pressure
                ' differences, while DP_HighestSpeedPossible and DP_LowestSpeedPossible hold the
                ' speeds that produced them.
                If (HighestSpeedPossible > InfinityValue) And (LowestSpeedPossible > InfinityValue) Then
                    'We know the highest and lowest speeds we can try
                    K_dP = CSng(Interpolate_Quadratic(DP_Target, LowestSpeedPossible, DP_Current, HighestSpeedPossible, DP_LowestSpeedPossible, Speed_Prev, DP_HighestSpeedPossible))
                    If (DP_Current > DP_Target) And (DP_Current < HighestSpeedPossible) Then
                        'Store higher guess for future interpolations as necessary.
                        HighestSpeedPossible = DP_Current
                        DP_HighestSpeedPossible = Speed_Prev
                    ElseIf (DP_Current < DP_Target) And (DP_Current > LowestSpeedPossible) Then
                        'Store lower guess for future interpolations as necessary.
                        LowestSpeedPossible = DP_Current
                        DP_LowestSpeedPossible = Speed_Prev
                    Else
                        'All of this means that the model wants to interpolate
                        K_dP = (DP_HighestSpeedPossible + DP_LowestSpeedPossible) / 2
                    End If
                Else
                    If DP_Current > 0.0 Then
                        ' Before both bounds exist, the next speed is the mean of the old speed
                        ' and its square-root-scaled value, e.g. speed 1.0, target 100 and current
                        ' 64 give 1.0 / 2 × (1 + 1.25) = 1.125.
                        K_dP = CSng(K_dP / 2.0 * (1.0 + System.Math.Sqrt(System.Math.Abs(DP_Target / DP_Current))))
                    Else
                        ' A zero or negative result gives no usable ratio, so the speed is raised
                        ' by 5% and tried again.
                        K_dP = CSng(K_dP * 1.05)
                    End If
                    'Use relative growth factors to interpolate if two bounded peaks in the relationship
                    If (DP_Current > DP_Target) And (HighestSpeedPossible < InfinityValue) Then
                        'Store higher guess for future interpolations as necessary INITIALIZING highest possible value
                        HighestSpeedPossible = DP_Current
                        DP_HighestSpeedPossible = Speed_Prev
                    ElseIf (DP_Current > DP_Target) And (DP_Current < HighestSpeedPossible) Then
                        'Store higher guess for future interpolations as necessary INITIALIZING highest possible value
                        HighestSpeedPossible = DP_Current
                        DP_HighestSpeedPossible = Speed_Prev
                    ElseIf (DP_Current < DP_Target) And (DP_Current > LowestSpeedPossible) Then
                        'Store lower guess for future interpolations as necessary INITIALIZING lowest possible value
                        LowestSpeedPossible = DP_Current
                        DP_LowestSpeedPossible = Speed_Prev
                    End If
                End If

                'Calculate the difference between last iteration solution and current solution
                If K_dP <> 0.0 Then
                    ' Convergence is measured relative to the new speed; when that speed is
                    ' exactly zero the absolute change is used so nothing is divided by zero.
                    c_target = System.Math.Abs((K_dP - Speed_Prev) / K_dP)
                Else
                    c_target = System.Math.Abs(K_dP - Speed_Prev)
                End If

            Loop

            ' Reaching the iteration limit only writes to the log; the last trial speed is still
            ' returned.
            If iter > c_max Then
                WriteLog()
            End If

            CalcCtrlPumpSpeed = K_dP

        End With

    End Function

    ''' <summary>
    ''' Returns the junction index, not the control valve item number. The valve chosen has the
    ''' largest mismatch among valves that are on, will change state, are not always controlling and
    ''' report StateChangeOK above 0. Returns 0 when no valve qualifies.
    ''' </summary>
    Friend Function WeakestControlValve() As Integer

        'This function looks at each control valve and determines which is the one that
        'is furthest away from its control block.  It is used as a way to choose which
        'control valve to fail when their is a control conflict.

        Dim CvItem As Integer
        Dim JctIndex As Integer
        Dim weakestCV As Integer
        Dim WorstMismatch As Single
        Dim NewMismatch As Single
        Dim CvState As GlobalDeclarations.CVFailedCause
        Dim StateChangeOK As Integer

        'Initialize
        WorstMismatch = -CSng(10 ^ 30)
        ' Starting WorstMismatch at -1e30 lets any real mismatch win the first comparison.
        weakestCV = 0

        For CvItem = 1 To NumberOfComponentTypes(ComponentTypesEnum.ComponentType_ControlValve)
            JctIndex = JctControlValve(CvItem).JctIndex
            ' StateChangeOK is reset for each valve so a value from the previous valve is not
            ' carried over.
            StateChangeOK = 0
            If JctObj(JctIndex).ModelStatus = ModelStatusEnum.ModelTypeOn Then
                With JctObj(JctIndex).JControlValve
                    If ControlValveStateChange(JctIndex, StateChangeOK, CvState, NewMismatch) Then
                        'The control valve WILL change state soon.
                        If .AlwaysControl Then
                            'Control valve system is controlling it independent of the rest of the system and can not fail.
                        Else
                            If StateChangeOK > 0 Then
                                ' A strict greater-than keeps the first valve found when two
                                ' mismatches tie.
                                If NewMismatch > WorstMismatch Then
                                    WorstMismatch = NewMismatch
                                    weakestCV = JctIndex
                                End If
                            End If
                        End If
                    End If
                End With
            End If
        Next

        WeakestControlValve = weakestCV

    End Function

    Friend Sub ReviewControlValveFailure(Optional ByRef CurrentTime As Single = -1.0#)

        'Check to see if any control valves have failed or unfailed.

        Dim CvItem As Integer

        ' Every control valve is reviewed, including those whose junction is off, and the default
        ' CurrentTime of -1 is passed through unchanged.
        For CvItem = 1 To NumberOfComponentTypes(ComponentTypesEnum.ComponentType_ControlValve)
            JctControlValve(CvItem).JControlValve.ReviewValveCondition(CurrentTime)
        Next

    End Sub

    ''' <summary>
    ''' Returns True only when SpecialConditionSolver is IniBranchOnStart or IniBranchOnEnd and the
    ''' other leg's end pipe at this junction is not the pipe checked for that condition; every
    ''' other case returns False.
    ''' </summary>
    Friend Function ThreeWayValveCanPassPressure(ByRef Leg As Integer, ByRef OtherLeg As Integer, ByRef JctIndex As Integer) As Boolean

        Dim OtherEndPipe As Integer
        Dim FirstPipeInOtherLeg As Integer
        Dim LastPipeInOtherLeg As Integer

        'Always assume that it can
        'But why are we bothering with the whole leg,
        'If conditions are seldom will it matter if other legs are included
        If JctObj(JctIndex).JctType <> JctTypeEnum.jTpThreeWV Then
            ThreeWayValveCanPassPressure = True
        End If

        If JctObj(JctIndex).SpecialConditionSolver = 0 Then
            ThreeWayValveCanPassPressure = True
        End If

        'Preset the variable before entering the selection case
        ThreeWayValveCanPassPressure = False

        'Find the pipe at the beginning and end of the other leg
        With SolverLegObj(OtherLeg)
            ' Abs strips any sign so only pipe identity is compared.
            FirstPipeInOtherLeg = System.Math.Abs(.PipeNum(1))
            LastPipeInOtherLeg = System.Math.Abs(.PipeNum(.NumPipes))
        End With

        ' IniBranchOnStart compares against PipeNumber(2); IniBranchOnEnd compares against
        ' PipeNumber(3).
        Select Case JctObj(JctIndex).SpecialConditionSolver
            Case IniThreeWayValveCondition.IniBranchOnStart
                'With the special condition, it can count the other leg
                If SolverLegObj(OtherLeg).FirstJctIndex = JctIndex Then
                    'This is the start of the other leg
                    If System.Math.Abs(JctObj(JctIndex).PipeNumber(2)) = FirstPipeInOtherLeg Then
                        'This is at the first pipe in the other leg
                    Else
                        ThreeWayValveCanPassPressure = True
                    End If
                ElseIf SolverLegObj(OtherLeg).LastJctIndex = JctIndex Then
                    'This is the end of the other leg
                    If System.Math.Abs(JctObj(JctIndex).PipeNumber(2)) = LastPipeInOtherLeg Then
                        'This is at the last pipe in the other leg
                    Else
                        ThreeWayValveCanPassPressure = True
                    End If
                Else
                    ' The junction is at neither end of the other leg; this is logged and False is
                    ' returned.
                    WriteLog() 'There was a problem
                End If

            Case IniThreeWayValveCondition.IniBranchOnEnd
                'With the special condition, it can count the other leg
                If SolverLegObj(OtherLeg).FirstJctIndex = JctIndex Then
                    'This is the start of the other leg
                    If System.Math.Abs(JctObj(JctIndex).PipeNumber(3)) = FirstPipeInOtherLeg Then
                        'This is at the first pipe in the other leg
                    Else
                        ThreeWayValveCanPassPressure = True
                    End If
                ElseIf SolverLegObj(OtherLeg).LastJctIndex = JctIndex Then
                    'This is the end of the other leg
                    If System.Math.Abs(JctObj(JctIndex).PipeNumber(3)) = LastPipeInOtherLeg Then
                        'This is at the last pipe in the other leg
                    Else
                        ThreeWayValveCanPassPressure = True
                    End If
                Else
                    WriteLog() 'There was a problem
                End If
        End Select

    End Function

    ''' <summary>
    ''' Appends to a 1-based array, so slot 0 is never written. ReDim Preserve copies the whole
    ''' array on every call.
    ''' </summary>
    Friend Function AddStringToBatchErrorArray(ByVal NewErrorString As String) As String
        NumBatchErrorArray = NumBatchErrorArray + 1
        ReDim Preserve BatchErrorArray(NumBatchErrorArray)
        BatchErrorArray(NumBatchErrorArray) = NewErrorString
    End Function

    Friend Function BuildEventMessage(ByRef jct As Integer, ByRef CurrentTime As Single, ByRef ShortMessage As String) As String
        Dim FullMessage As String
        Dim ThisJct As JunctionCommon
        Dim langString As String

        ThisJct = JctObj(jct)
        'Build a long message with the important components
        '  Ex: 'A change in status to ON occured for Pump 4 at Time:' & str(CurrentTime) & 'Seconds'

        With LanguageObj
            langString = .GetLangString(LangGroupEnum.langgroupJCT_TYPE, JunctionTypeText(ThisJct.JctType), "", "", "", "", "", "")
            ' The template text includes ShortMessage. The three values after it are the junction
            ' type text, the junction label and the time, in the order of the xxxx, yyyy and zzzz
            ' placeholders.
            FullMessage = .GetLangString(LangGroupEnum.langgroupEVENT_MESSAGES, "xxxx Junction yyyy " & ShortMessage & " at Time: zzzz seconds" _
                                         , langString, ThisJct.NumberAndName(False, 1, True) _
                                         , ToSTR(CurrentTime), "", "", "")
            '  Ex: 'A change in status to ON occured for Pump 4 at Time:' & str(CurrentTime) & 'Seconds'

        End With

        ThisJct = Nothing

        'Now, add event to the history array.
        'MsgArraySubroutine used by component results is not used because the HistoryArray is
        'too large (it is for a whole run) and the code would have to be modified to
        'incorporate a second array, and the new array CANNOT be sorted.
        '3/15/05 added optional ShortMessage
        MessageManager.AddEvent(jct, CurrentTime, ShortMessage)

        BuildEventMessage = FullMessage

    End Function

    ''' <summary>
    ''' Returns False if any junction event refers to a missing pipe or junction, or to a junction
    ''' of the wrong kind. The list is shown in a dialog, or written to the batch log in batch mode.
    ''' </summary>
    Friend Function CheckEventPipes() As Boolean

        Dim FirstPipeNotFound As String
        Dim SecondPipeNotFound As String
        Dim OK As Boolean 'true if all is well.
        Dim MessageJct As Integer
        Dim TargetJctError As String
        Dim EventPipeTankError As String
        Dim B As Integer
        Dim EventIndex As Integer
        Dim InvalidEventsForm As General_Info_Form

        ' The form is created on every call, even when no invalid events are found.
        InvalidEventsForm = New General_Info_Form

        OK = True

        For MessageJct = 1 To MaxJctIndex
            With JctObj(MessageJct)
                'Check if any pipes for the junctions don't exist.
                If .JctHasEvents Then

                    If .AbsoluteTime >= 1 And .TransientSpecialCondition <= 0 Then 'pressurization adjusts the time
                        For EventIndex = 0 To 1
                            FirstPipeNotFound = ""
                            SecondPipeNotFound = ""
                            ' An AbsoluteTime of 1 means a single event, so only event 0 is
                            ' checked and messages say "The event".
                            If .AbsoluteTime = 1 And EventIndex = 1 Then
                                Exit For
                            End If

                            'Pipe based event
                            If EventParameterType(.EventParameter(EventIndex)) <= -1 Then
                                'Check that the first pipe exists
                                '    as the base of the event.
                                If PipeIndexFromTag(.EventFirstObject(EventIndex)) = 0 Then
                                    If .AbsoluteTime = 1 Then
                                        FirstPipeNotFound = "The event"
                                    ElseIf EventIndex = 0 Then
                                        FirstPipeNotFound = "The first event"
                                    Else
                                        FirstPipeNotFound = "The second event"
                                    End If
                                    FirstPipeNotFound = FirstPipeNotFound & " for Junction " & JctObj(MessageJct).NumberAndName(False, 1, False) & " is based on Pipe " & .EventFirstObject(EventIndex)
                                    FirstPipeNotFound = FirstPipeNotFound & ", which does not exist."
                                End If
                            End If

                            ' A parameter type of -2 also needs the second pipe; every type at or
                            ' below -1 had its first pipe checked above.
                            If EventParameterType(.EventParameter(EventIndex)) = -2 Then
                                'Check that the second pipe exists
                                '    as the other base of the delta P
                                If PipeIndexFromTag(.EventSecondObject(EventIndex)) = 0 Then
                                    If .AbsoluteTime = 1 Then
                                        SecondPipeNotFound = "The event"
                                    ElseIf EventIndex = 0 Then
                                        SecondPipeNotFound = "The first event"
                                    Else
                                        SecondPipeNotFound = "The second event"
                                    End If
                                    SecondPipeNotFound = SecondPipeNotFound & " for Junction " & JctObj(MessageJct).NumberAndName(False, 1, False) & " is based on Pipe " & .EventSecondObject(EventIndex)
                                    SecondPipeNotFound = SecondPipeNotFound & ", which does not exist."
                                End If
                            End If

                            'Check for Junction events
                            If EventParameterType(.EventParameter(EventIndex)) >= 1 Then

                                'Check event junction index.
                                If JctIndexFromTag(.EventFirstObject(EventIndex)) = 0 Then

                                    If .AbsoluteTime = 1 Then
                                        FirstPipeNotFound = "The event"
                                    ElseIf EventIndex = 0 Then
                                        FirstPipeNotFound = "The first event"
                                    Else
                                        FirstPipeNotFound = "The second event"
                                    End If
                                    ' Each later check for the same event overwrites
                                    ' FirstPipeNotFound, so only the last message about the first
                                    ' object is kept.
                                    FirstPipeNotFound = FirstPipeNotFound & " for Junction " & JctObj(MessageJct).NumberAndName(False, 1, False) & " is based on Junction " & .EventFirstObject(EventIndex)
                                    FirstPipeNotFound = FirstPipeNotFound & ", which does not exist."
                                Else

                                    'check that event junction has some necessary property.
                                    TargetJctError = CheckTargetedJunctionOfEvent(.EventParameter(EventIndex), JctIndexFromTag(.EventFirstObject(EventIndex)))
                                    If TargetJctError <> "" Then
                                        If .AbsoluteTime = 1 Then
                                            FirstPipeNotFound = "The event"
                                        ElseIf EventIndex = 0 Then
                                            FirstPipeNotFound = "The first event"
                                        Else
                                            FirstPipeNotFound = "The second event"
                                        End If

                                        FirstPipeNotFound = FirstPipeNotFound & " for Junction " & JctObj(MessageJct).NumberAndName(False, 1, False) & " is based on Junction " & .EventFirstObject(EventIndex) & "."
                                        ' A junction of the wrong kind fills both messages: the
                                        ' event description and the reason from
                                        ' CheckTargetedJunctionOfEvent.
                                        SecondPipeNotFound = TargetJctError
                                    End If
                                End If
                            End If

                            'Check that pressurization for transient events only happens with a
                            'junction having more than one pipe.
                            If EventParameterType(.EventParameter(EventIndex)) = 2 Then
                                If JctIndexFromTag(.EventFirstObject(EventIndex)) > 0 Then
                                    With JctObj(.EventFirstObjectIndex(EventIndex))
                                        ' A differential event at a junction with one pipe has no
                                        ' second side to compare.
                                        If .NumberOfPipes = 1 Then
                                            'Junction has only one pipe can not do pressurization
                                            FirstPipeNotFound = "Transient event at Junction " & JctObj(MessageJct).NumberAndName(False, 1, False) & " is not valid. Event uses differential pressure or head at Junction " & .NumberAndName(False, 1, False)
                                            FirstPipeNotFound = FirstPipeNotFound & ", but there is only one pipe at the junction."
                                        End If
                                    End With
                                End If
                            End If

                            'Check if the message contains anything (or for some reason more stuff).
                            If Not String.IsNullOrEmpty(FirstPipeNotFound) Or Not String.IsNullOrEmpty(SecondPipeNotFound) Then

                                ' The form title and header are set only when the first invalid
                                ' event is found.
                                If OK Then
                                    'This is the first that shows invalid events, set up the stuff.
                                    OK = False
                                    InvalidEventsForm.Text = "Invalid Events"
                                    InvalidEventsForm.LBL_Header.Text = "The following events are based on pipes or junctions that no longer exist:"
                                End If

                                If Not String.IsNullOrEmpty(FirstPipeNotFound) Then InvalidEventsForm.LST_Info.AFTListAdd(FirstPipeNotFound)
                                If Not String.IsNullOrEmpty(SecondPipeNotFound) Then InvalidEventsForm.LST_Info.AFTListAdd(SecondPipeNotFound)
                                ' A blank entry follows any event that has a second message, to
                                ' separate multi-line entries in the list.
                                If Not String.IsNullOrEmpty(SecondPipeNotFound) Then InvalidEventsForm.LST_Info.AFTListAdd("")

                            End If
                        Next EventIndex
                    End If

                End If
            End With
        Next MessageJct

        CheckEventPipes = OK

        If Not OK Then
            ' In batch mode the list goes to the batch log and BatchFileError is set, instead of
            ' showing a modal dialog.
            If Not BatchMode Then
                InvalidEventsForm.ShowData(0, 0, True)
                InvalidEventsForm.ShowDialog()
            Else
                InvalidEventsForm.PrintFormToBatchLog(True)
                BatchFileError = True
            End If 'if batch mode
        End If 'If Not OK

        InvalidEventsForm.Dispose()

    End Function

    ''' <summary>
    ''' Returns an empty string when the junction suits the event, otherwise the reason it does not.
    ''' Multi-condition events and unlisted events always pass.
    ''' </summary>
    Public Function CheckTargetedJunctionOfEvent(ByVal LocalEvent As GlobalDeclarations.eventEnum, ByVal JunctionIndex As Integer) As String
        Dim ThisJct As JunctionCommon
        ThisJct = JctObj(JunctionIndex)

        Select Case LocalEvent
            Case eventEnum.eventPumpSpeed
                If ThisJct.JctType = JctTypeEnum.jTpPump Then
                    'OK
                    CheckTargetedJunctionOfEvent = ""
                Else
                    'This should not work.
                    CheckTargetedJunctionOfEvent = "This event requires Junction " & ThisJct.Number & " to be a Pump."
                End If
            Case eventEnum.eventCheckValve
                If ThisJct.JctType = JctTypeEnum.jTpCheckValve Then
                    'OK
                    CheckTargetedJunctionOfEvent = ""
                Else
                    'This should not work.
                    CheckTargetedJunctionOfEvent = "This event requires Junction " & ThisJct.Number & " to be a Check Valve."
                End If
            Case eventEnum.eventReliefValve
                If ThisJct.JctType = JctTypeEnum.jTpRVN Then
                    'OK
                    CheckTargetedJunctionOfEvent = ""
                Else
                    'This should not work.
                    CheckTargetedJunctionOfEvent = "This event requires Junction " & ThisJct.Number & " to be a Relief Valve."
                End If
            Case eventEnum.eventControlValve
                If ThisJct.JctType = JctTypeEnum.jTpControlValve Then
                    'OK
                    CheckTargetedJunctionOfEvent = ""
                Else
                    'This should not work.
                    CheckTargetedJunctionOfEvent = "This event requires Junction " & ThisJct.Number & " to be a Control Valve."
                End If
            ' Differential events accept any junction type here; the single-pipe check is made in
            ' CheckEventPipes.
            Case eventEnum.eventJctDiffPress, eventEnum.eventJctDiffStagPress, eventEnum.eventJctDiffHGL, eventEnum.eventJctDiffEGL
                'OK
                CheckTargetedJunctionOfEvent = ""
            Case eventEnum.eventSprayOutflow
                If ThisJct.JctType = JctTypeEnum.jTpSpray Then
                    'OK
                    CheckTargetedJunctionOfEvent = ""
                Else
                    'This should not work.
                    CheckTargetedJunctionOfEvent = "This event requires Junction " & ThisJct.Number & " to be a Spray Discharge."
                End If
            Case eventEnum.eventReservoirGradeline, eventEnum.eventReservoirSurfacePressure,
                    eventEnum.eventReservoirLiquidHeight, eventEnum.eventReservoirLiquidVolume
                If ThisJct.JctType = JctTypeEnum.jTpReservoir Then
                    ' TankType 0 is the infinite reservoir, which has no liquid height or volume;
                    ' gradeline and surface pressure events still pass for it.
                    If (LocalEvent = eventEnum.eventReservoirLiquidHeight) And (ThisJct.JTank.TankType = 0) Then
                        CheckTargetedJunctionOfEvent = "This event checks liquid height. However, Junction " & ThisJct.Number & " is an Infinite Reservior, which does not provide liquid height."
                    ElseIf (LocalEvent = eventEnum.eventReservoirLiquidVolume) And (ThisJct.JTank.TankType = 0) Then
                        CheckTargetedJunctionOfEvent = "This event checks liquid volume. However, Junction " & ThisJct.Number & " is an Infinite Reservior, which does not provide liquid volume."
                    Else
                        'OK
                        CheckTargetedJunctionOfEvent = ""
                    End If
                Else
                    'This should not work.
                    CheckTargetedJunctionOfEvent = "This event requires Junction " & ThisJct.Number & " to be a Reservoir."
                End If
            Case eventEnum.eventValvePercentOpen
                If ThisJct.JctType = JctTypeEnum.jTpHandValve Then
                    ' Percent open events need at least one data point on the valve's percent open
                    ' curve.
                    If ThisJct.JValve.OpenPctInfo.NumDataPoints = 0 Then
                        CheckTargetedJunctionOfEvent = "This event checks valve percent open data. However, Junction " & ThisJct.Number & " does not have percent open data."
                    Else
                        'OK
                        CheckTargetedJunctionOfEvent = ""
                    End If
                ElseIf ThisJct.JctType = JctTypeEnum.jTpControlValve Then 'not CV we do allow percent closed
                    If ThisJct.JControlValve.OpenPctInfo.NumDataPoints = 0 Then
                        CheckTargetedJunctionOfEvent = "This event checks valve percent open data. However, Junction " & ThisJct.Number & " does not have percent open data."
                    Else
                        Return "" 'OK
                    End If
                ElseIf ThisJct.JctType = JctTypeEnum.jTpThreeWV Then
                    If ThisJct.JThreeWayValve.OpenPctInfo.NumDataPoints = 0 Then
                        CheckTargetedJunctionOfEvent = "This event checks valve percent open data. However, Junction " & ThisJct.Number & " does not have percent open data."
                    Else
                        Return "" 'OK
                    End If
                Else
                    'This should not work.
                    CheckTargetedJunctionOfEvent = "This event requires Junction " & ThisJct.Number & " to be a Valve, Control Valve, or Three Way Valve."
                End If
            Case eventEnum.eventValveCv, eventEnum.eventValveKv
                ' Cv and Kv events accept hand, control, check and relief valves, but not
                ' three-way valves.
                If (ThisJct.JctType = JctTypeEnum.jTpHandValve) Or (ThisJct.JctType = JctTypeEnum.jTpControlValve) Or (ThisJct.JctType = JctTypeEnum.jTpCheckValve) Or (ThisJct.JctType = JctTypeEnum.jTpRVN) Then
                    'OK
                    CheckTargetedJunctionOfEvent = ""
                Else
                    'This should not work.
                    CheckTargetedJunctionOfEvent = "This event requires Junction " & ThisJct.Number & " to be a Valve, Control Valve, Check Valve, or Relief Valve."
                End If
            Case eventEnum.eventMultiCondition
                CheckTargetedJunctionOfEvent = ""
            Case Else
                CheckTargetedJunctionOfEvent = ""
        End Select

        ThisJct = Nothing
    End Function
End Module
