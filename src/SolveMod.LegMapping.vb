Option Strict Off
Option Explicit On

Imports System.Math

Partial Module SolveMod

#Region "Declarations"
#End Region

#Region "Leg Mapper Objects and Functions"

    '*
    '------- JctIsBranchFlow ---------
    '*
    Private Function JctIsBranchFlow(ByRef JctIndex As Integer) As Boolean

        ' True only when every leg at a pressure junction flows the same way relative to it,
        ' either all in or all out. Zero flow counts as the positive direction.
        Dim LegSign As Integer
        Dim LegIndex, SolverLegIndex As Integer

        JctIsBranchFlow = False

        ' Index 0 returns False without reading any junction.
        If JctIndex = 0 Then Exit Function

        If JctObj(JctIndex).JctType <> JctTypeEnum.jctPress Then Exit Function

        LegSign = 0 'Will be zero, -1, or 1

        'leg #1
        SolverLegIndex = JctObj(JctIndex).LegsAtJct(1)
        With SolverLegObj(SolverLegIndex)
            'Initialize legsign
            If .FirstJctIndex = JctIndex And .FlowLeg >= 0 Then
                ' Flow leaving the junction is -1 and flow arriving is +1. A leg starting here
                ' with flow of zero or more leaves, and a leg ending here with such flow arrives.
                LegSign = -1
            ElseIf .FirstJctIndex = JctIndex And .FlowLeg < 0 Then
                LegSign = 1
            ElseIf .LastJctIndex = JctIndex And .FlowLeg >= 0 Then
                LegSign = 1
            ElseIf .LastJctIndex = JctIndex And .FlowLeg < 0 Then
                LegSign = -1
            End If
        End With

        'leg #2, 3, 4, etc.
        For LegIndex = 2 To JctObj(JctIndex).NumLegsAtJct
            SolverLegIndex = JctObj(JctIndex).LegsAtJct(LegIndex)
            With SolverLegObj(SolverLegIndex)
                If .FirstJctIndex = JctIndex And .FlowLeg >= 0 Then
                    If LegSign = 1 Then LegSign = 0
                ElseIf .FirstJctIndex = JctIndex And .FlowLeg < 0 Then
                    If LegSign = -1 Then LegSign = 0
                ElseIf .LastJctIndex = JctIndex And .FlowLeg >= 0 Then
                    If LegSign = -1 Then LegSign = 0
                ElseIf .LastJctIndex = JctIndex And .FlowLeg < 0 Then
                    If LegSign = 1 Then LegSign = 0
                End If

            End With
            ' The first leg whose direction disagrees clears LegSign and ends the scan. If the
            ' first leg has neither end at this junction, LegSign stays 0 and the result is False.
            If LegSign = 0 Then Exit For
        Next LegIndex

        ' A junction with one leg returns True whenever that leg has an end here.
        If LegSign <> 0 Then JctIsBranchFlow = True

    End Function

    '*
    '------- JctIsFCV ---------
    '*
    Friend Function JctIsFCV(ByRef JctIndex As Integer) As Boolean
        Dim JESC As cvoverrideFunctionEnum
        ' Return false if the junction is not a Pressure junction
        JctIsFCV = False
        ' Junctions that are inadequate or jctModeledElsewhere never count as flow control valves.
        If JctObj(JctIndex).JctType = JctTypeEnum.jctPress And Not (JctObj(JctIndex).GetJctState() = jctstatusEnum.jctstatusInadequate) AndAlso Not (JctObj(JctIndex).SpecialCondition = SpecCondEnum.jctModeledElsewhere) Then
            With JctObj(JctIndex).JControlValve
                ' While an override is active, only the override function decides, and ValveType
                ' is ignored even when it is cvFlowControl.
                If .OverrideState = cvoverrideStateEnum.cvoverrideStateOverrideActive Then   'User set option ---> Place valve at position
                    JESC = .OverrideFunction
                    Select Case JESC
                        Case cvoverrideFunctionEnum.cvoverrideFunctionHighFlow      ' This is a flow control valve
                            JctIsFCV = True
                    End Select
                Else
                    If .ValveType = cvTypeEnum.cvFlowControl Then
                        JctIsFCV = True
                    End If
                End If
            End With
        End If
    End Function

    '*
    '------- JctIsFlowPump -----------
    '	This function returns true if a junction is a fixed flow pump or a controlled flow pump
    '*
    Friend Function JctIsFlowPump(ByRef JctIndex As Integer) As Boolean
        ' Return false if the junction is not a pump junction
        JctIsFlowPump = False
        ' Any SpecialConditionSolver other than none returns False, even for a fixed or controlled
        ' flow pump.
        If JctObj(JctIndex).JctType = JctTypeEnum.jctPump And JctObj(JctIndex).SpecialConditionSolver = SpecCondEnum.JctSpecCondNone Then
            With JctObj(JctIndex).JPump
                If .IsFixedFlowPump Then
                    JctIsFlowPump = True
                ElseIf .IsControlFlowPump Then
                    JctIsFlowPump = True
                End If
            End With
        End If
    End Function

    Private Function JctIsControlOrFlowPump(ByRef JctIndex As Integer, Optional ByRef CheckPressureOnly As Boolean = False) As Boolean

        JctIsControlOrFlowPump = False

        ' No special condition is checked here, unlike JctIsFlowPump.
        If JctObj(JctIndex).JctType <> JctTypeEnum.jctPump Then Exit Function

        With JctObj(JctIndex).JPump

            ' With CheckPressureOnly True, flow pumps are passed over and only discharge or
            ' suction pressure control pumps return True.
            If .IsFixedFlowPump And CheckPressureOnly = False Then
                JctIsControlOrFlowPump = True
            ElseIf .IsControlFlowPump And CheckPressureOnly = False Then
                JctIsControlOrFlowPump = True
            ElseIf .IsControlDischargePressurePump Then
                JctIsControlOrFlowPump = True
            ElseIf .IsControlSuctionPressurePump Then
                JctIsControlOrFlowPump = True
            End If

        End With

    End Function

    '*
    '------- JctIsPDCV ---------
    '*
    Friend Function JctIsPDCV(ByRef JctIndex As Integer) As Boolean

        ' Return false if the junction is not a Pressure junction
        JctIsPDCV = False
        If Not (JctObj(JctIndex).JctType = JctTypeEnum.jctPress) Then Exit Function
        With JctObj(JctIndex)
            ' Unlike the other valve tests, neither junction state nor override state is checked;
            ' only ValveType and jctModeledElsewhere matter.
            If Not (.SpecialCondition = SpecCondEnum.jctModeledElsewhere) Then

                If .JControlValve.ValveType = cvTypeEnum.cvPressureTankControl Then
                    JctIsPDCV = True
                End If

            End If
        End With

    End Function

    '*
    '------- JctIsPRV ----------
    '*
    Friend Function JctIsPRV(ByRef JctIndex As Integer) As Boolean

        Dim JESC As cvoverrideFunctionEnum

        ' Return false if the junction is not a Pressure junction
        JctIsPRV = False
        If JctObj(JctIndex).JctType = JctTypeEnum.jctPress And Not (JctObj(JctIndex).GetJctState() = jctstatusEnum.jctstatusInadequate) AndAlso Not (JctObj(JctIndex).SpecialCondition = SpecCondEnum.jctModeledElsewhere) Then
            With JctObj(JctIndex).JControlValve
                ' As in JctIsFCV, an active override makes this True only for
                ' cvoverrideFunctionHighOutletPressure, whatever ValveType holds.
                If .OverrideState = cvoverrideStateEnum.cvoverrideStateOverrideActive Then
                    JESC = .OverrideFunction
                    Select Case JESC
                        Case cvoverrideFunctionEnum.cvoverrideFunctionHighOutletPressure      ' This is a pressure reducing valve
                            JctIsPRV = True
                    End Select
                Else
                    If .ValveType = cvTypeEnum.cvPressureReducing Then
                        JctIsPRV = True
                    End If
                End If
            End With
        End If

    End Function

    '*
    '------- JctIsPSV ---------
    '*
    Friend Function JctIsPSV(ByRef JctIndex As Integer) As Boolean

        Dim JESC As cvoverrideFunctionEnum

        ' Return false if the junction is not a Pressure junction
        JctIsPSV = False
        If JctObj(JctIndex).JctType = JctTypeEnum.jctPress And Not (JctObj(JctIndex).GetJctState() = jctstatusEnum.jctstatusInadequate) AndAlso Not (JctObj(JctIndex).SpecialCondition = SpecCondEnum.jctModeledElsewhere) Then
            With JctObj(JctIndex).JControlValve
                ' An active override makes this True only for cvoverrideFunctionLowInletPressure,
                ' whatever ValveType holds.
                If .OverrideState = cvoverrideStateEnum.cvoverrideStateOverrideActive Then
                    JESC = .OverrideFunction
                    Select Case JESC
                        Case cvoverrideFunctionEnum.cvoverrideFunctionLowInletPressure      ' This is a pressure sustaining valve
                            JctIsPSV = True
                    End Select
                Else
                    If .ValveType = cvTypeEnum.cvPressureSustaining Then
                        JctIsPSV = True
                    End If
                End If
            End With
        End If

    End Function

