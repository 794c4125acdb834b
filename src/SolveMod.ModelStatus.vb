' Works out which pipes and junctions the solver treats as open or closed, and supplies the
' fluid-property and loss-curve helpers used around the solve. SetModelStatus can rebuild the
' solver legs through DetermineLegsNew. With no legs it sets status straight from each selected
' object's SpecialConditionSolver; otherwise it resets every object, closes whole legs through
' CloseLegByUser, and repeats passes over leg ends until none closes. The shared JctObj, PipeObj
' and SolverLegObj arrays carry status and closed-by tags between steps, so the order is reset,
' junction closures, plugged pipes, propagation, then the header check. SetUpFluidSource fills
' JctFluidSource from junction type and boundary data. GetRhoAtJct and GetMuAtJct give density and
' viscosity at a junction from its stagnation state, while the last routines convert mixture
' fractions and rescale junction loss-curve constants into JctConstant.
Partial Module SolveMod


#Region " SetModelStatus routine used by project when getting results "

    ''' <summary>
    ''' Sets ModelStatus and the PipeClosedBy/JctClosedBy tags that say which object closed a pipe
    ''' or junction. None of the ByRef arguments is written here; they only steer the leg rebuild.
    ''' When ResetLegs is True the legs are built before the statuses are decided, because the
    ''' closing steps below look up legs through PipeInWhichLeg, JctInWhichLeg and LegsAtJct.
    ''' </summary>
    Friend Sub SetModelStatus(ByRef RunningSolver As Boolean, Optional ByRef ShowFormIterateMessages As Boolean = False, Optional ByRef ResetLegs As Boolean = True)

        ' reset status flags
        Dim i As Integer      'pipe index
        Dim j As Integer      'junction index
        Dim k As Integer
        Dim LegIndex As Integer
        Dim CloseIndex As Integer
        Dim work As Integer
        Dim jctindex As Integer
        Dim PipeIndex As Integer
        Dim st As String
        Dim counter As Integer
        Dim GoBack As Integer
        Dim newtrynum As Integer

        ' DetermineLegsNew gets the inverse of RunningSolver as its first argument: False while
        ' the solver runs, True otherwise.
        If ResetLegs Then
            If RunningSolver Then
                Call DetermineLegsNew(False, ShowFormIterateMessages)
            Else
                Call DetermineLegsNew(True, ShowFormIterateMessages)
            End If
        End If

        ' With no solver legs only the currently selected pipes and junctions are updated, each
        ' from its own SpecialConditionSolver, and no leg is closed.
        If NumSolverLegObjs = 0 Then
            'only pipes
            ' ****************************** BEGIN ADD Ver 1.1.30 ***************************
            'do the pipes first
            For k = 1 To SelectedObjs.NumSelectedPipes
                ' The selected index is written into FORMWorkspace's shared pipe index, so after
                ' the loop that field holds the last selected pipe. Indexes past the array end or
                ' pointing at an empty slot are skipped.
                FORMWorkspace.WorkspacePipeIndex = SelectedObjs.GetSelectedPipe(k)
                If FORMWorkspace.WorkspacePipeIndex > (PipeObj.Length - 1) Then GoTo L_1070
                If PipeObj(FORMWorkspace.WorkspacePipeIndex) Is Nothing Then GoTo L_1070

                With PipeObj(FORMWorkspace.WorkspacePipeIndex)
                    ' SpecialConditionSolver 0 reopens the pipe, -1 leaves it exactly as it was,
                    ' and any other value closes it with a tag naming itself, "P" followed by its
                    ' number text.
                    Select Case .SpecialConditionSolver
                        Case 0 'normal
                            .ModelStatus = 0
                            .PipeClosedBy = ""
                        Case -1
                            'do nothing
                        Case Else
                            .ModelStatus = 1
                            .PipeClosedBy = "P" & ToSTR(.Number)
                    End Select
                End With
L_1070:
            Next k

            'then the junctions
            For k = 1 To SelectedObjs.NumSelectedJcts
                FORMWorkspace.WorkspaceJctIndex = SelectedObjs.GetSelectedJct(k)
                If FORMWorkspace.WorkspaceJctIndex > (JctObj.Length - 1) Then GoTo L_1080
                If JctObj(FORMWorkspace.WorkspaceJctIndex) Is Nothing Then GoTo L_1080

                With JctObj(FORMWorkspace.WorkspaceJctIndex)
                    ' Same scheme for junctions, with one extra case: SpecialConditionSolver 2
                    ' marks the junction pressure known rather than closed.
                    Select Case .SpecialConditionSolver
                        Case 0 'normal
                            .ModelStatus = jctstatusEnum.jctstatusFlowing
                            .JctClosedBy = ""
                        Case 2
                            .ModelStatus = jctstatusEnum.jctstatusPressureKnown
                            .JctClosedBy = ""
                        Case -1
                            'do nothing
                        Case Else
                            .ModelStatus = jctstatusEnum.jctstatusClosed
                            .JctClosedBy = "J" & ToSTR(.Number)
                    End Select
                End With
