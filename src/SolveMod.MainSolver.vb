Option Strict Off
Option Explicit On

Imports System.Math
Partial Module SolveMod

    'Conversion factor applied to the absolute pressure tolerance
    'Conversion factor applied to the absolute flow tolerance
    'Tolerance to check for solution convergence: Absolute error on flow
    'Indicator of error encountered during solver execution
    'Maximum number of Solver iterations
    'Number of equations in the sparse (square) Jacobian matrix

    'Pressure relaxation factor
    'Execution Time

    'Number of times an optimization incremental pass is called
    'Total pressure iterations cumulative over all flow iterations
    'Total temperature iterations cumulative over all flow iterations
    'Cumulative flow iterations
    'Status returned by optimization algorithm
    '0 - Optimization Terminated Normally.  Solution found
    '1 - Maximum iterations exceeded.  Current "best" solution is exported to system
    '2 - Optimization algorithm failed.  Original system state is restored.
    '3 - Optimization algorithm is never executed.
    'Flag indicates if Genetic Algorithm optimizer failed
    'Number of solver leg objects
    'Array with dimension of maximum legs containing leg definition
    'Count number of tanks with finite area and specified height

    ''' <summary>
    ''' Assigns maxIter and the tolerances that Solver relies on, so it must run before Solver. Each
    ''' call starts from the defaults rather than earlier values.
    ''' </summary>
    Friend Sub SetupSolutionControl()
        'Purpose: To compute solution tolerances, relaxation factors, and acceleration
        '         factors.
        '
        Dim smallit, AbsTempEnthT As Single
        Dim AbsPresUnT As String
        Dim AbsPresIn, AbsPresOut As Single
        Dim unittype As Integer

        'Set absolute and relative flow tolerances for simultaneous or segregated approach
        smallit = (10 ^ 30)
        ' Every tolerance starts at 1E+30 and keeps that value unless one of the branches below
        ' assigns it.
        AbsPressureTolerance = smallit
        RelPressureTolerance = smallit
        AbsFlowTolerance = smallit
        RelFlowTolerance = smallit
        AbsTemperatureEnthalpyTolerance = smallit
        RelTemperatureEnthalpyTolerance = smallit

        Flow_Tol_Factor_Abs = 1
        Pressure_Tol_Factor_Abs = 1

        With SolutionData
            If .FlowType <> SolutionControl.SC_Relative And UnitsExist(.FlowUnits) Then
                If SolutionData.AbsFlowType = SolutionControl.SC_AsDensity Then
                    AbsFlowTolerance = SystemData.Density * Convert_To_lbm_ft3(SystemData.DensityUnits) * .AbsFlow * Convert_To_CFS(.FlowUnits)
                Else
                    AbsFlowTolerance = .AbsFlow * Convert_To_lbm_s(.FlowUnits, -1)
                End If
                ' A zero or negative converted tolerance flags SOLUTION_CONTROL_ERROR and leaves
                ' the factor at 1. Example: AbsFlow 1 converting to 0.5 gives a factor of 2 from
                ' internal to user units.
                If AbsFlowTolerance > 0 Then
                    Flow_Tol_Factor_Abs = .AbsFlow / AbsFlowTolerance
                Else
                    SolverError = SolverErrorEnum.SOLUTION_CONTROL_ERROR
                End If
            Else
                ' With a relative-only flow criterion, the factor is still set from the preferred
                ' display units so that it can be shown.
                If ParameterData.FlowType = UnitPreference Then
                    Flow_Tol_Factor_Abs = Convert_From_CFS(ParameterData.PreferredUnits(4)) / (SystemData.Density * Convert_To_lbm_ft3(SystemData.DensityUnits))
                Else
                    Flow_Tol_Factor_Abs = Convert_from_lbm_s(ParameterData.PreferredUnits(5), -1, -1, -1)
                End If
            End If
            ' Any type other than purely absolute sets the relative tolerance, so a combined type
            ' keeps both tolerances.
            If .FlowType <> SolutionControl.SC_Absolute Then
                RelFlowTolerance = .RelFlow
            End If

            If .PressureType <> SolutionControl.SC_Relative And UnitsExist(.PressureUnits) Then
                If SolutionData.AbsPressureType = SolutionControl.SC_AsHead Then
                    unittype = 1
                    AbsPressureTolerance = HToP(unittype, 1.0#, True, False) * .AbsPressure * Convert_To_Feet(.PressureUnits)
                Else
                    AbsTempEnthT = 1
                    CnvToAbsPress(AbsTempEnthT, .PressureUnits, AbsPresIn, AbsPresUnT) 'sets the pressure units
                    ' Overwrites the stored solution-control pressure units with their absolute
                    ' equivalent, so the change stays in SolutionData after this call.
                    .PressureUnits = AbsPresUnT
                    AbsPressureTolerance = ConvertPressure(.AbsPressure, .PressureUnits, "", -1) ' Change absolute pressure
                End If
                If AbsPressureTolerance > 0 Then
                    Pressure_Tol_Factor_Abs = .AbsPressure / AbsPressureTolerance
                Else
                    SolverError = SolverErrorEnum.SOLUTION_CONTROL_ERROR
                End If
            Else
                'Set pressure factor which is displayed on Derivatives Form
                If ParameterData.PressureType = UnitPreference Then
                    AbsPresOut = Convert_From_Feet(ParameterData.PreferredUnits(0))
                    unittype = 1
                    Pressure_Tol_Factor_Abs = AbsPresOut / HToP(unittype, 1.0#, True, False)
                Else
                    If IsPressAbsolute(ParameterData.PreferredUnits(6)) Then
                        AbsPresUnT = ParameterData.PreferredUnits(6)
                    Else
                        AbsTempEnthT = 1
                        CnvToAbsPress(AbsTempEnthT, ParameterData.PreferredUnits(6), AbsPresIn, AbsPresUnT)
                    End If
                    Pressure_Tol_Factor_Abs = ConvertPressure(1, "", AbsPresUnT, -1)
                End If
            End If
            'If a relative tolerance is desired...
            If .PressureType <> SolutionControl.SC_Absolute Then
                RelPressureTolerance = .RelPressure
            End If

            If UnitsExist(.TemperatureEnthalpyUnits) And _
                .AbsTemperatureEnthalpy <> 0 Then
                unittype = 7
                If IsUnitEng(unittype, .TemperatureEnthalpyUnits) Then
                    AbsTemperatureEnthalpyTolerance = .AbsTemperatureEnthalpy
                Else
                    ' Units that are not English are scaled by 1.8, so 0.5 becomes 0.9. A zero
                    ' absolute tolerance, or missing units, falls back to 1.0.
                    AbsTemperatureEnthalpyTolerance = .AbsTemperatureEnthalpy * 1.8#
                End If
            Else
                AbsTemperatureEnthalpyTolerance = 1.0#
            End If
            If .TemperatureEnthalpyType <> SolutionControl.SC_Absolute Then
                RelTemperatureEnthalpyTolerance = .RelTemperatureEnthalpy
            End If

            'Store acceleration factors for solution relaxation
            Call SetRelaxationParams(False)

            'If relative flow and pressure tolerances are being used
            'and the initial pressure guess is poor,
            'Set relative pressure delta to make sure that
            'program iterates to a reasonable pressure solution
            If RelPressureTolerance > 0 And _
               RelFlowTolerance > 0 And _
               RelPressureTolerance >= RelFlowTolerance And _
               PressureRelax < 1 Then
                ' Tightens the pressure criterion to a fraction of the flow criterion scaled by
                ' relaxation. Example: RelFlow 0.001 and PressureRelax 0.5 give 0.000005.
                ' PressureRelax is read after SetRelaxationParams has run.
                RelPressureTolerance = 0.01 * RelFlowTolerance * PressureRelax
                ' Floor for very small results. Example: RelFlow 0.0001 and relax 0.5 give 5E-7,
                ' which is below 1E-6, so 0.1 * 0.0001 = 0.00001 is used instead.
                If RelPressureTolerance < 0.000001 Then
                    RelPressureTolerance = 0.1 * RelFlowTolerance
                End If
            End If

            'Set condensate water mass fraction limits
            Call SetupTPLimits()
            ' This is the single limit used by the pressure, flow and temperature loops in Solver.
            maxIter = .MaxIterations

        End With
    End Sub

    ''' <summary>
    ''' Returns the velocity in ft/s and stores ImMin on the pipe. It returns 0 for the minimal
    ''' slurry method.
    ''' </summary>
    Private Function FindSlurryVelocityAtMinimum(ByRef PipeIndex As Integer) As Single
        Dim skip, Tolerance, ErrorRate, friction As Single

        If SystemData.SlurryCalcMethod = slurrycalcEnum.slurrycalcMinimal Then Return 0.0#
        ' Unless the viscosity model's adh is 5, returns GetSpecialOutputFlags(3, False) instead
        ' of a velocity. The system setting is checked with variable properties off, and the
        ' pipe's own setting otherwise.
        If SystemData.VariableProperties = VariableP_Off And SystemData.ViscosityData.adh <> 5 Then
            Return GetSpecialOutputFlags(3, False)
        ElseIf SystemData.VariableProperties <> VariableP_Off And PipeObj(PipeIndex).ViscosityData.adh <> 5 Then
            Return GetSpecialOutputFlags(3, False)
        End If

        'This solves for the velocity at which the system friction losses will
        'be equal to the addition of potential energy and losses due to settling.

        Tolerance = 0.0001#
        ErrorRate = 1
        Dim NumIters As Integer = 0
        Dim TempFlow = PipeObj(PipeIndex).OutputFlowPipe
        Dim FlowLast = TempFlow
        Dim MaxIters As Integer = 1000
        Dim slogf, Velo, Velo2 As Single

        With PipeObj(PipeIndex)
            slogf = .SLROutput_M
            ' Setting the derivative of f*V^2/(2gD) + 0.22*(Sm-Sf)*(V50/V)^M to zero, with f held
            ' fixed, gives V^(M+2) = 0.22*M*(Sm-Sf)*g*D*V50^M / f. That equals (f*skip)^(-1/(M+2))
            ' with this skip.
            skip = (.SLROutput_V50 ^ -slogf / (9.81 * .IDMeters _
              * slogf * 0.22 * (.SLROutput_Sm - .SLROutput_Sf)))

            'Initial guess for velocity at minimum
            Velo2 = .OutputFlowPipe / .rho / .Area(diaChangeEnum.diaSolverReduced) / 3.28084
        End With
        ' The loop works in metres and seconds. The flow divided by density and area gives ft/s,
        ' and dividing by 3.28084 converts that to m/s.
        Velo = Velo2

        ' The count is tested after incrementing from 0, so there are at most 1001 passes. If the
        ' tolerance is never reached, the last velocity is returned without any warning.
        Do Until ErrorRate < Tolerance Or NumIters > MaxIters
            NumIters = NumIters + 1
            Dim mVelo As Single = Velo
            friction = f_factor(PipeIndex, TempFlow, -1, True, -1, False, -1)
            With PipeObj(PipeIndex)
                Velo = (friction * skip) ^ (-1 / (slogf + 2))
            End With
            ' Friction is evaluated at a flow scaled linearly from the starting flow, since
            ' density and area stay fixed. Example: a start of 2 m/s and a new 3 m/s give 1.5
            ' times the pipe flow.
            TempFlow = (Velo / Velo2) * FlowLast
            ' Relative change is used when possible. A velocity of zero or less falls back to
            ' absolute change to avoid dividing by zero.
            If Velo > 0 Then
                ErrorRate = Abs((mVelo - Velo) / Velo)
            Else
                ErrorRate = Abs(mVelo - Velo)
            End If
        Loop

        'Calculate and Store Slurry Imin
        With PipeObj(PipeIndex)
            ' The friction used here is the one from the last pass. It was evaluated at the flow
            ' matching the previous velocity, which is within the 0.0001 relative tolerance of the
            ' final one. 19.62 is 2 * 9.81.
            .SLROutput_ImMin = friction * Velo ^ 2 / (19.62 * .IDMeters) _
              + 0.22 * .SolidsDensityRatioFunction * (.SLROutput_V50 / Velo) _
              ^ .SLROutput_M
        End With
        'Convert to English units before returning the value to the calling statement
        Return Velo * 3.28084

    End Function

    ''' <summary>
    ''' Returns the velocity in ft/s and stores JmStandard on the pipe. It returns 0 for the minimal
    ''' slurry method.
    ''' </summary>
    Private Function FindSlurryVelocityAtJmEqualsIw(ByRef PipeIndex As Integer) As Single
        Dim skip, Tolerance, ErrorRate, friction As Single

        If SystemData.SlurryCalcMethod = slurrycalcEnum.slurrycalcMinimal Then Return 0.0#
        If SystemData.VariableProperties = VariableP_Off And SystemData.ViscosityData.adh <> 5 Then
            Return GetSpecialOutputFlags(3, False)
        ElseIf SystemData.VariableProperties <> VariableP_Off And PipeObj(PipeIndex).ViscosityData.adh <> 5 Then
            Return GetSpecialOutputFlags(3, False)
        End If

        'This solves for the velocity at which the system friction losses will
        'be equal to the addition of potential energy and losses due to settling.

        Tolerance = 0.0001#
        ErrorRate = 1

        Dim NumIters As Integer = 0
        Dim TempFlow = PipeObj(PipeIndex).OutputFlowPipe
        Dim FlowLast = TempFlow
        Dim MaxIters As Integer = 1000
        Dim slogf, Velo, Velo2 As Single

        With PipeObj(PipeIndex)
            slogf = .SLROutput_M

            ' Solving f*V^2/(2gD) = 0.22*(V50/V)^M gives V^(M+2) = 0.22*V50^M*2gD / f, so the loop
            ' computes V as (skip/f)^(1/(M+2)).
            skip = 0.22 * .SLROutput_V50 ^ slogf * 2 * 9.81 * .IDMeters

            'Initial guess for velocity
            Velo2 = .OutputFlowPipe / .rho / .Area(diaChangeEnum.diaSolverReduced) / 3.28084
        End With
        Velo = Velo2

        Do Until ErrorRate < Tolerance Or NumIters > MaxIters
            NumIters = NumIters + 1

            Dim mVelo As Single = Velo

            friction = f_factor(PipeIndex, TempFlow, -1, True, -1, False, -1)
            With PipeObj(PipeIndex)
                Velo = (skip / friction) ^ (1 / (slogf + 2))
            End With
            TempFlow = (Velo / Velo2) * FlowLast

            If Velo > 0 Then
                ErrorRate = Abs((mVelo - Velo) / Velo)
            Else
                ErrorRate = Abs(mVelo - Velo)
            End If

        Loop

        With PipeObj(PipeIndex)
            ' This is f*V^2/(2gD) with the converged V substituted and eliminated. The exponents
            ' M/(M+2) and 2/(M+2) come from V^2 = (0.22*V50^M*2gD/f)^(2/(M+2)).
            .SLROutput_JmStandard = ((friction / (19.62 * .IDMeters)) ^ (slogf / (slogf + 2))) _
              * ((0.22 * .SLROutput_V50 ^ slogf) ^ (2 / (slogf + 2)))
        End With

        Return Velo * 3.28084

    End Function

    ''' <summary>
    ''' ErrorFlag reports failure quietly for graph and optimization runs. SpecialJctsChanged is
    ''' True when at least one rerun was needed for changed junction states.
    ''' </summary>
    Public Sub Solver(Optional ByRef RunSolverFlag As runsolverEnum = runsolverEnum.runsolverNewRun, Optional ByRef ErrorFlag As Boolean = False, Optional ByRef IterationInfo As String = "", Optional ByRef CurrentTimeStep As Integer = -1, Optional ByRef SpecialJctsChanged As Boolean = False)
        'Purpose: To solve the energy and flow equations, first ensuring that the
        '         solution is flow balanced and then that it is energy balanced.
        '
        Dim SolutionOK, GoodtoGo As Boolean
        Dim PressureSolutionOK, FlowSolutionOK, EnergySolutionOK As Boolean
        Dim reply As String
        Dim LegNum, IterCountPend, TempTankLegNum As Integer
        Dim TempIndex, i0, TempTotalPIters, TempTotalTHIters, TempTotalFlowIters As Integer
        Dim TempBoolFlag As Boolean
        Dim IterCount, TempCount As Integer
        Dim CurrentTHIterationCount, CurrentFlowIterationCount As Integer
        Dim SysPressStatus As Integer
        Dim tempany As Double
        Dim TempJunctionIndex As Integer
        Dim nf() As Double
        Dim ja(,) As Double

        'Clear SolverError - must be placed here or else solution info is not initialized correctly /
        '                    leads to incorrect solution error messages in optimization or system curve algorithms
        SolverError = SolverErrorEnum.NO_ERRORS

        ' ReDim takes upper bounds, so the arrays are 0..NEQNS. With no equations they are never
        ' allocated, and the pressure loop below is skipped.
        If NEQNS > 0 Then
            'Dimension Jacobian matrix arrays
            ReDim nf(NEQNS)
            ReDim ja(NEQNS, NEQNS) 'NEQNS - the order of the square Jacobian matrix
        End If

        ResetPipeOutputVariables()

        'Initialize loop on special variables.
        SpecialJctsChanged = False

        ' Graph runs snapshot the cumulative iteration totals and restore them on every exit path,
        ' so they never add to the reported counts.
        If RunSolverFlag = runsolverEnum.runsolverGraph Then
            TempTotalPIters = TotalPIterations
            TempTotalTHIters = TotalTHIterations
            TempTotalFlowIters = TotalFlowIterations
        End If

        CurrentFlowIterationCount = TotalFlowIterations

        Do 'Special Junction Solver Loop
            FlowSolutionOK = False
            CurrentFlowIterationCount = 0
            TempCount = 0
            ' And binds tighter than Or, so this ends when all four flags are True or the count
            ' passes maxIter. FlowSolutionOK is cleared above, so each special-junction pass runs
            ' at least one flow iteration.
            Do Until PressureSolutionOK And FlowSolutionOK And EnergySolutionOK And GoodtoGo Or CurrentFlowIterationCount > maxIter
                CurrentFlowIterationCount = CurrentFlowIterationCount + 1
                IterCount = 0 'Zero out pressure iteration counter
                CurrentTHIterationCount = 0
                IterCountPend = 0
                '
                'Update pipe parameters and energy loss coefficients each time through the
                'flow balance solution
                RUpdate(False, tempany)
                '
                If FatalSolverErrorExists() Then GoTo FlowwasBalanced
                '
                'Test for no flowin sequences containing variable-flow legs.
                If CurrentFlowIterationCount = 1 Then
                    ' Checked only on the first flow iteration; a frictionless variable-flow
                    ' sequence aborts with ZERO_FRICTION_SEQUENCE.
                    If FrictionlessVariableFlowLegsExist() Then
                        SolverError = SolverErrorEnum.ZERO_FRICTION_SEQUENCE
                        GoTo LoopBack1
                    End If
                End If
                '
                'If there are no equations in the Jacobian matrix, skip the loop
                'that solves for the pressures!
                PressureSolutionOK = True
                EnergySolutionOK = False
                GoodtoGo = False

                If NEQNS > 0 Then

                    PressureSolutionOK = False 'Initial value for convergence criteria

                    Dim MatrixSolutionMethod As Integer = SolutionData.MatrixMethod
                    Do Until PressureSolutionOK Or IterCount > maxIter
                        'Loop to solve for pressures

                        ' Increment Pressure Iteration Counter
                        IterCount = IterCount + 1

                        ' Solve for Jacobian diagonal elements
                        FVector(nf)
                        ' The Jacobian is rebuilt on every pressure iteration from the current
                        ' state.
                        JacobianDiag(ja)
                        JacobianOffDiag(ja)

                        TempBoolFlag = True ' Initialize
                        Select Case MatrixSolutionMethod

                            ' Case order is 0, 2, 1; any unlisted method value falls back to
                            ' standard elimination.
                            Case 0
                                'Standard Cramer's Rule with singularity checks at each elimination step.
                                GaussElimStandard(ja, nf, NEQNS)
                            Case 2
                                'LU decomposition.
                                LUD(ja, nf, NEQNS)
                            Case 1
                                'Cramer's Rule using pivoting for the back substitution step.
                                GaussElimWithPivoting(ja, nf, NEQNS)
                            Case Else
                                GaussElimStandard(ja, nf, NEQNS)
                        End Select

                        'UPDATE AND/OR OUTPUT SOLUTION
                        If RunSolverFlag <> runsolverEnum.runsolverGraph Then
                            UpdatePressures(nf, PressureSolutionOK, IterCount, CurrentFlowIterationCount, True)
                        Else
                            UpdatePressures(nf, PressureSolutionOK, IterCount, CurrentFlowIterationCount, False)
                        End If
                        TempBoolFlag = False
                        If FatalSolverErrorExists() Then
                            ' And binds tighter than Or, so this reads: graph run, or gsc use with
                            ' at least one optimization call, or any optimization status of 1 or
                            ' more. In those cases only ErrorFlag is raised and no message or
                            ' timing is recorded. The same test recurs below.
                            If RunSolverFlag = runsolverEnum.runsolverGraph Or FORMMDI.gscAccess = gscAccessEnum.gscAccessUse And TotalOptimizationCalls > 0 Or CurrentOptimizationStatus >= 1 Then
                                ErrorFlag = True
                            Else
                                Exec_Time = GetElapsedRunTimeSeconds(SolverTimeElapsed)
                            End If
                            GoTo LoopBack1
                        End If

                    Loop
                    ' Pressure iterations are counted even when the limit was hit.
                    TotalPIterations = TotalPIterations + IterCount

                    ' The pressure loop exhausted its limit. The current state is transferred
                    ' before exiting, so partial results remain visible.
                    If IterCount > maxIter Then
                        If RunSolverFlag = runsolverEnum.runsolverGraph Or FORMMDI.gscAccess = gscAccessEnum.gscAccessUse And TotalOptimizationCalls > 0 Or CurrentOptimizationStatus >= 1 Then 'Look for ACTIVE variable based optimization
                            ErrorFlag = True
                        Else

                            Exec_Time = GetElapsedRunTimeSeconds(SolverTimeElapsed)
                            reply = "Did Not converge On pressure solution In " & Format(maxIter, "####") & " iterations." & IterationInfo
                            ' Restores the normal cursor before the modal message.
                            System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
                            ShowMessage(reply, MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing, CType(-1, HelpSource.HelpEnum), MessageBoxDefaultButton.Button1, Nothing)
                            Call XferSolutionVars(0, True, False, False, 0)
                            'Reset control variable
                            ResetControlledDischargePressureJcts()
                        End If

                        SolverError = SolverErrorEnum.PRESSURE_CONVERGENCE_ERROR
                        GoTo LoopBack1
                    End If
                End If 'If NEQNS > 0 Then ...

                'Converge on flow after pressure solution has converged
                If SolutionData.FlowBalance = False Then
                    ' With flow balancing off, one pressure solution is accepted as the flow
                    ' solution.
                    FlowSolutionOK = True
                Else
                    ' Weir downstream levels change hydrostatic pressures, so leg pressures and
                    ' loss coefficients are refreshed after the weirs are updated.
                    If NumberOfComponentTypes(28) > 0 Then
                        For TempJunctionIndex = 1 To MaxJctIndex
                            If JctObj(TempJunctionIndex).JctType = 28 Then
                                'Update downstream liquid level using output downstream pressure from weir.
                                UpdateWeirDownstreamLiqLevel(TempJunctionIndex)
                                'Perform error check
                                If FatalSolverErrorExists() Then
                                    If RunSolverFlag = runsolverEnum.runsolverGraph OrElse FORMMDI.gscAccess = gscAccessEnum.gscAccessUse And TotalOptimizationCalls > 0 OrElse CurrentOptimizationStatus >= 1 Then
                                        ErrorFlag = True
                                    Else
                                        Exec_Time = GetElapsedRunTimeSeconds(SolverTimeElapsed)
                                    End If
                                    GoTo LoopBack1
                                End If
                            End If
                        Next
                        CalcLegHydroPress()
                        RUpdate(False, 0.0#)
                    End If

                    If NumFiniteTanks > 0 Then
                        For i0 = 1 To NumberOfComponentTypes(2)
                            Select Case JctTank(i0).JTank.KnownParametersInitially
                                ' Only tanks with KnownParametersInitially = 1 are updated here;
                                ' case 2 does nothing. Both the leg and the tank index must be
                                ' positive.
                                Case 1
                                    LegNum = JctTank(i0).JctInWhichLeg
                                    TempTankLegNum = JctIndexFromTag(JctTank(i0).Number)
                                    If LegNum > 0 And TempTankLegNum > 0 Then
                                        Call XferSolutionVars(LegNum, True, False, False, 0)
                                        UpdateTankNonRefPressure(TempTankLegNum, True)
                                        CalcLegHydroPress()
                                    End If 'LegNum > 0 and TempTankLegNum > 0 Then
                                Case 2
                                    'Based on input flow
                            End Select
                        Next 'i0
                    End If

                    ' Graph runs pass False flags and runsolverResume to UpdateFlow.
                    If RunSolverFlag <> runsolverEnum.runsolverGraph Then
                        UpdateFlow(FlowSolutionOK, CurrentFlowIterationCount, True, True, runsolverEnum.runsolverNewRun)
                    Else
                        UpdateFlow(FlowSolutionOK, CurrentFlowIterationCount, False, False, runsolverEnum.runsolverResume)
                    End If

                    UpdateVolBalJcts()
                    If NumberOfComponentTypes(16) + NumberOfComponentTypes(21) > 0 Then
                        UpdateSprayJcts()
                    End If
                    If FatalSolverErrorExists() Then
                        If RunSolverFlag = runsolverEnum.runsolverGraph Or FORMMDI.gscAccess = gscAccessEnum.gscAccessUse And TotalOptimizationCalls > 0 Or CurrentOptimizationStatus >= 1 Then
                            ErrorFlag = True
                        Else
                            Exec_Time = GetElapsedRunTimeSeconds(SolverTimeElapsed)
                        End If
                        GoTo FlowwasBalanced
                    End If
                End If 'If .FlowBalance = False Then

                'Checks to see if energy needs to be balanced after flow balance has been achieved.
                'Energy balance is not checked if graphs have been requested.

                GoodtoGo = True
                ' Energy balance is skipped for graph runs even when enabled.
                If Not SolutionData.EnergyBalance Or RunSolverFlag = runsolverEnum.runsolverGraph Then
                    EnergySolutionOK = True
                    CurrentTHIterationCount = 0
                Else
                    If IsHeatTransferModeled() Then
                        EnergySolutionOK = False
                        CurrentTHIterationCount = 0
                        'Sets control variable on first pass
                        If PumpKnownFlowHTExists() Or ChempakFluidIndex() > 0 Or SystemData.ProjectFluid(1).FluidType = 4 Then
                            Call XferSolutionVars(0, True, True, False, 0)
                            'Reset control variable
                            ResetControlledDischargePressureJcts()
                        End If

                        ' IterCount passed here is the pressure iteration count from this flow
                        ' pass.
                        Do Until EnergySolutionOK Or CurrentTHIterationCount > maxIter
                            CurrentTHIterationCount = CurrentTHIterationCount + 1
                            UpdateTemperatures(EnergySolutionOK, IterCount, CurrentTHIterationCount, CurrentFlowIterationCount)

                            If FatalSolverErrorExists() Then
                                If RunSolverFlag = runsolverEnum.runsolverGraph Or FORMMDI.gscAccess = gscAccessEnum.gscAccessUse And TotalOptimizationCalls > 0 Or CurrentOptimizationStatus >= 1 Then
                                    ErrorFlag = True
                                Else
                                    Exec_Time = GetElapsedRunTimeSeconds(SolverTimeElapsed)
                                End If
                                GoTo LoopBack1
                            End If

                        Loop 'Until EnergySolutionOK or CurrentTHIterationCount > maxIter

                        'Properly determine spray and cooling tower pressures.
                        If SystemData.ConstantDensity = ConstantDen_Off And IsHeatTransferModeled() Then
                            CalcLegHydroPress()
                            ReCalcJctLossConstants()
                            UpdateSprayJcts() 'Added to ensure that pressures are correctly set
                        End If

                        TotalTHIterations = TotalTHIterations + CurrentTHIterationCount

                        If CurrentTHIterationCount > maxIter Then
                            If RunSolverFlag = runsolverEnum.runsolverGraph Or FORMMDI.gscAccess = gscAccessEnum.gscAccessUse And TotalOptimizationCalls > 0 Or CurrentOptimizationStatus >= 1 Then
                                ErrorFlag = True
                            Else
                                reply = "Did Not converge On energy solution In " & Format(maxIter, "####") & " iterations."
                                System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
                                ShowMessage(reply, MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing, CType(-1, HelpSource.HelpEnum), MessageBoxDefaultButton.Button1, Nothing)
                                Exec_Time = GetElapsedRunTimeSeconds(SolverTimeElapsed)
                            End If

                            SolverError = SolverErrorEnum.TEMPERATURE_CONVERGENCE_ERROR
                            GoTo LoopBack1
                        End If
                    Else
                        EnergySolutionOK = True
                    End If
                End If

                If NumberOfComponentTypes(17) + NumberOfComponentTypes(18) > 0 Then
                    UpdatePumpDPArrays(False)
                End If

                'Single flow and energy iterations have been completed.  Determine whether solution has
                'converged to an "acceptable" tolerance
                If CurrentFlowIterationCount <= 1 Or CurrentTHIterationCount > 1 Then
                    ' Forces at least two flow iterations, and another flow pass whenever the
                    ' temperature loop needed more than one pass. The flow solution is only
                    ' accepted once a pass leaves temperatures unchanged after the first try.
                    FlowSolutionOK = False
                End If

                'Check if Automated Sizing is used.
                If IsAutomatedSizingUsedAny() Then
                    'Check global variable called GAFailed for failure of Genetic Algorithm Optimizer.
                    If GAFailed And (Not RunSolverFlag = runsolverEnum.runsolverGraph) Then
                        Exec_Time = GetElapsedRunTimeSeconds(SolverTimeElapsed)
                        ' A Genetic Algorithm failure leaves without a convergence message.
                        GoTo LoopBack1
                    End If
                End If

                'If solver is run from transient menu
                If RunSolverFlag = runsolverEnum.runsolverGraph Then
                    If FormCancelGlobal IsNot Nothing Then
                        ' DoEvents lets the cancel form register a click during graph runs.
                        ' Cancelling restores the iteration totals through SolutionNotConverged.
                        System.Windows.Forms.Application.DoEvents()
                        If FormCancelGlobal.DialogResult = System.Windows.Forms.DialogResult.Cancel Then
                            ErrorFlag = True
                            GoTo SolutionNotConverged
                        End If
                    End If
                End If

            Loop 'Bottom of Solution Not Converged loop
            'Add the flow iterations done during this pass.
            TotalFlowIterations = TotalFlowIterations + CurrentFlowIterationCount

            ' Results are transferred only after the flow loop ends, whether it converged or hit
            ' maxIter.
            If RunSolverFlag <> runsolverEnum.runsolverGraph Then
                Call XferSolutionVars(0, True, False, False, 0)
                'Update the pressure at the non-referencing end to the latest value stored above
                'By passing 0 JTankNum, the sub computes the tank number.
                If NumFiniteTanks > 0 Then
                    UpdateTankNonRefPressure(0, False)
                End If
            Else
                If EnableMisaVoFeatures Then
                    'Store the last flow and temperature solutions.  This is
                    'needed for the Unsteady temperature history facility.
                    Call XferSolutionVars(0, True, False, False, 0) 'Saves last flow and temperature vectors.
                Else
                    'XFer energy solution variables to other locations in the program.
                    Call XferSolutionVars(0, False, False, False, 0)
                End If
            End If

            'The following tests to evaluate whether certain special junction states
            'have been violated will only be evaluated at the steady state solution the
            'solution will be run through this a 2nd time should any state be violated
            SolutionOK = True
            If FORMMDI.APS_ANS_SizingMode <= APSsizingMode Then
                If SpecialJctsInModel Then
                    If RunSolverFlag <> runsolverEnum.RunSolverTransient And RunSolverFlag <> runsolverEnum.runsolverGraph And FORMMDI.gscAccess <> gscAccessEnum.gscAccessUse Then
                        AddMessageToIterateForm("Checking For special junction states...")
                    End If
                    ' And binds tighter than Or: graph runs check states only when valve state
                    ' changes are allowed, and all other runs always check.
                    If RunSolverFlag = runsolverEnum.runsolverGraph And SystemCurveValveStateChangesAllowed = True Or RunSolverFlag <> runsolverEnum.runsolverGraph Then
                        ' Transient runs check special junction states only at time steps of 0 or
                        ' less.
                        If Not (RunSolverFlag = runsolverEnum.RunSolverTransient And CurrentTimeStep > 0) Then
                            SolutionOK = SpecialJctStatus(RunSolverFlag, CurrentTimeStep)
                        End If
                    End If
                End If
            Else 'APS sizing mode Then
                If SpecialJctsInModel And Optimization_Mod.OptimizationData.OptimizeLevel <= 2 Then
                    If RunSolverFlag = runsolverEnum.runsolverGraph Or FORMMDI.gscAccess = gscAccessEnum.gscAccessUse Then
                        'No message is used at this point.
                    Else
                        AddMessageToIterateForm("Checking For special junction states...")
                    End If
                    If RunSolverFlag <> runsolverEnum.runsolverGraph Or SystemCurveValveStateChangesAllowed Then
                        SolutionOK = SpecialJctStatus(RunSolverFlag, -1)
                    End If
                End If
            End If

            ' A changed special junction state rebuilds the leg, loop and pressure setup and
            ' reruns the whole solution. This loop has no pass limit and ends only on SolutionOK
            ' or a GoTo.
            If Not SolutionOK Then
                SpecialJctsChanged = True

                SetModelStatus(False, False, False)

                'Get the order in which junctions will be solved and identified
                'via numbers like 1, 2, and 3.  This includes the numbers which
                'reference the order in which the legs are solved.
                If RunSolverFlag <> runsolverEnum.runsolverGraph And FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady And FORMMDI.gscAccess <> gscAccessEnum.gscAccessUse Then
                    SetModelStatus(True, True, True)
                    DetermineLegStatus(True)

                    'All legs must be scanned - not only those changed above.
                    'This sub alters existing variable indices.
                    DetermineIsolatedLoops()
                Else
                    SetModelStatus(True, False, True)
                    DetermineLegStatus(False)

                    'All legs must be scanned - not only those changed above.
                    'This sub alters existing variable indices.
                    DetermineIsolatedLoops()
                End If

                'Identify number of pressures/levels to be solved for in the network.
                ChkConfig(False)
                SysPressStatus = ChkSysPress(True, False, False, True)
                ' Without a reference pressure the network cannot be solved, so this exits with
                ' NO_REF_PRESSURE_ERROR.
                If SysPressStatus = 0 Then
                    'Fatal error in determining solution status.  Set
                    'SolverError and exit
                    SolverError = SolverErrorEnum.NO_REF_PRESSURE_ERROR
                    GoTo LoopBack1
                End If

                'Reset controlling pressure at controlled pressure junctions
                ResetControlledDischargePressureJcts()
                'Calculate leg friction losses
                CalcLegHydroPress()
                For LegNum = 1 To NumSolverLegObjs
                    With SolverLegObj(LegNum)
                        ' Known-flow legs get their flow from FindKnownFlowInLeg because the leg
                        ' setup changed with the new states.
                        If .LegType = SolverLegObject.legtypeEnum.legtypeSet Or .LegType = SolverLegObject.legtypeEnum.legtypeSetInternal Or .LegType = SolverLegObject.legtypeEnum.legtypeSetExternal Then
                            'Get correct flow rate because initial setup is not the same anymore
                            .FlowLeg = FindKnownFlowInLeg(LegNum)
                        End If
                    End With
                Next 'LegNum
                'Move the outlet pressure of balanced relief valves that are not open
                'toward the blowdown pressure.
                For TempIndex = 1 To NumberOfComponentTypes(21)
                    With JctReliefValve(TempIndex).JReliefValve
                        If .ValveType = 1 AndAlso .Balanced Then
                            If .ValveState = False Then
                                ' Each rerun moves a closed balanced valve's outlet halfway to
                                ' blowdown. Example: blowdown 100 and current 60 give 80, then 90.
                                JctReliefValve(TempIndex).OutputPressureStag = 0.5 * (.PrBlowdown + JctReliefValve(TempIndex).OutputPressureStag)
                            End If
                        End If
                    End With
                Next

                'Calculate flows based on mass flow input
                MapKnownFlows(False)

                If NumberOfComponentTypes(9) > 0 Or ControlledPumpsExist() Then
                    UpdateDependentFlows() 'Update dependent flows at controlled pumps
                End If

                'Only then should the flow and pressures be checked and solved for
                SysPressStatus = ChkSysPress(False, False, False, False)
                ' A status of 0 here aborts only when a fatal solver error was also raised;
                ' otherwise solving continues.
                If SysPressStatus = 0 Then
                    'Fatal error in determining solution status.
                    If FatalSolverErrorExists() Then GoTo LoopBack1
                End If

                If RunSolverFlag = runsolverEnum.RunSolverTransient Or RunSolverFlag = runsolverEnum.runsolverGraph Or FORMMDI.gscAccess = gscAccessEnum.gscAccessUse Then
                Else
                    AddMessageToIterateForm("Re-running Solver because one Or more special junction states changed...")
                End If
            End If 'If SolutionOK = False Then
        Loop Until SolutionOK = True

        If RunSolverFlag <> runsolverEnum.runsolverGraph Then
            If IsHeatTransferModeled() Then
                ChngPropVaporPress()
            End If
        End If

        ' This holds only the last special-junction pass's flow count; the loop above stops
        ' past maxIter only when it did not converge.
        If CurrentFlowIterationCount > maxIter Then
            If RunSolverFlag = runsolverEnum.runsolverGraph Or FORMMDI.gscAccess = gscAccessEnum.gscAccessUse And TotalOptimizationCalls > 0 Or CurrentOptimizationStatus >= 1 Then
                ErrorFlag = True
            Else
                Exec_Time = GetElapsedRunTimeSeconds(SolverTimeElapsed)
                reply = "Did Not converge On Flow solution In " & Format(maxIter, "####") & " iterations." & IterationInfo
                System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
                ShowMessage(reply, MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing, CType(-1, HelpSource.HelpEnum), MessageBoxDefaultButton.Button1, Nothing)
            End If
            SolverError = SolverErrorEnum.FLOWRATE_CONVERGENCE_ERROR
            Call XferSolutionVars(0, True, False, False, 0)
        End If
        If RunSolverFlag = runsolverEnum.runsolverGraph Then
            'Setting values back
            TotalPIterations = TempTotalPIters
            TotalTHIterations = TempTotalTHIters
            TotalFlowIterations = TempTotalFlowIters
        End If
        Exit Sub

' Fatal errors raised after flow work jump here so that this pass's flow iterations are still
' counted. Execution then falls into LoopBack1.
FlowwasBalanced:
        TotalFlowIterations = TotalFlowIterations + CurrentFlowIterationCount
LoopBack1:
        ' Non-graph runs leave with SolverError as set. Graph runs fall through to restore the
        ' iteration totals.
        If RunSolverFlag <> runsolverEnum.runsolverGraph Then Exit Sub

SolutionNotConverged:
        If RunSolverFlag = runsolverEnum.runsolverGraph Then
            'Setting values back
            TotalPIterations = TempTotalPIters
            TotalTHIterations = TempTotalTHIters
            TotalFlowIterations = TempTotalFlowIters
        End If

    End Sub
End Module
