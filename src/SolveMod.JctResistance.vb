' Computes the flow resistance that one junction adds to one attached pipe, for use by the solver.
' A loss coefficient K is chosen first by the sign of mdot and by whether the junction is the
' pipe's upstream end, then by junction type. The K work is handed to the K-factor, 3K,
' equivalent-length, tee-loss and relief-valve routines, with a non-Newtonian correction applied
' for several types. A geometry pipe is picked whose flow area, together with the junction
' density, turns K into a resistance scaled by the junction's DesignFactor. State is read from the
' shared JctObj and PipeObj arrays and from each junction's SpecialCondition and
' SpecialConditionSolver stage flags.
Option Explicit On

Imports System.Math
Imports C1.Win.C1FlexGrid
Imports DevExpress.XtraEditors
Imports FathomErrorLogging
Imports EngrCalcs
Imports CustomFileExtensions
Imports DevExpress.Utils

Partial Module SolveMod

    ''' <summary>
    ''' Returns the junction resistance for flow in Pipe, and also passes back the unscaled K
    ''' through KFactor. TimeStep defaults to -1 and is passed on to the tee and non-Newtonian
    ''' routines. DP and ForceNewtonian reach only some branches: DP the relief-valve routine, and
    ''' ForceNewtonian the valve, control-valve and default-constant cases.
    ''' </summary>
    Friend Function RJct(ByRef jct As Integer, ByRef Pipe As Integer, ByVal mdot As Double, Optional ByRef DP As Double = 0, Optional ByRef TimeStep As Integer = -1, Optional ByRef KFactor As Single = 0, Optional ByRef IsTransientFlow As Boolean = False, Optional ByVal ForceNewtonian As Boolean = False) As Double
        ' TimeStep is not needed if calling is for the first time.  However, specifying TimeStep will ensure consistency.
        Dim pipeTemp As Integer  ' pipeTemp is pipe to be used for geometry
        ' The local error handler is installed only when ErrorTrap is set; otherwise a runtime
        ' error here propagates to the caller instead of producing the small fallback value at the
        ' end.
        If ErrorTrap Then
            On Error GoTo ErrorHandler
        End If
        ' Rtn is a Single, so every K found below is held at single precision before the Double
        ' resistance is formed. It starts at 0, so any junction type that no branch below handles
        ' contributes no loss.
        Dim Rtn As Single = 0
        ' this function returns the value of K for a given junction based on flow direction (positive mdot moves into the junction)

        ' some resistances will depend on diameter and/or area ratios.  (Valves, pumps)
        ' what we will do is pick up the stored value, unless we are using geometric areas,
        ' in which case we need to get the diameter for jct determined from the pipe that connects to
        ' the actual junction

        Select Case JctObj(jct).JctType
            ' Lift, swing and vacuum-breaker junctions return zero resistance at once, before a
            ' geometry pipe is chosen or any flow-direction logic runs.
            Case Is = JctTypeEnum.jcttyp_Lift, JctTypeEnum.jcttyp_Swing, JctTypeEnum.jcttyp_BreakVacuum
                Return 0.0#
            Case Else
        End Select

        ' With no flow, K stays 0, but a geometry pipe is still chosen so that the final
        ' expression has a valid pipe area and junction density. The result is then exactly zero.
        If mdot = 0 Then
            Select Case JctObj(jct).JctType
                Case Is = JctTypeEnum.jcttyp_Inf, JctTypeEnum.jcttyp_Dead, JctTypeEnum.jcttyp_FlowKnown, JctTypeEnum.jcttyp_Tee, JctTypeEnum.jcttyp_PipeBranchJoin, JctTypeEnum.jcttyp_CalcSVBndry, JctTypeEnum.jcttyp_3WayValve
                    pipeTemp = Pipe
                Case Else
                    ' For in-line components the geometry comes from the junction's second pipe
                    ' when its signed index is positive, else from its first pipe. For boundary,
                    ' tee, branch-join and 3-way types the calling pipe itself is used.
                    If JctObj(jct).PipeIndexSigned(2) > 0 Then pipeTemp = JctObj(jct).PipeIndex(2) Else pipeTemp = JctObj(jct).PipeIndex(1)
            End Select
            Rtn = 0!
        ElseIf mdot > 0 Then
            ' Four tables follow, one for each pairing of flow sign with whether jct is this
            ' pipe's upstream junction. Each table covers a different set of junction types, so a
            ' type listed in one branch may get zero K in another.
            If PipeObj(Pipe).UpstreamJctIndex = jct Then
                Select Case JctObj(jct).JctType
                    Case Is = JctTypeEnum.jcttyp_Inf, JctTypeEnum.jcttyp_Dead, JctTypeEnum.jcttyp_FlowKnown, JctTypeEnum.jcttyp_Tee, JctTypeEnum.jcttyp_PipeBranchJoin, JctTypeEnum.jcttyp_CalcSVBndry, JctTypeEnum.jcttyp_3WayValve
                        pipeTemp = Pipe
                    Case Else
                        If JctObj(jct).PipeIndexSigned(2) > 0 Then pipeTemp = JctObj(jct).PipeIndex(2) Else pipeTemp = JctObj(jct).PipeIndex(1)
                End Select
                ' mdot > 0, flow is in the direction of Del[Pressure].
                Select Case JctObj(jct).JctType
                    ' Boundary-type junctions take the pipe's stored entry/exit loss for this
                    ' direction, times the non-Newtonian correction with loss type 1.
                    Case Is = JctTypeEnum.jcttyp_Inf, JctTypeEnum.jcttyp_Dead, JctTypeEnum.jcttyp_FlowKnown, JctTypeEnum.jcttyp_CalcSVBndry
                        ' K-factors are considered to represent a velocity head assuming no flow on the downstream side
                        Rtn = KLJ_UpJctFlowPositive(Pipe) * GetKCorrectForNonnewtonian(jct, pipeTemp, 1, TimeStep, -1.2201901E+20F, False)

                    ' Transfer junctions never add loss in any flow direction.
                    Case Is = JctTypeEnum.jcttyp_transfer
                        ' case of transfer junctions.
                        Rtn = 0

                    ' A branch join starts from the pipe's stored end loss for this direction. An
                    ' open spray resistance may be added to it, and the correction factor is then
                    ' applied to the sum.
                    Case Is = JctTypeEnum.jcttyp_PipeBranchJoin
                        ' case of coming into a tee junction
                        Rtn = KLJ_UpJctFlowPositive(Pipe)
                        ' Because And does not short-circuit, SprayJctIsOpen is evaluated even
                        ' when JctEqnNumber is non-zero.
                        If JctObj(jct).JctEqnNumber = 0 And SprayJctIsOpen(jct) = True Then
                            ' case of a Tee junction.  we give the + head loss coeff assuming that the given line has discharges
                            Rtn += JctObj(jct).JSpray.RSpray * 2 * 32.17404 * PipeObj(pipeTemp).rho * Pow(PipeObj(pipeTemp).Area(diaChangeEnum.diaSolverReduced), 2) / 0.0069444438888889
                        End If
                        ' The correction uses the spray loss type instead of the fixed type 1 used
                        ' for the other boundary cases.
                        Rtn *= GetKCorrectForNonnewtonian(jct, pipeTemp, JctObj(jct).JSpray.LossType, TimeStep, -1.2201901E+20F, False)

                    ' Check valves use the inertia-model-specific K routine unless
                    ' SpecialConditionSolver is 2, in which case they fall back to the generic
                    ' FindKFactor with the valve's own loss and flow types.
                    Case JctTypeEnum.jcttyp_CheckValve
                        If JctObj(jct).JCheckValve.ValveInertiaModel = CheckValve.checkvalveInertiaType.SwingCheck Then
                            If JctObj(jct).SpecialConditionSolver = 2 Then
                                Rtn = FindKFactor(jct, JctObj(jct).JCheckValve.LossType, JctObj(jct).JCheckValve.FlowType, mdot, pipeTemp, JctObj(jct).PipeAreaForLossSqFt, False)
                            Else
                                Rtn = FindKFactorSwingCheckValve(jct, JctObj(jct).JCheckValve.LossType, mdot, pipeTemp, JctObj(jct).PipeAreaForLossSqFt)
                            End If
                        ElseIf JctObj(jct).JCheckValve.ValveInertiaModel = CheckValve.checkvalveInertiaType.TranslatingDisk Then
                            If JctObj(jct).SpecialConditionSolver = 2 Then
                                Rtn = FindKFactor(jct, JctObj(jct).JCheckValve.LossType, JctObj(jct).JCheckValve.FlowType, mdot, pipeTemp, JctObj(jct).PipeAreaForLossSqFt, False)
                            Else
                                Rtn = FindKFactorTranslatingCheckValve(jct, JctObj(jct).JCheckValve.LossType, mdot, pipeTemp, JctObj(jct).PipeAreaForLossSqFt)
                            End If
                        Else
                            ' Inertia models other than swing and translating disk always use the
                            ' generic K lookup.
                            Rtn = FindKFactor(jct, JctObj(jct).JCheckValve.LossType, JctObj(jct).JCheckValve.FlowType, mdot, pipeTemp, JctObj(jct).PipeAreaForLossSqFt, False)
                        End If

                    ' For a 3-way control valve in this direction, K is zero during the update
                    ' stage, marked by SpecialConditionSolver 2 or SpecialCondition 6. During the
                    ' search stage, K comes from FindKFactor with loss type 3, flow type 0 and an
                    ' area argument of -1.
                    Case JctTypeEnum.jcttyp_ControlValve
                        If JctObj(jct).JControlValve.ValveType = CaseControlValve.valve3Way Then
                            If JctObj(jct).SpecialConditionSolver = 2 OrElse JctObj(jct).SpecialCondition = 6 Then  'in update stage for 3way valves
                                'diverted flow is zero
                                Rtn = 0
                            Else
                                'We are in search stage for diverted flow
                                Rtn = FindKFactor(jct, 3, 0, mdot, pipeTemp, -1.0F, False)
                            End If
                        Else
                            ' A non-3-way control valve uses its stored constant when
                            ' SpecialCondition is 6. Otherwise it does so only when the junction
                            ' state is inadequate, and in every other state K stays 0.
                            If JctObj(jct).SpecialCondition = 6 Then
                                Rtn = JctConstant(jct, 0) * GetKCorrectForNonnewtonian(jct, pipeTemp, 1, TimeStep, -1.2201901E+20F, ForceNewtonian)
                            Else
                                If JctObj(jct).GetJctState() = jctstatusEnum.jctstatusInadequate Then
                                    Rtn = JctConstant(jct, 0) * GetKCorrectForNonnewtonian(jct, pipeTemp, 1, TimeStep, -1.2201901E+20F, ForceNewtonian)
                                End If
                            End If
                        End If

                    ' The elbow model decides the loss: a K-type elbow uses the 3K method, an
                    ' equivalent-length elbow uses the length factor, and a 90-degree elbow with
                    ' R/D from 0.5 up to but not including 1 uses the smooth-bend correlation. All
                    ' remaining elbows use the constant times the correction.
                    Case JctTypeEnum.jcttyp_Elbow
                        If JctObj(jct).JElbow.ElbowType = ElbowEnum.ElbowEnum_K Then
                            Rtn = FindJct3KFactor(jct, Pipe, mdot)
                        ElseIf JctObj(jct).JElbow.ElbowType = ElbowEnum.ElbowEnum_EquivalentLength Then
                            Rtn = FindJctEquivLengthFactor(jct, Pipe, mdot)
                            ' The equivalent-length factor is divided by the square of
                            ' BaseAreaRatio. For example, a ratio of 0.5 divides by 0.25, making K
                            ' four times larger.
                            Rtn = Rtn / (JctObj(jct).BaseAreaRatio ^ 2)
                        ElseIf JctObj(jct).JElbow.ElbowType = ElbowEnum.ElbowEnum_90 And JctObj(jct).JElbow.R_D < 1.0F And JctObj(jct).JElbow.R_D >= 0.5 Then
                            Rtn = K_Bend_Miller_Smooth(jct, Pipe, mdot)
                        Else
                            Rtn = JctConstant(jct, 0) * GetKCorrectForNonnewtonian(jct, pipeTemp, 1, TimeStep, -1.2201901E+20F, False)
                        End If

                    ' Turbine, heat exchanger, orifice, screen and venturi all pass their own loss
                    ' and flow types to the generic K lookup, with the junction's loss area and
                    ' ForceNewtonian off.
                    Case JctTypeEnum.jcttyp_Turbine
                        Rtn = FindKFactor(jct, JctObj(jct).JGenComp.LossType, JctObj(jct).JGenComp.FlowType, mdot, pipeTemp, JctObj(jct).PipeAreaForLossSqFt, False)

                    Case JctTypeEnum.jcttyp_HeatExchanger
                        Rtn = FindKFactor(jct, JctObj(jct).JHeatExch.LossType, JctObj(jct).JHeatExch.FlowType, mdot, pipeTemp, JctObj(jct).PipeAreaForLossSqFt, False)

                    Case JctTypeEnum.jcttyp_Orifice
                        Rtn = FindKFactor(jct, JctObj(jct).JOrifice.LossType, JctObj(jct).JOrifice.FlowType, mdot, pipeTemp, JctObj(jct).PipeAreaForLossSqFt, False)

                    Case JctTypeEnum.jcttyp_ReliefValve
                        ' SpecialCondition 5 forces zero loss for a relief valve in all four flow
                        ' branches.
                        If JctObj(jct).SpecialCondition = 5 Then
                            Rtn = 0
                        Else
                            ' In this branch, closed and open relief valves both get a K, while a
                            ' proportional valve gets zero. In the two opposite branches the roles
                            ' differ: a closed valve gets zero, and a proportional one gets a K
                            ' only when its equation number is 0 and its state is open.
                            Select Case JctObj(jct).JReliefValve.ValveType
                                Case CaseReliefValve.valveClosed, CaseReliefValve.valveOpen
                                    Select Case JctObj(jct).JReliefValve.LossType
                                        ' Loss types 5 and 8 use the relief-valve routine, which
                                        ' also receives DP. All other loss types use the generic
                                        ' lookup.
                                        Case 5, 8
                                            Rtn = FindKFactorReliefValve(jct, JctObj(jct).JReliefValve.LossType, mdot, DP, pipeTemp, JctObj(jct).PipeAreaForLossSqFt)
                                        Case Else
                                            Rtn = FindKFactor(jct, JctObj(jct).JReliefValve.LossType, JctObj(jct).JReliefValve.FlowType, mdot, pipeTemp, JctObj(jct).PipeAreaForLossSqFt, False)
                                    End Select
                                Case CaseReliefValve.valveProportional
                                    Rtn = 0
                            End Select
                        End If

                    Case JctTypeEnum.jcttyp_Screen
                        Rtn = FindKFactor(jct, JctObj(jct).JScreen.LossType, JctObj(jct).JScreen.FlowType, mdot, pipeTemp, JctObj(jct).PipeAreaForLossSqFt, False)

                    Case JctTypeEnum.jcttyp_Venturi
                        Rtn = FindKFactor(jct, JctObj(jct).JVenturi.LossType, JctObj(jct).JVenturi.FlowType, mdot, pipeTemp, JctObj(jct).PipeAreaForLossSqFt, False)

                    ' Valve loss type 9 selects the 3K method and type 10 the equivalent-length
                    ' factor, which is scaled by the area ratio as for elbows. Any other type goes
                    ' to FindKFactor with ForceNewtonian passed through.
                    Case JctTypeEnum.jcttyp_Valve
                        If JctObj(jct).JValve.LossType = 9 Then
                            Rtn = FindJct3KFactor(jct, Pipe, mdot)
                        ElseIf JctObj(jct).JValve.LossType = 10 Then
                            Rtn = FindJctEquivLengthFactor(jct, Pipe, mdot)
                            Rtn = Rtn / (JctObj(jct).BaseAreaRatio ^ 2)
                        Else
                            Rtn = FindKFactor(jct, JctObj(jct).JValve.LossType, JctObj(jct).JValve.FlowType, mdot, pipeTemp, JctObj(jct).PipeAreaForLossSqFt, ForceNewtonian)
                        End If

                    ' Tee loss comes from FindTeeLoss for this pipe, so it can vary with TimeStep
                    ' and the transient flag. It is the only K allowed to stay negative after the
                    ' clamp at the end.
                    Case JctTypeEnum.jcttyp_Tee
                        Rtn = FindTeeLoss(jct, Pipe, TimeStep, IsTransientFlow) * GetKCorrectForNonnewtonian(jct, pipeTemp, 1, TimeStep, -1.2201901E+20F, False)

                    ' On a 3-way valve, the solver K1 applies to the second pipe and K2 to the
                    ' third. Any other pipe, such as the first, keeps K at 0.
                    Case JctTypeEnum.jcttyp_3WayValve
                        If Pipe = JctObj(jct).PipeIndex(2) Then
                            Rtn = JctObj(jct).JThreeWayValve.K1Solver
                        ElseIf Pipe = JctObj(jct).PipeIndex(3) Then
                            Rtn = JctObj(jct).JThreeWayValve.K2Solver
                        End If

                    Case JctTypeEnum.jcttyp_debris
                        Rtn = 0

                    ' Junction types with no case of their own use stored constant 0 times the
                    ' correction, with ForceNewtonian passed through.
                    Case Else
                        Rtn = JctConstant(jct, 0) * GetKCorrectForNonnewtonian(jct, pipeTemp, 1, TimeStep, -1.2201901E+20F, ForceNewtonian)
                End Select
            Else
                'Special case for transfering (removing head for) water out of pipes.
                Select Case JctObj(jct).JctType
                    Case Is = JctTypeEnum.jcttyp_Inf, JctTypeEnum.jcttyp_Dead, JctTypeEnum.jcttyp_FlowKnown, JctTypeEnum.jcttyp_Tee, JctTypeEnum.jcttyp_PipeBranchJoin, JctTypeEnum.jcttyp_CalcSVBndry, JctTypeEnum.jcttyp_3WayValve
                        ' This is the mdot > 0 branch where jct is not the pipe's upstream
                        ' junction. The geometry-pipe choice repeats the rule used above.
                        pipeTemp = Pipe
                    Case Else
                        If JctObj(jct).PipeIndexSigned(2) > 0 Then pipeTemp = JctObj(jct).PipeIndex(2) Else pipeTemp = JctObj(jct).PipeIndex(1)
                End Select
                ' mdot > 0, flow is in the direction of Del[Pressure].
                Select Case JctObj(jct).JctType
                    ' Here the boundary types use the pipe's stored loss for the other pipe end,
                    ' with the same non-Newtonian correction.
                    Case Is = JctTypeEnum.jcttyp_Inf, JctTypeEnum.jcttyp_Dead, JctTypeEnum.jcttyp_FlowKnown, JctTypeEnum.jcttyp_CalcSVBndry
                        ' K-factors are considered to represent a velocity head assuming no flow on the downstream side
                        Rtn = KLJ_DownJctFlowPositive(Pipe) * GetKCorrectForNonnewtonian(jct, pipeTemp, 1, TimeStep, -1.2201901E+20F, False)

                    Case Is = JctTypeEnum.jcttyp_transfer
                        ' case of transfer junctions.
                        Rtn = 0

                    Case Is = JctTypeEnum.jcttyp_PipeBranchJoin
                        ' case of coming into a tee junction
                        Rtn = KLJ_DownJctFlowPositive(Pipe)
                        If JctObj(jct).JctEqnNumber = 0 And SprayJctIsOpen(jct) = True Then
                            ' case of a Tee junction.  we give the + head loss coeff assuming that the given line has discharges
                            Rtn += JctObj(jct).JSpray.RSpray * 2 * 32.17404 * PipeObj(pipeTemp).rho * Pow(PipeObj(pipeTemp).Area(diaChangeEnum.diaSolverReduced), 2) / 0.0069444438888889
                        End If
                        Rtn *= GetKCorrectForNonnewtonian(jct, pipeTemp, JctObj(jct).JSpray.LossType, TimeStep, -1.2201901E+20F, False)

                    ' A known-flow junction adds its stored constant here only when Position is 1.
                    ' The opposite-sign branch below uses Position 0.
                    Case JctTypeEnum.jcttyp_Known
                        If JctObj(jct).JFlowKnown.Position = 1 Then Rtn = JctConstant(jct, 0) * GetKCorrectForNonnewtonian(jct, pipeTemp, 1, TimeStep, -1.2201901E+20F, False)

                    Case JctTypeEnum.jcttyp_ReliefValve
                        If JctObj(jct).SpecialCondition = 5 Then
                            Rtn = 0
                        Else
                            Select Case JctObj(jct).JReliefValve.ValveType
                                Case CaseReliefValve.valveOpen
                                    Select Case JctObj(jct).JReliefValve.LossType
                                        Case 5, 8
                                            Rtn = FindKFactorReliefValve(jct, JctObj(jct).JReliefValve.LossType, mdot, DP, pipeTemp, JctObj(jct).PipeAreaForLossSqFt)
                                        Case Else
                                            Rtn = FindKFactor(jct, JctObj(jct).JReliefValve.LossType, JctObj(jct).JReliefValve.FlowType, mdot, pipeTemp, JctObj(jct).PipeAreaForLossSqFt, False)
                                    End Select
                                Case CaseReliefValve.valveClosed
                                    Rtn = 0
                                ' The proportional case is the only relief-valve case that also
                                ' checks the equation number and open state before giving a K.
                                Case CaseReliefValve.valveProportional
                                    'Rtn agrees with intialized value.
                                    'This keeps the junction from being closed at the time of rup disk rupture 
                                    'and relief.data needs to be used to get the K-factor.  Is open all the time but closes when pressure upstream drops to psetpoint
                                    'we call SetValveIndices to establish rupture disk parameters.
                                    If JctObj(jct).JctEqnNumber = 0 And JctObj(jct).GetJctState() = jctstatusEnum.jctstatusOpen Then
                                        Select Case JctObj(jct).JReliefValve.LossType
                                            Case 5, 8
                                                Rtn = FindKFactorReliefValve(jct, JctObj(jct).JReliefValve.LossType, mdot, DP, pipeTemp, JctObj(jct).PipeAreaForLossSqFt)
                                            Case Else
                                                Rtn = FindKFactor(jct, JctObj(jct).JReliefValve.LossType, JctObj(jct).JReliefValve.FlowType, mdot, pipeTemp, JctObj(jct).PipeAreaForLossSqFt, False)
                                        End Select
                                    End If
                            End Select
                        End If

                    Case JctTypeEnum.jcttyp_Valve
                        ' In this branch, a valve or orifice contributes only when its exit type
                        ' is ExitType_4. Otherwise, as for every type not listed here, K stays 0.
                        If JctObj(jct).JValve.ExitType = ExitTypeEnum.ExitType_4 Then
                            If JctObj(jct).JValve.LossType = 9 Then
                                Rtn = FindJct3KFactor(jct, Pipe, mdot)
                            ElseIf JctObj(jct).JValve.LossType = 10 Then
                                Rtn = FindJctEquivLengthFactor(jct, Pipe, mdot)
                                Rtn = Rtn / (JctObj(jct).BaseAreaRatio ^ 2)
                            Else
                                Rtn = FindKFactor(jct, JctObj(jct).JValve.LossType, JctObj(jct).JValve.FlowType, mdot, pipeTemp, JctObj(jct).PipeAreaForLossSqFt, ForceNewtonian)
                            End If
                        End If

                    Case JctTypeEnum.jcttyp_Orifice
                        If JctObj(jct).JOrifice.ExitType = ExitTypeEnum.ExitType_4 Then
                            Rtn = FindKFactor(jct, JctObj(jct).JOrifice.LossType, JctObj(jct).JOrifice.FlowType, mdot, pipeTemp, JctObj(jct).PipeAreaForLossSqFt, False)
                        End If

                    Case JctTypeEnum.jcttyp_Tee
                        Rtn = FindTeeLoss(jct, Pipe, TimeStep, IsTransientFlow) * GetKCorrectForNonnewtonian(jct, pipeTemp, 1, TimeStep, -1.2201901E+20F, False)

                    Case JctTypeEnum.jcttyp_3WayValve
                        If Pipe = JctObj(jct).PipeIndex(2) Then
                            Rtn = JctObj(jct).JThreeWayValve.K1Solver
                        ElseIf Pipe = JctObj(jct).PipeIndex(3) Then
                            Rtn = JctObj(jct).JThreeWayValve.K2Solver
                        End If
                End Select

            End If
        ElseIf mdot < 0 Then
            ' This is the mdot < 0 branch where jct is the pipe's upstream junction. Only
            ' boundary, transfer, branch-join, known-flow, relief, tee and 3-way types are
            ' handled, and all others keep K at 0.
            If PipeObj(Pipe).UpstreamJctIndex = jct Then
                Select Case JctObj(jct).JctType
                    Case Is = JctTypeEnum.jcttyp_Inf, JctTypeEnum.jcttyp_Dead, JctTypeEnum.jcttyp_FlowKnown, JctTypeEnum.jcttyp_Tee, JctTypeEnum.jcttyp_PipeBranchJoin, JctTypeEnum.jcttyp_CalcSVBndry, JctTypeEnum.jcttyp_3WayValve
                        pipeTemp = Pipe
                    Case Else
                        If JctObj(jct).PipeIndexSigned(2) > 0 Then pipeTemp = JctObj(jct).PipeIndex(2) Else pipeTemp = JctObj(jct).PipeIndex(1)
                End Select
                Select Case JctObj(jct).JctType
                    ' Uses the pipe's stored upstream loss for negative flow, times the
                    ' correction.
                    Case Is = JctTypeEnum.jcttyp_Inf, JctTypeEnum.jcttyp_Dead, JctTypeEnum.jcttyp_FlowKnown, JctTypeEnum.jcttyp_CalcSVBndry
                        ' K-factors are described as an entrance.  we assign the entrance factor to the junction, regardless of upstream or downstream factor
                        Rtn = KLJ_UpJctFlowNegative(Pipe) * GetKCorrectForNonnewtonian(jct, pipeTemp, 1, TimeStep, -1.2201901E+20F, False)

                    Case Is = JctTypeEnum.jcttyp_transfer
                        Rtn = 0

                    Case Is = JctTypeEnum.jcttyp_PipeBranchJoin
                        Rtn = KLJ_UpJctFlowNegative(Pipe)
                        If JctObj(jct).JctEqnNumber = 0 And SprayJctIsOpen(jct) = True Then
                            Rtn += JctObj(jct).JSpray.RSpray * 2 * 32.17404 * PipeObj(pipeTemp).rho * Pow(PipeObj(pipeTemp).Area(diaChangeEnum.diaSolverReduced), 2) / 0.0069444438888889
                        End If
                        Rtn *= GetKCorrectForNonnewtonian(jct, pipeTemp, JctObj(jct).JSpray.LossType, TimeStep, -1.2201901E+20F, False)

                    Case JctTypeEnum.jcttyp_Known
                        ' A known-flow junction adds its constant only when Position is 0, the
                        ' reverse of the positive-flow case.
                        If JctObj(jct).JFlowKnown.Position = 0 Then Rtn = JctConstant(jct, 0) * GetKCorrectForNonnewtonian(jct, pipeTemp, 1, TimeStep, -1.2201901E+20F, False)

                    Case JctTypeEnum.jcttyp_ReliefValve
                        If JctObj(jct).SpecialCondition = 5 Then
                            Rtn = 0
                        Else
                            Select Case JctObj(jct).JReliefValve.ValveType
                                Case CaseReliefValve.valveOpen
                                    Select Case JctObj(jct).JReliefValve.LossType
                                        Case 5, 8
                                            Rtn = FindKFactorReliefValve(jct, JctObj(jct).JReliefValve.LossType, mdot, DP, pipeTemp, JctObj(jct).PipeAreaForLossSqFt)
                                        Case Else
                                            Rtn = FindKFactor(jct, JctObj(jct).JReliefValve.LossType, JctObj(jct).JReliefValve.FlowType, mdot, pipeTemp, JctObj(jct).PipeAreaForLossSqFt, False)
                                    End Select
                                Case CaseReliefValve.valveClosed
                                    Rtn = 0
                                Case CaseReliefValve.valveProportional
                                    'Rtn agrees with intialized value.
                                    'This keeps the junction from being closed at the time of rup disk rupture 
                                    'and relief.data needs to be used to get the K-factor.  Is open all the time but closes when pressure upstream drops to psetpoint
                                    'we call SetValveIndices to establish rupture disk parameters.
                                    If JctObj(jct).JctEqnNumber = 0 And JctObj(jct).GetJctState() = jctstatusEnum.jctstatusOpen Then
                                        Select Case JctObj(jct).JReliefValve.LossType
                                            Case 5, 8
                                                Rtn = FindKFactorReliefValve(jct, JctObj(jct).JReliefValve.LossType, mdot, DP, pipeTemp, JctObj(jct).PipeAreaForLossSqFt)
                                            Case Else
                                                Rtn = FindKFactor(jct, JctObj(jct).JReliefValve.LossType, JctObj(jct).JReliefValve.FlowType, mdot, pipeTemp, JctObj(jct).PipeAreaForLossSqFt, False)
                                        End Select
                                    End If
                            End Select
                        End If

                    Case JctTypeEnum.jcttyp_Tee
                        Rtn = FindTeeLoss(jct, Pipe, TimeStep, IsTransientFlow) * GetKCorrectForNonnewtonian(jct, pipeTemp, 1, TimeStep, -1.2201901E+20F, False)

                    Case JctTypeEnum.jcttyp_3WayValve
                        If Pipe = JctObj(jct).PipeIndex(2) Then
                            Rtn = JctObj(jct).JThreeWayValve.K1Solver
                        ElseIf Pipe = JctObj(jct).PipeIndex(3) Then
                            Rtn = JctObj(jct).JThreeWayValve.K2Solver
                        End If
                End Select
            Else   'mdot < 0, returning flow from the downstream leg into the junction
                ' This is the mdot < 0 branch where jct is the downstream junction of Pipe. Its
                ' type list nearly mirrors the positive-flow upstream table, though elbows, check
                ' valves and known-flow junctions fall to the default constant here.
                Select Case JctObj(jct).JctType
                    Case Is = JctTypeEnum.jcttyp_Inf, JctTypeEnum.jcttyp_Dead, JctTypeEnum.jcttyp_FlowKnown, JctTypeEnum.jcttyp_Tee, JctTypeEnum.jcttyp_PipeBranchJoin, JctTypeEnum.jcttyp_CalcSVBndry, JctTypeEnum.jcttyp_3WayValve
                        pipeTemp = Pipe
                    Case Else
                        If JctObj(jct).PipeIndexSigned(2) > 0 Then pipeTemp = JctObj(jct).PipeIndex(2) Else pipeTemp = JctObj(jct).PipeIndex(1)
                End Select
                Select Case JctObj(jct).JctType
                    Case Is = JctTypeEnum.jcttyp_Inf, JctTypeEnum.jcttyp_Dead, JctTypeEnum.jcttyp_FlowKnown, JctTypeEnum.jcttyp_CalcSVBndry
                        ' Uses the pipe's stored downstream loss for negative flow, times the
                        ' correction.
                        Rtn = KLJ_DownJctFlowNegative(Pipe) * GetKCorrectForNonnewtonian(jct, pipeTemp, 1, TimeStep, -1.2201901E+20F, False)

                    Case Is = JctTypeEnum.jcttyp_transfer
                        Rtn = 0

                    Case Is = JctTypeEnum.jcttyp_PipeBranchJoin
                        ' case of a Tee junction
                        Rtn = KLJ_DownJctFlowNegative(Pipe)
                        If JctObj(jct).JctEqnNumber = 0 And SprayJctIsOpen(jct) = True Then
                            ' sign convention here:  if sprayrate is positive, then some of flow is going out the humps, reducing the 
                            ' flow at junction going in.  Sense is head loss is reduced.  if flow is also going to another place other than flow through
                            ' humps, there will be more head loss.
                            Rtn += JctObj(jct).JSpray.RSpray * 2 * 32.17404 * PipeObj(pipeTemp).rho * Pow(PipeObj(pipeTemp).Area(diaChangeEnum.diaSolverReduced), 2) / 0.0069444438888889
                        End If
                        Rtn *= GetKCorrectForNonnewtonian(jct, pipeTemp, JctObj(jct).JSpray.LossType, TimeStep, -1.2201901E+20F, False)

                    Case JctTypeEnum.jcttyp_Turbine
                        Rtn = FindKFactor(jct, JctObj(jct).JGenComp.LossType, JctObj(jct).JGenComp.FlowType, mdot, pipeTemp, JctObj(jct).PipeAreaForLossSqFt, False)

                    ' Here SpecialCondition 6 is checked before the valve type, so even a 3-way
                    ' control valve uses the stored constant in that stage. Otherwise a 3-way
                    ' valve gets zero, and other control valves get the constant only when their
                    ' state is inadequate.
                    Case JctTypeEnum.jcttyp_ControlValve
                        If JctObj(jct).SpecialCondition = 6 Then
                            Rtn = JctConstant(jct, 0) * GetKCorrectForNonnewtonian(jct, pipeTemp, 1, TimeStep, -1.2201901E+20F, ForceNewtonian)
                        Else
                            If JctObj(jct).JControlValve.ValveType = CaseControlValve.valve3Way Then
                                Rtn = 0
                            Else
                                If JctObj(jct).GetJctState() = jctstatusEnum.jctstatusInadequate Then
                                    Rtn = JctConstant(jct, 0) * GetKCorrectForNonnewtonian(jct, pipeTemp, 1, TimeStep, -1.2201901E+20F, ForceNewtonian)
                                End If
                            End If
                        End If

                    Case JctTypeEnum.jcttyp_HeatExchanger
                        Rtn = FindKFactor(jct, JctObj(jct).JHeatExch.LossType, JctObj(jct).JHeatExch.FlowType, mdot, pipeTemp, JctObj(jct).PipeAreaForLossSqFt, False)

                    Case JctTypeEnum.jcttyp_Orifice
                        Rtn = FindKFactor(jct, JctObj(jct).JOrifice.LossType, JctObj(jct).JOrifice.FlowType, mdot, pipeTemp, JctObj(jct).PipeAreaForLossSqFt, False)

                    Case JctTypeEnum.jcttyp_ReliefValve
                        If JctObj(jct).SpecialCondition = 5 Then
                            Rtn = 0
                        Else
                            Select Case JctObj(jct).JReliefValve.ValveType
                                Case CaseReliefValve.valveClosed, CaseReliefValve.valveOpen
                                    Select Case JctObj(jct).JReliefValve.LossType
                                        Case 5, 8
                                            Rtn = FindKFactorReliefValve(jct, JctObj(jct).JReliefValve.LossType, mdot, DP, pipeTemp, JctObj(jct).PipeAreaForLossSqFt)
                                        Case Else
                                            Rtn = FindKFactor(jct, JctObj(jct).JReliefValve.LossType, JctObj(jct).JReliefValve.FlowType, mdot, pipeTemp, JctObj(jct).PipeAreaForLossSqFt, False)
                                    End Select
                                Case CaseReliefValve.valveProportional
                                    Rtn = 0
                            End Select
                        End If

                    Case JctTypeEnum.jcttyp_Screen
                        Rtn = FindKFactor(jct, JctObj(jct).JScreen.LossType, JctObj(jct).JScreen.FlowType, mdot, pipeTemp, JctObj(jct).PipeAreaForLossSqFt, False)

                    Case JctTypeEnum.jcttyp_Venturi
                        Rtn = FindKFactor(jct, JctObj(jct).JVenturi.LossType, JctObj(jct).JVenturi.FlowType, mdot, pipeTemp, JctObj(jct).PipeAreaForLossSqFt, False)

                    ' The valve rules match the positive-flow upstream table: 3K for type 9,
                    ' area-scaled equivalent length for type 10, and the generic lookup otherwise.
                    Case JctTypeEnum.jcttyp_Valve
                        If JctObj(jct).JValve.LossType = 9 Then
                            Rtn = FindJct3KFactor(jct, Pipe, mdot)
                        ElseIf JctObj(jct).JValve.LossType = 10 Then
                            Rtn = FindJctEquivLengthFactor(jct, Pipe, mdot)
                            Rtn = Rtn / (JctObj(jct).BaseAreaRatio ^ 2)
                        Else
                            Rtn = FindKFactor(jct, JctObj(jct).JValve.LossType, JctObj(jct).JValve.FlowType, mdot, pipeTemp, JctObj(jct).PipeAreaForLossSqFt, ForceNewtonian)
                        End If

                    Case JctTypeEnum.jcttyp_debris
                        Rtn = 0

                    Case JctTypeEnum.jcttyp_Tee
                        Rtn = FindTeeLoss(jct, Pipe, TimeStep, IsTransientFlow) * GetKCorrectForNonnewtonian(jct, pipeTemp, 1, TimeStep, -1.2201901E+20F, False)

                    Case JctTypeEnum.jcttyp_3WayValve
                        If Pipe = JctObj(jct).PipeIndex(2) Then
                            Rtn = JctObj(jct).JThreeWayValve.K1Solver
                        ElseIf Pipe = JctObj(jct).PipeIndex(3) Then
                            Rtn = JctObj(jct).JThreeWayValve.K2Solver
                        End If

                    ' Any type not listed, including elbows and check valves in this direction,
                    ' uses stored constant 0 with ForceNewtonian passed through.
                    Case Else
                        Rtn = JctConstant(jct, 0) * GetKCorrectForNonnewtonian(jct, pipeTemp, 1, TimeStep, -1.2201901E+20F, ForceNewtonian)
                End Select
            End If
        End If
        ' Negative K values are clamped to zero for every type except tees, so only a tee can
        ' yield a negative resistance.
        If Rtn < 0 And JctObj(jct).JctType <> JctTypeEnum.jcttyp_Tee Then Rtn = 0

        ' KFactor gets the clamped K before DesignFactor and the area and density scaling are
        ' applied.
        KFactor = Rtn
        'Get resistance factor for jct.  Note that Rtn is K, not C
        Return JctObj(jct).DesignFactor * Rtn * 0.5 * 0.0069444438888889 / (32.17404 * GetRhoAtJct(jct, pipeTemp) * (PipeObj(pipeTemp).Area(diaChangeEnum.diaSolverReduced) ^ 2))
' Reached only through On Error when ErrorTrap is set, since the normal path has already returned
' above.
ErrorHandler:
        ' On error a tiny positive resistance is returned instead of zero or the computed value.
        Return 0.0000000001
    End Function

End Module