L_1080:
            Next k
            ' ****************************** END ADD Ver 1.1.30 ***************************
        Else  'a solution occurred first
            'first reset statuses
            For j = 1 To MaxJctIndex
                With JctObj(j)
                    ' ****************************** BEGIN ADD Ver 1.1.30 ***************************
                    'Dont change the status of pump suction junctions or pipes with closing valves

                    'Ver 3.4
                    ' if it is a pipe break junction, leave it closed
                    If .ModelStatus = jctstatusEnum.jctstatusTankDrainedClosing Or
                            .ModelStatus = jctstatusEnum.jctstatusTankDrainedOpening Or
                            .ModelStatus = jctstatusEnum.jctstatusPipeBreak Then
                        ' The jump to L_1090 still runs the tag-clearing line below, so preserved
                        ' junctions lose their JctClosedBy unless they are plug valves.
                        GoTo L_1090
                    End If


                    ' A centrifugal pump junction already marked on its suction side keeps that
                    ' status.
                    If .JctType = JunctionTypeEnum.PumpJct Then
                        If JctObj(j).JPump.PumpCategory = Component_Mod.CompPumpClassEnum.CentrifugalPump Then
                            If .ModelStatus = jctstatusEnum.jctstatusOnSuctionSide Then GoTo L_1090
                        End If
                    End If
                    ' A closing junction is reset to flowing only when the analysis is not
                    ' transient XTS and gscAccess is Use; either of the two tests alone keeps it
                    ' closing.
                    If .ModelStatus = jctstatusEnum.jctstatusClosing And FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                        GoTo L_1090
                    End If
                    If .ModelStatus = jctstatusEnum.jctstatusClosing And FORMMDI.gscAccess <> gscAccessEnum.gscAccessUse Then
                        GoTo L_1090
                    End If
                    ' A check valve the solver closed (ModelStatus 5, ValveState 1) stays closed.
                    If .JctType = JunctionTypeEnum.jCheckValve And .ModelStatus = 5 Then GoTo L_1090
                    ' ****************************** END ADD Ver 1.1.30 ***************************
                    .ModelStatus = jctstatusEnum.jctstatusFlowing