#End Region

#Region "Leg and Junction Mapping and Initializing Problem"

    '*
    '------- JetPumpDP ---------
    '*
    Private Function JetPumpDP(ByRef jct As Integer) As Single

        ' Returns the jet pump pressure rise scaled by DesignFactor, while the unscaled rise is
        ' stored in .DP.
        Dim dp As Double
        Dim DPZeroFlow As Single
        Dim DPMaxFlow As Single
        Dim DPToReturn As Single
        Dim Outpipe, InPipe, LegIndex As Integer
        Dim OutletPressure As Single
        Dim InletPressure As Single
        Dim SuctionFlow As Single
        Dim SuctionFlowFrac As Single
        Dim FlowFracAtMaxFlow As Single

        dp = 0
        ' Zero is returned when the junction has no flow or any special condition. This exit also
        ' keeps the division by FlowJct below from seeing zero.
        JetPumpDP = 0
        'Doesn't have flow or isn't converged. Set DP to 0 and exit function.
        If JctObj(jct).FlowJct = 0 Or JctObj(jct).SpecialCondition <> SpecCondEnum.JctSpecCondNone Then Exit Function

        With JctObj(jct).JJetPump

            FlowFracAtMaxFlow = .MaxFlowRatio
            Outpipe = JctObj(jct).PipeIndex(1)
            InPipe = JctObj(jct).PipeIndex(2)
            ' Suction flow is read from the leg that holds the junction's first pipe.
            LegIndex = PipeObj(Outpipe).PipeInWhichLeg

            OutletPressure = JctObj(jct).OutputPressureStag
            SuctionFlow = SolverLegObj(LegIndex).FlowLeg
            InletPressure = .JetPumpSupplyPressure
            SuctionFlowFrac = SuctionFlow / JctObj(jct).FlowJct
            ' Example: an outlet pressure of 100, a supply pressure of 400 and a
            ' PRatioZeroFlowRatio of 3 give 100 + 300 / 3 = 200.
            DPZeroFlow = OutletPressure + (InletPressure - OutletPressure) / .PRatioZeroFlowRatio

            ' A negative suction flow uses the zero-flow pressure instead of interpolating.
            If SuctionFlow < 0 Then '-------------------------------------------------- Flow is not converged in suction line

                DPToReturn = DPZeroFlow
                dp = DPToReturn - OutletPressure

            Else
                If SuctionFlowFrac <= FlowFracAtMaxFlow Then '-------------------------- Flow is not greater than maximum flow ?
                    '------------ Pressure ratio and increase in pressure across the pump (dppump) ----

                    DPMaxFlow = OutletPressure + (InletPressure - OutletPressure) / .PRatioMaxFlowRatio
                    ' Interpolate_Y is given the points (0, DPZeroFlow) and (FlowFracAtMaxFlow,
                    ' DPMaxFlow) and evaluated at the suction flow fraction.
                    DPToReturn = Interpolate_Y(SuctionFlowFrac, 0.0F, FlowFracAtMaxFlow, DPZeroFlow, DPMaxFlow)

                    'protection code to avoid negative DP across the pump caused by approximations in the equation

                    If DPToReturn < OutletPressure Then
                        DPToReturn = OutletPressure
                    End If

                    dp = DPToReturn - OutletPressure

                Else
                    ' Above the maximum flow ratio the pump adds no pressure.
                    dp = 0 ' if flow is greater than max flow ratio

                End If
            End If

            .MaxFlowRatio = FlowFracAtMaxFlow   ' implemented for series (head to head) configuration
            .DP = dp

        End With ' .JJetPump()

        ' Example: dp 50 with a DesignFactor of 1.1 returns 55, while .DP keeps 50.
        Return JctObj(jct).DesignFactor * dp

    End Function

    '*
    '--------- MapKnownFlows ---------
    '	Used to combine low order SolverLegObject into higher order SolverLegObject.
    '*
    Private Sub MapKnownFlows(Optional ByVal CalledDuringTankUpdate As Boolean = False)

        Dim LoopLegIndex, JctIndex, LegIndex As Integer
        Dim LoopJctCount As Integer
        Dim ConvUnconvLegCount As Integer
        Dim ConvUnconvPumpCount As Integer
        Dim SolverFlag As Integer
        Dim FlowSum As Double
        Dim TempFlow As Double
        Dim LegSign As Integer
        Dim LoopJctIndex As Integer
        Dim JMapOK As Boolean

        SolverFlag = -1
        ' Passes repeat because a leg mapped in one pass can become a known flow at a neighbouring
        ' junction in the next. The loop ends only on a pass in which no leg is mapped.
        Do While SolverFlag <> 0
            SolverFlag = 0
            ' Only legs below legtypeDependent are candidates for mapping, and each can be mapped
            ' from either of its two end junctions.
            For LoopLegIndex = 1 To NumSolverLegObjs
                With SolverLegObj(LoopLegIndex)
                    'ELIMINATE all type 4 legs. These are legs that have flow
                    'that can not be changes, thus they can not be used to balance a flow state
                    If .LegType < SolverLegObject.legtypeEnum.legtypeDependent Then
                        For LoopJctCount = 1 To 2
                            JctIndex = .JctIndexAtEndPoint(LoopJctCount)
                            With JctObj(JctIndex)

                                'Initialize JMapOK to true so when the IfThens below are computed we can make the value of
                                'JMapOK false if an IfThen condition is met. When JMapOK is false the remaining If statements in
                                'the IfThen chain will be returned as false and therefore not computed--improving code performance.

                                JMapOK = True

                                'These junctions allow efficient mapping of legs to legs
                                If .JctType = JctTypeEnum.jctSpray AndAlso SprayJctIsOpen(JctIndex) Then
                                    ' With JMapOK False nothing is mapped from this end, but the
                                    ' leg's other end is still checked.
                                    JMapOK = False
                                ElseIf .JctType = JctTypeEnum.jctVBal Then
                                    ' A jctVBal end stops all mapping of this leg for the pass,
                                    ' including its second end if that has not been looked at yet.
                                    Exit For
                                ElseIf .JctType = JctTypeEnum.jctPress And .NumberOfPipes > 1 And Not .SystemCurveIsFixedFlow Then
                                    JMapOK = False
                                ElseIf .JctType = JctTypeEnum.jctValveDownstream And .NumberOfPipes > 1 Then
                                    JMapOK = False
                                ElseIf .JctType = JctTypeEnum.jctDef And .IsReferencePressure() And JctObj(JctIndex).NumberOfPipes > 1 Then
                                    JMapOK = False
                                ElseIf .JctType = JctTypeEnum.jctValveControlVPFCV And .IsReferencePressure() And JctObj(JctIndex).NumberOfPipes > 1 Then
                                    JMapOK = False
                                ElseIf .JctType = JctTypeEnum.jctValveBlock And .IsReferencePressure() And JctObj(JctIndex).NumberOfPipes > 1 Then
                                    JMapOK = False
                                ElseIf .JctType = JctTypeEnum.jctNRV Then
                                    ' A jctNRV end likewise ends the end-point loop for this leg.
                                    Exit For
                                ElseIf (JctIsControlDischargePressurePump(JctIndex) Or JctIsControlSuctionPressurePump(JctIndex)) Then
                                    JMapOK = False
                                ElseIf (.JctType = JctTypeEnum.jctDead) And (.SpecialConditionSolver = SpecCondEnum.JctSpecCondNone) Then
                                    JMapOK = False
                                ElseIf .JctType = JctTypeEnum.jctExternalSourceSink Then
                                    If (Is_Exit_Type(JctIndex) Or (.JctType = JctTypeEnum.jctPress AndAlso .JReliefValve.ValveType = cvTypeEnum.cvPRDC AndAlso JctObj(JctIndex).JReliefValve.Balanced AndAlso .JReliefValve.ValveState = StatusEnum.statusClosed)) Then
                                        JMapOK = False
                                    End If
                                ElseIf .JctType = JctTypeEnum.jctVarArea Then
                                    JMapOK = False
                                End If

                            End With
                            ' DO MAPPING
                            If JMapOK Then

                                'Variables used to track the number of legs
                                'connected to the a junction that need a
                                'SolverLegObject "mapped" to them and
                                'the number of this "type" SolverLegObject
                                'that is not flow converged.

                                ConvUnconvLegCount = 0
                                ConvUnconvPumpCount = 0
                                TempFlow = 0
                                LegSign = 1

                                ' At a jctSplit the junction's own flow seeds FlowSum, so it
                                ' enters the balance along with the legs.
                                If JctObj(JctIndex).JctType = JctTypeEnum.jctSplit Then
                                    If JctObj(JctIndex).FlowJct = 0 Then
                                        'no total flow into this leg so set flow variable to zero
                                        FlowSum = 0
                                    Else
                                        FlowSum = JctObj(JctIndex).FlowJct
                                    End If
                                Else
                                    TempFlow = 0
                                    FlowSum = 0
                                End If

                                LoopJctIndex = 1

                                For LegIndex = 1 To JctObj(JctIndex).NumLegsAtJct

                                    'for the type 4 or greater SolverLegObjects that is not a topping pump--->
                                    If JctObj(JctIndex).LegsAtJct(LegIndex) = LoopLegIndex Then
                                        ' This leg's own sign at the junction is kept for the flip
                                        ' when its flow is assigned. If the leg is not found among
                                        ' the junction's legs, the sign stays at 1.
                                        LoopJctIndex = System.Math.Sign(JctObj(JctIndex).LegsAtJctSigned(LegIndex))
                                    ElseIf SolverLegObj(JctObj(JctIndex).LegsAtJct(LegIndex)).LegType >= SolverLegObject.legtypeEnum.legtypeDependentDirect And SolverLegObj(JctObj(JctIndex).LegsAtJct(LegIndex)).LegType <> SolverLegObject.legtypeEnum.legtypeTopping Then
                                        ' Legs from legtypeDependentDirect up, other than topping
                                        ' legs, count as known flows, and their signed flows go
                                        ' into FlowSum.
                                        ConvUnconvLegCount = ConvUnconvLegCount + 1
                                        FlowSum = FlowSum + SolverLegObj(JctObj(JctIndex).LegsAtJct(LegIndex)).FlowLeg * Sign(JctObj(JctIndex).LegsAtJctSigned(LegIndex))
                                    ElseIf SolverLegObj(JctObj(JctIndex).LegsAtJct(LegIndex)).LegType >= SolverLegObject.legtypeEnum.legtypeDefault _
                                    And SolverLegObj(JctObj(JctIndex).LegsAtJct(LegIndex)).LegType <> SolverLegObject.legtypeEnum.legtypeTopping _
                                    And Not JctIsPRV(JctIndex) And Not JctIsPSV(JctIndex) And PumpCtrlState(JctIndex) <= PumpStateEnum.PumpStateNotSet Then
                                        ' Legs that failed the test above but are at least
                                        ' legtypeDefault are counted separately. They qualify only
                                        ' when the junction itself is not a PRV or PSV and its
                                        ' pump control state is not set.
                                        ConvUnconvPumpCount = ConvUnconvPumpCount + 1
                                        FlowSum = FlowSum + SolverLegObj(JctObj(JctIndex).LegsAtJct(LegIndex)).FlowLeg * Sign(JctObj(JctIndex).LegsAtJctSigned(LegIndex))
                                    Else
                                        ' A leg of any other kind means the junction holds a
                                        ' second unknown. Both counts are cleared and nothing is
                                        ' mapped from this end.
                                        ConvUnconvLegCount = 0
                                        ConvUnconvPumpCount = 0
                                        Exit For
                                    End If
                                Next LegIndex

                                'if variable leg and only one type 4 or greater leg not flow converged
                                If ConvUnconvLegCount > 0 And ConvUnconvPumpCount = 0 And SolverLegObj(LoopLegIndex).LegType < SolverLegObject.legtypeEnum.legtypeDependentDirect Then
                                    With SolverLegObj(LoopLegIndex)
                                        .LegType = SolverLegObject.legtypeEnum.legtypeSummed
                                        ' The leg takes whatever flow balances the junction. The
                                        ' other legs' signed flows sum to FlowSum, and multiplying
                                        ' by minus this leg's own sign brings the signed total to
                                        ' zero. Example: known legs signed +3 and +2 give FlowSum
                                        ' 5, so this leg gets -5 if its sign is +1 and 5 if its
                                        ' sign is -1.
                                        .FlowLeg = FlowSum * -LoopJctIndex 'here we are accounting for the direction vs the flow sign in .legsign
                                        'this loop needs to be repeated because we have mapped some legs
                                        'and legs that were unmapped are now mapped
                                        SolverFlag = -1
                                        ' Leaving the end-point loop means the other end of this
                                        ' leg is not examined again in this pass.
                                        Exit For
                                    End With
                                ElseIf ConvUnconvPumpCount = 1 And JctObj(JctIndex).NumLegsAtJct = 2 And SolverLegObj(LoopLegIndex).LegType < SolverLegObject.legtypeEnum.legtypeVariable Then
                                    With SolverLegObj(LoopLegIndex)
                                        .LegType = SolverLegObject.legtypeEnum.legtypeDependent
                                        .FlowLeg = FlowSum * -LoopJctIndex 'here we are accounting for the direction vs the flow sign in .legsign
                                        'this loop needs to be repeated because we have mapped some legs
                                        'and legs that were unmapped are now mapped
                                        SolverFlag = -1
                                        Exit For
                                    End With
                                End If

                            End If

                        Next LoopJctCount

                    End If

                End With

            Next LoopLegIndex

        Loop

        'Initialize the unmapped legs so that a guess can be made at their
        'flow rates.

        InitializeLegFlows(CalledDuringTankUpdate)

        'Move the now initialized leg variables to their respective pipe
        'variables
        Dim NullArg As Integer = 0
        ' Leg flows, including the guesses just made, reach the pipes only after mapping and
        ' guessing are complete.
        TransferLegFlowToPipe(NullArg)

        UpdateVolBalJcts()
        SetNEQNS()

    End Sub

    '*
    '------- InitializeLegFlows ---
    '   Guesses leg flows that were not initialized in "MapKnownFlows".
    '
    '   Given the CalledDuringTankUpdate boolean:
    '   -Get fill flows into tanks appropriately
    '   -Since this happens during Transient only, make sure to utilize flows computed
    '    at time = 0 rather than rough estimates
    '*
    Private Sub InitializeLegFlows(ByVal CalledDuringTankUpdate As Boolean)

        Dim LegIndex, PipeIndex, JctIndex As Integer
        Dim flow As Single
        Dim MDotMax As Double

        For LegIndex = 1 To NumSolverLegObjs
            With SolverLegObj(LegIndex)
                'For variable legs, use output flow from last Tstep
                If CalledDuringTankUpdate And .LegType = SolverLegObject.legtypeEnum.legtypeVariable Then
                    ' During a tank update, variable legs restart from the last time step's flow
                    ' in their first pipe. The guess below then cannot overwrite a nonzero value.
                    .FlowLeg = PipeObj(.PipeIndex(1)).OutputFlowPipe
                End If

                'If leg has no initial flow value set the flow to 5 times density times pipe area
                'in solver units.
                If .LegType <= SolverLegObject.legtypeEnum.legtypeDefault Then
                    If .FlowLeg = 0 Then
                        With PipeObj(.PipeIndex(1))
                            ' The guess is 5 times density times area, for example 5 x 1000 x 0.01
                            ' = 50. Only legs whose flow is still exactly zero receive it.
                            flow = 5 * .rho * .Area
                        End With
                        .FlowLeg = flow
                    End If
                End If
            End With
        Next LegIndex

        'First pass through the junction array
        'Initialize all the dependent legs
        ZeroPumpDPInLegs(-1)

        'second pass through the junction array
        'Initialize pump leg flow to a reasonable value
        If (ComponentData.NumberOfComponentTypes(JctTypeEnum.jctPump) + ComponentData.NumberOfComponentTypes(JctTypeEnum.jctJetPump)) > 0 Then
            For JctIndex = 1 To MaxJctIndex
                'IF this junction is a control pump that is after the junction then
                If JctObj(JctIndex).JctType = JctTypeEnum.jctPump Then
                    ' Pumps with a control state set, and flow pumps, get no pressure rise added
                    ' to their leg here.
                    If (PumpCtrlState(JctIndex) <= PumpStateEnum.PumpStateNotSet And JctIsFlowPump(JctIndex) = False) Then
                        If JctObj(JctIndex).JPump.PumpCategory = PumpCategoryEnum.TurbineType Then
                            LegIndex = JctObj(JctIndex).JctInWhichLeg
                            ' A pump not placed in any leg has index 0 and is skipped.
                            If LegIndex > 0 Then
                                With SolverLegObj(LegIndex)
                                    .PumpDPArray = PumpAsTurbineDP(JctIndex, .FlowLeg) + .PumpDPArray
                                End With
                            End If
                        Else
                            MDotMax = MaxPumpMDot(JctIndex)
                            LegIndex = JctObj(JctIndex).JctInWhichLeg
                            If LegIndex > 0 Then
                                With SolverLegObj(LegIndex)
                                    ' A guess above the pump's maximum flow is cut to half of that
                                    ' maximum, so a maximum of 40 gives 20. An MDotMax of 0 leaves
                                    ' the guess unchanged, and legs at legtypeClosed or above are
                                    ' not touched.
                                    If .FlowLeg > MDotMax And MDotMax > 0 And .LegType < SolverLegObject.legtypeEnum.legtypeClosed Then _
                                        .FlowLeg = MDotMax / 2
                                    ' Pump rises are added onto PumpDPArray, so several pumps in
                                    ' one leg accumulate.
                                    .PumpDPArray = PumpDP(JctIndex, .FlowLeg) + .PumpDPArray
                                End With
                            End If
                        End If
                    End If
                ElseIf JctObj(JctIndex).JctType = JctTypeEnum.jctJetPump Then
                    ' The jet pump rise is added to the leg of the junction's second pipe.
                    PipeIndex = JctObj(JctIndex).PipeIndex(2)
                    LegIndex = PipeObj(PipeIndex).PipeInWhichLeg
                    With SolverLegObj(LegIndex)
                        .JetPumpDPArray = .JetPumpDPArray + JetPumpDP(JctIndex)
                    End With
                End If
            Next JctIndex
        End If ' NumberOfComponentTypes(jctPump) > 0

    End Sub

    '*
    '----------- MapLegs -------------
    '	Maps solverLeg objects into downstream flow and downstream flow routines
    '   Calls other routines to assign junction response to flow in downstream pipe
    '*
    Friend Sub MapLegs()

        ' With ErrorTrap set, a failing step is skipped and the routine carries on with the next
        ' statement.
        Dim JctType As CodeBase.ComponentData.objtypesEnum
        Dim UseCommitted, DeleteWarning, UseAlternateData As Boolean
        Dim ModelRun As analysisTypeEnum

        'Initialize Error Trap Variable
        If CodeBase.SolveMod.ErrorTrap Then On Error Resume Next
        'Make sure model exists
        If FORMMDI.ModelReady = False Then
            ' Without a ready model, only connection indexes and model status are reset, and no
            ' mapping runs.
            JctType = CodeBase.ComponentData.objtypesEnum.objtypeBoth
            SetSolverObjConnectionIndexes(JctType)
            UseAlternateData = False
            UseCommitted = False
            DeleteWarning = True
            SetModelStatus(UseAlternateData, UseCommitted, DeleteWarning)
            Exit Sub
        End If

        'Run steady model configuration to determine closed legs
        ModelRun = analysisTypeEnum.analysisTypeSteady
        SetupInitialSolverData(ModelRun, True)
        SetupModelToRun(True, False, True)
        ChkConfig(False)
        InitialGuess(False)

        'Allow summation of known or calculated pipe flows into summed legs after the closed leg configuration is known
        'this information can help initialize the remaining variable flows below
        MapKnownFlows()

    End Sub

    Friend Function GetLegTypeShort(Leg As Integer) As String

        'Initialize Error Trap Variable
        If CodeBase.SolveMod.ErrorTrap Then On Error Resume Next

        Dim LegType As String
        Select Case SolverLegObj(Leg).LegType
            Case SolverLegObject.legtypeEnum.legtypeVariable
                LegType = "Var"

            Case SolverLegObject.legtypeEnum.legtypeDependent
                LegType = "Dep"

            Case SolverLegObject.legtypeEnum.legtypeDependentIndirect
                LegType = "Dep InDir"

            Case SolverLegObject.legtypeEnum.legtypeDependentDirect
                LegType = "Dep Dir"

            Case SolverLegObject.legtypeEnum.legtypeSummed
                LegType = "Sum"

            Case SolverLegObject.legtypeEnum.legtypeSet
                LegType = "Set"

            Case SolverLegObject.legtypeEnum.legtypeSetExternal
                LegType = "Set Ext"

            Case SolverLegObject.legtypeEnum.legtypeSetInternal
                LegType = "Set Int"

            Case SolverLegObject.legtypeEnum.legtypeClosed
                LegType = "Cls"

            Case SolverLegObject.legtypeEnum.legtypeTopping
                LegType = "Top"

        End Select

        ' A leg type not listed above leaves only the "LT: " prefix.
        LegType = "LT: " & LegType

        Return LegType

    End Function

