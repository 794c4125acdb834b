Imports System.Windows.Forms
Imports DevExpress.XtraSpreadsheet.Commands
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Math
Imports System.Linq
Imports DevExpress.XtraBars.Ribbon
Imports System.Runtime.InteropServices
Imports DevExpress.Utils.Drawing

Imports DevExpress.XtraEditors
Imports System.Xml.Serialization

Partial Module SolveMod

    ''' <summary>
    ''' Runs before every solution attempt. It rebuilds junction flow and loss constants from the
    ''' current control values, then re-maps known flows if any fixed junction flow moved.
    ''' </summary>
    Private Sub ReCalcJctLossConstants()
        'called before every solution attempt to recalc JctVarLoss constants that may have changed due to controls
        'redo Curve Fit Types. Nothing should be locked down.

        'assumes both solver leg velocities and all seeded velocities have been removed except for unseeded pipes

        Dim JctIndex As Integer
        Dim JctVarLoss(0 To 1) As Single
        ' One scratch buffer is shared by every junction type. Each branch fills all five entries
        ' before calling SetupJctVarLoss, so no constants carry over from a previous junction.
        Dim tempJctVarLoss(0 To 4) As Single
        Dim LegIndex As Integer
        ' This flag is set only where the old FlowJct is compared with the new value before it is
        ' overwritten. Keep each compare ahead of its assignment, or a change is never detected.
        Dim AnyLegSetFlowChanged As Boolean = False
        Dim dP As Single

        For JctIndex = 1 To MaxJctIndex

            Select Case JctObj(JctIndex).JctType

                Case GlobalDeclarations.jcttypeBranch
                    With JctObj(JctIndex).JBranch
                        If .BoundaryFlowType = GlobalDeclarations.btypeConstant Then
                            If UnitsExist(.BoundaryFlowUnits) And JctObj(JctIndex).IsGSCVariableTypeUsed(0) = False Then
                                ' Mass flow is density times volumetric flow converted to CFS.
                                ' This is skipped when the units are missing or variable GSC type
                                ' 0 is used, and the previous FlowJct is then kept.
                                .BoundaryFlowSolver = AvgRhoAtJct(JctIndex) * .BoundaryFlow * Convert_To_CFS(.BoundaryFlowUnits)
                                If JctObj(JctIndex).FlowJct <> .BoundaryFlowSolver Then AnyLegSetFlowChanged = True
                                JctObj(JctIndex).FlowJct = .BoundaryFlowSolver
                            End If
                        End If
                    End With

                Case GlobalDeclarations.jcttypeControlValve
                    With JctObj(JctIndex).JControlValve
                        If JctObj(JctIndex).IsGSCVariableTypeUsed(0) = False Then

                            Select Case .ValveType
                                Case GlobalDeclarations.cvtypePV, GlobalDeclarations.cvtypePRV
                                    'control depends on pressure specified

                                    If .ControlType = GlobalDeclarations.controltypeConstant Then
                                        ' Ambient pressure at the junction elevation is added to
                                        ' the head above that elevation. For example, a setting of
                                        ' 100 ft at an elevation of 20 ft gives HToP × 80 plus
                                        ' ambient.
                                        dP = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(JctIndex).JctElevation(1), 0)
                                        .PressureControlSolver = HToP(JctObj(JctIndex).PipeIndex(1), G, True, False) * (Convert_To_Feet(.ControlUnits) * .ControlValue - JctObj(JctIndex).JctElevation(1)) + dP
                                        JctObj(JctIndex).OutputPressureStag = .PressureControlSolver

                                        ' This value is stored as Single.
                                        ' ResetControlledDischargePressureJcts copies it back into
                                        ' OutputPressureStag when no override is active.
                                        JctObj(JctIndex).JControlValve.PrSet = CSng(JctObj(JctIndex).OutputPressureStag)
                                    End If

                                Case GlobalDeclarations.cvtypePDV
                                    ' pressure differential control valve

                                    If .ControlType = GlobalDeclarations.controltypeConstant Then JctConstant(JctIndex, 0) = HToP(JctObj(JctIndex).PipeIndex(1), G, True, False) * Convert_To_Feet(.ControlUnits) * .ControlValue

                                Case GlobalDeclarations.cvtypeFCV
                                    'flow control valve

                                    If .ControlType = GlobalDeclarations.controltypeConstant Then
                                        .FlowControlSolver = AvgRhoAtJct(JctIndex) * .ControlValue * Convert_To_CFS(.ControlUnits)
                                        If JctObj(JctIndex).FlowJct <> .FlowControlSolver Then AnyLegSetFlowChanged = True
                                        JctObj(JctIndex).FlowJct = .FlowControlSolver  '`702 from 7966

                                    End If
                            End Select
                        End If
                    End With

                Case GlobalDeclarations.jcttypeFlowKnown
                    With JctObj(JctIndex).JFlowKnown
                        ' Closed junctions (non-empty JctClosedBy) are skipped and keep their
                        ' previous FlowJct.
                        If JctObj(JctIndex).IsGSCVariableTypeUsed(0) = False And .FlowType = GlobalDeclarations.ftypeConstant And JctObj(JctIndex).JctClosedBy.Length <= 0 Then
                            .FlowSolver = PipeObj(JctObj(JctIndex).PipeIndex(1)).rho * .Flow * Convert_To_CFS(.FlowUnits)
                            .FlowSolver *= .SlurryFlowMultiplier
                            ' Position 1 stores the flow with a negative sign. Any other Position
                            ' leaves FlowJct unchanged.
                            Select Case .Position
                                Case 0
                                    If JctObj(JctIndex).FlowJct <> .FlowSolver Then AnyLegSetFlowChanged = True
                                    JctObj(JctIndex).FlowJct = .FlowSolver

                                Case 1
                                    If JctObj(JctIndex).FlowJct <> -.FlowSolver Then AnyLegSetFlowChanged = True
                                    JctObj(JctIndex).FlowJct = -.FlowSolver
                            End Select
                        End If
                    End With

                Case GlobalDeclarations.jcttypeGeneralComponent
                    With JctObj(JctIndex).JGenComp
                        ' When CurveFitType is 2, no constants are rebuilt here and the existing
                        ' ones are kept.
                        If (.LossType = GlobalDeclarations.ltypeVar) And .CurveFitType <> 2 Then
                            For i As Integer = 0 To 4
                                tempJctVarLoss(i) = .CurveFitConstant(i) * .LossMultiplierValue
                            Next

                            SetupJctVarLoss(JctIndex, .LossType, .FlowType, .FlowUnits, .PressureType, .PressureUnits, tempJctVarLoss)
                        End If
                    End With

                Case GlobalDeclarations.jcttypeHeatExch
                    With JctObj(JctIndex).JHeatExch
                        If (.LossType = GlobalDeclarations.ltypeVar) And .CurveFitType <> 2 Then
                            For i As Integer = 0 To 4
                                'find loss relationship dP=f(Q)
                                tempJctVarLoss(i) = .CurveFitConstant(i) * .LossMultiplierValue
                            Next

                            SetupJctVarLoss(JctIndex, .LossType, .FlowType, .FlowUnits, .PressureType, .PressureUnits, tempJctVarLoss)
                        End If
                    End With

                Case GlobalDeclarations.jcttypeJetPump
                    With JctObj(JctIndex).JJetPump
                        If .SupplyPressureType = GlobalDeclarations.ptypeConstant Then
                            ' ignore effects of elevation difference since motive head mirrors existing velocity head, *** 4/12.... leave in for now in case reverse
                            .JetPumpSupplyPressure = HToP(JctObj(JctIndex).PipeIndex(1), G, True, False) * .SupplyPressure * Convert_To_Feet(.SupplyPressureUnits)
                        End If
                        ' A changed supply flow sets AnyLegSetFlowChanged before FlowJct is overwritten.
                        If .SupplyFlowType = GlobalDeclarations.ftypeConstant Then
                            If JctObj(JctIndex).FlowJct <> PipeObj(JctObj(JctIndex).PipeIndex(1)).rho * .SupplyFlow * Convert_To_CFS(.SupplyFlowUnits) Then AnyLegSetFlowChanged = True
                            JctObj(JctIndex).FlowJct = PipeObj(JctObj(JctIndex).PipeIndex(1)).rho * .SupplyFlow * Convert_To_CFS(.SupplyFlowUnits)
                        End If
                    End With

                Case GlobalDeclarations.jcttypeReliefValve
                    With JctObj(JctIndex).JReliefValve
                        ' For balanced relief valves, PrCrackDiff is not recalculated here.
                        If .CrackPressureType = GlobalDeclarations.ptypeConstant And (Not .Balanced) Then .PrCrackDiff = HToP(JctObj(JctIndex).PipeIndex(1), G, True, False) * .CrackPressure * Convert_To_Feet(.CrackPressureUnits)
                        If .ValveType = GlobalDeclarations.rvtypeStorage Then
                            If (.CrackPressureType = GlobalDeclarations.ptypeConstant) Then
                                dP = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(JctIndex).JctElevation(1), 0)
                                ' Storage relief valves get an exit pressure of the same form as
                                ' the PRV setting: ambient plus back-pressure head above the
                                ' junction elevation.
                                P_Exit(JctIndex) = HToP(JctObj(JctIndex).PipeIndex(1), G, True, False) * (Convert_To_Feet(.BackPressureUnits) * .BackPressure - JctObj(JctIndex).JctElevation(1)) + dP
                            End If
                        End If
                        If .LossType = GlobalDeclarations.ltypeVar And (.CurveFitType <> 2) Then
                            For i As Integer = 0 To 4
                                'find loss relationship dP=f(Q)
                                tempJctVarLoss(i) = .CurveFitConstant(i) * .LossMultiplierValue
                            Next

                            SetupJctVarLoss(JctIndex, .LossType, .FlowType, .FlowUnits, .PressureType, .PressureUnits, tempJctVarLoss)
                        End If
                    End With

                Case GlobalDeclarations.jcttypeCheckValve
                    With JctObj(JctIndex).JCheckValve
                        If (.LossType = GlobalDeclarations.ltypeVar) And (.CurveFitType <> 2) Then
                            For i As Integer = 0 To 4
                                'find loss relationship dP=f(Q)
                                tempJctVarLoss(i) = .CurveFitConstant(i) * .LossMultiplierValue
                            Next
                            SetupJctVarLoss(JctIndex, .LossType, .FlowType, .FlowUnits, .PressureType, .PressureUnits, tempJctVarLoss)
                        End If
                    End With
                Case GlobalDeclarations.jcttypeOrifice
                    With JctObj(JctIndex).JOrifice
                        If (.LossType = GlobalDeclarations.ltypeVar) And (.CurveFitType <> 2) Then
                            For i As Integer = 0 To 4
                                'find loss relationship dP=f(Q)
                                tempJctVarLoss(i) = .CurveFitConstant(i) * .LossMultiplierValue
                            Next
                            SetupJctVarLoss(JctIndex, .LossType, .FlowType, .FlowUnits, .PressureType, .PressureUnits, tempJctVarLoss)
                        End If
                    End With
                Case GlobalDeclarations.jcttypePump
                    With JctObj(JctIndex).JPump

                        Select Case .PumpType

                            Case GlobalDeclarations.pumptypeFixedHead
                                'headcurve constants handled by pump... was treated as known pressure.

                            Case GlobalDeclarations.pumptypeFixedFlow
                                'unseeded flow legs and Q+ pump legs have paramount flow....Only checking basic pump flow. This is NOT an exception that could impact mapping.
                                'treat like a pump with a lossless headcurve....was treated as known flow.

                                If JctObj(JctIndex).IsGSCVariableTypeUsed(1) = False Then
                                    ' This applies only when variable GSC type 1 is not used.
                                    ' Otherwise the pump keeps its current FlowJct.
                                    If JctObj(JctIndex).FlowJct <> .PumpFlowSolver Then AnyLegSetFlowChanged = True
                                    JctObj(JctIndex).FlowJct = .PumpFlowSolver
                                End If

                            Case GlobalDeclarations.pumptypeFixedSpeed
                                'headcurve constants handled by pump

                            Case GlobalDeclarations.pumptypeVariableSpeed
                                'headcurve constants handled by pump... was treated as known pressure
                            Case GlobalDeclarations.pumptypeControl
                                ' NO variation means no mapping problem
                                ' variation both flow and head could vary, but if pump flow contributes to an unseeded leg then flow is paramount, matching flow will padd up the unseeded leg and thereby set head.....no chance of mapping because all comps in this type of loop have determined heads

                                If .IsControlFlowPump Then
                                    ' The assignment sits inside the inequality test. An unchanged
                                    ' control flow therefore neither sets the flag nor rewrites
                                    ' FlowJct.
                                    If JctObj(JctIndex).FlowJct <> .PumpControlFlow * .SlurryFlowMultiplier Then
                                        AnyLegSetFlowChanged = True
                                        JctObj(JctIndex).FlowJct = .PumpControlFlow * .SlurryFlowMultiplier
                                    End If
                                End If
                        End Select
                    End With

                Case GlobalDeclarations.jcttypeScreen
                    With JctObj(JctIndex).JScreen
                        If (.LossType = GlobalDeclarations.ltypeVar) And (.CurveFitType <> 2) Then
                            For i As Integer = 0 To 4
                                'find loss relationship dP=f(Q)
                                tempJctVarLoss(i) = .CurveFitConstant(i) * .LossMultiplierValue
                            Next
                            SetupJctVarLoss(JctIndex, .LossType, .FlowType, .FlowUnits, .PressureType, .PressureUnits, tempJctVarLoss)
                        End If
                    End With

                Case GlobalDeclarations.jcttypeSpray

                    Dim CdA As Single
                    With JctObj(JctIndex).JSpray
                        If (.LossType = GlobalDeclarations.ltypeConstant And UnitsExist(.FlowAreaUnits)) Or .LossType = GlobalDeclarations.ltypeKFactor Then
                            If .LossType = GlobalDeclarations.ltypeConstant Then
                                CdA = .CdASolver
                            ElseIf .LossType = GlobalDeclarations.ltypeKFactor Then
                                ' The K-factor is turned into an equivalent CdA. LossType decides
                                ' which source is used.
                                CdA = CSng(.KFireSolver * Sqrt(0.006731509123029702) * .KFireFactor)
                            End If

                            ' Total CdA scales with the hole count. For example, 0.01 per hole
                            ' with 4 holes gives 0.04.
                            CdA *= .SpargerHolesSolver

                            If JctObj(JctIndex).JctClosedBy <> "" Then 'closed by something
                                ' An RSpray of -1 marks the spray as closed. The same marker is
                                ' used when CdA is not positive.
                                .RSpray = -1
                            Else
                                If CdA > 0 And JctObj(JctIndex).SpecialConditionSolver <> GlobalDeclarations.spconditionClosed And JctObj(JctIndex).JctClosedBy = "" Then
                                    ' The resistance varies as 1/CdA², so doubling CdA cuts RSpray
                                    ' to a quarter.
                                    .RSpray = CSng(1 / (2 * (CdA ^ 2) * AvgRhoAtJct(JctIndex) * 32.17404 / 0.0069444438888889))
                                    ' DesignFactor is applied only when more than one pipe meets
                                    ' the junction.
                                    If JctObj(JctIndex).NumberOfPipes > 1 Then .RSpray = JctObj(JctIndex).DesignFactor * .RSpray
                                Else
                                    .RSpray = -1
                                End If
                            End If


                        ElseIf UnitsExist(.FlowUnits) And (.LossType = GlobalDeclarations.ltypeVar) And (.CurveFitType <> 2) Then   'no loss here since CDAsolver = 0
                            If JctObj(JctIndex).SpecialConditionSolver <> GlobalDeclarations.spconditionClosed And JctObj(JctIndex).JctClosedBy = "" Then
                                For i As Integer = 0 To 4
                                    'find loss relationship dP=f(Q)
                                    tempJctVarLoss(i) = .CurveFitConstant(i)

                                Next
                                SetupJctVarLoss(JctIndex, .LossType, .FlowType, .FlowUnits, .PressureType, .PressureUnits, tempJctVarLoss)
                                ' Only a zero RSpray is replaced. Any other value already held is
                                ' left as it is.
                                If .RSpray = 0 Then .RSpray = 1
                            Else
                                .RSpray = -1
                            End If
                        End If
                        ' P_Exit is refreshed for every spray, whatever its loss type and whether
                        ' it is open or closed.
                        P_Exit(JctIndex) = .ExitPressureSolver
                    End With

                Case GlobalDeclarations.jcttypeValve
                    With JctObj(JctIndex).JValve
                        If (.LossType = GlobalDeclarations.ltypeVar) And (.CurveFitType <> 2) Then
                            For i As Integer = 0 To 4
                                'find loss relationship dP=f(Q)
                                tempJctVarLoss(i) = .CurveFitConstant(i) * .LossMultiplierValue
                            Next
                            SetupJctVarLoss(JctIndex, .LossType, .FlowType, .FlowUnits, .PressureType, .PressureUnits, tempJctVarLoss)
                        End If
                    End With

                Case GlobalDeclarations.jcttypeVenturi
                    With JctObj(JctIndex).JVenturi
                        If (.LossType = GlobalDeclarations.ltypeVar) And (.CurveFitType <> 2) Then
                            For i As Integer = 0 To 4
                                'find loss relationship dP=f(Q)
                                tempJctVarLoss(i) = .CurveFitConstant(i) * .LossMultiplierValue
                            Next
                            SetupJctVarLoss(JctIndex, .LossType, .FlowType, .FlowUnits, .PressureType, .PressureUnits, tempJctVarLoss)
                        End If
                    End With
            End Select
        Next JctIndex

        ' Set legs take their flow from the junctions just updated. That is why they are
        ' recomputed after the junction loop and before MapKnownFlows.
        If AnyLegSetFlowChanged Then
            'some set flow legs have changed their value or those with a particular value at a jct may return a different value.
            For LegIndex = 1 To NumSolverLegObjs
                With SolverLegObj(LegIndex)
                    If .LegType = SolverLegObject.legtypeEnum.legtypeSet Then
                        .FlowLeg = FindKnownFlowInLeg(LegIndex)
                    ElseIf .LegType = SolverLegObject.legtypeEnum.legtypeSummed Then
                        'circumstances can change, for example, so that unseeded legs can contain set flow legs that have changed their value
                        'change summed to variable, assume default variable seeds are preferrable to values that have become too large
                        .LegType = SolverLegObject.legtypeEnum.legtypeVariable
                    End If
                End With
            Next LegIndex
            MapKnownFlows(False)
        End If
    End Sub
    ''' <summary>
    ''' Gives tank and known-pressure junctions in closed legs their solver reference pressure
    ''' again.
    ''' </summary>
    Public Sub ResetRefPressures()
        'sent to gradients as limit solution which will be more accurate than output solution
        Dim LegIndex, JIndex As Integer

        For LegIndex = 1 To NumSolverLegObjs 'find a valid reference pressure, set 0 so solver can catch the fact it is not a valid leg even if legtype is closed

            With SolverLegObj(LegIndex)
                If .LegType = SolverLegObject.legtypeEnum.legtypeClosed Then
                    ' The leg is handled only if it has at least one valid junction. Legs with
                    ' none are left unchanged.
                    For JctIndex As Integer = 0 To .NumJcts - 1
                        If JctObj(.JctIndex(JctIndex)).ModelStatus = Model_Status.ValidJunction Then '`213 changed to OutputSolution for tanks
                            ' Every tank and known-pressure junction in the leg is reset, not just
                            ' the valid one found.
                            For Jnum As Integer = 0 To .NumJcts - 1
                                JIndex = .JctIndex(Jnum)
                                Select Case JctObj(JIndex).JctType
                                    Case GlobalDeclarations.jcttypeTank
                                        JctObj(JIndex).OutputPressureStag = JctObj(JIndex).JTank.SurfacePressureSolver
                                    Case GlobalDeclarations.jcttypePresKnown
                                        JctObj(JIndex).OutputPressureStag = JctObj(JIndex).JPresKnown.PressureSolver
                                End Select
                            Next
                            ' This stops after the first valid junction, so each leg's junctions
                            ' are reset at most once.
                            Exit For
                        End If
                    Next
                End If
            End With
        Next LegIndex
    End Sub
    ''' <summary>
    ''' The tests run in a fixed order: PRV, control-pressure pump, relief valve, spray. A junction
    ''' is handled only by the first test it matches.
    ''' </summary>
    Public Sub ResetControlledDischargePressureJcts()
        'Output pressures at PRVs and relief valves with a control elevation or other specified backpressure may depend on pressures
        'elsewhere in the protion of the network fixed by the user. Since the solver cannot handle this in advance, the output solution resets
        'the pressure. However, the solver assumes 0 so that the limit solution will not make it around the loop even if the cv setting is not
        'achievable. Now that the limit solution is done, we can reset limit solution to the desired pressure.

        Dim JctIndex As Integer
        Dim PipeIndex As Integer
        Dim InputPressure As Single

        For JctIndex = 1 To MaxJctIndex
            If JctIsPRV(JctIndex) Then
                ' With an override active, the override pressure is used in place of PrSet.
                If JctObj(JctIndex).JControlValve.OverrideState = GlobalDeclarations.cvoverrideStateEnum.cvoverrideStateNormal Then
                    'reset pressures in jcts with prv's only if there is not an override control set... do not set override pressures
                    JctObj(JctIndex).OutputPressureStag = JctObj(JctIndex).JControlValve.PrSet
                Else
                    JctObj(JctIndex).OutputPressureStag = JctObj(JctIndex).JControlValve.OverrideControlSolver

                End If

            ElseIf JctIsControlDischargePressurePump(JctIndex) Then

                'control pressure pump, pressure delivery dependent on flow. get flow ASSUME ONLY ONE PIPE could be a suction 
                If Not JctObj(JctIndex).JPump.SubmergedPump Then
                    ' Non-submerged pumps read flow from pipe 2, while submerged pumps use pipe 1.
                    PipeIndex = JctObj(JctIndex).PipeIndex(2)
                Else
                    PipeIndex = JctObj(JctIndex).PipeIndex(1)
                End If

                ' This is the per-pump flow. For example, 300 through 3 parallel pumps gives 100
                ' each.
                Dim pipeFlow As Double = PipeObj(PipeIndex).OutputFlowPipe / JctObj(JctIndex).JPump.NumberParallelPumps
                InputPressure = CSng(DynPressureInPipe_Fathom(pipeFlow, PipeIndex))
                ' Discharge pressure depends on suction dynamic pressure, so it must come after
                ' the output flows are known.
                JctObj(JctIndex).OutputPressureStag = JctObj(JctIndex).JPump.PumpControlPressure(InputPressure)

            ElseIf ReliefValveType(JctIndex) = 3 And JctObj(JctIndex).NumOpenLegsAtJct = 1 Then 'discharge or storage and leg open
                'open, pressure dependent on backpressure
                With JctObj(JctIndex).JReliefValve

                    PipeIndex = JctObj(JctIndex).PipeIndex(1)

                    Select Case .CrackPressureType
                        Case GlobalDeclarations.ptypeConstant
                            'assume constant backpressure elevation head at surface of impoundment, if any when valve open, 
                            'asume atmospheric, absolute used by program??????
                            JctObj(JctIndex).OutputPressureStag = HToP(PipeIndex, G, True, False) * (Convert_To_Feet(.BackPressureUnits) * .BackPressure - JctObj(JctIndex).JctElevation(1)) + GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(JctIndex).JctElevation(1), 0)
                        Case GlobalDeclarations.ptypeVar
                            ' A variable back pressure is converted directly, with no elevation or
                            ' ambient term added.
                            JctObj(JctIndex).OutputPressureStag = Units_Mod.ConvertPressure(.BackPressure, .BackPressureUnits, "", -1)

                    End Select

                End With

            ElseIf JctObj(JctIndex).JctType = GlobalDeclarations.jcttypeSpray And JctObj(JctIndex).NumOpenLegsAtJct > 1 Then
                'normal spray heads sch control change pressure - did not use this for LWA distribution???? Used for a control valve in a mist towers model
                PipeIndex = JctObj(JctIndex).GetUpstreamPipeIndex(True)
                ' Sprays with no upstream pipe are skipped and keep their current pressure.
                If PipeIndex = 0 Then Continue For
                ' The spray takes the stagnation pressure at end 2 of its upstream pipe.
                JctObj(JctIndex).OutputPressureStag = PipeObj(PipeIndex).OutputPressureStag(2)
            End If
        Next

    End Sub

End Module