L_1090:
                    ' Plug valve junctions keep their closed-by tag through the reset; every other
                    ' junction starts with an empty tag.
                    If .JctType <> JunctionTypeEnum.PlugValveJct Then .JctClosedBy = ""
                End With
            Next j



            ' All pipes are reopened with empty tags, so pipe closure is rebuilt entirely from the
            ' junction and plugged-pipe passes that follow.
            For i = 1 To MaxPipeIndex
                PipeObj(i).ModelStatus = jctstatusEnum.jctstatusFlowing
                PipeObj(i).PipeClosedBy = ""
            Next i

            ' now determine closed junctions and set each leg in series to closed
            ' for parallel flows close the leg and reset all other flows in the split
            For j = 1 To MaxJctIndex
                With JctObj(j)
                    work = 0

                    ' SpecialCondition 2 on a plug valve that is not closed gives
                    ' TankDrainedClosing; on any other junction type it gives PipeBreak. Neither
                    ' branch sets work, so no leg is closed from here.
                    If (.SpecialCondition = 2 And .JctType = JunctionTypeEnum.PlugValveJct) And
                        .GetJctState <> jctstatusEnum.jctstatusClosed Then
                        .ModelStatus = jctstatusEnum.jctstatusTankDrainedClosing
                        ' if it is a pipe break junction, leave it closed
                    ElseIf (.SpecialCondition = 2 And .JctType <> JunctionTypeEnum.PlugValveJct) Then
                        .ModelStatus = jctstatusEnum.jctstatusPipeBreak
                    ' A junction closed by SpecialConditionSolver 1 gets status 1 after its legs
                    ' close, while one already marked closed keeps the closed status.
                    ElseIf .SpecialConditionSolver = 1 Or .ModelStatus = jctstatusEnum.jctstatusClosed Then
                        work = -1  'Kludge to indicate close this junction
                        newtrynum = 1
                        ' ****************************** BEGIN ADD Ver 1.1.30 ***************************
                        If .JctType = JunctionTypeEnum.SprayJct And .NumberOfPipes > 1 Then
                            work = 0
                            If .ModelStatus = jctstatusEnum.jctstatusClosed Then
                                .JctClosedBy = "J" & ToSTR(.Number)
                            End If
                        End If
                        ' ****************************** END ADD Ver 1.1.30 ***************************
                        If .ModelStatus = jctstatusEnum.jctstatusClosed Then newtrynum = .ModelStatus
                    Else
                        ' ****************************** BEGIN ADD Ver 1.1.30 ***************************
                        Select Case .JctType
                            Case JunctionTypeEnum.ValveJct
                                Select Case JctObj(j).JValve.ValveType
                                    Case Component_Mod.JointNodeValveClassEnum.BoilerValve
                                        ' Boiler valves (SpecialConditionSolver 0 or 5) and safety
                                        ' valves that are flowing close their legs but keep the
                                        ' flowing status, because newtrynum is copied from the
                                        ' current ModelStatus.
                                        If .ModelStatus = jctstatusEnum.jctstatusFlowing And
                                         (.SpecialConditionSolver = 0 Or .SpecialConditionSolver = 5) Then
                                            work = -1
                                            newtrynum = .ModelStatus
                                        End If
                                    Case Component_Mod.JointNodeValveClassEnum.SafetyValve
                                        If .ModelStatus = jctstatusEnum.jctstatusFlowing Then
                                            work = -1
                                            newtrynum = .ModelStatus
                                        End If
                                    ' Vacuum valves leave work at 0 and close nothing.
                                    Case Component_Mod.JointNodeValveClassEnum.VacuumValve
                                End Select
                            Case JunctionTypeEnum.jCheckValve
                                ' A check valve the solver closed closes its leg and keeps
                                ' ModelStatus 5, from which the leg set-up keeps it closed.
                                If .ModelStatus = 5 Then
                                    work = -1
                                    newtrynum = .ModelStatus
                                End If
                            Case Else
                                ' Dead-end junctions close their legs and keep their current
                                ' status.
                                If IsDeadEndType(j) Then
                                    work = -1
                                    newtrynum = .ModelStatus
                                ' A header with SpecialConditionSolver 3 closes the leg holding
                                ' its second pipe, and one with 4 the leg holding its third pipe;
                                ' every other value closes nothing here.
                                ElseIf .JctType = JunctionTypeEnum.Header And
                                .SpecialConditionSolver <> 0 Then
                                    Select Case .SpecialConditionSolver
                                        Case 3
                                            PipeIndex = .PipeIndex(2)
                                        Case 4
                                            PipeIndex = .PipeIndex(3)
                                        Case 1
                                            PipeIndex = 0 ' pipe 2 is closed
                                        Case Else
                                            PipeIndex = 0
                                    End Select
                                    ' ****************************** END ADD Ver 1.1.30 ***************************
                                    If PipeIndex > 0 Then
                                        ' The new tag appends this junction to whatever tag the
                                        ' pipe already got earlier in this pass. A pipe tagged
                                        ' "P5" closed through junction 7 gives "P5J7".
                                        st = PipeObj(PipeIndex).PipeClosedBy & "J" & ToSTR(.Number)
                                        jctindex = PipeObj(PipeIndex).PipeInWhichLeg
                                        If jctindex > 0 Then
                                            CloseLegByUser(jctindex, st, counter)
                                        End If
                                    End If
                                End If
                        End Select
                    End If
                    ' When the junction lists legs of its own in LegsAtJct, every one of them is
                    ' closed; otherwise only the leg the junction sits in is closed.
                    If work <> 0 Then
                        ' close the leg that this jct is in unless it has multiple legs at the jct
                        If JctObj(j).NumLegsAtJct > 0 Then
                            ' like if all of the pipes at the jct are to be closed (spray)
                            For CloseIndex = 1 To JctObj(j).NumLegsAtJct
                                LegIndex = JctObj(j).LegsAtJct(CloseIndex)
                                ' if a leg has more than one pipe, all of the pipes and junctions are closed
                                PipeIndex = SolverLegObj(LegIndex).PipeIndex(1)
                                ' A listed leg whose first pipe index is 0 is not closed, but the
                                ' junction status is still set to newtrynum.
                                If PipeIndex > 0 Then
                                    st = PipeObj(PipeIndex).PipeClosedBy & "J" & ToSTR(.Number)
                                    CloseLegByUser(LegIndex, st, counter)
                                End If
                                .ModelStatus = newtrynum
                            Next CloseIndex
                        Else
                            ' like for a plug valve where all of the pipes at a junction in a
                            ' particular leg are closed
                            LegIndex = JctObj(j).JctInWhichLeg
                            If LegIndex > 0 Then
                                PipeIndex = SolverLegObj(LegIndex).PipeIndex(1)
                                st = PipeObj(PipeIndex).PipeClosedBy & "J" & ToSTR(.Number)
                                CloseLegByUser(LegIndex, st, counter)
                                .ModelStatus = newtrynum
                            Else
                                .ModelStatus = newtrynum
                                .JctClosedBy = "J" & ToSTR(.Number)
                            End If
                        End If
                    End If
                End With
            Next j

            'now set pipe status
            For i = 1 To MaxPipeIndex
                With PipeObj(i)
                    ' plugged pipe
                    If .SpecialConditionSolver = 1 Then
                        LegIndex = PipeObj(i).PipeInWhichLeg
                        If LegIndex > 0 Then
                            k = SolverLegObj(LegIndex).PipeIndex(1)
                            st = .PipeClosedBy & "P" & ToSTR(.Number)
                            CloseLegByUser(LegIndex, st, counter)
                            .ModelStatus = jctstatusEnum.jctstatusPluggedPipe
                        Else
                            .ModelStatus = jctstatusEnum.jctstatusPluggedPipe
                            .PipeClosedBy = "P" & ToSTR(.Number)
                        End If
                    End If
                End With
            Next i

            ' Propagation loop: GoBack starts nonzero to force one pass and is set again whenever
            ' a leg closes, so passes repeat until a full sweep over all legs closes nothing more.
            GoBack = -1

            While GoBack <> 0

                GoBack = 0

                For LegIndex = 1 To NumSolverLegObjs    'for each leg
                    For k = 1 To 2
                        ' Each leg is checked at both end junctions; an index of 0 means that end
                        ' has no junction.
                        jctindex = SolverLegObj(LegIndex).JctIndexAtEndPoint(k)
                        If jctindex > 0 Then
                            ' Headers and branches with several pipes and no fixed-flow system
                            ' curve are skipped here; the pass after this loop handles them.
                            If (JctObj(jctindex).JctType = JunctionTypeEnum.HeaderJct Or
                                                JctObj(jctindex).JctType = JunctionTypeEnum.BranchJct) And
                                               JctObj(jctindex).NumberOfPipes > 1 And
                                                Not JctObj(jctindex).SystemCurveIsFixedFlow Then
                            Else
                                PipeIndex = SolverLegObj(LegIndex).PipeIndex(1)
                                If PipeIndex > 0 Then
                                    ' For an open leg, work counts the open routes at the end
                                    ' junction: open pipes, plus a tank with boundary flow, an
                                    ' open spray junction, or a type 3 valve that is closed or has
                                    ' SpecialConditionSolver 2.
                                    If PipeObj(PipeIndex).ModelStatus = 0 Then
                                        work = 0
                                        For CloseIndex = 1 To JctObj(jctindex).NumberOfPipes
                                            ' ****************************** BEGIN Chinese Language Modification ***************************
                                            newtrynum = GetNthPipeIndex(jctindex, CloseIndex, False)
                                            ' ****************************** END Chinese Language Modification ***************************
                                            If newtrynum > 0 Then
                                                If PipeObj(newtrynum).ModelStatus = 0 Then work = work + 1
                                            End If
                                        Next CloseIndex
                                        If JctObj(jctindex).JctType = JunctionTypeEnum.TankJct Then
                                            If JctObj(jctindex).JBranch.IsThereBoundaryFlow Then work = work + 1
                                        ElseIf JctObj(jctindex).JctType = JunctionTypeEnum.SprayJct Then
                                            If SprayJctIsOpen(jctindex) Then work = work + 1
                                        ElseIf JctObj(jctindex).JctType = JunctionTypeEnum.ValveJct Then
                                            If JctObj(jctindex).JReliefValve.ValveType = 3 Then
                                                If JctObj(jctindex).SpecialConditionSolver = 2 Or JctObj(jctindex).ModelStatus = jctstatusEnum.jctstatusClosed Then work = work + 1
                                            End If
                                        End If
                                        ' A count of 1 at a junction with more than one pipe means
                                        ' this leg's own pipe is the only open route there, so the
                                        ' leg is closed and another pass is forced.
                                        If work = 1 And JctObj(jctindex).NumberOfPipes > 1 Then
                                            ' just this one closed, but there are ways out
                                            BuildClosedByTags(jctindex, LegIndex, st, GoBack)
                                            CloseLegByUser(LegIndex, st, counter)
                                            GoBack = -1
                                        ElseIf JctObj(jctindex).JctType = 16 And JctObj(jctindex).NumberOfPipes > 1 And
                                        Not String.IsNullOrEmpty(JctObj(jctindex).JctClosedBy) Then
                                        Else
                                            JctObj(jctindex).JctClosedBy = ""
                                        End If
                                    Else
                                        ' When the leg is already closed and the end junction
                                        ' joins exactly two pipes, BuildClosedByTags decides
                                        ' through work whether this leg is closed too, and a
                                        ' nonzero work forces another pass.
                                        If JctObj(jctindex).NumberOfPipes = 2 Then
                                            work = 0
                                            BuildClosedByTags(jctindex, LegIndex, st, work)
                                            If work <> 0 Then
                                                CloseLegByUser(LegIndex, st, counter)
                                                GoBack = -1
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            End While

            ' Final pass over leg ends: an untagged multi-pipe header or branch whose every pipe
            ' already carries a closed-by tag is itself marked closed.
            For LegIndex = 1 To NumSolverLegObjs    'for each leg
                For k = 1 To 2
                    jctindex = SolverLegObj(LegIndex).JctIndexAtEndPoint(k)
                    If jctindex > 0 Then
                        If String.IsNullOrEmpty(JctObj(jctindex).JctClosedBy) Then
                            If (JctObj(jctindex).JctType = JunctionTypeEnum.HeaderJct Or
                                                JctObj(jctindex).JctType = JunctionTypeEnum.BranchJct) And
                                               JctObj(jctindex).NumberOfPipes > 1 And
                                                Not JctObj(jctindex).SystemCurveIsFixedFlow Then

                                work = 0 ' assume none is open
                                ' The scan stops at the first pipe with an empty tag, since one
                                ' way out keeps the junction open.
                                For CloseIndex = 1 To JctObj(jctindex).NumberOfPipes
                                    PipeIndex = GetNthPipeIndex(jctindex, CloseIndex, False)
                                    If PipeIndex > 0 Then
                                        If String.IsNullOrEmpty(PipeObj(PipeIndex).PipeClosedBy) Then
                                            work = 1 ' there is a way out
                                            Exit For
                                        End If
                                    End If
                                Next

                                If work = 0 Then
                                    BuildClosedByTags(jctindex, LegIndex, st, GoBack)
                                    JctObj(jctindex).JctClosedBy = st
                                    ' The junction's status is derived from the tag just built, so
                                    ' tag and status stay consistent.
                                    JctObj(jctindex).ModelStatus = GetStatusFromClosedBy(st)
                                End If
                            End If
                        End If
                    End If

                Next
            Next

            ' Legs are rebuilt after the statuses are set only when ResetLegs and RunningSolver
            ' are both True, this time with both DetermineLegsNew flags False.
            If ResetLegs Then
                If ResetLegs And RunningSolver Then
                    Call DetermineLegsNew(False, False)
                End If
            End If

            ' Under the intercancel debug setting, the current error description is logged on
            ' exit.
            If GeneralDebugFlag = gendebugEnum.gendebugInterCancel Then
                Call WriteDebugLineToFile("Leaving SetModelStatus Error = " & Err.Description, 0, "", 1, 0, False)
            End If
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Recomputes JctFluidSource for every junction from 1 to MaxJctIndex, clearing each entry
    ''' first, so junction types not listed below always end up False.
    ''' </summary>
    Public Sub SetUpFluidSource()
        Dim j As Integer
        For j = 1 To MaxJctIndex
            JctFluidSource(j) = False

            Select Case JctObj(j).JctType
                Case 2
                    ' Types 2 and 4 count as a source unless they join two or more pipes and their
                    ' BalanceEnergy is -1.
                    If JctObj(j).NumberOfPipes >= 2 And JctObj(j).JTank.BalanceEnergy = -1 Then
                    Else
                        JctFluidSource(j) = True
                    End If
                Case 4 'pres known
                    If JctObj(j).NumberOfPipes >= 2 And JctObj(j).JPresKnown.BalanceEnergy = -1 Then
                    Else
                        JctFluidSource(j) = True
                    End If
                Case 3 'flow known
                    ' A flow-known junction is a source only when Position is 0; type 1 needs a
                    ' positive BoundaryFlow.
                    If JctObj(j).JFlowKnown.Position = 0 Then  'source
                        JctFluidSource(j) = True
                    End If
                Case 1
                    If JctObj(j).JBranch.BoundaryFlow > 0 Then
                        JctFluidSource(j) = True
                    End If
            End Select
        Next j
    End Sub

