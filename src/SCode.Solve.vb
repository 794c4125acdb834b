' Carries the per-iteration update steps of a network solver: it applies a relaxed correction
' vector to junction pressures and tests pressure convergence, sums pump and jet pump pressure
' rises into solver legs, recomputes resistance terms for spray, relief-valve and control
' junctions from current flows, and recomputes junction temperatures and tests their convergence.
' The two convergence routines follow the same pattern: they test each junction's absolute and
' relative change, remember the largest of each and where it occurred, combine the two flags by a
' selectable mode, refresh the progress form and may append to a 10000-slot ring of history
' records. All routines read and write shared module-level arrays such as JctObj, PipeObj,
' SolverLegObj and History, so those must be sized and filled before any call.
Option Explicit On

Imports System.Diagnostics.CodeAnalysis
Imports System.Math
Imports DevExpress.XtraEditors
Imports System.Threading
Imports C1.Win.C1FlexGrid
Imports System.Windows.Forms
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraGrid
Imports DevExpress.Utils.Filtering
Imports System.Runtime.InteropServices
Imports DevExpress.Utils.VisualEffects
Imports DevExpress.Office.Utils

Partial Module SolveMod

    'may want to move with solver_mod

    Private Sub UpdatePressures(ByRef FVctr As Double(), ByRef PConvergenceFlag As Boolean, ByRef PIterations As Integer, ByRef FlowIterations As Integer, Optional ByRef UpdateIterations As Boolean = True)

        ' Static locals keep their values between calls; together they throttle how often the
        ' progress form is refreshed.
        Static LastTime As Single
        Static BeginTimer As Integer

        Dim AbsFlag As Boolean = True
        Dim RelFlag As Boolean = True
        Dim Irel As Integer
        Dim IAbs As Integer
        Dim MaxResRel As Single
        Dim MaxResAbs As Single
        Dim RelCriteria As Single
        Dim D4 As Integer
        Dim JN4 As Integer
        ' Cleared first so that an early exit on a non-finite pressure always reports not
        ' converged.
        PConvergenceFlag = False
        MaxResAbs = 0.0!
        ' Exhaustive mode tightens only the relative criterion by a factor of 100, e.g. a
        ' tolerance of 0.001 becomes 0.00001; the absolute tolerance is unchanged.
        If ComponentData.SolutionData.UseExhaustivePressureTolerance Then RelCriteria = RelPressureTolerance * 0.01 Else RelCriteria = RelPressureTolerance
        ' Walks equations rather than junctions; JctNumOfEqn maps each equation index to the
        ' junction whose pressure that equation solves for.
        For D4 = 1 To NEQNS
            JN4 = JctNumOfEqn(D4)
            ' The relaxed correction is subtracted from the current pressure, e.g. pressure 100,
            ' PressureRelax 0.5 and FVctr 4 give 98.
            JctObj(JN4).OutputPressureStag = JctObj(JN4).OutputPressureStag - PressureRelax * FVctr(D4)
            ' A non-finite result aborts with SolverError set; junctions updated earlier in this
            ' loop keep their new pressures and the rest are left untouched.
            If Double.IsInfinity(JctObj(JN4).OutputPressureStag) Or Double.IsNaN(JctObj(JN4).OutputPressureStag) Then
                SolverError = SolverErrorEnum.PRESSURE_CONVERGENCE_ERROR
                Exit Sub
            End If
            ' One junction whose step exceeds the absolute tolerance is enough to clear the
            ' absolute flag for the whole network.
            If Abs(PressureRelax * FVctr(D4)) > AbsPressureTolerance Then AbsFlag = False
            ' The relative change is measured against the already updated pressure; at exactly
            ' zero pressure the bare step is compared with the relative criterion to avoid
            ' dividing by zero.
            If Abs(JctObj(JN4).OutputPressureStag) > 0.0# Then
                If Abs((PressureRelax * FVctr(D4)) / JctObj(JN4).OutputPressureStag) > RelCriteria Then RelFlag = False
            Else
                If Abs(PressureRelax * FVctr(D4)) > RelCriteria Then RelFlag = False
            End If
            ' The largest absolute step and its junction are kept only for the progress display
            ' and history, not for the convergence decision.
            If Abs(PressureRelax * FVctr(D4)) > MaxResAbs Then
                IAbs = JN4
                MaxResAbs = Abs((PressureRelax * FVctr(D4)))
            End If
            ' The largest relative step uses the same zero-pressure fallback as the flag test
            ' above; MaxResRel starts at zero by default.
            If Abs(JctObj(JN4).OutputPressureStag) > 0.0# Then
                If Abs((PressureRelax * FVctr(D4)) / JctObj(JN4).OutputPressureStag) > MaxResRel Then
                    Irel = JN4
                    MaxResRel = Abs((PressureRelax * FVctr(D4)) / JctObj(JN4).OutputPressureStag)
                End If
            Else
                If Abs(PressureRelax * FVctr(D4)) > MaxResRel Then
                    Irel = JN4
                    MaxResRel = Abs(PressureRelax * FVctr(D4))
                End If

            End If
        Next D4
        ' Mode 0 tests absolute only, 1 relative only, 2 passes if either passes and 3 needs both;
        ' any other value leaves the flag False.
        Select Case ComponentData.SolutionData.PressureType
            Case 0
                PConvergenceFlag = AbsFlag
            Case 1
                PConvergenceFlag = RelFlag
            Case 2
                If AbsFlag Or RelFlag Then PConvergenceFlag = True
            Case 3
                If AbsFlag And RelFlag Then PConvergenceFlag = True
        End Select
        ' The factor is applied after the convergence decision, so it changes only the reported
        ' value and the history record.
        MaxResAbs = MaxResAbs * Pressure_Tol_Factor_Abs
        Dim THRelTot As Single
        Dim THAbsTot As Single
        Dim Q_out_Abs As Single
        Dim Q_out_Rel As Single
        Dim Concentration_Out_Abs As Single
        Dim Concentration_Out_Rel As Single

        ' With UpdateIterations False the pressures are still updated and tested, but nothing is
        ' shown or recorded.
        If UpdateIterations Then

            ' Refreshes when more than 50 iterations have passed since the last refresh, more than
            ' one second has elapsed, on the first iteration, or on convergence.
            If (PIterations > BeginTimer + 50 Or Microsoft.VisualBasic.DateAndTime.Timer > LastTime + 1.0! Or PIterations = 1 Or PConvergenceFlag = True) Then
                LastTime = Microsoft.VisualBasic.DateAndTime.Timer
                BeginTimer = PIterations
                With FORMSolutionProgress
                    ' The other residual columns are read back from the form's own text boxes so
                    ' that the call below re-posts them unchanged and only the pressure columns
                    ' change.
                    Q_out_Abs = CommonNumbers.CSingle(.TXT_Q_Out_Abs.Text, False, False)
                    Q_out_Rel = CommonNumbers.CSingle(.TXT_Q_Out_Rel.Text, False, False)
                    THAbsTot = CommonNumbers.CSingle(.TXT_TH_Out_Abs.Text, False, False)
                    THRelTot = CommonNumbers.CSingle(.TXT_TH_Out_Rel.Text, False, False)
                    Concentration_Out_Abs = CommonNumbers.CSingle(.TXT_Concentration_Out_Abs.Text, False, False)
                    Concentration_Out_Rel = CommonNumbers.CSingle(.TXT_Concentration_Out_Rel.Text, False, False)

                End With


                ' Totals shown are the running totals from earlier passes plus this pass's local
                ' counts.
                UpdateFormIterate(TotalPIterations + PIterations, TotalTHIterations, TotalFlowIterations + FlowIterations, TotalCIterations, MaxResAbs, THAbsTot, Q_out_Abs, Concentration_Out_Abs, MaxResRel, THRelTot, Q_out_Rel, Concentration_Out_Rel)

                ' On cancel the routine leaves before DoEvents and before writing history, with
                ' the convergence flag already set.
                If (CancelSolver() = -1) Then Exit Sub
                ' Lets the progress form repaint and lets a cancel click be processed during a
                ' long solve.
                System.Windows.Forms.Application.DoEvents()

            End If

            ' Here a record is written only when KeepHistory equals 1; the index wraps from 10000
            ' back to 1, overwriting the oldest entry.
            If ComponentData.SolutionData.KeepHistory = 1 Then
                HistoryNumber = HistoryNumber + 1
                If HistoryNumber > 10000 Then HistoryNumber = 1
                With History(HistoryNumber)
                    .HType = "P"
                    .Flow_Total = TotalFlowIterations + FlowIterations
                    .TH_Total = TotalTHIterations
                    ' A pressure record carries forward the last temperature local count; in slot
                    ' 1 nothing is copied, so that field keeps whatever the slot held before.
                    If HistoryNumber > 1 Then .TH_Local = History(HistoryNumber - 1).TH_Local
                    .P_Total = TotalPIterations + PIterations
                    .P_Local = PIterations
                    .MaxResAbs = MaxResAbs
                    .MaxResRel = MaxResRel
                    ' IAbs stays 0 when no junction had a nonzero step, and 0 is then stored
                    ' instead of a junction number.
                    If IAbs > 0 Then
                        .MaxJctAbs = JctObj(IAbs).Number
                    Else
                        .MaxJctAbs = 0
                    End If
                    If Irel > 0 Then
                        .MaxJctRel = JctObj(Irel).Number
                    Else
                        .MaxJctRel = 0
                    End If
                    ' -1 marks that pressure residuals are tracked per junction, with no pipe
                    ' involved.
                    .MaxPipeAbs = -1
                    .MaxPipeRel = -1
                End With
            End If
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds each leg's total pump and jet pump pressure rise at the leg's current flow; legs
    ''' are zeroed first because both loops accumulate with addition.
    ''' </summary>
    Private Sub UpdatePumpDPArrays(Optional ByVal ReadingArchive As Boolean = False)

        Dim Lp As Integer
        Dim JN As Integer
        Dim L As Integer
        Dim LegNum As Integer
        Dim PS As Pump

        '   update lookup and twophase pump data
        If ComponentData.NumberOfComponentTypes(componentindexEnum.tPump) > 0 Then UpdateViscConst(False, 0, -1)
        ' -1 tells ZeroPumpDPInLegs to clear every leg; without this, sums from the previous call
        ' would be added again.
        L = -1
        '   Zero array first
        ZeroPumpDPInLegs(L)
        '   Sum pump head
        For Lp = 1 To ComponentData.NumberOfComponentTypes(componentindexEnum.tPump)
            ' Pumps are reached through JctPump; ParentJctIndex gives the junction that holds the
            ' pump and from that its leg.
            PS = JctPump(Lp).JPump
            JN = PS.ParentJctIndex
            '       Don't need to deal with pump in flow split since it can never split flow
            If Not JctIsFlowPump(JN) Then
                ' Pumps handled as flow pumps are skipped here; the existing comment notes they
                ' cannot sit in a flow split.
                LegNum = JctObj(JN).JctInWhichLeg
                ' Leg number 0 means the junction is not inside a solver leg, so its pressure rise
                ' is not added anywhere.
                If LegNum > 0 Then
                    With SolverLegObj(LegNum)
                        ' Turbine-category pumps contribute through PumpAsTurbineDP with a factor
                        ' of 1, other pumps through PumpDP; both are evaluated at the leg flow
                        ' FlowLeg, so several pumps in one leg add up.
                        If JctObj(JN).JPump.PumpCategory = PumpCategoryEnum.Turbine Then
                            .PumpDPArray = .PumpDPArray + PumpAsTurbineDP(JN, .FlowLeg, 1.0!)
                        Else
                            .PumpDPArray = .PumpDPArray + PumpDP(JN, .FlowLeg)
                        End If
                    End With
                End If
            Else
            End If
        Next Lp
        '       Update jet pumps
        For Lp = 1 To ComponentData.NumberOfComponentTypes(componentindexEnum.tJetPump)
            With JctJetPump(Lp).JJetPump
                JN = .ParentJctIndex
                ' A jet pump's leg comes from its second pipe rather than from its junction, and
                ' unlike the pump loop there is no check that the leg number is positive.
                LegNum = PipeObj(JctJetPump(Lp).PipeIndex(2)).PipeInWhichLeg
                With SolverLegObj(LegNum)
                    .JetPumpDPArray = .JetPumpDPArray + JetPumpDP(JN)
                End With
            End With
        Next Lp

    End Sub

    ''' <summary>
    ''' LegIndex -1 clears legs 1 through NumSolverLegObjs; any other value clears only that one
    ''' leg. The argument is passed by reference but never changed.
    ''' </summary>
    Private Sub ZeroPumpDPInLegs(Optional ByRef LegIndex As Integer = -1)

        Dim StartNum As Integer
        Dim EndNum As Integer
        Dim Lp2 As Integer


        If LegIndex = -1 Then
            StartNum = 1
            EndNum = NumSolverLegObjs
        Else
            StartNum = LegIndex
            EndNum = LegIndex
        End If

        For Lp2 = StartNum To EndNum
            SolverLegObj(Lp2).PumpDPArray = 0.0!
            SolverLegObj(Lp2).JetPumpDPArray = 0.0!
        Next Lp2
    End Sub

    ''' <summary>
    ''' Recomputes resistance coefficients from the current summed junction flow: RSpray for spray
    ''' junctions and open spray-type relief valves, and RPress and RTemp for control junctions with
    ''' flow-limit functions. RSpray is set to -1 whenever it cannot be formed, such as at zero
    ''' flow, with no matching data set or with a non-positive pressure drop. Exit or spray flow is
    ''' also stored on each handled junction for later use.
    ''' </summary>
    Private Sub UpdateSprayJcts_Fathom()

        Dim K As Integer
        Dim Q_Sum As SinglE
        Dim K_i As SinglE
        Dim N_Pipes As Integer
        Dim Vel As SinglE
        Dim K_Temp As SinglE
        Dim Higher_Vel_Pipe As Integer
        Dim DSN As Integer
        Dim Dp As SinglE
        Dim DataUnits As String
        Dim RhoVel2 As SinglE
        Dim DP_Temp As SinglE
        Dim P As Integer
        Dim L As Integer
        Dim Lp As Integer

        ' Every junction is visited; junctions registered as GSC variables are skipped entirely
        ' and keep their current values.
        For Lp = 1 To MaxJctIndex
            If GSCManager.IsJctaGSCVariable(JctObj(Lp).Number) Then
                Continue For
            End If
            If JctObj(Lp).JctType = JunctionType.tSpray Then
                ' Loss type 3 is the curve-fit case, with two fit forms chosen by CurveFitType.
                If JctObj(Lp).JSpray.LossType = 3 Then
                    Q_Sum = SumFlowAtJct(Lp)
                    With JctObj(Lp).JSpray
                        ' When FlowType is 0 the average junction density divides each
                        ' coefficient, raised to the power K; otherwise the divisor is 1.
                        If .FlowType = 0 Then Vel = Solver3.AvgRhoAtJct(Lp) Else Vel = 1.0!
                        ' Fit type 1 builds R as the sum over K from 0 to 4 of C(K)/Vel^K times
                        ' Q^(K-2), so R times Q squared is a polynomial in Q; e.g. coefficients a,
                        ' b, c, 0, 0 with Vel 1 and Q 2 give a/4 + b/2 + c.
                        If .CurveFitType = 1 Then
                            ' Zero flow would make the Q^-2 and Q^-1 terms infinite, so -1 is
                            ' stored instead.
                            If Q_Sum = 0.0! Then
                                .RSpray = -1.0!
                            Else
                                If Q_Sum = 0.0! And JctConstant(Lp, 2) = 0.0! Then
                                    .RSpray = 1.0!
                                Else
                                    .RSpray = 0
                                    For K = 0 To 4
                                        .RSpray = .RSpray + (JctConstant(Lp, K) / Vel ^ K) * Q_Sum ^ (K - 2)
                                    Next K
                                    ' A design factor applies only when more than one pipe meets
                                    ' the junction, and the non-Newtonian correction only when
                                    ' variable properties are on or the viscosity model is not
                                    ' TTE.
                                    If JctObj(Lp).NumberOfPipes > 1 Then
                                        .RSpray = .RSpray * JctObj(Lp).DesignFactor
                                        If ComponentData.SystemData.VariableProperties = 1 Or (ComponentData.SystemData.ViscosityData.adh <> ViscosityTypeEnum.TTE) Then
                                            K = 1
                                            ' Finds the first connected pipe carrying flow to base
                                            ' the correction on; if none carries flow, pipe 1 is
                                            ' used.
                                            Do While PipeObj(JctObj(Lp).PipeIndex(K)).OutputFlowPipe = 0.0!
                                                K = K + 1
                                                If K > JctObj(Lp).NumberOfPipes Then
                                                    K = 1
                                                    Exit Do
                                                End If
                                            Loop
                                            P = JctObj(Lp).PipeIndex(K)
                                            .RSpray = .RSpray * GetKCorrectForNonnewtonian(Lp, P, .LossType)
                                        End If
                                    End If
                                End If
                            End If
                        ' Fit type 2 interpolates a pressure drop from the raw data set named by
                        ' the junction at the current flow, divided by density when FlowType is 0,
                        ' then divides by Q squared.
                        ElseIf .CurveFitType = 2 Then
                            DP_Temp = 1.0!
                            If .FlowType = 0 Then RhoVel2 = Q_Sum / Solver3.AvgRhoAtJct(Lp) Else RhoVel2 = Q_Sum
                            ' A data-set index of 0 or less means no matching set was found, and
                            ' -1 is stored.
                            DSN = ComponentData.RawDataManager.GetDataSetIndex(JctObj(Lp).RawDataFileName)
                            If DSN > 0 Then
                                Dp = ComponentData.RawDataManager(DSN).GetInterpolatedValueSolverUnits(RhoVel2, 1)
                                DataUnits = ComponentData.RawDataManager(DSN).YUnits(1)
                                ' Y units outside the pressure family are treated as head and
                                ' converted through HToP using the junction's first pipe.
                                If IsUnitsInFamily(UnitsFamilyEnum.Pressure, DataUnits) Then
                                    Dp = DP_Temp * Dp
                                Else
                                    Dp = DP_Temp * Dp * HToP(JctObj(Lp).PipeIndex(1), G)
                                End If
                                If Q_Sum <> 0.0! Then
                                    ' E.g. an interpolated pressure drop of 50 at Q 5 gives RSpray
                                    ' 2.
                                    .RSpray = Dp / Q_Sum ^ 2
                                    If JctObj(Lp).NumberOfPipes > 1 Then
                                        .RSpray = .RSpray * JctObj(Lp).DesignFactor
                                        If ComponentData.SystemData.VariableProperties = 1 Or (ComponentData.SystemData.ViscosityData.adh <> ViscosityTypeEnum.TTE) Then
                                            K = 1
                                            Do While PipeObj(JctObj(Lp).PipeIndex(K)).OutputFlowPipe = 0.0!
                                                K = K + 1
                                                If K > JctObj(Lp).NumberOfPipes Then
                                                    K = 1
                                                    Exit Do
                                                End If
                                            Loop
                                            P = JctObj(Lp).PipeIndex(K)
                                            .RSpray = .RSpray * GetKCorrectForNonnewtonian(Lp, P, .LossType)
                                        End If
                                    End If
                                Else
                                    .RSpray = -1.0!
                                End If
                            Else
                                .RSpray = -1.0
                            End If
                        End If
                    End With
                ElseIf (JctObj(Lp).JSpray.LossType = 0 Or JctObj(Lp).JSpray.LossType = 1) And JctObj(Lp).JctEqnNumber <> 0 Then
                    If SprayJctIsOpen(Lp) Then
                        ' find a pipe index to use for kf correct
                        K = 1
                        Do While PipeObj(JctObj(Lp).PipeIndex(K)).OutputFlowPipe = 0.0!
                            K = K + 1
                            If K > JctObj(Lp).NumberOfPipes Then
                                K = 1
                                Exit Do
                            End If
                        Loop
                        P = JctObj(Lp).PipeIndex(K)
                        ' get k
                        JctObj(Lp).JSpray.RSpray = CSng(1.0! / (2 * (JctObj(Lp).JSpray.CdASolver * JctObj(Lp).JSpray.SpargerHolesSolver) ^ 2 * Solver3.AvgRhoAtJct(Lp) * 32.17404 / 0.0069444438888889))
                        If JctObj(Lp).NumberOfPipes > 1 Then JctObj(Lp).JSpray.RSpray = JctObj(Lp).DesignFactor * JctObj(Lp).JSpray.RSpray
                        ' Here the non-Newtonian correction is applied whatever the property
                        ' settings, unlike in the curve-fit branches.
                        JctObj(Lp).JSpray.RSpray = JctObj(Lp).JSpray.RSpray * GetKCorrectForNonnewtonian(Lp, P, JctObj(Lp).JSpray.LossType)
                    End If

                End If
                ' Exit flow is stored for every spray junction, whatever its loss type and whether
                ' or not a resistance was recomputed.
                JctObj(Lp).JSpray.ExitFlowrate = SumFlowAtJct(Lp)

            ElseIf ReliefValveType(Lp) = ReliefValveTypeEnum.tSpray And (JctObj(Lp).SpecialCondition <> SpecialConditionEnum.Double_Loop_Junction) Then
                If JctObj(Lp).GetJctState = jctstatusEnum.jctstatusOpen Then
                    ' This curve-fit branch mirrors the spray junction one, but also stores the
                    ' summed flow in MDotSpray first.
                    If JctObj(Lp).JReliefValve.LossType = 3 Then ' curve fit
                        Q_Sum = SumFlowAtJct(Lp)
                        JctObj(Lp).JReliefValve.MDotSpray = Q_Sum ' Store flowrate into object
                        With JctObj(Lp).JReliefValve
                            If .FlowType = 0 Then Vel = Solver3.AvgRhoAtJct(Lp) Else Vel = 1.0!
                            If .CurveFitType = 1 Then
                                If Q_Sum = 0.0! Then
                                    .RSpray = -1.0!
                                Else
                                    If Q_Sum = 0.0! And JctConstant(Lp, 2) = 0.0! Then
                                        .RSpray = 1.0!
                                    Else
                                        .RSpray = 0
                                        For K = 0 To 4
                                            .RSpray = .RSpray + (JctConstant(Lp, K) / Vel ^ K) * Q_Sum ^ (K - 2)
                                        Next K
                                        If JctObj(Lp).NumberOfPipes > 1 Then
                                            .RSpray = .RSpray * JctObj(Lp).DesignFactor
                                            If ComponentData.SystemData.VariableProperties = 1 Or (ComponentData.SystemData.ViscosityData.adh <> ViscosityTypeEnum.TTE) Then
                                                K = 1
                                                Do While PipeObj(JctObj(Lp).PipeIndex(K)).OutputFlowPipe = 0.0!
                                                    K = K + 1
                                                    If K > JctObj(Lp).NumberOfPipes Then
                                                        K = 1
                                                        Exit Do
                                                    End If
                                                Loop
                                                P = JctObj(Lp).PipeIndex(K)
                                                .RSpray = .RSpray * GetKCorrectForNonnewtonian(Lp, P, .LossType)
                                            End If
                                        End If
                                    End If
                                End If
                            ElseIf .CurveFitType = 2 Then
                                DP_Temp = 1.0!
                                If .FlowType = 0 Then RhoVel2 = Q_Sum / Solver3.AvgRhoAtJct(Lp) Else RhoVel2 = Q_Sum
                                DSN = ComponentData.RawDataManager.GetDataSetIndex(JctObj(Lp).RawDataFileName)
                                If DSN > 0 Then
                                    Dp = ComponentData.RawDataManager(DSN).GetInterpolatedValueSolverUnits(RhoVel2, 1)
                                    DataUnits = ComponentData.RawDataManager(DSN).YUnits(1)
                                    If IsUnitsInFamily(UnitsFamilyEnum.Pressure, DataUnits) Then
                                        Dp = DP_Temp * Dp
                                    Else
                                        Dp = DP_Temp * Dp * HToP(JctObj(Lp).PipeIndex(1), G)
                                    End If
                                    If Q_Sum <> 0.0! Then
                                        .RSpray = Dp / Q_Sum ^ 2
                                        If JctObj(Lp).NumberOfPipes > 1 Then
                                            .RSpray = .RSpray * JctObj(Lp).DesignFactor
                                            If ComponentData.SystemData.VariableProperties = 1 Or (ComponentData.SystemData.ViscosityData.adh <> ViscosityTypeEnum.TTE) Then
                                                K = 1
                                                Do While PipeObj(JctObj(Lp).PipeIndex(K)).OutputFlowPipe = 0.0!
                                                    K = K + 1
                                                    If K > JctObj(Lp).NumberOfPipes Then
                                                        K = 1
                                                        Exit Do
                                                    End If
                                                Loop
                                                P = JctObj(Lp).PipeIndex(K)
                                                .RSpray = .RSpray * GetKCorrectForNonnewtonian(Lp, P, .LossType)
                                            End If
                                        End If
                                    Else
                                        .RSpray = -1.0!
                                    End If
                                Else
                                    .RSpray = -1.0!
                                End If
                            End If
                        End With
                    ElseIf JctObj(Lp).JReliefValve.LossType = 5 Or JctObj(Lp).JReliefValve.LossType = 8 Then
                        Q_Sum = SumFlowAtJct(Lp)
                        JctObj(Lp).JReliefValve.MDotSpray = Q_Sum
                        N_Pipes = JctObj(Lp).NumLegsAtJct
                        ' Solution variables are transferred for each leg at the junction before
                        ' GetReliefValveDP runs, since that call needs current leg values.
                        For Higher_Vel_Pipe = 1 To N_Pipes
                            L = JctObj(Lp).LegsAtJct(Higher_Vel_Pipe)
                            XferSolutionVars(L, False, True)
                        Next Higher_Vel_Pipe
                        ' Find donor leg and receiver leg for DP
                        DP_Temp = GetReliefValveDP(Lp, 1, True)
                        ' A pressure drop of zero or less leaves no valid resistance, so -1 is
                        ' stored.
                        If DP_Temp <= 0.0! Then
                            JctObj(Lp).JReliefValve.RSpray = -1.0!
                        Else
                            With JctObj(Lp).JReliefValve
                                ' The second pipe is used when its signed index is positive,
                                ' otherwise the first pipe.
                                If JctObj(Lp).PipeIndexSigned(2) > 0 Then P = JctObj(Lp).PipeIndex(2) Else P = JctObj(Lp).PipeIndex(1)
                                K_i = FindKFactorReliefValve(Lp, .LossType, Q_Sum, DP_Temp, P)

                                ' RSpray scales with the design factor and K and inversely with
                                ' density times the square of the pipe's reduced-diameter area, so
                                ' halving that area quadruples it.
                                .RSpray = JctObj(Lp).DesignFactor * K_i * (0.5 * (180 / PI) * (180 / PI) / (32.17404 * GetRhoAtJct(Lp, P) * PipeObj(P).Area(diaChangeEnum.diaSolverReduced) ^ 2))
                                .RSpray = .RSpray * GetKCorrectForNonnewtonian(Lp, P, .LossType)
                            End With

                        End If
                    End If
                End If

            ElseIf (JctObj(Lp).JctEqnNumber <> 0) Then
                If JctObj(Lp).JctType = JunctionType.tControl Then
                    If JctObj(Lp).JControl.FlowLimitType = FunctionType.D_FL_Function Then
                        Q_Sum = SumFlowAtJct(Lp)
                        ' When the summed flow is below MinRPress, the stored out-of-range value
                        ' is used instead of the data lookup.
                        If Q_Sum < JctObj(Lp).JControl.MinRPress Then
                            JctObj(Lp).JControl.RPress = JctObj(Lp).JControl.RPressOutOfRange
                        Else
                            ' With no data file index, RPress keeps its previous value before the
                            ' limits are applied below.
                            If JctObj(Lp).JControl.RPressFlowDataFileIndex > 0 Then
                                K_Temp = ComponentData.RawDataManager(JctObj(Lp).JControl.RPressFlowDataFileIndex).GetInterpolatedValueSolverUnits(Q_Sum)
                                JctObj(Lp).JControl.RPress = (32.17405 * (Solver3.AvgRhoAtJct(Lp) * Q_Sum ^ 2) / PipeObj(JctObj(Lp).PipeIndex(1)).Area(diaChangeEnum.diaSolverReduced) ^ 2) * (1.0! / K_Temp) * _
                                                             (0.5 * (180 / PI) * (180 / PI) / (32.17404 * GetRhoAtJct(Lp, JctObj(Lp).PipeIndex(1)) * PipeObj(JctObj(Lp).PipeIndex(1)).Area(diaChangeEnum.diaSolverReduced) ^ 2))
                                ' Rounded to 8 significant digits after it is computed from the
                                ' interpolated K_Temp, the inlet pipe area and densities.
                                JctObj(Lp).JControl.RPress = LockSignificantDigits(JctObj(Lp).JControl.RPress, 8)
                            End If
                        End If
                        ' check limits, apply factor
                        JctObj(Lp).JControl.RPress = ApplyTheLimits(JctObj(Lp).JControl.RPress, JctObj(Lp).JControl.MinRPressFactor() * JctObj(Lp).JControl.MinRPress, JctObj(Lp).JControl.MaxRPressFactor() * JctObj(Lp).JControl.MaxRPress)
                    ElseIf (JctObj(Lp).JControl.FlowLimitType = FunctionType.DT_FL_Function) Then
                        Q_Sum = SumFlowAtJct(Lp)
                        If Q_Sum < JctObj(Lp).JControl.MinRPress Then
                            JctObj(Lp).JControl.RPress = JctObj(Lp).JControl.RPressOutOfRange
                        Else
                            If JctObj(Lp).JControl.RPressFlowDataFileIndex > 0 Then
                                K_Temp = ComponentData.RawDataManager(JctObj(Lp).JControl.RPressFlowDataFileIndex).GetInterpolatedValueSolverUnits(Q_Sum)
                                JctObj(Lp).JControl.RPress = (32.17405 * (Solver3.AvgRhoAtJct(Lp) * Q_Sum ^ 2) / PipeObj(JctObj(Lp).PipeIndex(1)).Area(diaChangeEnum.diaSolverReduced) ^ 2) * (1.0! / K_Temp) * _
                                                             (0.5 * (180 / PI) * (180 / PI) / (32.17404 * GetRhoAtJct(Lp, JctObj(Lp).PipeIndex(1)) * PipeObj(JctObj(Lp).PipeIndex(1)).Area(diaChangeEnum.diaSolverReduced) ^ 2))
                                JctObj(Lp).JControl.RPress = LockSignificantDigits(JctObj(Lp).JControl.RPress, 8)
                            End If
                        End If
                        ' check limits, apply factor
                        JctObj(Lp).JControl.RPress = ApplyTheLimits(JctObj(Lp).JControl.RPress, JctObj(Lp).JControl.MinRPressFactor() * JctObj(Lp).JControl.MinRPress, JctObj(Lp).JControl.MaxRPressFactor() * JctObj(Lp).JControl.MaxRPress)
                        ' RTemp is flow times CpSolver times the gap between the temperature set
                        ' point and inlet temperature, e.g. flow 2, Cp 1, set point 100 and inlet
                        ' 90 give 20 before the limits.
                        JctObj(Lp).JControl.RTemp = ApplyTheLimits(SumFlowAtJct(Lp) * JctObj(Lp).JControl.CpSolver * (JctObj(Lp).JControl.TStagSetPointValue - JctObj(Lp).InputTemperatureStag), 20000000000.0, 1000.0)
                        JctObj(Lp).JControl.RTemp = LockSignificantDigits(JctObj(Lp).JControl.RTemp, 5)

                    End If
                End If
                ' Every junction reaching this branch has its summed flow stored in
                ' JReliefValve.MDotSpray, control junctions included.
                Q_Sum = SumFlowAtJct(Lp)
                JctObj(Lp).JReliefValve.MDotSpray = Q_Sum '   Store flowrate into object
            End If
        Next Lp

    End Sub


    ''' <summary>
    ''' Recomputes junction temperatures for one thermal iteration and judges convergence from how
    ''' far each stagnation temperature moved during that update.
    ''' </summary>
    Private Sub UpdateTemperatures(ByRef TemperatureConvergenceFlag As Boolean, ByRef PIterations As Integer, ByRef THIterations As Integer, ByRef FlowIterations As Integer)

        Dim Jp As Integer
        ' Snapshot of temperatures taken before the update; index 0 is allocated but not used.
        Dim TSave(MaxJctIndex) As Double
        Dim MaxResAbs As Single
        Dim IAbs As Integer
        Dim MaxResRel As SinglE
        Dim Irel As Integer
        Dim AbsFlag As Boolean = True
        Dim RelFlag As Boolean = True
        Dim JctStat As Integer

        TemperatureConvergenceFlag = False

        MaxResAbs = 0.0!
        For Jp = 1 To MaxJctIndex
            TSave(Jp) = JctObj(Jp).OutputTemperatureStag
        Next

        ' Energy, properties, volume-balance junctions and pump data are refreshed in this order
        ' before CalcJctTemp, so the new temperatures reflect all of them.
        CalcPipeJctEnergy(True, False)
        ChangeProperties()
        UpdateVolBalJcts()
        UpdatePumpData(False)

        ' calculate jct temperature and enthalpy
        CalcJctTemp()

        '  GetResidual Error for this iteration
        For Jp = 1 To MaxJctIndex
            JctStat = JctObj(Jp).ModelStatus
            ' Junctions with ModelStatus 1, 3, 4 or 5 are left out of both the convergence test
            ' and the largest-change tracking.
            If Not ((JctStat = 1) Or (JctStat > 2 And JctStat < 6)) Then

                If System.Math.Abs(JctObj(Jp).OutputTemperatureStag - TSave(Jp)) > AbsTemperatureEnthalpyTolerance Then AbsFlag = False
                ' The relative change is taken against the old temperature; at zero the bare
                ' change is compared with the relative tolerance to avoid dividing by zero.
                If System.Math.Abs(TSave(Jp)) > 0 Then
                    If System.Math.Abs((JctObj(Jp).OutputTemperatureStag - TSave(Jp)) / TSave(Jp)) > RelTemperatureEnthalpyTolerance Then RelFlag = False
                Else
                    If Abs(JctObj(Jp).OutputTemperatureStag - TSave(Jp)) > RelTemperatureEnthalpyTolerance Then RelFlag = False
                End If

                If Abs(JctObj(Jp).OutputTemperatureStag - TSave(Jp)) > MaxResAbs Then
                    MaxResAbs = Abs(JctObj(Jp).OutputTemperatureStag - TSave(Jp))
                    IAbs = Jp
                End If
                If Abs(TSave(Jp)) > 0 Then
                    If Abs((JctObj(Jp).OutputTemperatureStag - TSave(Jp)) / TSave(Jp)) > MaxResRel Then
                        MaxResRel = Abs((JctObj(Jp).OutputTemperatureStag - TSave(Jp)) / TSave(Jp))
                        Irel = Jp
                    End If
                Else
                    If Abs(JctObj(Jp).OutputTemperatureStag - TSave(Jp)) > MaxResRel Then
                        MaxResRel = Abs(JctObj(Jp).OutputTemperatureStag - TSave(Jp))
                        Irel = Jp
                    End If
                End If
            End If
        Next Jp

        ' Same mode mapping as for pressures: 0 absolute, 1 relative, 2 either, 3 both, any other
        ' value not converged.
        Select Case ComponentData.SolutionData.TemperatureEnthalpyType
            Case 0
                TemperatureConvergenceFlag = AbsFlag
            Case 1
                TemperatureConvergenceFlag = RelFlag
            Case 2
                If AbsFlag Or RelFlag Then TemperatureConvergenceFlag = True
            Case 3
                If AbsFlag And RelFlag Then TemperatureConvergenceFlag = True
        End Select

        ' Pressure, flow and concentration columns are read back from the form so that only the
        ' temperature residuals change; unlike the pressure routine, this refresh runs on every
        ' call without throttling.
        UpdateFormIterate(TotalPIterations, TotalTHIterations + THIterations, TotalFlowIterations + FlowIterations, TotalCIterations, CommonNumbers.CSingle(FORMSolutionProgress.TXT_P_Out_Abs.Text, False, False), MaxResAbs, CommonNumbers.CSingle(FORMSolutionProgress.TXT_Q_Out_Abs.Text, False, False), CommonNumbers.CSingle(FORMSolutionProgress.TXT_Concentration_Out_Abs.Text, False, False), CommonNumbers.CSingle(FORMSolutionProgress.TXT_P_Out_Rel.Text, False, False), MaxResRel, CommonNumbers.CSingle(FORMSolutionProgress.TXT_Q_Out_Rel.Text, False, False), CommonNumbers.CSingle(FORMSolutionProgress.TXT_Concentration_Out_Rel.Text, False, False))

        ' On cancel the routine leaves before writing history; the convergence flag is already
        ' set.
        If (CancelSolver() = -1) Then Exit Sub

        ' Here any nonzero KeepHistory writes a record, whereas the pressure routine writes only
        ' when it equals 1; the index wraps at 10000 the same way.
        If ComponentData.SolutionData.KeepHistory <> 0 Then
            HistoryNumber = HistoryNumber + 1
            If HistoryNumber > 10000 Then HistoryNumber = 1
            With History(HistoryNumber)
                .HType = "T"
                .TH_Local = THIterations
                .TH_Total = TotalTHIterations + THIterations
                .Flow_Total = TotalFlowIterations + FlowIterations
                .P_Total = TotalPIterations
                ' A temperature record carries forward the last pressure local count; slot 1 keeps
                ' whatever it held before.
                If HistoryNumber > 1 Then .P_Local = History(HistoryNumber - 1).P_Local
                .MaxResAbs = MaxResAbs
                .MaxResRel = MaxResRel
                If IAbs > 0 Then
                    .MaxJctAbs = JctObj(IAbs).Number
                Else
                    .MaxJctAbs = 0
                End If
                If Irel > 0 Then
                    .MaxJctRel = JctObj(Irel).Number
                Else
                    .MaxJctRel = 0
                End If
                ' -1 marks that temperature residuals are tracked per junction, with no pipe
                ' involved.
                .MaxPipeAbs = -1
                .MaxPipeRel = -1
            End With
        End If


    End Sub

End Module