#End Region

#Region "Temperature Functions"
    '*
    '------- MaxFlowEnergyIntoJct ---------
    '*
    Private Function MaxFlowEnergyIntoJct(ByRef JctIndex As Integer) As Double
        ' Returns the largest absolute energy flow among the junction's pipes, not their sum, so
        ' direction is ignored. A junction with no pipes returns 0.
        Dim LegIndex, PipeIndex As Integer, EnergyFlow, pEnergyFlow As Single
        Dim TRef As Double

        MaxFlowEnergyIntoJct = 0

        TRef = CalcTRef(JctIndex) 'assign reference temperature to TRef to simplify function calls

        For LegIndex = 1 To JctObj(JctIndex).NumberOfPipes
            PipeIndex = JctObj(JctIndex).PipeIndex(LegIndex)
            If JctObj(JctIndex).PipeIndexSigned(LegIndex) > 0 Then
                ' A positive signed index uses the pipe's temperature at position 2, a negative
                ' one its temperature at position 1. Pipes with a signed index of 0 are skipped.
                EnergyFlow = PipeObj(PipeIndex).OutputFlowPipe * Enthalpy(PipeObj(PipeIndex).FluidSpecificHeat, PipeObj(PipeIndex).OutputTemperatureStag(2), PipeObj(PipeIndex).OutputPipePressureAverage(), JctObj(JctIndex).FluidIndex)
                pEnergyFlow = Abs(EnergyFlow)
                If pEnergyFlow > MaxFlowEnergyIntoJct Then MaxFlowEnergyIntoJct = pEnergyFlow
            ElseIf JctObj(JctIndex).PipeIndexSigned(LegIndex) < 0 Then
                EnergyFlow = PipeObj(PipeIndex).OutputFlowPipe * Enthalpy(PipeObj(PipeIndex).FluidSpecificHeat, PipeObj(PipeIndex).OutputTemperatureStag(1), PipeObj(PipeIndex).OutputPipePressureAverage(), JctObj(JctIndex).FluidIndex)
                pEnergyFlow = Abs(EnergyFlow)
                If pEnergyFlow > MaxFlowEnergyIntoJct Then MaxFlowEnergyIntoJct = pEnergyFlow
            End If
        Next
    End Function