#Region " Density calcs "
    ''' <summary>
    ''' Density is picked in order: the pipe's rho when heat transfer is not modeled, the system
    ''' constant density converted to lbm/ft3, the pipe's rho while junction pressure or temperature
    ''' is still 0, and otherwise a fluid-specific lookup at the junction's stagnation pressure and
    ''' temperature.
    ''' </summary>
    Friend Function GetRhoAtJct(ByRef JctIndex As Integer, ByRef PipeIndex As Integer) As Single
        'input: junction index pipe index
        'purpose: return rho at junction
        Dim EndNum As Integer, JctPres As Single, JctTemp As Single
        Dim PID As Double, TID As Double
        Dim chpkErrorNum As Integer
        Dim FluidIndex As Integer

        If IsHeatTransferModeled() = False Then
            ' this if not compressible or isothermal. rho is constant
            GetRhoAtJct = PipeObj(PipeIndex).rho
        Else

            If ComponentData.SystemData.ConstantDensity Then
                GetRhoAtJct = ComponentData.SystemData.Density * Convert_To_lbm_ft3(ComponentData.SystemData.DensityUnits)
            Else
                EndNum = FindPipeEndpoint(PipeIndex, JctIndex)
                JctPres = JctObj(JctIndex).OutputPressureStag
                JctTemp = JctObj(JctIndex).OutputTemperatureStag

                ' we don't have the temps yet
                If JctPres = 0 Or JctTemp = 0 Then
                    GetRhoAtJct = PipeObj(PipeIndex).rho
                Else

                    With ComponentData.SystemData
                        FluidIndex = JctObj(JctIndex).FluidIndex
                        ' Each branch reads the fluid through the junction's own FluidIndex, so
                        ' junctions carrying different project fluids get their own properties.
                        Select Case .ProjectFluid(FluidIndex).FluidType
                            Case PiType.Water, PiType.Hydrocarbon
                                ' Water and hydrocarbon density depends on temperature only;
                                ' pressure is not passed to the lookup.
                                JctTemp = GetTemperatureForProperty(JctTemp, Temp_Prop(FluidIndex))
                                With ComponentData.SystemData.ProjectFluid(JctObj(JctIndex).FluidIndex)
                                    GetRhoAtJct = .GetDensityValue(JctTemp, True) * Convert_To_lbm_ft3(.DensityUnits)
                                End With
                            Case PiType.Gas, PiType.Liquid
                                ' Since zero values were already caught above, this test only
                                ' catches negative inputs; it then falls back to the pipe's rho,
                                ' or to a fixed 62.3 when that is not positive.
                                If JctPres <= 0 Or JctTemp <= 0 Then
                                    If PipeObj(PipeIndex).rho > 0 Then GetRhoAtJct = PipeObj(PipeIndex).rho Else GetRhoAtJct = 62.3
                                Else
                                    PID = JctPres
                                    TID = JctTemp
                                    ' The Double copies PID and TID go to the property call, and
                                    ' its result is narrowed to Single on return.
                                    GetRhoAtJct = Chempak.AFTGetChempakPropertyPT(chpkProcessEnum.Density, PID, TID, chpkPhaseEnum.Calculated,
                                                                       chpkErrorNum,
                                                                       0, True, 1)
                                    'phase status "g"
                                End If
                            Case PiType.Steam
                                If JctPres <= 0 Or JctTemp <= 0 Then
                                    If PipeObj(PipeIndex).rho > 0 Then GetRhoAtJct = PipeObj(PipeIndex).rho Else GetRhoAtJct = 62.3
                                Else
                                    PID = JctPres
                                    TID = JctTemp
                                    GetRhoAtJct = SteamCalcProp(stmcalcPropEnum.stmcalcPressure, stmcalcPropEnum.stmcalcTemperature, stmcalcPropEnum.stmcalcDensity, PID, TID, -1, True, FluidIndex)
                                End If
                            Case PiType.Refrig, PiType.RefPropMint
                                If JctPres <= 0 Or JctTemp <= 0 Then
                                    If PipeObj(PipeIndex).rho > 0 Then GetRhoAtJct = PipeObj(PipeIndex).rho Else GetRhoAtJct = 62.3
                                Else
                                    PID = JctPres
                                    TID = JctTemp
                                    With ComponentData.SystemData.ProjectFluid(FluidIndex)
                                        GetRhoAtJct = RefProp.GetProperty_FromPT(RefProp.DynamicPropertyEnum.Density, PID, TID, .RefPropComposition, ComponentData.SystemData.ChempakPhase, False, False, "")
                                    End With
                                    'phase status "g"
                                End If
                        End Select
                    End With

                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Viscosity follows the same order as GetRhoAtJct except that there is no constant-property
    ''' shortcut, and the last fallback is 1 instead of 62.3.
    ''' </summary>
    Private Function GetMuAtJct(ByRef JctIndex As Integer, ByRef PipeIndex As Integer) As Single
        'input: junction index pipe index
        'purpose: return mu at junction
        Dim EndNum As Integer, JctPres As Single, JctTemp As Single
        Dim PID As Double, TID As Double
        Dim chpkErrorNum As Integer
        Dim FluidIndex As Integer

        If IsHeatTransferModeled() = False Then
            ' this if not compressible or isothermal. Mu is constant
            GetMuAtJct = PipeObj(PipeIndex).mu
        Else
            EndNum = FindPipeEndpoint(PipeIndex, JctIndex)
            JctPres = JctObj(JctIndex).OutputPressureStag
            JctTemp = JctObj(JctIndex).OutputTemperatureStag

            ' we don't have the temps yet
            If JctPres = 0 Or JctTemp = 0 Then
                GetMuAtJct = PipeObj(PipeIndex).mu
            Else

                 With ComponentData.SystemData
                    FluidIndex = JctObj(JctIndex).FluidIndex
                    Select Case .ProjectFluid(FluidIndex).FluidType
                        Case PiType.Water, PiType.Hydrocarbon
                            JctTemp = GetTemperatureForProperty(JctTemp, Temp_Prop(FluidIndex))
                            With ComponentData.SystemData.ProjectFluid(JctObj(JctIndex).FluidIndex)
                                ' The tabulated viscosity is converted to lbm/(ft·s) from the
                                ' fluid's own viscosity units.
                                GetMuAtJct = .GetViscosityValue(JctTemp, True) * Convert_To_lbm_p_sec_ft(.ViscosityUnits)
                            End With
                        Case PiType.Gas, PiType.Liquid
                            If JctPres <= 0 Or JctTemp <= 0 Then
                                If PipeObj(PipeIndex).mu > 0 Then GetMuAtJct = PipeObj(PipeIndex).mu Else GetMuAtJct = 1
                            Else
                                PID = JctPres
                                TID = JctTemp
                                GetMuAtJct = Chempak.AFTGetChempakPropertyPT(chpkProcessEnum.Viscosity, PID, TID, chpkPhaseEnum.Calculated,
                                                                   chpkErrorNum,
                                                                   0, True, 1)
                                'phase status "g"
                            End If
                        Case PiType.Steam
                            If JctPres <= 0 Or JctTemp <= 0 Then
                                If PipeObj(PipeIndex).mu > 0 Then GetMuAtJct = PipeObj(PipeIndex).mu Else GetMuAtJct = 1
                            Else
                                PID = JctPres
                                TID = JctTemp
                                GetMuAtJct = SteamCalcProp(stmcalcPropEnum.stmcalcPressure, stmcalcPropEnum.stmcalcTemperature, stmcalcPropEnum.stmcalcViscosity, PID, TID, -1, True, FluidIndex)
                            End If
                        Case PiType.Refrig, PiType.RefPropMint
                            If JctPres <= 0 Or JctTemp <= 0 Then
                                If PipeObj(PipeIndex).mu > 0 Then GetMuAtJct = PipeObj(PipeIndex).mu Else GetMuAtJct = 1
                            Else
                                PID = JctPres
                                TID = JctTemp
                                With ComponentData.SystemData.ProjectFluid(FluidIndex)
                                    GetMuAtJct = RefProp.GetProperty_FromPT(RefProp.DynamicPropertyEnum.Viscosity, PID, TID, .RefPropComposition, ComponentData.SystemData.ChempakPhase, False, False, "")
                                End With
                                'phase status "g"
                            End If
                    End Select
                 End With

            End If
        End If
    End Function

