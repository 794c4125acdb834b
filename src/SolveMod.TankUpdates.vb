Option Strict Off
Option Explicit On

Imports System.Math
Imports System.Collections.Generic
Imports EGIS.ShapeFileLib
Imports DevExpress.XtraVerticalGrid.Rows

Partial Module SolveMod


#Region "Transient Support"

    ''' <summary>
    ''' Tank levels, surface pressures and pipe special conditions are advanced from the end of one
    ''' time step to the start of the next. The three change flags are only ever set to True here,
    ''' so the caller must clear them first. TargetIndex 0 means every junction.
    ''' </summary>
    Private Sub TransientUpdateTank(ByRef TargetIndex As Integer, ByRef CurrentTime As Single,
                                    ByRef CurrentTimeStep As Integer,
                                    ByRef NextTime As Single,
                                    Optional ByRef OverallTankChange As Boolean = False,
                                    Optional ByRef OverallStateChange As Boolean = False,
                                    Optional ByRef SpecialConditionChange As Boolean = False,
                                    Optional ByRef StopTimeStep As Integer = 0)
        '-------------------------------------------------------------------------------------
        'This subroutine is used during transient analysis to calculate tank changes.
        '-------------------------------------------------------------------------------------
        'Modified from TankChange(...) in order to do the following:
        '1) Trigger the need for setting pipe special conditions if any pipe has negative height above tank.
        '2) Treat a ToBeComputed surface pressure option as a specified stagnation pressure.
        '3) Call the TankBalanceMod to handle the difference method.
        '-------------------------------------------------------------------------------------

        Dim BeginIndx As Integer
        Dim EndIndx As Integer
        Dim JctIndex As Integer
        Dim i As Integer
        Dim PipeIndex As Integer
        Dim PressMax As Single
        Dim OldElevation As Single
        Dim TankChange As Boolean
        Dim StateChange As Boolean
        Dim dVGas As Single
        Dim dVLiq As Single


        If TargetIndex = 0 Then
            BeginIndx = 1
            EndIndx = MaxJctIndex
        Else
            BeginIndx = TargetIndex
            EndIndx = TargetIndex
        End If

        For JctIndex = BeginIndx To EndIndx
            TankChange = False
            StateChange = False 'to catch changes other than tank changes, e.g. pressure change
            If JctObj(JctIndex).JctType = JunctionTypeEnum.Tank Then

                With JctObj(JctIndex).JTank

                    Select Case .TankType

                        Case TankTypeEnum.InfiniteTank

                            Select Case .TransientModel
                                Case TransientFluidModelEnum.NotApplicable

                                Case TransientFluidModelEnum.InertialModel
                                    OldElevation = .LiquidElevationFt(LiqLevelEnum.LiqLevelInitial)
                                    ' For an inertial infinite tank the level follows the control
                                    ' parameter at NextTime. Any difference counts as both a tank
                                    ' change and a state change.
                                    .LiquidElevationFt(LiqLevelEnum.LiqLevelInitial) = GetControlParameterValue(JctIndex, NextTime, .LiquidElevationSteady, , , , , , 1, 0)
                                    If OldElevation <> .LiquidElevationFt(LiqLevelEnum.LiqLevelInitial) Then
                                        TankChange = True
                                        StateChange = True
                                    End If
                                Case TransientFluidModelEnum.CapacitanceModel
                                    Dim PressureOld As Single
                                    PressureOld = CSng(.SurfacePressureSolver)
                                    .SurfacePressureSolver = GetControlParameterValue(JctIndex, NextTime, .SurfacePressureSteady, , , , , , 1)
                                    ' The output pressure is refreshed even when the value is
                                    ' unchanged.
                                    JctObj(JctIndex).OutputPressureStag = .SurfacePressureSolver
                                    If PressureOld <> .SurfacePressureSolver Then
                                        StateChange = True
                                    End If
                            End Select
                            If TankChange Or StateChange Then
                                .UpdatePipeDepthData(False)

                                ' This is the same pipe check as for finite tanks, but without the
                                ' flow test.
                                For i = 1 To JctObj(JctIndex).NumberOfPipes
                                    PipeIndex = JctObj(JctIndex).PipeIndex(i)
                                    If PipeObj(PipeIndex).SpecialCondition = SpecialConditionEnum.scNone Then
                                        If JctObj(JctIndex).PipeIndexSigned(i) < 0 Then
                                            If .PipeDepthFt(i) < 0 Then
                                                'This pipe has a negative depth and therefore needs a special condition to be set
                                                PipeObj(PipeIndex).SpecialConditionSolver = SpecialConditionEnum.scNoFlowEmpty
                                                SpecialConditionChange = True
                                            Else
                                                'Otherwise set the pipe to the default special condition for a tank:
                                                PipeObj(PipeIndex).SpecialConditionSolver = SpecialConditionEnum.scNoFlowRestore
                                            End If
                                        Else
                                            'Inflow pipe to tank: do nothing
                                        End If
                                    Else
                                        'solver will set special condition
                                    End If
                                Next i
                            End If
                        Case TankTypeEnum.AtmosTank, TankTypeEnum.ClosedTank

                            ' At time zero each finite tank is marked as a reference pressure,
                            ' which also counts as a state change.
                            If CurrentTime = 0 And .IsReferencePressure = False Then
                                .IsReferencePressure = True
                                StateChange = True
                            End If

                            'The following code used to be done at end of step zero above during initialization:
                            If ComponentData.TransientControl.DifferenceMethod = ControlModeEnum.HEC Then
                                ' HEC starts the step with the hydro level equal to the initial
                                ' level, so the pipe depths are refreshed.
                                .LiquidElevationFt(LiqLevelEnum.LiqLevelHydro) = .LiquidElevationFt(LiqLevelEnum.LiqLevelInitial)
                                .LiquidHeightFt(LiqLevelEnum.LiqLevelHydro) = .LiquidHeightFt(LiqLevelEnum.LiqLevelInitial)
                                .UpdatePipeDepthData(False)
                            End If

                            TankBalanceCalc(JctIndex, dVGas, dVLiq, SpecialConditionChange, True)

                            OldElevation = .LiquidElevationFt(LiqLevelEnum.LiqLevelInitial)

                            ' HEC at step zero leaves the level where it is. The matching volume
                            ' update further down is skipped for the same case.
                            If ComponentData.TransientControl.DifferenceMethod = ControlModeEnum.HEC And CurrentTimeStep = 0 Then
                            Else
                                If dVLiq <> 0 Then TankChange = True  'only if level change it matters
                                .LiquidElevationFt(LiqLevelEnum.LiqLevelInitial) = .LiquidElevationFt(LiqLevelEnum.LiqLevelInitial) + dVLiq
                                ' The level is clamped to 0.0001 ft below the bottom, so the
                                ' liquid height becomes -0.0001 and not a larger negative value.
                                If .LiquidElevationFt(LiqLevelEnum.LiqLevelInitial) < .BottomTankElevationFt Then
                                    .LiquidElevationFt(LiqLevelEnum.LiqLevelInitial) = .BottomTankElevationFt - 0.0001
                                End If

                            End If

                            ' Overflow of an atmospheric tank. From here on, dVGas holds the
                            ' volume added to LastLiquidVolumeFt3 and dVLiq holds the elevation
                            ' change.
                            If .TankType = TankTypeEnum.AtmosTank And .LiquidElevationFt(LiqLevelEnum.LiqLevelInitial) > (.TankHeightFt + .BottomTankElevationFt) Then
                                'If we try to go above the top of the tank, then we are OK as long as LastTankLevel is at the top of the tank and in the previous time step we also were at the top of the tank.  We just maintain the rate of change of the level as zero for the next time step.
                                If .LastLiquidOverflowed Then
                                    dVLiq = 0
                                    dVGas = 0
                                Else   'only spillage volume and no level change
                                    ' On the first overflowing step, the volume change is what is
                                    ' left to fill the tank and the level rises to the top. Later
                                    ' overflowing steps change nothing.
                                    If .UseTankVolumeData = 0 Then
                                        dVGas = .TankAreaFt2 * .TankHeightFt - .LastLiquidVolumeFt3
                                    Else
                                        dVGas = .TankVolumeData.YValueSolverUnits(.TankVolumeData.NumDataPoints, 1) - .LastLiquidVolumeFt3
                                    End If
                                    dVLiq = (.TankHeightFt + .BottomTankElevationFt) - OldElevation
                                    .LastLiquidOverflowed = True
                                    ' Only the first overflow step is recorded for each tank.
                                    ' Later overflows keep the original step.
                                    If Not TankOverflowDict.Keys.Contains(JctIndex) Then
                                        TankOverflowDict.Add(JctIndex, CurrentTimeStep)
                                    End If
                                End If
                                .LiquidElevationFt(LiqLevelEnum.LiqLevelInitial) = .TankHeightFt + .BottomTankElevationFt
                            Else
                                .LastLiquidOverflowed = False
                            End If

                            'The following code used to be done at end of step during Changes part of step.
                            If ComponentData.TransientControl.DifferenceMethod = ControlModeEnum.StoneWebster Then
                                ' Stone-Webster takes a single step, so the new and hydro levels
                                ' are simply the updated level.
                                .LiquidElevationNewFt = .LiquidElevationFt(LiqLevelEnum.LiqLevelInitial)
                                .LiquidElevationFt(LiqLevelEnum.LiqLevelHydro) = .LiquidElevationFt(LiqLevelEnum.LiqLevelInitial)
                            ElseIf CurrentTimeStep < StopTimeStep Then
                                ' The new level is projected one more change ahead of the updated
                                ' level, and the hydro level sits halfway between them. For
                                ' example, 10.0 ft with dVLiq 0.2 gives New 10.2 and Hydro 10.1.
                                ' With the default StopTimeStep of 0 this branch never runs.
                                .LiquidElevationNewFt = .LiquidElevationFt(LiqLevelEnum.LiqLevelInitial) + dVLiq
                                .LiquidElevationFt(LiqLevelEnum.LiqLevelHydro) = .LiquidElevationFt(LiqLevelEnum.LiqLevelInitial) + dVLiq / 2
                                .LiquidElevationOldFt = 1.0E+30F
                            End If

                            .LiquidHeightFt(LiqLevelEnum.LiqLevelInitial) = .LiquidElevationFt(LiqLevelEnum.LiqLevelInitial) - .BottomTankElevationFt
                            .LiquidHeightFt(LiqLevelEnum.LiqLevelHydro) = .LiquidElevationFt(LiqLevelEnum.LiqLevelHydro) - .BottomTankElevationFt

                            ' In the Stone-Webster branch New equals the updated initial level, so
                            ' this compares the level before and after this step.
                            If OldElevation <> .LiquidElevationNewFt Then StateChange = True
                            .LiquidElevationOldFt = .LiquidElevationNewFt

                            ' Setting 1e30 makes the first TankUpdate pass copy a huge
                            ' LevelChangeOld, so FiniteTanksConverged cannot report convergence
                            ' before a second pass.
                            .LevelChangeNew = 1.0E+30F

                            If ComponentData.TransientControl.DifferenceMethod = ControlModeEnum.HEC And CurrentTimeStep = 0 Then
                                'HEC has using different vol change from endslu, and it does not get updated in endslu as it depends on time step number
                            Else
                                ' LastLiquidVolumeFt3 gets the volume change and not dVLiq. The
                                ' result is floored at zero on the next line.
                                .LastLiquidVolumeFt3 = .LastLiquidVolumeFt3 + dVGas
                            End If

                            If .LastLiquidVolumeFt3 < 0 Then .LastLiquidVolumeFt3 = 0

                            'Update the stored pipe depths since surface head options have already been determined and computed
                            .UpdatePipeDepthData(False)

                            ' Only outflow pipes with no user special condition are checked.
                            ' Negative depth with non-negative flow gives scNoFlowEmpty and flags
                            ' a change. Otherwise the pipe gets scNoFlowRestore.
                            For i = 1 To JctObj(JctIndex).NumberOfPipes
                                PipeIndex = JctObj(JctIndex).PipeIndex(i)
                                If PipeObj(PipeIndex).SpecialCondition = SpecialConditionEnum.scNone Then
                                    If JctObj(JctIndex).PipeIndexSigned(i) < 0 Then
                                        If (.PipeDepthFt(i) < 0 And PipeObj(PipeIndex).OutputFlowPipe >= 0) Then
                                            'This pipe has a negative depth and therefore needs a special condition to be set
                                            PipeObj(PipeIndex).SpecialConditionSolver = SpecialConditionEnum.scNoFlowEmpty
                                            SpecialConditionChange = True
                                        Else
                                            'Otherwise set the pipe to the default special condition for a tank:
                                            PipeObj(PipeIndex).SpecialConditionSolver = SpecialConditionEnum.scNoFlowRestore
                                        End If
                                    Else
                                        'Inflow pipe to tank: do nothing
                                    End If
                                Else
                                    'solver sets these if legit
                                End If
                            Next i

                            If .TankType = TankTypeEnum.AtmosTank Then
                                ' When the surface pressure is a known initial parameter, the
                                ' stored value is kept. Otherwise it is read from the control
                                ' parameter at NextTime.
                                If .KnownParametersInitially <> KnownParameterEnum.ko_pres_sa Then
                                    'If the surface pressure is not specified and not to be computed, then the pressure is to be ignored
                                    .SurfacePressureSolver = GetControlParameterValue(JctIndex, NextTime, .SurfacePressureSteady, , , , , , 1)
                                End If
                                JctObj(JctIndex).OutputPressureStag = .SurfacePressureSolver
                            ElseIf .TankType = TankTypeEnum.ClosedTank Then
                                Select Case .TransientModel
                                    Case TransientFluidModelEnum.PressureLimitModel
                                        PressMax = .PressureMaxSolver
                                        ' A time-varying pressure limit is re-read each step. A
                                        ' new value counts as a state change.
                                        .PressureMaxSolver = GetControlParameterValue(JctIndex, NextTime, .PressureMaxSolver, , , , , , 1)
                                        If PressMax <> .PressureMaxSolver Then StateChange = True
                                End Select
                                ' At step zero the closed-tank pressure is kept as is, except
                                ' under Stone-Webster.
                                If CurrentTimeStep > 0 Or ComponentData.TransientControl.DifferenceMethod = ControlModeEnum.StoneWebster Then
                                    ' A change that would use up all of the gas is capped at the
                                    ' gas volume less 1e-10 before the pressure update below.
                                    If (.LastGasVolumeFt3 - dVGas) <= 0 Then
                                        dVGas = CSng(.LastGasVolumeFt3 - 0.0000000001)
                                    End If
                                    ' Polytropic gas law: P = Pprev * (V / (V - dVGas)) ^ n. For
                                    ' example, with V = 10 ft3, dVGas = 2 ft3 and n = 1, the
                                    ' pressure rises by a factor of 1.25.
                                    .SurfacePressureSolver = .SurfacePressureSolverPreviousTime * (.LastGasVolumeFt3 / (.LastGasVolumeFt3 - dVGas)) ^ (.PolytropicConstant)
                                    ' A maximum of zero or less means no upper limit. The minimum
                                    ' check below uses >= 0, so a minimum of exactly zero is still
                                    ' enforced.
                                    If .PressureMaxSolver > 0 Then
                                        If .SurfacePressureSolver > .PressureMaxSolver Then
                                            .SurfacePressureSolver = .PressureMaxSolver
                                        End If
                                    End If
                                    If .PressureMinSolver >= 0 Then
                                        If .SurfacePressureSolver < .PressureMinSolver Then
                                            .SurfacePressureSolver = .PressureMinSolver
                                        End If
                                    End If
                                    ' The gas volume is reduced only after the pressure has been
                                    ' computed from the old volume. Swapping these two lines would
                                    ' apply the change twice.
                                    .LastGasVolumeFt3 = .LastGasVolumeFt3 - dVGas
                                    JctObj(JctIndex).OutputPressureStag = .SurfacePressureSolver
                                End If
                            End If

                            'Catch if pressure has changed too!
                            If .SurfacePressureSolverPreviousTime <> .SurfacePressureSolver Then StateChange = True
                            ' This is the only place the previous-time pressure moves forward.
                            ' TankUpdate's iterations all start from this stored value, so they do
                            ' not compound within a step.
                            .SurfacePressureSolverPreviousTime = .SurfacePressureSolver

                    End Select

                End With

            End If

            ' The per-junction flags are ORed in and never cleared.
            OverallTankChange = OverallTankChange Or TankChange
            OverallStateChange = OverallStateChange Or StateChange

        Next JctIndex

    End Sub

    ''' <summary>
    ''' The four sum-dependent leg types revert to variable legs. All other leg types are left
    ''' alone.
    ''' </summary>
    Private Sub ClearSumDependentLegTypes()

        Dim i As Integer

        For i = 1 To NumSolverLegObjs
            With SolverLegObj(i)
                Select Case .LegType
                    Case SolverLegObject.legtypeEnum.legtypeJctPres, SolverLegObject.legtypeEnum.legtypeEnUm,
                        SolverLegObject.legtypeEnum.legtypePAxialEnd, SolverLegObject.legtypeEnum.legtypeFAxialEnd
                        .LegType = SolverLegObject.legtypeEnum.legtypeVariable
                    Case Else

                End Select
            End With
        Next i

    End Sub

    ''' <summary>
    ''' Returns True when a non-open, non-check control valve should switch back to control at
    ''' CurrentTime. On True it also writes the setpoint into the junction.
    ''' </summary>
    Private Function ControlValveXTSRegainControl(ByRef JctIndex As Integer,
                                                  ByRef CurrentTime As Single) As Boolean
        '---------------------------------------------------------------------------------------
        'This function is used to check whether an XTS control valve in transient analysis
        'may be able to regain control from a variability state or if an open state needs
        'to be changed to control due to changes in the transient parameter (flow or pressure)
        'that causes the state of the global solution to likely change.
        '---------------------------------------------------------------------------------------
        'Initialize local variables:

        Dim Flow As Single
        Dim CVFlow As Single
        Dim PressUp As Single
        Dim PressDn As Single
        Dim PrSet As Single
        Dim PipeIndexUp As Integer
        Dim PipeIndexDn As Integer
        Dim CVStg As Single

        'Initialize function's return value:

        ControlValveXTSRegainControl = False

        With FORMMDI

            'Only need to check for state changes in unsteady flow analysis:

            If (.AnalysisType = analysisTypeEnum.analysisTypeSteady) Then Exit Function
            ' The first transient time is skipped, as is a steady analysis.
            If (CurrentTime = ComponentData.TransientControl.StartTimeSeconds) Then Exit Function

            If (JctObj(JctIndex).JctType <> JunctionTypeEnum.ControlValve) Then Exit Function
            If (JctObj(JctIndex).JControlValve.ValveType = ValveTypeEnum.Check) Then Exit Function
            If (JctObj(JctIndex).GetJctState = jctstatusEnum.jctstatusOpen) Then Exit Function

            'Currently has an XTS control valve that is not open:

            With JctObj(JctIndex).JControlValve

                Select Case .ValveType

                    Case ControlValve.ValveType1.ValveTypeFlow

                        ' Flow control valves are reconsidered only from scNoFlowRestore.
                        If JctObj(JctIndex).SpecialConditionSolver <> SpecialConditionEnum.scNoFlowRestore Then Exit Function
                        If (JctObj(JctIndex).SpecialCondition <> SpecialConditionEnum.scNone) And .TransientExists = False Then Exit Function

                        If JctObj(JctIndex).SpecialConditionSolver <> SpecialConditionEnum.scNoFlowEmpty Then
                            PipeIndexDn = JctObj(JctIndex).PipeIndex(1)
                            Flow = CSng(PipeObj(PipeIndexDn).OutputFlowPipe)
                        Else
                            Flow = 0
                        End If

                        CVFlow = CSng(GetControlParameterValue(JctIndex, CurrentTime, .FlowControlSteady, .ControlType))

                        ' Control is regained when the flow exceeds the setpoint. The junction
                        ' flow is then fixed at the setpoint.
                        If Flow > CVFlow Then
                            ControlValveXTSRegainControl = True
                            JctObj(JctIndex).FlowJct = CVFlow
                        End If

                    Case ControlValve.ValveType1.ValveTypeForward, ControlValve.ValveType1.ValveTypeReverse

                        If JctObj(JctIndex).SpecialConditionSolver <> SpecialConditionEnum.scNoFlowEmpty And JctObj(JctIndex).SpecialConditionSolver <> SpecialConditionEnum.scNoFlowRestore Then Exit Function
                        If (JctObj(JctIndex).SpecialCondition <> SpecialConditionEnum.scNone) And .TransientExists = False Then Exit Function

                        'Get pressures for upstream and downstream conduits:

                        PipeIndexDn = JctObj(JctIndex).PipeIndex(1)
                        ' PipeIndex(1) is the downstream pipe and PipeIndex(2) is the upstream
                        ' pipe.
                        PressDn = CSng(PipeObj(PipeIndexDn).OutputPressureStag(2))   'downstream pipe - pressure at first point on pipe

                        PipeIndexUp = JctObj(JctIndex).PipeIndex(2)
                        PressUp = CSng(PipeObj(PipeIndexUp).OutputPressureStag(1))   'upstream pipe - pressure at last point on pipe

                        'Get current pressure setting:

                        PrSet = CSng(GetControlParameterValue(JctIndex, CurrentTime, .PressureControlSteady, , .ControlType))

                        'Add velocity head to set value if stagnation option is active:

                        If (.Stagnation = 1) Then
                            ' With the stagnation option, the dynamic pressure of the upstream
                            ' flow is added to the setpoint before comparing.
                            CVStg = DynPressureInPipe_Fathom(PipeObj(PipeIndexUp).OutputFlowPipe, PipeIndexUp)
                        Else
                            CVStg = 0
                        End If

                        PrSet = PrSet + CVStg

                        'Check for state change:

                        If PipeObj(PipeIndexUp).OutputFlowPipe > 0 Then

                            ' With positive upstream flow, a forward valve regains control at or
                            ' above the setpoint upstream. A reverse valve does so at or below it
                            ' downstream. With zero or reverse flow, the setpoint must lie between
                            ' the downstream and upstream pressures.
                            If ((.ValveType = ControlValve.ValveType1.ValveTypeForward) And (PressUp >= PrSet)) Then
                                ControlValveXTSRegainControl = True
                            ElseIf ((.ValveType = ControlValve.ValveType1.ValveTypeReverse) And (PressDn <= PrSet)) Then
                                ControlValveXTSRegainControl = True
                            End If
                        Else
                            'compare if dn is higher, up is lower
                            If PressDn > PrSet And PressUp < PrSet Then ControlValveXTSRegainControl = True
                        End If

                        If ControlValveXTSRegainControl Then
                            ' The stored setpoint has the dynamic part removed. For example, a set
                            ' value of 50 with CVStg 2 is compared as 52 and stored as 50.
                            .PressureControlSolver = PrSet - CVStg
                            .PrSet = PrSet - CVStg
                            JctObj(JctIndex).OutputPressureStag = .PrSet
                        End If

                End Select

            End With

        End With

    End Function

    ''' <summary>
    ''' All finite tanks have converged when, for each one, either the relative or the absolute
    ''' level-change tolerance is met. Under Stone-Webster, or with no finite tanks, it returns True
    ''' at once.
    ''' </summary>
    Private Function FiniteTanksConverged() As Boolean

        Dim TankIndex As Integer
        Dim DeltaH As Single
        Dim DeltaHRel As Single

        If (ComponentData.TransientControl.DifferenceMethod = ControlModeEnum.StoneWebster) Or NumFiniteTanks = 0 Then
            'StoneWebster - no need to wait for convergence since only going to do one iteration
            FiniteTanksConverged = True
        Else
            'HEC-51 method - look for convergence in level changes
            FiniteTanksConverged = True
            ' The loop runs over the tank list, not over all junctions.
            For TankIndex = 1 To ComponentData.NumberOfComponentTypes(ComponentTypeEnum.CTypeTank)
                With JctTank(TankIndex).JTank
                    ' This depends on the enum order placing AtmosTank and ClosedTank at or above
                    ' AtmosTank.
                    If .TankType >= TankTypeEnum.AtmosTank Then
                        'Only have to check converged level changes in tanks with elevations.
                        'TankType = ClosedTank and AtmosTank are the finite elevation tanks.
                        If .LevelChangeNew <> 0 Then
                            Err.Clear()
                            ' Relative change is measured against the newest change.
                            DeltaHRel = Abs((.LevelChangeNew - .LevelChangeOld) / .LevelChangeNew)
                            If Err.Number > 0 Then
                                Err.Clear()
                                FiniteTanksConverged = False
                                Exit For
                            End If
                        Else
                            'LevelChangeNew should never be 0.  Must have recirculating weir flow. Do the following arbitrary thing.:
                            DeltaHRel = 10 * ComponentData.TransientControl.RelativeTolerance
                        End If
                        ' A tank fails only when both tolerances are exceeded. For example, New
                        ' 0.10 and Old 0.09 give relative 0.1 and absolute 0.01. With an absolute
                        ' tolerance of 0.05 it passes.
                        DeltaH = Abs(.LevelChangeNew - .LevelChangeOld)
                        If (DeltaHRel > ComponentData.TransientControl.RelativeTolerance) And (DeltaH > ComponentData.TransientControl.AbsoluteToleranceFt) Then
                            FiniteTanksConverged = False
                            Exit For
                        End If
                    End If
                End With
            Next TankIndex
        End If

    End Function

    ''' <summary>
    ''' Each iteration computes a relaxed next level and pressure for finite tanks. LocalJctIndex 0
    ''' means every junction.
    ''' </summary>
    Private Sub TankUpdate(Optional ByVal LocalJctIndex As Integer = 0)


        '========================================================================================
        'This subroutine is called from within the iteration loop in the solve module and
        'calculates the next level in a closed, vented, atmospheric, or inertial tank.
        '========================================================================================

        'Initialize local variables:

        Dim BeginIndx As Integer 'first tank junction
        Dim EndIndx As Integer 'last tank junction
        Dim JctIndex As Integer 'tank junction index
        Dim dVGas As Single 'gas volume of change
        Dim dVLiq As Single 'change in elevation
        Dim SpecConditionsChanged As Boolean 'whether special condition changed
        Dim PipeChange As Boolean 'whether pipe change needed
        Dim PercentOverhead As Single 'percent that tank overheads
        Dim OverHdHt As Single 'overhead height in overhead tank

        ' Stone-Webster runs a single step, and steady runs have no tank motion.
        If ComponentData.TransientControl.DifferenceMethod = ControlModeEnum.StoneWebster Then
            'Tanks do not need to be updated if the Stone-Webster difference method is selected
            'because a single step is run for a snapshot of the momentum equations.
            Exit Sub
        End If

        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then Exit Sub

        SpecConditionsChanged = False
        PipeChange = False

        If LocalJctIndex > 0 Then
            BeginIndx = LocalJctIndex
            EndIndx = LocalJctIndex
        Else
            BeginIndx = 1
            EndIndx = MaxJctIndex
        End If

        With JctObj
            For JctIndex = BeginIndx To EndIndx
                With JctObj(JctIndex)

                    Select Case .JctType

                        Case JunctionTypeEnum.Tank

                            With .JTank
                                'If this object is a tank then:

                                Select Case .TankType

                                    Case TankTypeEnum.ClosedTank, TankTypeEnum.AtmosTank

                                        TankBalanceCalc(JctIndex, dVGas, dVLiq, SpecConditionsChanged, False)
                                        ' PipeChange is set before any overflow adjustment. Any
                                        ' tank with a nonzero change triggers one
                                        ' CalcLegHydroPress after the loop.
                                        If dVLiq <> 0 Then PipeChange = True

                                        .LiquidElevationOldFt = .LiquidElevationNewFt

                                        .LiquidElevationNewFt = .LiquidElevationFt(LiqLevelEnum.LiqLevelInitial) + dVLiq
                                        ' Relaxation: New = Old + Relax * (candidate - Old). For
                                        ' example, Old 10, candidate 12 and Relax 0.5 give 11. The
                                        ' hydro level is the midpoint of the new and initial
                                        ' levels.
                                        .LiquidElevationNewFt = .LiquidElevationOldFt +
                                               ComponentData.TransientControl.Relaxation *
                                               (.LiquidElevationNewFt - .LiquidElevationOldFt)
                                        'this strategy is to ALWAYS use the relaxed solution
                                        .LiquidElevationFt(LiqLevelEnum.LiqLevelHydro) =
                                            (.LiquidElevationNewFt + .LiquidElevationFt(LiqLevelEnum.LiqLevelInitial)) / 2
                                        ' The new level is pinned at the top. If the tank already
                                        ' overflowed last step, nothing changes.
                                        If (.TankType = TankTypeEnum.AtmosTank) And (.LiquidElevationNewFt > .TankHeightFt + .BottomTankElevationFt) Then
                                            If .LastLiquidOverflowed Then
                                                .LiquidElevationNewFt = .TankHeightFt + .BottomTankElevationFt
                                                dVLiq = 0
                                                dVGas = 0
                                            Else
                                                'change in volume from amount that overflowed out to its relaxation step amount
                                                PercentOverhead = 1 -
                                                                 Interpolate_Y(.TankHeightFt + .BottomTankElevationFt,
                                                     .LiquidElevationFt(LiqLevelEnum.LiqLevelInitial), .LiquidElevationNewFt, 0, 1)
                                                ' PercentOverhead is clamped to 0..1 because it is
                                                ' used as a blend weight below.
                                                If PercentOverhead < 0 Then
                                                    PercentOverhead = 0
                                                ElseIf PercentOverhead > 1 Then
                                                    PercentOverhead = 1
                                                End If
                                                .LiquidElevationNewFt = .TankHeightFt + .BottomTankElevationFt
                                                ' The hydro level blends the midpoint of the initial
                                                ' and top levels with the top. For example, initial
                                                ' 9, top 10 and PercentOverhead 0.5 give 0.5 * 9.5 +
                                                ' 0.5 * 10 = 9.75.
                                                OverHdHt = .TankHeightFt + .BottomTankElevationFt - .LiquidElevationFt(LiqLevelEnum.LiqLevelInitial)
                                                'little different mixing of relaxed and hydro cause not relaxing it here really at overflow condition
                                                .LiquidElevationFt(LiqLevelEnum.LiqLevelHydro) = (1 - PercentOverhead) * (.LiquidElevationFt(LiqLevelEnum.LiqLevelInitial) + OverHdHt / 2) + PercentOverhead * (.TankHeightFt + .BottomTankElevationFt)
                                                ' The gas volume change is scaled by the share below
                                                ' the top. dVLiq then becomes the rise from the
                                                ' initial level to the top.
                                                If dVLiq <> 0 Then dVGas *= (1 - PercentOverhead)
                                                dVLiq = OverHdHt
                                            End If
                                        End If

                                        ' The previous and current level changes feed
                                        ' FiniteTanksConverged.
                                        .LevelChangeOld = .LevelChangeNew
                                        .LevelChangeNew = dVLiq
                                        .LiquidHeightFt(LiqLevelEnum.LiqLevelHydro) =
                                            .LiquidElevationFt(LiqLevelEnum.LiqLevelHydro) - .BottomTankElevationFt
                                        .UpdatePipeDepthData(False)

                                        If .TankType = TankTypeEnum.ClosedTank Then
                                            If (.LastGasVolumeFt3 - dVGas) <= 0 Then
                                                dVGas = CSng(.LastGasVolumeFt3 - 0.0000000001)
                                            End If
                                            ' Both the start-of-step pressure and the
                                            ' start-of-step gas volume are left untouched here.
                                            ' TransientUpdateTank commits them once per step.
                                            .SurfacePressureSolver = .SurfacePressureSolverPreviousTime *
                                                (.LastGasVolumeFt3 / (.LastGasVolumeFt3 - dVGas)) ^ (.PolytropicConstant)
                                            If .PressureMaxSolver > 0 Then
                                                If .SurfacePressureSolver > .PressureMaxSolver Then
                                                    .SurfacePressureSolver = .PressureMaxSolver
                                                End If
                                            End If
                                            If .PressureMinSolver >= 0 Then
                                                If .SurfacePressureSolver < .PressureMinSolver Then
                                                    .SurfacePressureSolver = .PressureMinSolver
                                                End If
                                            End If
                                            JctObj(JctIndex).OutputPressureStag = .SurfacePressureSolver
                                        End If

                                End Select

                            End With

                    End Select

                End With

            Next JctIndex

            If PipeChange Then CalcLegHydroPress()

        End With

    End Sub

