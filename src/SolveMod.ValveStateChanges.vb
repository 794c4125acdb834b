' Checks, after a solver pass, whether relief valves, control valves and sprays should change
' state, and updates liquid level or surface pressure on tanks that are not reference pressures.
' The check functions read solved pressures and flows from the shared JctObj, PipeObj and
' SolverLegObj arrays. Each returns True when the element's current state disagrees with the
' solution, and reports extra detail through ByRef parameters: the pressure at the switch point, a
' failure flag and cause, or a pressure deficit. CheckSprayState only posts messages.
' UpdateTankNonRefPressure writes tank state back and may set the module-level SolverError.
Imports System.Math
Imports Microsoft.VisualBasic.FileIO
Imports ArrayStuff
Partial Module SolveMod

#Region "Declarations"

#End Region

#Region "Pressure and Flow Related"
  ''' <summary>
  ''' Returns True when the relief valve at JctIndex should flip state. A closed valve opens when
  ''' its crack threshold is crossed; an open valve recloses below blowdown, but only when
  ''' SpecialConditionSolver is solvCondLegOK. On a change, TempPres receives the triggering
  ''' pressure converted to the user's head or pressure units for reporting. Junctions that are not
  ''' relief valves return False and leave TempPres untouched.
  ''' </summary>
  Private Function ReliefValveStateChange(ByRef JctIndex As Integer, _
                                Optional ByRef TempPres As Single = 0.0) As Boolean
    Dim DiffPressure As Single, DpMin As Single
    Dim PipeIndex As Integer
    Dim TestPressure As Single
    Dim RemotePipeIndex As Integer

    ReliefValveStateChange = False
    If JctObj(JctIndex).JctType <> JctTypeEnum.ReliefValveJct Then Exit Function

    With JctObj(JctIndex).JReliefValve
      ' An open valve with this closing type exits with False before any blowdown test, so it is
      ' never reported as reclosing here.
      If .ValveState = ReliefValve.CrackStateEnum.ValveOpen And _
          .ClosingType = ReliefValve.ClosingTypeEnum.ClosedWhenPRVCTLVDoesControl Then Exit Function 'guard against false Crack state change
      '
      '     Check for Balanced Relief Valve
      '
      If .Balanced Then
        PipeIndex = JctObj(JctIndex).PipeIndex(1)
        If .UseRemoteSensing = True Then

          ' Remote sensing takes static pressure from the pipe found by tag, at the location given
          ' by RemoteLocationType.
          TestPressure = PipeObj(PipeIndexFromTag(.RemotePipeNumber)).OutputPressureStatic(.RemoteLocationType)
        Else
          ' Angle valves test static pressure at the inlet pipe's end, while ball and gate valves
          ' test stagnation pressure. Any other valve type leaves TestPressure at the local
          ' default of 0.
          Select Case .ValveType
            Case ReliefValve.valveTypeEnum.Angle_Valve 'angle valve
              TestPressure = PipeObj(PipeIndex).OutputPressureStatic(JunctionEndEnum.jeEnd)
            Case ReliefValve.valveTypeEnum.Ball_Valve, ReliefValve.valveTypeEnum.Gate_Valve 'ball valve,gate valve
              TestPressure = PipeObj(PipeIndex).OutputPressureStag(JunctionEndEnum.jeEnd)
          End Select
        End If
        '
        '      Check for Balanced Valve Closing on Pressure Rise
        '
        If ((TestPressure >= .PrCrack) Or (.UseSurgeAnticipation And TestPressure <= .PrCrackLow)) And .ValveState = ReliefValve.CrackStateEnum.ValveClosed Then
          ' The valve opens on high pressure (at or above PrCrack), or, with surge anticipation,
          ' on low pressure (at or below PrCrackLow). When the low test holds, it decides the
          ' flags below.
          ReliefValveStateChange = True
          'sets state of OpenedonHighPressure when using surge anticipation; back on low pressure after opening a surge
          If (.UseSurgeAnticipation And TestPressure <= .PrCrackLow) Then
            .OpenedOnLowPressure = True
            .OpenedOnHighPressure = False
          Else
            .OpenedOnLowPressure = False
            .OpenedOnHighPressure = True
          End If
          Select Case .CrackPressureType
            Case ReliefValve.CrackPressureTypeEnum.Head 'Head
              If .UseRemoteSensing = True Then
                ' Head output turns absolute pressure into gauge pressure by subtracting ambient
                ' at the sensing elevation. It then converts this to head with the remote pipe's
                ' fluid and adds that elevation back, giving a grade-line value in the remote
                ' setpoint units.
                DiffPressure = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, PipeObj(PipeIndexFromTag(.RemotePipeNumber)).PipeElevationFeet(.RemoteLocationType), 0)
                TempPres = ((TestPressure - DiffPressure) * PToH(PipeIndexFromTag(.RemotePipeNumber), G) * Units_Mod.Convert_From_Feet(.RemoteSetpointHighUnits)) + PipeObj(PipeIndexFromTag(.RemotePipeNumber)).PipeElevationFeet(.RemoteLocationType)
              Else
                DiffPressure = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(JctIndex).JctElevation(JunctionEndEnum.jeEnd), 0)
                ' Local sensing does the same using the left pipe's fluid for PToH and the
                ' junction's end elevation, in the crack pressure units.
                TempPres = ((TestPressure - DiffPressure) * PToH(JctObj(JctIndex).PipeIndex(JunctionSideEnum.jsleft), G) * Units_Mod.Convert_From_Feet(.CrackPressureUnits)) + JctObj(JctIndex).JctElevation(JunctionEndEnum.jeEnd)
              End If
            Case ReliefValve.CrackPressureTypeEnum.Pressure 'Pressure
              If .UseRemoteSensing = True Then
                ' Pressure output is the absolute test pressure converted from psia to the
                ' setpoint units.
                TempPres = ConvertPressure(TestPressure, "psia", .RemoteSetpointHighUnits, -1)
              Else
                TempPres = ConvertPressure(TestPressure, "psia", .CrackPressureUnits, -1)
              End If
          End Select
          '
          '   Check for Balanced Valve Opening on Pressure Drop
          '
        ElseIf TestPressure < .PrBlowdown And .ValveState = ReliefValve.CrackStateEnum.ValveOpen And JctObj(JctIndex).SpecialConditionSolver = SpecialConditionEnum.solvCondLegOK Then
          ' Blowdown conversion always uses the junction elevation, the left pipe and
          ' BlowdownPressureUnits, whether or not TestPressure came from a remote pipe.
          ReliefValveStateChange = True
          Select Case .CrackPressureType
            Case ReliefValve.CrackPressureTypeEnum.Head 'Head
              DiffPressure = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(JctIndex).JctElevation(JunctionEndEnum.jeEnd), 0)
              TempPres = ((TestPressure - DiffPressure) * PToH(JctObj(JctIndex).PipeIndex(JunctionSideEnum.jsleft), G) * Units_Mod.Convert_From_Feet(.BlowdownPressureUnits)) + JctObj(JctIndex).JctElevation(JunctionEndEnum.jeEnd)
            Case ReliefValve.CrackPressureTypeEnum.Pressure 'Pressure
              TempPres = ConvertPressure(TestPressure, "psia", .BlowdownPressureUnits, -1)
          End Select
        End If

      Else
        '
        '     Check for Unbalanced Relief Valve
        '
      If Not .Balanced Then
          ' Unbalanced valves test a pressure difference across the valve (DpMin) against
          ' PrCrackDiff and PrBlowdownDiff, instead of an absolute pressure.
          PipeIndex = JctObj(JctIndex).PipeIndex(JunctionSideEnum.jsleft)
          Select Case .ValveType
            Case ReliefValve.valveTypeEnum.Angle_Valve
              RemotePipeIndex = JctObj(JctIndex).PipeIndex(JunctionSideEnum.jsright)
              ' Angle valves use inlet-end stagnation pressure minus outlet-pipe start stagnation
              ' pressure. Ball valves use inlet-end stagnation minus P_Exit, and gate valves use
              ' the junction's own stagnation pressure minus P_Exit.
              DpMin = PipeObj(PipeIndex).OutputPressureStag(JunctionEndEnum.jeEnd) - PipeObj(RemotePipeIndex).OutputPressureStag(JunctionEndEnum.jeStart)
            Case ReliefValve.valveTypeEnum.Ball_Valve
              DpMin = PipeObj(PipeIndex).OutputPressureStag(JunctionEndEnum.jeEnd) - P_Exit(JctIndex)
            Case ReliefValve.valveTypeEnum.Gate_Valve
              DpMin = JctObj(JctIndex).OutputPressureStag - P_Exit(JctIndex)
          End Select
          ' For example, DpMin 55 against a PrCrackDiff of 50 opens a closed valve.
          If DpMin >= .PrCrackDiff And .ValveState = ReliefValve.CrackStateEnum.ValveClosed Then
            ReliefValveStateChange = True
            Select Case .CrackPressureType
              Case ReliefValve.CrackPressureTypeEnum.Head 'Head
                ' As a difference, DpMin needs no ambient or elevation correction; it is only
                ' scaled to head.
                TempPres = DpMin * PToH(JctObj(JctIndex).PipeIndex(JunctionSideEnum.jsleft), G) * Units_Mod.Convert_From_Feet(.CrackPressureUnits)
              Case ReliefValve.CrackPressureTypeEnum.Pressure 'Pressure
                ' Converted as "psid" because DpMin is a differential, not an absolute pressure.
                TempPres = ConvertPressure(DpMin, "psid", .CrackPressureUnits, -1)
            End Select
          ElseIf DpMin < .PrBlowdownDiff And .ValveState = ReliefValve.CrackStateEnum.ValveOpen And JctObj(JctIndex).SpecialConditionSolver = SpecialConditionEnum.solvCondLegOK Then
            ' Reclosing again requires the solvCondLegOK special condition, as in the balanced
            ' case.
            ReliefValveStateChange = True
            Select Case .CrackPressureType
              Case ReliefValve.CrackPressureTypeEnum.Head 'Head
                TempPres = DpMin * PToH(JctObj(JctIndex).PipeIndex(JunctionSideEnum.jsleft), G) * Units_Mod.Convert_From_Feet(.BlowdownPressureUnits)
              Case ReliefValve.CrackPressureTypeEnum.Pressure 'Pressure
                TempPres = ConvertPressure(DpMin, "psid", .BlowdownPressureUnits, -1)
            End Select
          End If
        End If
      End If

    End With
  End Function
  ''' <summary>
  ''' Returns True when the PRV, PSV or FCV at JctIndex cannot hold its target. ValveFailedFlag is
  ''' set to 0 in each branch and then to 1 or 2 on failure; SolverFailureState gives the cause, and
  ''' PressureDeficit receives DpDeficit. PressureDeficit is reset on entry. The flag and cause are
  ''' left alone for non-control-valve junctions and when no branch fails.
  ''' </summary>
  Friend Function ControlValveStateChange(ByRef JctIndex As Integer, _
                                          ByRef ValveFailedFlag As Integer, _
                                          ByRef SolverFailureState As CVFailedCause, _
                                 Optional ByRef PressureDeficit As Single = 0.0) As Boolean
    'check for control valve failure.if failed, flag it.

    Dim KLoss As Single, DpFail As Single
    Dim BackflowLeg As Integer, CurLeg As Integer
    Dim PrComp As Single, PrUpstream As Single
    Dim FullOpenDP As Double, DpJct As Double, DpDeficit As Double
    Dim UpstreamJctIndex As Integer
    Dim UpstreamPipeIndex As Integer, DownstreamPipeIndex As Integer
    Dim UpstreamEndpoint As Integer, DownstreamEndpoint As Integer
    Dim KCorrectForNonNewtonian As Single
    Dim FlowPipe As Double

    ControlValveStateChange = False
    PressureDeficit = 0.0

    If JctObj(JctIndex).JctType <> JctTypeEnum.ControlValveJct Then Exit Function

    With JctObj(JctIndex)
      '  We have a control valve attached to a leg
      '  Find downstream leg and upstream pipe index
      If .LegsAtJctSigned(JunctionSideEnum.jsleft) > 0 Then
        ' The side whose signed leg number is positive is taken as the current leg, and the
        ' opposite side's leg is used for backflow tests. If neither side is positive, both stay
        ' 0.
        CurLeg = .LegsAtJct(JunctionSideEnum.jsleft)
        BackflowLeg = .LegsAtJct(JunctionSideEnum.jsright)
      ElseIf .LegsAtJctSigned(JunctionSideEnum.jsright) > 0 Then
        CurLeg = .LegsAtJct(JunctionSideEnum.jsright)
        BackflowLeg = .LegsAtJct(JunctionSideEnum.jsleft)
      End If
      With JctObj(JctIndex)
        UpstreamPipeIndex = .PipeIndex(JunctionSideEnum.jsleft)
        DownstreamPipeIndex = .PipeIndex(JunctionSideEnum.jsright)
        ' FindPipeEndpoint picks the end of each pipe that touches this junction, so DpJct is the
        ' stagnation drop across the valve whatever each pipe's orientation.
        UpstreamEndpoint = FindPipeEndpoint(UpstreamPipeIndex, JctIndex)
        DownstreamEndpoint = FindPipeEndpoint(DownstreamPipeIndex, JctIndex)
        FlowPipe = PipeObj(UpstreamPipeIndex).OutputFlowPipe
        DpJct = PipeObj(UpstreamPipeIndex).OutputPressureStag(UpstreamEndpoint) - PipeObj(DownstreamPipeIndex).OutputPressureStag(DownstreamEndpoint)
        KCorrectForNonNewtonian = GetKCorrectForNonnewtonian(JctIndex, UpstreamPipeIndex, PipeYIncludeType.PipeYIncludeAll, calcFlowEnum.FLOW_SOLVER, -1.2201901E+20F, False)
        FullOpenDP = .JControlValve.GetFullOpenDP(FlowPipe, KCorrectForNonNewtonian)
        ' DpDeficit is the extra drop the valve would need if fully open; for example, a full-open
        ' drop of 12 against an actual drop of 8 gives 4.
        DpDeficit = FullOpenDP - DpJct
        ' If no leg was found on the opposite side, the leg containing the downstream pipe is
        ' used.
        If BackflowLeg = 0 Then
          BackflowLeg = PipeObj(DownstreamPipeIndex).PipeInWhichLeg
        End If
        If JctIsPRV(JctIndex) = True Then
          UpstreamJctIndex = SolverLegObj(BackflowLeg).LastJctIndex
          ValveFailedFlag = 0
          'accounts for crossovers from downstream to upstream
          PrUpstream = PipeObj(JctObj(JctIndex).PipeIndex(JunctionSideEnum.jsleft)).OutputPressureStag(JunctionEndEnum.jeEnd)
          ' The comparison pressure is the setpoint in normal operation, otherwise the override
          ' control value.
          If JctObj(JctIndex).JControlValve.OverrideState = cvoverrideStateEnum.cvoverrideStateNormal Then
            PrComp = .JControlValve.PrSet
          Else
            PrComp = .JControlValve.OverrideControlSolver
          End If
          ' A negative DpFail means upstream pressure, after the junction's hydrostatic drop,
          ' cannot reach the target. For example, upstream 100, hydro 5 and setpoint 110 give -15.
          DpFail = PrUpstream - DP_JctHydro(JctIndex) - PrComp
          ' Backflow in a leg typed below LegPump is tested before DpFail. It yields flag 2, and
          ' the sign of DpFail picks between the two outlet-backflow causes.
          If SolverLegObj(BackflowLeg).FlowLeg < 0 And SolverLegObj(BackflowLeg).LegType < SolverLegObject.legtypeEnum.LegPump Then
            ValveFailedFlag = 2
            ControlValveStateChange = True
            If DpFail < 0.0 Then
              SolverFailureState = CVFailedCause.CVFailedOutletBackflowPressureDrops
            Else
              SolverFailureState = CVFailedCause.CVFailedOutletBackflowAddPressureNeeded
            End If
            PressureDeficit = DpDeficit
          ElseIf DpFail < 0.0 And SolverLegObj(BackflowLeg).LegType < SolverLegObject.legtypeEnum.LegPump Then
            ValveFailedFlag = 1
            ControlValveStateChange = True
            SolverFailureState = CVFailedCause.CVFailedInletAddPressureNeeded
            PressureDeficit = DpDeficit
          Else
            ' For these loss types, a K below the fully open K (scaled by the non-Newtonian
            ' correction) while ValveState is 0 means the valve would have to open past full.
            If .JControlValve.LossType >= 0 Or .JControlValve.LossType = CvLossTypeEnum.cvLossTable Then
              KLoss = GetCtrlVlvKValue(JctIndex, False)
              If KLoss < .JControlValve.FullyOpenK(JctIndex, FlowPipe) * (KCorrectForNonNewtonian) And .JControlValve.ValveState = 0 Then
                ValveFailedFlag = 1
                ControlValveStateChange = True
                SolverFailureState = CVFailedCause.CVFailedInletAddPressureNeeded
                PressureDeficit = DpDeficit
              End If
            End If
          End If
          ' check for pressure sustaining at junction of pipe and control valve
        ElseIf JctIsPSV(JctIndex) Then
          UpstreamJctIndex = SolverLegObj(BackflowLeg).LastJctIndex
          ValveFailedFlag = 0
          PrUpstream = PipeObj(JctObj(JctIndex).PipeIndex(JunctionSideEnum.jsleft)).OutputPressureStag(JunctionEndEnum.jeEnd)
          ' PrComp carries the last junction's stagnation pressure through the leg's resistance
          ' and added pressure. Sign restores the flow direction that squaring loses; for example,
          ' flow -2 with RLeg 3 contributes -12.
          PrComp = CSng(JctObj(UpstreamJctIndex).OutputPressureStag + Sign(SolverLegObj(BackflowLeg).FlowLeg) * SolverLegObj(BackflowLeg).RLeg * (SolverLegObj(BackflowLeg).FlowLeg ^ 2.0) - SolverLegObj(BackflowLeg).dPAddLeg())
          DpFail = PrUpstream - PrComp
          ' For a PSV, backflow yields flag 1 with an inlet-backflow cause, and a plain negative
          ' DpFail yields flag 2 with the outlet cause.
          If SolverLegObj(BackflowLeg).FlowLeg < 0.0 And SolverLegObj(BackflowLeg).LegType < SolverLegObject.legtypeEnum.LegPump Then
            ValveFailedFlag = 1
            ControlValveStateChange = True
            If DpFail < 0.0 Then
              SolverFailureState = CVFailedCause.CVFailedInletBacklowPressureDrops
            Else
              SolverFailureState = CVFailedCause.CVFailedInletBacklowAddPressureNeeded
            End If
            PressureDeficit = DpDeficit
          ElseIf DpFail < 0.0 And SolverLegObj(BackflowLeg).LegType < SolverLegObject.legtypeEnum.LegPump Then
            ValveFailedFlag = 2
            ControlValveStateChange = True
            SolverFailureState = CVFailedCause.CVFailedOutletAddPressureNeeded
            PressureDeficit = DpDeficit
          Else
            If .JControlValve.LossType >= 0 Or .JControlValve.LossType = CvLossTypeEnum.cvLossTable Then
              KLoss = GetCtrlVlvKValue(JctIndex, False)
              ' not completely open
              If KLoss < .JControlValve.FullyOpenK(JctIndex, FlowPipe) * KCorrectForNonNewtonian And .JControlValve.ValveState = 0 Then
                ValveFailedFlag = 2
                ControlValveStateChange = True
                SolverFailureState = CVFailedCause.CVFailedOutletAddPressureNeeded
                PressureDeficit = DpDeficit
              End If
            End If
          End If
          ' check for flow control valve at junction of pipe and control valve
        ElseIf JctIsFCV(JctIndex) Then
          UpstreamJctIndex = SolverLegObj(BackflowLeg).LastJctIndex
          ValveFailedFlag = 0
          ' An FCV compares the junction's own stagnation pressure rather than the inlet pipe's,
          ' and has no separate backflow branch.
          PrUpstream = JctObj(JctIndex).OutputPressureStag
          PrComp = JctObj(UpstreamJctIndex).OutputPressureStag + Sign(SolverLegObj(BackflowLeg).FlowLeg) * SolverLegObj(BackflowLeg).RLeg * (SolverLegObj(BackflowLeg).FlowLeg ^ 2.0) - SolverLegObj(BackflowLeg).dPAddLeg()
          DpFail = PrUpstream - PrComp
          If DpFail < 0.0 And SolverLegObj(BackflowLeg).LegType < SolverLegObject.legtypeEnum.LegPump Then
            ValveFailedFlag = 1
            ControlValveStateChange = True
            SolverFailureState = CVFailedCause.CVFailedInletAddPressureNeeded
            PressureDeficit = DpDeficit
          Else
            If .JControlValve.LossType >= 0 Or .JControlValve.LossType = CvLossTypeEnum.cvLossTable Then
              KLoss = GetCtrlVlvKValue(JctIndex, False)
              ' not completely open
              If KLoss < .JControlValve.FullyOpenK(JctIndex, FlowPipe) * KCorrectForNonNewtonian And .JControlValve.ValveState = 0 Then
                ' Both FCV failures report CVFailedInletAddPressureNeeded; only the flag value, 1
                ' or 2, differs.
                ValveFailedFlag = 2
                ControlValveStateChange = True
                SolverFailureState = CVFailedCause.CVFailedInletAddPressureNeeded
                PressureDeficit = DpDeficit
              End If
            End If
          End If
        End If 'type of control valve
      End With

    End With 'JctObj(JctIndex)

  End Function
  ''' <summary>
  ''' Returns True when a spray's flow state disagrees with its pressure, where DpMin is junction
  ''' stagnation pressure minus the spray's exit pressure. An open spray under SpecCondSprayOff
  ''' changes when it has no equation and net inflow is not negative, or when it has an equation and
  ''' DpMin is not positive. An all-off spray changes when DpMin is positive.
  ''' </summary>
  Private Function SprayStateChange(ByRef JctIndex As Integer) As Boolean
    Dim DpMin As Double

    SprayStateChange = False

    If JctObj(JctIndex).JctType = JctTypeEnum.SprayJct Then
      With JctObj(JctIndex)
        DpMin = .OutputPressureStag - .JSpray.ExitPressureSolver
        With .JSpray
          Select Case .FlowState
            Case Spray.EnumFlowState.Open
              If JctObj(JctIndex).SpecialCondition = SpecialConditionEnum.SpecCondSprayOff Then
                If JctObj(JctIndex).JctEqnNumber = 0 And NetFlowIntoJunction(JctIndex, 1) >= 0 Then
                  SprayStateChange = True
                ElseIf JctObj(JctIndex).JctEqnNumber > 0 And DpMin <= 0.0 Then
                  SprayStateChange = True
                End If
              End If
            Case Spray.EnumFlowState.AllOff
              If DpMin > 0.0 Then
                SprayStateChange = True
              End If
          End Select
        End With

      End With
    End If
  End Function
  ''' <summary>
  ''' Walks junctions in row order and posts a message for each all-off spray under
  ''' SpecCondSprayOff. SprayClosed is posted when pressure does not exceed exit pressure, otherwise
  ''' SprayClosedButShouldBeOpen. No spray state is changed.
  ''' </summary>
  Private Sub CheckSprayState()
    Dim JctIdx As Integer
    Dim JctIndex As Integer
    Dim DeltaPressureNeededAtSpraySolver As Double

    For JctIdx = 1 To MaxJctIndex
      With JctObj(JctIndexFromRow(JctIdx))
        If .JctType = JctTypeEnum.SprayJct Then
          JctIndex = JctIndexFromRow(JctIdx)

          DeltaPressureNeededAtSpraySolver = JctObj(JctIndex).OutputPressureStag - JctObj(JctIndex).JSpray.ExitPressureSolver
          ' A difference of exactly 0 counts as properly closed.
          If JctObj(JctIndex).JSpray.FlowState = Spray.EnumFlowState.AllOff And JctObj(JctIndex).SpecialCondition = SpecialConditionEnum.SpecCondSprayOff And DeltaPressureNeededAtSpraySolver <= 0 Then
            Dim MsgParams As New List(Of String)
            MsgParams.Add(CStr(JctObj(JctIndex).Number))
            MessageManager.addMessage(MessageMgr.messageTypeEnum.SprayClosed, MsgParams, JctObj(JctIndex).Number, False)
          ElseIf JctObj(JctIndex).JSpray.FlowState = Spray.EnumFlowState.AllOff And JctObj(JctIndex).SpecialCondition = SpecialConditionEnum.SpecCondSprayOff And DeltaPressureNeededAtSpraySolver > 0 Then
            Dim MsgParams As New List(Of String)
            MsgParams.Add(CStr(JctObj(JctIndex).Number))
            MessageManager.addMessage(MessageMgr.messageTypeEnum.SprayClosedButShouldBeOpen, MsgParams, JctObj(JctIndex).Number, False)
          End If

        End If
      End With
    Next JctIdx
  End Sub
  ''' <summary>
  ''' For each tank that is not a reference pressure (only LocalJctIndex when it is positive,
  ''' otherwise junctions 1 to MaxJctIndex), finds the connected pipe with the lowest bottom
  ''' elevation. It then derives liquid level from a known surface pressure, or surface pressure
  ''' from a known initial level.
  ''' </summary>
  Private Sub UpdateTankNonRefPressure(Optional ByRef LocalJctIndex As Integer = 0, Optional ByVal IgnoreSolverError As Boolean = False)
    Dim PipeIndex As Integer
    Dim PipeEndpoint As Integer
    Dim JctIndex As Integer
    Dim ElevDiff As Single
    Dim LowestPipeIndex As Integer
    Dim LowestBottomElev As Single
    Dim LoopIndex As Integer
    Dim StartIndex As Integer
    Dim StopIndex As Integer

    If LocalJctIndex > 0 Then
      StartIndex = LocalJctIndex
      StopIndex = LocalJctIndex
    Else
      StartIndex = 1
      StopIndex = MaxJctIndex
    End If

    For JctIndex = StartIndex To StopIndex
      If JctObj(JctIndex).JctType = JctTypeEnum.TankJct Then
        With JctObj(JctIndex).JTank
          If .IsReferencePressure = False Then
            PipeIndex = JctObj(JctIndex).PipeIndex(1)
            LowestPipeIndex = PipeIndex
            LowestBottomElev = .PipeElevFt(1, -1, False)
            ' The strict comparison keeps the earliest pipe on ties; with a single pipe the loop
            ' does not run.
            For LoopIndex = 2 To JctObj(JctIndex).NumberOfPipes
              If .PipeElevFt(LoopIndex, -1, False) < LowestBottomElev Then
                PipeIndex = JctObj(JctIndex).PipeIndex(LoopIndex)
                LowestPipeIndex = JctObj(JctIndex).PipeIndex(LoopIndex)
                LowestBottomElev = .PipeElevFt(LoopIndex, -1, False)
              End If
            Next LoopIndex
            PipeIndex = LowestPipeIndex
            PipeEndpoint = FindPipeEndpoint(PipeIndex, JctIndex)
            Select Case .KnownParametersInitially
              Case Tank.KnownParams.Surface_Pressure
                ' The pressure above surface pressure at the pipe end is converted to a height of
                ' pipe fluid.
                ElevDiff = (PipeObj(PipeIndex).OutputPressureStag(PipeEndpoint) - .SurfacePressureSolver) * PToH(PipeIndex, G)
                If ElevDiff >= 0 Then
                  ' The height is scaled by the density difference; for example, 10 with pipe
                  ' density 62.4 and tank density 52 gives 10 + 10 * 10.4 / 62.4, about 11.67.
                  ElevDiff = ElevDiff + ElevDiff * (PipeObj(PipeIndex).rho - .TankDensity) / (PipeObj(PipeIndex).rho)
                  .LiquidElevationFt(GlobalDeclarations.LiqLevelEnum.LiqLevelInitial) = ElevDiff + LowestBottomElev
                  .LiquidHeightFt(GlobalDeclarations.LiqLevelEnum.LiqLevelInitial) = .LiquidElevationFt(GlobalDeclarations.LiqLevelEnum.LiqLevelInitial) - .BottomTankElevationFt
                  .LiquidElevationFt(GlobalDeclarations.LiqLevelEnum.LiqLevelHydro) = .LiquidElevationFt(GlobalDeclarations.LiqLevelEnum.LiqLevelInitial)
                  .LiquidHeightFt(GlobalDeclarations.LiqLevelEnum.LiqLevelHydro) = .LiquidHeightFt(GlobalDeclarations.LiqLevelEnum.LiqLevelInitial)
                  ' Volume is area times height, or is interpolated from the tank's volume table
                  ' when one is used; a negative result is clamped to 0 below.
                  If .UseTankVolumeData = 0 Then
                    .LastLiquidVolumeFt3 = .TankAreaFt2 * .LiquidHeightFt(GlobalDeclarations.LiqLevelEnum.LiqLevelInitial)
                  Else
                    .LastLiquidVolumeFt3 = .TankVolumeData.GetInterpolatedValueSolverUnits(.LiquidHeightFt(GlobalDeclarations.LiqLevelEnum.LiqLevelInitial), 1, True, 0, False, False, False)
                  End If
                  If .LastLiquidVolumeFt3 < 0 Then
                    .LastLiquidVolumeFt3 = 0
                  End If
                  JctObj(JctIndex).OutputPressureStag = .SurfacePressureSolver
                  ' Pipe depth data is refreshed only after the new level and volume are set.
                  .UpdatePipeDepthData(False)
                Else
                  ' A negative ElevDiff puts the liquid below the lowest pipe. The error is raised
                  ' unless IgnoreSolverError is set, and the level is pinned to that pipe's
                  ' bottom.
                  If IgnoreSolverError = False Then
                    SolverError = SolverErrorEnum.TANK_LIQUIDLEVEL_ERROR
                  End If
                  JctObj(JctIndex).OutputPressureStag = .SurfacePressureSolver
                  .LiquidElevationFt(GlobalDeclarations.LiqLevelEnum.LiqLevelInitial) = LowestBottomElev
                End If
              Case Tank.KnownParams.Level_Initial
                ElevDiff = .LiquidElevationFt(GlobalDeclarations.LiqLevelEnum.LiqLevelInitial) - LowestBottomElev
                ' The density correction is applied with the opposite sign to convert tank-fluid
                ' height back into a pipe-fluid height.
                ElevDiff = ElevDiff + ElevDiff * (.TankDensity - PipeObj(PipeIndex).rho) / (PipeObj(PipeIndex).rho)
                .SurfacePressureSolver = PipeObj(PipeIndex).OutputPressureStag(PipeEndpoint) - ElevDiff * HToP(PipeIndex, G, True, False)
                .SurfacePressureSolverPreviousTime = .SurfacePressureSolver
                ' A closed tank with negative surface pressure raises the error regardless of
                ' IgnoreSolverError, and the junction pressure is not updated.
                If .SurfacePressureSolver < 0 And .TankType = TankTypeEnum.ClosedTank Then
                  SolverError = SolverErrorEnum.TANK_SURFACEPRESSURE_ERROR
                Else
                  JctObj(JctIndex).OutputPressureStag = .SurfacePressureSolver
                End If
            End Select
          End If
        End With
      End If
    Next JctIndex

  End Sub

#End Region

End Module