#End Region

#Region " Mole to Volume Fractions "

    ''' <summary>
    ''' Makes row Index of C_System a pure-fluid row: with three pure fluids and nFluid 2 the row
    ''' becomes 0, 1, 0.
    ''' </summary>
    Private Sub SetPureConcentration(ByRef Index As Integer, ByRef nFluid As Integer)
        Dim i As Integer
        For i = 1 To NumberOfPureFluids
            C_System(Index, i) = 0
        Next i
        C_System(Index, nFluid) = 1
    End Sub

    ''' <summary>
    ''' Weights each fraction by the molecular weight in Mw_Prop, dividing for MixType 1 and
    ''' multiplying for 2, then normalises so the fractions sum to 1. Example with MixType 1,
    ''' fractions 0.5 and 0.5 and Mw 2 and 18: this gives 0.25 and 0.0278, sum 0.2778, result 0.9
    ''' and 0.1.
    ''' </summary>
    Private Sub SwitchMixtureFraction(ByVal MixType As Integer, ByRef OldFraction() As Single, ByRef NewFraction() As Single)
        'MixType =1 then mole fraction 
        'MixType =2 then force to volume fraction

        Dim i As Integer, Sum As Single
        Sum = 0
        For i = 1 To NumberOfPureFluids
            Select Case MixType
                Case 1
                    NewFraction(i) = OldFraction(i) / Mw_Prop(i)
                Case 2
                    NewFraction(i) = OldFraction(i) * Mw_Prop(i)
            End Select
            Sum = Sum + NewFraction(i)
        Next i
        ' When every weighted fraction is 0 the sum is 0, and the unnormalised values are kept
        ' rather than dividing by zero.
        If Sum > 0 Then
            For i = 1 To NumberOfPureFluids
                NewFraction(i) = NewFraction(i) / Sum
            Next i
        End If
    End Sub