#End Region

#Region "Tasks called only before iteration"

    Private Sub SetupSystemData(Optional ByVal SetATKFFlag As Boolean = True)

        '------------------------------------------------------------------------------------------------------------
        'This subroutine converts all system data into solver units.
        '------------------------------------------------------------------------------------------------------------

        '------------------------------------------------------------------------------------------------------------
        'For demo cases, force system density to be 10 lbm/ft3:

        If DemoType = DemoTypeEnum.DemoFathom Then
            ' Demo cases overwrite the user density and gravity before G is computed.
            ComponentData.SystemData.Density = 10
            ComponentData.SystemData.DensityUnits = "lbm/ft3"
            ComponentData.SystemData.Gravity = 1
        End If

        '------------------------------------------------------------------------------------------------------------
        'Set universal gravitation constant using system F.P. or S.I. system:

        G = CSng(32.17404 * ComponentData.SystemData.Gravity)

        '------------------------------------------------------------------------------------------------------------
        If ComponentData.SystemData.AmbientPressureVariation = AmbientPressureVariationEnum.UseTable Then
            ComponentData.SystemData.AmbientPressureTable.SetupArraysInSolverUnits()
        End If


        '------------------------------------------------------------------------------------------------------------
        'Convert viscosity data into solver units:
        ComponentData.SystemData.ViscosityData.SetSolverValues()

        If (ComponentData.SystemData.VariableProperties = VariablePropertyActiveEnum.ProjectFluid) OrElse (ComponentData.SystemData.VariableProperties = VariablePropertyActiveEnum.AllFluids) Then

            If (ComponentData.SystemData.ViscosityData.adh = 6) Then  'Non-Sutherland law

                'Convert temperature and viscosity data into solver units:

                ComponentData.SystemData.ProjectFluid(1).NSLScaleData.SetupArraysInSolverUnits()

            End If
        End If

        '------------------------------------------------------------------------------------------------------------
        'Set flag meaning that the ATKF method was automatically chosen:
        ComponentData.ATKFMethodUndefined = False
        ' The flag is reset on every call and set only when Improved is chosen here for an
        ' undefined method. With SetATKFFlag False an undefined method stays undefined.
        If ((ComponentData.SystemData.ATKFMethod = ComponentData.ATKFMethodEnum.atkfUndefined) And (SetATKFFlag = True)) Then
            ComponentData.ATKFMethodUndefined = True
            ComponentData.SystemData.ATKFMethod = ComponentData.ATKFMethodEnum.atkfImproved
        End If

    End Sub

    ''' <summary>
    ''' Spray junctions, junction losses and then pipe losses are refreshed in that order. AddLossK
    ''' is called for its effect, and its return value is discarded.
    ''' </summary>
    Private Sub UpdateSolverLossFactors()

        'Initialize local variables

        Dim Dummy As Single 'Dummy is used to hold the function results that are not needed at this point
        Dim R As Integer 'loop counter

        'Update all loss coefficients to match any changes in pipe/control valve data

        UpdateSprayJcts()


        Dim Solve As Boolean = False
        Dim SaveActual As Boolean = False
        SetJctLossData(0, Solve, SaveActual)

        For R = 1 To MaxPipeIndex
            With PipeObj(R)    'Set loss coefficient in pipe object
                Dummy = .AddLossK(False)
            End With
        Next R

    End Sub

    ''' <summary>
    ''' Returns False if any checked pump curve fails, unless an interactive user answers Yes. Pumps
    ''' set to extrapolate are not checked.
    ''' </summary>
    Private Function ChkPumpCurves() As Boolean

        Dim MDD As String
        Dim Fits As String
        Dim JctIndex As Integer
        Dim EC As Boolean
        Dim IsValid As Boolean

        MDD = "" : Fits = "" : ChkPumpCurves = True
        EC = False

        For JctIndex = 1 To MaxJctIndex
            If JctObj(JctIndex).JctType = JunctionTypeEnum.Pump Then
                If JctObj(JctIndex).JPump.PumpCategory <> PumpCategoryEnum.PumpCatToExtrapolate Then
                    If Pump_Mod.PumpCurveOK(JctIndex, Fits, 0, IsValid) = False Then
                        ChkPumpCurves = False
                        With JctObj(JctIndex).JPump
                            MDD = MDD + "Junction " + JctObj(JctIndex).NumberAndName(EC)
                            If JctObj(JctIndex).JPump.NumConfigs > 1 Then
                                MDD = MDD + " - Configuration: RPM= " + ToSTR(.PumpConfig(.CurrentConfig).RPM) + ", Impeller= " + ToSTR(.PumpConfig(.CurrentConfig).ImpellerDia) + " " + .PumpConfig(.CurrentConfig).ImpellerDiaUnits
                            End If

                            MDD = MDD + vbCrLf
                        End With

                        If BatchMode = False Then ChkPumpCurves = False
                    End If
                End If

            End If
        Next JctIndex

        If String.IsNullOrEmpty(MDD) = False Then
            MDD = MDD + vbCrLf
            MDD = MDD + "The above pump(s) appears to have an invalid curve fit. The curve fit constants do not close off the first quadrant."
            MDD = MDD + " Please consult the User Guide or Help System for more information."
            ShowMessage(MDD, MessageBoxButtons.OK, MessageBoxIcon.Warning, FORMSolutionProgress, HelpSource.HelpEnum.Poor_Pump_Curve_Fits)
            ' In batch mode no question is asked, so the result stays False.
            If BatchMode = False Then
                MDD = "Do you still want to run this model?"
                If ShowMessage(MDD, MessageBoxButtons.YesNo, MessageBoxIcon.Warning, FORMSolutionProgress) = DialogResult.Yes Then
                    ChkPumpCurves = True
                End If
            End If
        End If

    End Function