#End Region

#Region "Junction and Pipe Outputs"
    '*
    '------- MaxFlowIntoJct ---------
    '*
    Private Function MaxFlowIntoJct(ByRef JctIndex As Integer, ByRef FlowType As Integer, Optional ByRef TimeStep As Integer = -1) As Double
        ' Returns the largest absolute flow among the connected pipes. When FlowType is
        ' FlowTypeVolume, that flow is divided by density.
        Dim PipeIndex As Integer, Lindex As Integer
        Dim FlowPipe, Rho, pFlowPipe As Double
        Dim FlowpArray(), RhoTstepArray() As Double

        'Get max flow for the input time step
        If TimeStep >= 0 Then
            ' A TimeStep of 0 or more reads that step's stored flows and densities, while the
            ' default of -1 uses the current pipe outputs.
            ReDim FlowpArray(MaxPipeIndex), RhoTstepArray(MaxPipeIndex)
            Call GetPipeOutputVars(FlowpArray, PipeFlowValue, , , , , TimeStep)
            Call GetPipeOutputVars(RhoTstepArray, PipeDensityValue, , , , , TimeStep)
        End If

        MaxFlowIntoJct = 0
        For Lindex = 1 To JctObj(JctIndex).NumberOfPipes
            PipeIndex = JctObj(JctIndex).PipeIndex(Lindex)
            ' Empty pipe slots with index 0 are skipped.
            If PipeIndex <> 0 Then
                If TimeStep < 0 Then
                    FlowPipe = PipeObj(PipeIndex).OutputFlowPipe
                    Rho = PipeObj(PipeIndex).rho
                Else
                    FlowPipe = FlowpArray(PipeIndex)
                    Rho = RhoTstepArray(PipeIndex)
                End If
                pFlowPipe = Abs(FlowPipe)
                If FlowType = FlowTypeVolume Then pFlowPipe = pFlowPipe / Rho
                If pFlowPipe > MaxFlowIntoJct Then
                    MaxFlowIntoJct = pFlowPipe
                End If
            End If
        Next
    End Function

    '*
    '--------- MaxMinPipePress ----------
    '*
    Friend Function MaxMinPipePress(ByRef PipeIndex As Integer, ByVal Range As Integer, Optional ByRef UseStagForMaxMin As Boolean = False,
                                   Optional ByRef BaseOnGagePressure As Boolean = False, Optional ByVal UseOutputFile As Boolean = False) As Single
        Dim P1pipe, P2Pipe, slPipe, s2Pipe As Single
        Dim pipeStatus As Integer
        Dim MaxMinType As MaxMinEnum
        Dim PArray() As Double

        With PipeObj(PipeIndex)
            'Get output pressures in psF: current (input) timestep
            If UseOutputFile Then
                ' PArray is sized just to reach PipeIndex, and only that entry is read.
                ReDim PArray(PipeIndex)
                Call GetPipeOutputVars(PArray, PipePressureStag1Value, , PipeIndex)
                P1pipe = PArray(PipeIndex)
                Call GetPipeOutputVars(PArray, PipePressureStag2Value, , PipeIndex)
                P2Pipe = PArray(PipeIndex)
                Call GetPipeOutputVars(PArray, PipePressureStatic1Value, , PipeIndex)
                slPipe = PArray(PipeIndex)
                Call GetPipeOutputVars(PArray, PipePressureStatic2Value, , PipeIndex)
                s2Pipe = PArray(PipeIndex)
                pipeStatus = GetSpecCondAndStatus(ComponentData.objtypesEnum.objtypePipe, PipeIndex, PipeSolutionStatus, -1)
            Else
                P1pipe = .OutputPressureStag(1)
                P2Pipe = .OutputPressureStag(2)
                slPipe = StaticPress(P1pipe, .OutputFlowPipe, .Area, .rho)
                s2Pipe = StaticPress(P2Pipe, .OutputFlowPipe, .Area, .rho)
                pipeStatus = .SolutionStatus
            End If

            ' A Range outside these cases returns 0.
            Select Case Range
                Case UpstreamStatic, UpstreamStag
                    ' Upstream ranges return the PipeCenterlineBrokenFlag value for status 8 or
                    ' statusNonReporting.
                    If pipeStatus = 8 Or pipeStatus = StatusEnum.statusNonReporting Then
                        MaxMinPipePress = GetSpecialOutputFlags(PipeCenterlineBrokenFlag)
                    Else
                        If Range = UpstreamStatic Then MaxMinPipePress = slPipe Else MaxMinPipePress = P1pipe
                    End If
                Case DNStatic, DNStag
                    ' Downstream ranges return the flag for status 8 or 9.
                    If pipeStatus = 8 Or pipeStatus = 9 Then
                        MaxMinPipePress = GetSpecialOutputFlags(PipeCenterlineBrokenFlag)
                    Else
                        If Range = DNStatic Then MaxMinPipePress = s2Pipe Else MaxMinPipePress = P2Pipe
                    End If
                Case StagMax, StagMin
                    ' For StagMax and StagMin, status 8 returns the flag. Status 10 returns P2Pipe
                    ' and status 9 returns P1pipe, ignoring the gage and stagnation options.
                    If pipeStatus = 8 Then
                        MaxMinPipePress = GetSpecialOutputFlags(PipeCenterlineBrokenFlag)
                    ElseIf pipeStatus = 10 Then
                        MaxMinPipePress = P2Pipe
                    ElseIf pipeStatus = 9 Then
                        MaxMinPipePress = P1pipe
                    Else
                        'Handle stagnation pressure max and min ranges
                        If Range = StagMax Then
                            'Set the max flag before assigning the result of the function PressureStagMaxMin
                            MaxMinType = MaxMinEnum.MaxFlag
                            'If the pipe is subdivided then we need to use StagMax and StagMin instead of finding a max or min pressure.
                            'The max and min pressures in the pipe can not be found by assigning pressures to particular segment.
                            If Not .NumLengthSegments > 1 Then

                                ' Gage values subtract ambient pressure at each end, and the
                                ' downstream end passes position 2 to GetPAmbientAt.
                                If BaseOnGagePressure Then
                                    If UseStagForMaxMin Then
                                        P1pipe = P1pipe - GetPAmbientAt(PressureAmbientLocationEnum.UsePipeIndex, PipeIndex, 1, 0)
                                        P2Pipe = P2Pipe - GetPAmbientAt(PressureAmbientLocationEnum.UsePipeIndex, PipeIndex, 2, 0)
                                        MaxMinPipePress = CommonNumbers.Maximum(P1pipe, P2Pipe)
                                    Else
                                        slPipe = slPipe - GetPAmbientAt(PressureAmbientLocationEnum.UsePipeIndex, PipeIndex, 1, 0)
                                        s2Pipe = s2Pipe - GetPAmbientAt(PressureAmbientLocationEnum.UsePipeIndex, PipeIndex, 2, 0)
                                        MaxMinPipePress = CommonNumbers.Maximum(slPipe, s2Pipe)
                                    End If
                                Else
                                    If UseStagForMaxMin Then
                                        MaxMinPipePress = CommonNumbers.Maximum(P1pipe, P2Pipe)
                                    Else
                                        MaxMinPipePress = CommonNumbers.Maximum(slPipe, s2Pipe)
                                    End If
                                End If
                            Else
                                'Since the pipe is subdivided get absolute max/min pressure across the entire pipe
                                With PipeObj(PipeIndex)
                                    Dim pressure As Single
                                    MaxMinType = MaxMinEnum.MaxFlag
                                    ' For subdivided pipes the extreme over the whole pipe comes
                                    ' from PressureStagMaxMin and is then converted by
                                    ' StaticPress, whatever UseStagForMaxMin says.
                                    pressure = .PressureStagMaxMin(MaxMinType, BaseOnGagePressure)
                                    MaxMinPipePress = StaticPress(pressure, .OutputFlowPipe, .Area, .rho)

                                End With
                            End If
                        Else
                            If Not .NumLengthSegments > 1 Then
                                If BaseOnGagePressure Then
                                    If UseStagForMaxMin Then
                                        P1pipe = P1pipe - GetPAmbientAt(PressureAmbientLocationEnum.UsePipeIndex, PipeIndex, 1, 0)
                                        P2Pipe = P2Pipe - GetPAmbientAt(PressureAmbientLocationEnum.UsePipeIndex, PipeIndex, 2, 0)
                                        MaxMinPipePress = CommonNumbers.Minimum(P1pipe, P2Pipe)
                                    Else
                                        slPipe = slPipe - GetPAmbientAt(PressureAmbientLocationEnum.UsePipeIndex, PipeIndex, 1, 0)
                                        s2Pipe = s2Pipe - GetPAmbientAt(PressureAmbientLocationEnum.UsePipeIndex, PipeIndex, 2, 0)
                                        MaxMinPipePress = CommonNumbers.Minimum(slPipe, s2Pipe)
                                    End If
                                Else
                                    If UseStagForMaxMin Then
                                        MaxMinPipePress = CommonNumbers.Minimum(P1pipe, P2Pipe)
                                    Else
                                        MaxMinPipePress = CommonNumbers.Minimum(slPipe, s2Pipe)
                                    End If
                                End If
                            Else
                                'Since the pipe is subdivided get absolute max/min pressure across the entire pipe
                                With PipeObj(PipeIndex)
                                    Dim pressure As Single
                                    MaxMinType = MaxMinEnum.MinFlag
                                    pressure = .PressureStagMaxMin(MaxMinType, BaseOnGagePressure)
                                    MaxMinPipePress = StaticPress(pressure, .OutputFlowPipe, .Area, .rho)
                                End With
                            End If
                        End If
                    End If
            End Select

        End With 'with pipe object

    End Function