#End Region

#Region " 'Setup Junction Variable Loss Data "
    ''' <summary>
    ''' Rescales the user's curve-fit constants into JctConstant(JctIndex, 0..4) so the loss can be
    ''' evaluated in the solver's internal flow and pressure units. CurveFitConstants must hold
    ''' indexes 0 to 4. Loss types other than 2, 3, 5 and 8, and pressure types other than 0 and 1,
    ''' leave JctConstant unchanged.
    ''' </summary>
    Friend Sub SetupJctVarLoss(ByRef JctIndex As Integer, ByRef LossType As Integer, ByRef FlowType As Integer, ByRef FlowUnits As String, ByRef PressureType As Integer, ByRef PressureUnits As String, ByRef CurveFitConstants() As Single)
        Dim j As Integer


        'Loss type 1: A + B(Q)+ C(Q^2)
        'Loss type 2: A + B(Q)^X
        'Loss type 3: dP = A(Q)^X + B(Q)
        'Loss type 4: DP=AQ^3+BQ^2+CQ+D
        'Loss type 5: DP=A(Q)^X

        Select Case LossType
            Case 2
                '                       coef C(N,1) + C(N,2)*Q^C(N,3)
                For j = 0 To 2
                    Select Case FlowType
                        'flow type is cfs
                        Case 0
                            JctConstant(JctIndex, j) = CurveFitConstants(j) / Convert_To_CFS(FlowUnits) ^ j
                            'flow type is lbm/sec
                        Case 1 'lbm/ sec
                            JctConstant(JctIndex, j) = CurveFitConstants(j) / Convert_To_lbm_s(FlowUnits, -1) ^ j
                            'flow type is fps feet per sec
                        Case 2
                            JctConstant(JctIndex, j) = CurveFitConstants(j) / Convert_to_FPS(FlowUnits) ^ j
                        Case 3
                            JctConstant(JctIndex, j) = CurveFitConstants(j)
                    End Select
                Next j
                ' Index 4 is the exponent and is copied first, because the index 3 coefficient is
                ' divided by the flow factor raised to that exponent.
                JctConstant(JctIndex, 4) = CurveFitConstants(4)
                Select Case FlowType
                    Case 0
                        JctConstant(JctIndex, 3) = CurveFitConstants(3) / Convert_To_CFS(FlowUnits) ^ JctConstant(JctIndex, 4)
                    Case 1
                        JctConstant(JctIndex, 3) = CurveFitConstants(3) / Convert_To_lbm_s(FlowUnits, -1) ^ JctConstant(JctIndex, 4)
                    Case 2
                        JctConstant(JctIndex, 3) = CurveFitConstants(3) / Convert_to_FPS(FlowUnits) ^ JctConstant(JctIndex, 4)
                    Case 3
                        JctConstant(JctIndex, 3) = CurveFitConstants(3)
                End Select

            Case 3, 5, 8
                Select Case PressureType
                    Case 0
                        ' Pressure type 0 gives head: each constant is scaled by Convert_To_Feet
                        ' and by HToP on the junction's first pipe with the constant 32.17404,
                        ' then divided by the flow factor to the power j as above.
                        For j = 0 To 4
                            Select Case FlowType
                                Case 0
                                    JctConstant(JctIndex, j) = HToP(JctObj(JctIndex).PipeIndex(1), 32.17404, True, False) * Convert_To_Feet(PressureUnits) * CurveFitConstants(j) / Convert_To_CFS(FlowUnits) ^ j
                                Case 1
                                    JctConstant(JctIndex, j) = HToP(JctObj(JctIndex).PipeIndex(1), 32.17404, True, False) * Convert_To_Feet(PressureUnits) * CurveFitConstants(j) / Convert_To_lbm_s(FlowUnits, -1) ^ j
                                    ' For loss type 3 with mass flow, each constant is also
                                    ' divided by the junction's reference density ratio raised to
                                    ' j.
                                    If LossType = 3 Then
                                        JctConstant(JctIndex, j) = JctConstant(JctIndex, j) / JctObj(JctIndex).RefDensityRatio(JctObj(JctIndex).rho) ^ j
                                    End If
                                Case 2
                                    JctConstant(JctIndex, j) = HToP(JctObj(JctIndex).PipeIndex(1), 32.17404, True, False) * Convert_To_Feet(PressureUnits) * CurveFitConstants(j) / Convert_to_FPS(FlowUnits) ^ j
                                Case 3
                                    JctConstant(JctIndex, j) = HToP(JctObj(JctIndex).PipeIndex(1), 32.17404, True, False) * Convert_To_Feet(PressureUnits) * CurveFitConstants(j)
                            End Select
                        Next j
                    Case 1
                        For j = 0 To 4
                            Select Case FlowType
                                Case 0
                                    JctConstant(JctIndex, j) = ConvertPressure(CurveFitConstants(j), PressureUnits, "", -1) / Convert_To_CFS(FlowUnits) ^ j
                                Case 1
                                    JctConstant(JctIndex, j) = ConvertPressure(CurveFitConstants(j), PressureUnits, "", -1) / Convert_To_lbm_s(FlowUnits, -1) ^ j
                                    If LossType = 3 Then
                                        JctConstant(JctIndex, j) = JctConstant(JctIndex, j) / JctObj(JctIndex).RefDensityRatio(JctObj(JctIndex).rho) ^ j
                                    End If
                                Case 2
                                    JctConstant(JctIndex, j) = ConvertPressure(CurveFitConstants(j), PressureUnits, "", -1) / Convert_to_FPS(FlowUnits) ^ j
                                Case 3
                                    JctConstant(JctIndex, j) = ConvertPressure(CurveFitConstants(j), PressureUnits, "", -1)
                            End Select
                            ' Here the density-ratio multiplication applies to loss type 3 for
                            ' every flow type, after the flow conversion, and in the mass-flow
                            ' case it follows the division above.
                            If LossType = 3 Then
                                JctConstant(JctIndex, j) = JctConstant(JctIndex, j) * JctObj(JctIndex).RefDensityRatio(JctObj(JctIndex).rho)
                            End If
                        Next j
                End Select

        End Select

    End Sub
#End Region

End Module