#End Region

#Region "OLD Loading and model properties check"

    ''' <summary>
    ''' This is the reciprocal of HToP. A GPipe of 0 falls back to 32.17404.
    ''' </summary>
    Friend Function PToH(ByRef PipeIndex As Integer, ByVal GPipe As Single) As Single
        If GPipe <> 0 Then
            PToH = 1 / HToP(PipeIndex, GPipe, True, False)
        Else
            PToH = 1 / HToP(PipeIndex, 32.17404, True, False)
        End If
    End Function

    ''' <summary>
    ''' Stops at the first fixed-flow pump.
    ''' </summary>
    Private Function FixedFlowPumpsExist() As Boolean

        Dim i As Integer
        Dim CheckPump As Pump


        FixedFlowPumpsExist = False
        For i = 1 To ComponentData.NumberOfComponentTypes(ComponentTypeEnum.CTypePump)
            CheckPump = JctPump(i).JPump
            If CheckPump.IsFixedFlowPump Then
                FixedFlowPumpsExist = True
                Exit For
            End If

        Next i


    End Function

#End Region

#Region "Optimization details"

    Friend Sub DispDetailedOptInfo(ByRef List1 As ListBox)
        'The intent of this code was to show what optimization parameters were actually being used for
        'the optimization run and why there may be differences from the ocf values due to optimization control data only
        'created during optimization run.
        'Set datasource = nothing first to disconnect from optimization information.
        Dim I As Integer
        ' Windows Forms does not allow Items.Add while a DataSource is bound.
        If TypeOf List1 Is AFTListBox Then
            List1.DataSource = Nothing
        End If
        ' The GSC listing and the automated sizing listing are mutually exclusive.
        If FORMMDI.gscAccess = gscAccessEnum.gscAccessUse Then
            With List1
                If OptimizationData.Method <> OptSaveMethodEnum.SaveBest Then
                    .Items.Add("")
                    .Items.Add("GSC Search Details - Gradient Control Parameters")
                    .Items.Add("")
                    For I = 1 To OptimizationData.NumDOTCtrlData 'ctrl parameters are stored for gradient search even if optimize level is discrete.
                        With OptimizationData.DOTCtrlData(I)
                            List1.Items.Add(.ParamName + "=" + ToSTR(.ParamVal))
                        End With
                    Next I
                End If
                If OptimizationData.Method <> OptSaveMethodEnum.SaveBest Then
                    .Items.Add("")
                    .Items.Add("Actual Parameters Used for GSC Search")
                    .Items.Add("")
                    ' The saved IPRM and RPRM arrays are listed at a fixed 20 entries each,
                    ' starting at index 1.
                    For I = 1 To 20
                        .Items.Add("IPRM(" + ToSTR(I) + ")=" + ToSTR(IPRMSaveContinuous(I)))
                    Next I
                    For I = 1 To 20
                        .Items.Add("RPRM(" + ToSTR(I) + ")=" + ToSTR(RPRMSaveContinuous(I)))
                    Next I
                End If
            End With
        ElseIf IsAutomatedSizingUsedAny() Then
            With List1
                If OptimizationData.Method <> OptSaveMethodEnum.SaveBest Then
                    .Items.Add("")
                    .Items.Add("Optimization Details - Gradient Control Parameters")
                    .Items.Add("")
                    For I = 1 To OptimizationData.NumDOTCtrlData 'ctrl parameters are stored for gradient search even if optimize level is discrete.
                        With OptimizationData.DOTCtrlData(I)
                            List1.Items.Add(.ParamName + "=" + ToSTR(.ParamVal))
                        End With
                    Next I
                End If
                ' The genetic algorithm section relies on those methods ordering after SaveBest.
                If OptimizationData.Method > OptSaveMethodEnum.SaveBest Then
                    .Items.Add("")
                    .Items.Add("Optimization Details - Genetic Algorithm  Control Parameters")
                    .Items.Add("")
                    'Need the population size, if its a batch run
                    .Items.Add("Actual Population Size Used = " & ToSTR(GetGAPopulation()))
                    For I = 1 To OptimizationData.NumGACtrlData
                        With OptimizationData.GACtrlData(I)
                            List1.Items.Add(.ParamName + "=" + ToSTR(.ParamVal))
                        End With
                    Next I
                End If
                If OptimizationData.Method <> OptSaveMethodEnum.SaveBest Then
                    .Items.Add("")
                    .Items.Add("Actual Parameters Used for Continuous Optimization")
                    .Items.Add("")
                    For I = 1 To 20
                        .Items.Add("IPRM(" + ToSTR(I) + ")=" + ToSTR(IPRMSaveContinuous(I)))
                    Next I
                    For I = 1 To 20
                        .Items.Add("RPRM(" + ToSTR(I) + ")=" + ToSTR(RPRMSaveContinuous(I)))
                    Next I
                End If
                ' The discrete section depends only on the optimize level, not on the save method.
                If OptimizationData.OptimizeLevel = OptimizeLevelEnum.OptimizeLevelDiscrete Then
                    .Items.Add("")
                    .Items.Add("Actual Parameters Used for Discrete Optimization")
                    .Items.Add("")
                    For I = 1 To 20
                        .Items.Add("IPRM(" + ToSTR(I) + ")=" + ToSTR(IPRMSaveDiscrete(I)))
                    Next I
                    For I = 1 To 20
                        .Items.Add("RPRM(" + ToSTR(I) + ")=" + ToSTR(RPRMSaveDiscrete(I)))
                    Next I
                End If
            End With
        End If
    End Sub

#End Region

End Module