#End Region

#Region " Pump Flow Functions "
    '*
    '------- MaxPumpMDot ---------
    '*
    Friend Function MaxPumpMDot(ByRef JctIndex As Integer) As Double
        ' Returns the flow at which a control pump's curve reaches zero. Non-pumps, other pump
        ' types, all-zero constants and a missing data set return 0.
        Dim DPx As Double
        Dim PipeIndex, CurveIndex, CfitCount, PumpType As Integer
        Dim QPoint As Single
        Dim ConstantsArray() As Single
        Dim CheckConstants As Boolean
        Dim NumberOfZeroValues As Integer


        'Assume that the input junction is a control pump, otherwise exit function

        If JctObj(JctIndex).JctType <> JctTypeEnum.jctPump Then Exit Function

        With JctObj(JctIndex).JPump '.
            PumpType = .PumpType
            If PumpType = PumpTypeEnum.pumpTypeControl Then

                Select Case .PumpConfig(.CurrentConfig).CurveFitType

                    Case PumpCurveTypeEnum.pumpCurveTypeFit     'Not a valid choice any more

                        CheckConstants = True               ' Set flag so the next test will work properly
                        With .PumpConfig(.CurrentConfig)
                            For CfitCount = 0 To 4
                                If .CurveFitConstant(CfitCount) <> 0.0 Then
                                    CheckConstants = False
                                    Exit For
                                End If
                            Next CfitCount
                        End With

                        ' If all five constants are zero, 0 is returned before any solving.
                        If CheckConstants Then
                            MaxPumpMDot = 0
                            Exit Function
                        End If

                        ReDim ConstantsArray(4)
                        NumberOfZeroValues = 0
                        With .PumpConfig(.CurrentConfig)
                            For CfitCount = 0 To .NumCurveFitConsts - 1
                                ConstantsArray(CfitCount) = .CurveFitConstantSolver(CfitCount)
                                If ConstantsArray(CfitCount) <> 0.0 Then
                                    ' NumberOfZeroValues ends as one past the highest index
                                    ' holding a nonzero solver constant, so trailing zeros are not
                                    ' passed on. Constants a, b, 0, c, 0 give 4.
                                    NumberOfZeroValues = CfitCount + 1
                                End If
                            Next CfitCount
                        End With

                        'Added code to return 0 for MaxpumpMDot if all suction and discharge constants are =0
                        If NumberOfZeroValues > 0 Then

                            MaxPumpMDot = FindPumpCurveZero(ConstantsArray, NumberOfZeroValues)

                        End If

                    Case PumpCurveTypeEnum.pumpCurveTypeTable ' If the Control Pump is tabular Then
                        Dim RawDataSetIndex As Integer
                        With .PumpConfig(.CurrentConfig)
                            PipeIndex = JctObj(JctIndex).PipeIndex(1)
                            RawDataSetIndex = ComponentData.RawDataManager.GetDataSetIndex(.RawDataFileName)
                            If RawDataSetIndex > 0 Then
                                With ComponentData.RawDataManager(RawDataSetIndex)
                                    ' At the first point with Y at or below zero, X is
                                    ' interpolated to Y = 0 between that point and the previous
                                    ' one. The first data point is never tested alone.
                                    For CurveIndex = 2 To .NumDataPoints

                                        If .YValueSolverUnits(CurveIndex, 1) <= 0.0 Then
                                            QPoint = Interpolate_Y(0, .YValueSolverUnits(CurveIndex - 1, 1), .YValueSolverUnits(CurveIndex, 1), .XValueSolverUnits(CurveIndex - 1), .XValueSolverUnits(CurveIndex))

                                            ' For mass-flow pumps the table flow is multiplied by
                                            ' the density of the junction's first pipe.
                                            If JctObj(JctIndex).JPump.FlowType = FlowTypeMass Then
                                                MaxPumpMDot = QPoint * PipeObj(PipeIndex).rho
                                            Else
                                                MaxPumpMDot = QPoint
                                            End If

                                            Exit Function

                                        End If

                                    Next CurveIndex

                                    If .NumDataPoints >= 2 Then

                                        ' When no point crosses zero but the last segment falls,
                                        ' that segment is extended to Y = 0.
                                        If .YValueSolverUnits(.NumDataPoints, 1) < .YValueSolverUnits(.NumDataPoints - 1, 1) Then

                                            QPoint = Interpolate_Y(0, .YValueSolverUnits(.NumDataPoints - 1, 1), .YValueSolverUnits(.NumDataPoints, 1), .XValueSolverUnits(.NumDataPoints - 1), .XValueSolverUnits(.NumDataPoints))

                                            If JctObj(JctIndex).JPump.FlowType = FlowTypeMass Then
                                                MaxPumpMDot = QPoint * PipeObj(PipeIndex).rho
                                            Else
                                                MaxPumpMDot = QPoint
                                            End If

                                            Exit Function
                                        End If

                                    End If

                                    'If no zeros found in the P brackets get 10*max X value
                                    DPx = 10 * .XValueSolverUnits(.NumDataPoints)
                                    'DP is the maximum flow not a maximum delta p
                                    If JctObj(JctIndex).JPump.FlowType = FlowTypeMass Then
                                        ' The fallback applies when the curve neither crosses zero
                                        ' nor falls at its end. A last X of 30 gives 300, times
                                        ' density for mass-flow pumps.
                                        MaxPumpMDot = DPx * PipeObj(PipeIndex).rho
                                        Exit Function
                                    Else
                                        MaxPumpMDot = DPx
                                        Exit Function
                                    End If
                                End With

                            Else
                                ' A raw data file that is not found returns 0.
                                MaxPumpMDot = 0.0#
                            End If
                        End With
                End Select

            End If 'Control Pump
        End With
    End Function

#End Region

End Module
