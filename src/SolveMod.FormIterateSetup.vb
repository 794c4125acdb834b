' Prepares junction and leg data for the solver iteration and fills the solution progress form
' with the settings that iteration will use. Junction-level routines read user-entered values and
' units from the shared JctObj array. They convert them into the solver fields (flows in lbm/s,
' per-pipe K factors, pump CH/CQ) and zero the flow of inactive, cooling or warming junctions. The
' leg routines use SolverLegObj to detect set or summed flow legs and to mark a linear chain of
' legs through two-leg junctions. The form setup reads ParameterData, SolutionData and
' OptimizationData only for display and writes label text on FORMSolutionProgress.
Option Strict Off
Option Explicit On
Partial Module SolveMod

    ''' <summary>
    ''' Stores the given CH and CQ on the pump of junction jct; both are ByRef but only read, so the
    ''' caller's variables are not changed.
    ''' </summary>
    Private Sub SetCH_CQ(ByRef jct As Integer, ByRef CH As Single, ByRef CQ As Single)
        Dim Pump As Pump
        Pump = JctObj(jct).JPump
        Pump.PumpCH = CH
        Pump.PumpCQ = CQ
        ' Clears only the local variable; the junction keeps its pump.
        Pump = Nothing

    End Sub

    ''' <summary>
    ''' For the listed junction types, copies each connected pipe's junction K factors into the
    ''' per-pipe KLJ arrays; every other junction type leaves those arrays untouched. The sign of
    ''' PipeIndexSigned picks which end: for pipe 7 with signed index +7, KLJ_DownJctFlowPositive(7)
    ''' gets K_Out and KLJ_DownJctFlowNegative(7) gets K_In. With -7, KLJ_UpJctFlowPositive(7) gets
    ''' K_In and KLJ_UpJctFlowNegative(7) gets K_Out.
    ''' </summary>
    Private Sub SetPipeSpecificJctKValues(ByVal JctIndex As Integer)

        ' In EXE_Mode any runtime error jumps to WriteError, which just ends the routine, so pipes
        ' already handled keep their new values; outside EXE_Mode errors reach the caller.
        If EXE_Mode Then On Error GoTo WriteError

        Dim PipeNumIdx As Integer
        Dim PipeIdx As Integer

        With JctObj(JctIndex)
            Select Case .JctType
                Case JunctionTypeEnum.JctTypeYard, _
                    JunctionTypeEnum.JctTypeFBPy, _
                    JunctionTypeEnum.JctTypeFBPy_TPO, _
                    JunctionTypeEnum.JctTypeYard_LPO, _
                    JunctionTypeEnum.JctTypeTBPy
                    For PipeNumIdx = 1 To .NumberOfPipes
                        ' PipeIndex holds the unsigned pipe number used to index the KLJ arrays,
                        ' while PipeIndexSigned carries the same pipe with the sign that tells
                        ' which pipe end this junction is.
                        PipeIdx = JctObj(JctIndex).PipeIndex(PipeNumIdx)
                        If JctObj(JctIndex).PipeIndexSigned(PipeNumIdx) > 0 Then
                            KLJ_DownJctFlowPositive(PipeIdx) = CSng(.SpecificJunctionType.K_Out(PipeNumIdx))
                            KLJ_DownJctFlowNegative(PipeIdx) = CSng(.SpecificJunctionType.K_In(PipeNumIdx))
                        Else
                            KLJ_UpJctFlowPositive(PipeIdx) = CSng(.SpecificJunctionType.K_In(PipeNumIdx))
                            KLJ_UpJctFlowNegative(PipeIdx) = CSng(.SpecificJunctionType.K_Out(PipeNumIdx))
                        End If
                    Next PipeNumIdx
            End Select
        End With
        Exit Sub
WriteError:
    End Sub

    ''' <summary>
    ''' Walks outward from AnchorJct, passing through each junction that has exactly two legs onto
    ''' its other leg. Each leg reached is selected with SetLegSelected(ObjectType). The walk ends
    ''' at a junction with any other leg count or at junction index 0. It also ends at a leg already
    ''' taken, at a leg whose far end is the same junction, or at a junction type the checks reject.
    ''' Neither OrigLeg nor AnchorJct is modified despite ByRef.
    ''' </summary>
    Private Sub SetFlowPathLegs(ByRef OrigLeg As Integer, ByRef AnchorJct As Integer, ByRef ObjectType As Integer)

        Dim Leg() As Integer
        Dim CurLeg As Integer
        Dim CurJct As Integer
        Dim PrevJct As Integer
        Dim ReEntryLeg As Integer
        ' Local marker per leg, indices 0 to NumSolverLegObjs, all zero at start; -1 means the leg
        ' has been selected during this walk.
        ReDim Leg(NumSolverLegObjs)
        CurLeg = OrigLeg
        CurJct = AnchorJct

        'If the anchor jct is zero (fix ref because it is same as individual jct), then return
        ' as there is no need to re-order the legs.
        If CurJct = 0 Then Exit Sub
        'Determine if the branch is linear from original jct to anchor jct
        While JctObj(CurJct).NumLegsAtJct = 2
            'Jct has two legs - obtain other leg.
            ReEntryLeg = JctObj(CurJct).LegsAtJct(1)
            ' Takes whichever of the two legs is not the one the walk arrived on, so the walk
            ' keeps moving forward.
            If ReEntryLeg = CurLeg Then ReEntryLeg = JctObj(CurJct).LegsAtJct(2)
            'Check to ensure not already selected.
            If Leg(ReEntryLeg) = -1 Then Exit Sub
            'Check if leg already encountered. If so, return as invalid structure.
            If ReEntryLeg = 0 Then Exit Sub
            'Jct has another leg in the branch. Check that it is not an internal
            ' built-in pressure point set jct. If it is, retirm as invalid for ordering.
            If (JctObj(CurJct).JctType = JunctionTypeEnum.JctTypeBPS Or _
                JctObj(CurJct).JctType = JunctionTypeEnum.JctTypeTBPS_TPO) And _
                Not JctObj(CurJct).SystemCurveIsFixedFlow Then Exit Sub
            If JctObj(CurJct).JctType = JunctionTypeEnum.JctTypeDandlPt Then
                'Jct is a dand pt, check for internal flow
                If UnitsExist(JctObj(CurJct).JBranch.BoundaryFlowUnits) And JctObj(CurJct).JBranch.BoundaryFlow <> 0 Then
                    Exit Sub
                End If
            End If
            'Ok set current leg as reentry leg of branch
            SetLegSelected(ReEntryLeg, ObjectType)
            ' Marking the leg makes a return to it end the walk, which bounds the loop when
            ' two-leg junctions form a closed ring.
            Leg(ReEntryLeg) = -1
            CurLeg = ReEntryLeg
            'Get the other jct in the branch
            PrevJct = CurJct
            ' Moves to the junction at the far end of the leg just selected; this becomes the
            ' junction tested on the next pass.
            CurJct = SolverLegObj(CurLeg).GetOtherJctIndex(CurJct)
            ' A leg whose far end is the same junction would make the walk spin in place, so it
            ' stops here.
            If CurJct = PrevJct Then Exit Sub
            'Have we reached the anchor jct?
            If CurJct = 0 Then Exit Sub
        End While
    End Sub

    ''' <summary>
    ''' Returns True at the first leg whose LegType is summed, set, set-internal or set-external and
    ''' stops scanning. It returns False when no leg matches or when NumSolverLegObjs is 0.
    ''' </summary>
    Private Function SetFlowsExist() As Boolean

        Dim TypeObj As SolverLegObject
        Dim LegIdx As Integer

        SetFlowsExist = False
        With SolverLegObj
            For LegIdx = 1 To NumSolverLegObjs
                TypeObj = SolverLegObj(LegIdx)
                If (TypeObj.LegType = SolverLegObject.legtypeEnum.legtypeSummed Or _
                        TypeObj.LegType = SolverLegObject.legtypeEnum.legtypeSet Or _
                        TypeObj.LegType = SolverLegObject.legtypeEnum.legtypeSetInternal Or _
                        TypeObj.LegType = SolverLegObject.legtypeEnum.legtypeSetExternal) Then
                    SetFlowsExist = True
                    Exit For
                End If
                TypeObj = Nothing
            Next LegIdx
        End With
    End Function

    Friend Sub SetFormIterate()

        ' Fifteen spaces that indent the second line of each label under the first line's value
        ' text.
        Dim Pad1 As String = "".PadLeft(15)
        Dim FlowType As String
        Dim FlowUnits As String
        Dim UnitsIndex As Integer
        Dim tempAbsPressure As Single
        'Pressure type
        Dim pressuretype As String
        Dim pressureunits As String
        Dim displayunits As String
        Dim bExtendedOption As Boolean
        Dim i As Integer

        ' UnitsIndex selects the unit family passed to GetCustomDisplayUnit and is overwritten for
        ' each quantity in turn: 4 or 5 for flow, 0 or 6 for pressure.
        UnitsIndex = -1

        'Flow type change first
        If ParameterData.FlowType = 0 Then
            ' ParameterData.FlowType 0 shows volume flow with preferred units slot 4; any other
            ' value shows mass flow with slot 5.
            FlowType = "Vol. Flow Rate "
            FlowUnits = ParameterData.PreferredUnits(4)
            UnitsIndex = 4
        Else
            FlowType = "Mass Flow Rate "
            FlowUnits = ParameterData.PreferredUnits(5)
            UnitsIndex = 5
        End If

        With FORMSolutionProgress.LBL_Flow
            ' SolutionData.FlowType picks the tolerance text: 0 absolute only, 1 relative only, 2
            ' absolute "Or" relative, 3 absolute "And" relative. Any other value leaves the label
            ' as it was. The format writes 0.0005 as "5.0E-04".
            Select Case SolutionData.FlowType
                Case Is = 0  'Absolute flow change
                    .Text = FlowType & Format(SolutionData.AbsFlow, "0.0#####E+00") & " " & Units_Mod.GetCustomDisplayUnit(UnitsIndex, SolutionData.FlowUnits) & " Absolute Change"
                    .Text = .Text & vbCrLf & Pad1 & "Not used (Relative Change)"
                Case Is = 1  'Relative flow change
                    .Text = FlowType & Format(SolutionData.RelFlow, "0.0#####E+00") & " Relative Change"
                    ' In the relative-only case the unused absolute tolerance is described with
                    ' the preferred flow units, not SolutionData.FlowUnits.
                    .Text = .Text & vbCrLf & Pad1 & "Not used (Absolute Change " & Units_Mod.GetCustomDisplayUnit(UnitsIndex, FlowUnits) & ")"
                Case Is = 2  'Same as Fathom-4
                    .Text = FlowType & Format(SolutionData.AbsFlow, "0.0#####E+00") & " " & Units_Mod.GetCustomDisplayUnit(UnitsIndex, SolutionData.FlowUnits) & " Absolute Change"
                    .Text = .Text & vbCrLf & Pad1 & "Or " & Format(SolutionData.RelFlow, "0.0#####E+00") & " Relative Change"
                Case Is = 3  'Same as Fathom5  options changed it around
                    .Text = FlowType & Format(SolutionData.AbsFlow, "0.0#####E+00") & " " & Units_Mod.GetCustomDisplayUnit(UnitsIndex, SolutionData.FlowUnits) & " Absolute Change"
                    .Text = .Text & vbCrLf & Pad1 & "And " & Format(SolutionData.RelFlow, "0.0#####E+00") & " Relative Change"
            End Select
        End With

        'Change the pressure type on the main form
        With FORMSolutionProgress.LBL_Pressure

            'First setup the pressure type
            If ParameterData.PressureType = 0 Then  'Head
                pressuretype = "Head "
                ' Head uses preferred units slot 0 directly.
                pressureunits = ParameterData.PreferredUnits(0)
                UnitsIndex = 0
            Else
                pressuretype = "Pressure "
                tempAbsPressure = 1.0
                ' The dummy value 1.0 is converted only so that CnvToAbsPress fills pressureunits;
                ' that text is read only by the relative-only case below.
                CnvToAbsPress(tempAbsPressure, ParameterData.PreferredUnits(6), 0, pressureunits)
                UnitsIndex = 6
            End If

            Select Case SolutionData.PressureType
                Case Is = 0
                    .Text = pressuretype & Format(SolutionData.AbsPressure, "0.0#####E+00") & " " & Units_Mod.GetCustomDisplayUnit(UnitsIndex, SolutionData.PressureUnits) & " Absolute Change"
                    .Text = .Text & vbCrLf & Pad1 & "Not used (Relative Change)"
                Case Is = 1
                    .Text = pressuretype & Format(SolutionData.RelPressure, "0.0#####E+00") & " Relative Change"
                    .Text = .Text & vbCrLf & Pad1 & "Not used (Absolute Change " & Units_Mod.GetCustomDisplayUnit(UnitsIndex, pressureunits) & ")"
                Case Is = 2 'Same as Fathom-4
                    .Text = pressuretype & Format(SolutionData.AbsPressure, "0.0#####E+00") & " " & Units_Mod.GetCustomDisplayUnit(UnitsIndex, SolutionData.PressureUnits) & " Absolute Change"
                    .Text = .Text & vbCrLf & Pad1 & "Or " & Format(SolutionData.RelPressure, "0.0#####E+00") & " Relative Change"
                Case Is = 3 'Same as Fathom5 Options changed it around
                    .Text = pressuretype & Format(SolutionData.AbsPressure, "0.0#####E+00") & " " & Units_Mod.GetCustomDisplayUnit(UnitsIndex, SolutionData.PressureUnits) & " Absolute Change"
                    .Text = .Text & vbCrLf & Pad1 & "And " & Format(SolutionData.RelPressure, "0.0#####E+00") & " Relative Change"
            End Select
        End With

        'Change the temperature, if not included then there is no temperature units
        With FORMSolutionProgress.LBL_TemperatureEnthalpy
            ' Without heat transfer the label shows only the word "Temperature "; with it, unit
            ' family 7 is used throughout and the same four SolutionData cases as flow apply.
            If IsHeatTransferModeled() Then
                Select Case SolutionData.TemperatureEnthalpyType
                    Case Is = 0
                        .Text = "Temperature " & Format(SolutionData.AbsTemperatureEnthalpy, "0.0#####E+00") & " " & Units_Mod.GetCustomDisplayUnit(7, SolutionData.TemperatureEnthalpyUnits) & " Absolute Change"
                        .Text = .Text & vbCrLf & Pad1 & "Not used (Relative Change)"
                    Case Is = 1
                        .Text = "Temperature " & Format(SolutionData.RelTemperatureEnthalpy, "0.0#####E+00") & " Relative Change"
                        ' As for flow, the relative-only case names the preferred temperature
                        ' units rather than the solution tolerance units.
                        .Text = .Text & vbCrLf & Pad1 & "Not used (Absolute Change " & Units_Mod.GetCustomDisplayUnit(7, ParameterData.PreferredUnits(7)) & ")"
                    Case Is = 2 'Same as Fathom-4
                        .Text = "Temperature " & Format(SolutionData.AbsTemperatureEnthalpy, "0.0#####E+00") & " " & Units_Mod.GetCustomDisplayUnit(7, SolutionData.TemperatureEnthalpyUnits) & " Absolute Change"
                        .Text = .Text & vbCrLf & Pad1 & "Or " & Format(SolutionData.RelTemperatureEnthalpy, "0.0#####E+00") & " Relative Change"
                    Case Is = 3 'Same as Fathom5 Options changed it around
                        .Text = "Temperature " & Format(SolutionData.AbsTemperatureEnthalpy, "0.0#####E+00") & " " & Units_Mod.GetCustomDisplayUnit(7, SolutionData.TemperatureEnthalpyUnits) & " Absolute Change"
                        .Text = .Text & vbCrLf & Pad1 & "And " & Format(SolutionData.RelTemperatureEnthalpy, "0.0#####E+00") & " Relative Change"
                End Select
            Else
                .Text = "Temperature "
            End If
        End With

        ' output data 
        With FORMSolutionProgress
            'Show the Optimization Method
            If FORMMDI.gscAccess = gscAccessEnum.gscAccessUse Then
                ' The first branch only sets the caption and iteration count; it does not change
                ' the visibility of the method and objective labels.
                .LBL_Optimization.Text = "GSC Calls To Solver"
                .TXT_Opt_Iter.Text = "1"
                .TXT_Cost.Text = ""
                .TXT_BestCost.Text = ""
            ElseIf IsAutomatedSizingUsedAny() Then ' DO WE RUN OPTIMIZATION AND CAN WE SIZE
                .LBL_Optimization.Text = "Sizing Calls To Solver"
                ' OptimizeLevel gates the extra display in steps: 2 or more sets the cost report
                ' units, 3 or more appends objective units to the caption, and 4 or more shows the
                ' method and objective labels. Below 4 the iteration box is left as it was.
                If OptimizationData.OptimizeLevel >= 4 Then .TXT_Opt_Iter.Text = "1"
                .TXT_Cost.Text = ""
                .TXT_BestCost.Text = ""
                If OptimizationData.OptimizeLevel >= 2 Then
                    SetUserCostReportUnits()
                End If
                If OptimizationData.OptimizeLevel >= 3 Then
                    Select Case OptimizationData.ObjectiveCategory
                        Case optobjCategoryEnum.optobjCatMonetary
                            ' For any other ObjectiveCategory, displayunits is still Nothing here,
                            ' and appending it leaves the caption unchanged.
                            displayunits = " (Objective Cost Units - " & Units_Mod.GetCustomDisplayUnit(Optimization_Mod.CostSettings.UserCostUnits) + ")"
                        Case optobjCategoryEnum.optobjCatEngineering
                            displayunits = " (Objective Units - " & Units_Mod.GetCustomDisplayUnit(Optimization_Mod.CostSettings.UserCostUnits) + ")"
                    End Select
                    .LBL_Optimization.Text = .LBL_Optimization.Text & displayunits
                End If
                If OptimizationData.OptimizeLevel >= 4 Then
                    .LBL_OptMethodHeader.Visible = True
                    .LBL_OptObjHeader.Visible = True
                    .LBL_OptMethod.Visible = True
                    .LBL_OptObj.Visible = True
                    If OptimizationData.OptimizeLevel = 4 Then
                        ' Level 4 is shown as continuous and any higher level as discrete.
                        displayunits = "Continuous"
                    Else
                        displayunits = "Discrete"
                    End If
                    displayunits = displayunits & " - Objective Costs Include "
                    If OptimizationData.NumObjectiveCostTypes > 0 Then
                        ' bExtendedOption acts as a first-item flag so commas go only between
                        ' names; two cost types A and B give "Discrete - Objective Costs Include
                        ' A, B".
                        bExtendedOption = True
                        For i = 1 To OptimizationData.NumObjectiveCostTypes
                            If Not bExtendedOption Then displayunits = displayunits & ", "
                            bExtendedOption = False
                            displayunits = displayunits & GetObjectiveCostTypeName(OptimizationData.ObjectiveCostType(i), False)
                        Next i
                    Else
                        displayunits = displayunits & "None"
                    End If
                    .LBL_OptObj.Text = displayunits
                    .LBL_OptMethod.Text = GetOptimizationMethodText(OptimizationData.Method, False)
                    ' GA-type methods add the population from GACtrlData(2). The generation count
                    ' from GACtrlData(3) is added only when GACtrlData(5), after NearLong, is zero
                    ' or negative.
                    If IsGATypeMethod() Then
                        .LBL_OptMethod.Text = .LBL_OptMethod.Text & " - Population = " & ToSTR(OptimizationData.GACtrlData(2).ParamVal)
                        If NearLong(OptimizationData.GACtrlData(5).ParamVal, True) <= 0 Then
                            .LBL_OptMethod.Text = .LBL_OptMethod.Text & ", Generations = " & ToSTR(NearLong(OptimizationData.GACtrlData(3).ParamVal, True))
                        End If
                    End If
                Else
                    .LBL_OptMethodHeader.Visible = False
                    .LBL_OptObjHeader.Visible = False
                    .LBL_OptMethod.Visible = False
                    .LBL_OptObj.Visible = False
                End If
            End If
            'MAXIMUM ITERATIONS
            .LBL_MaxIter.Text = ToSTR(maxIter)
            'RELAXATION
            If SolutionData.RelaxationType = 0 Then
                ' RelaxationType 0 shows "Automatic"; any other value shows the current FlowRelax
                ' and PressureRelax values.
                .LBL_Relaxation.Text = "Automatic"
            Else
                .LBL_Relaxation.Text = "Flow Rate = " & ToSTR(FlowRelax) & ", Pressure = " & ToSTR(PressureRelax)
            End If

        End With
    End Sub

    ''' <summary>
    ''' Recomputes each junction's solver flow field from its entered value and units before
    ''' iterating. Junction types are matched by number: 9 control valve, 3 fixed mass flow, 18 jet
    ''' pump, 17 pump and 24 as commented. A missing unit zeroes the flow where the code handles
    ''' that case.
    ''' </summary>
    Private Sub ResetJctFlows()
        'This subroutine resets the jct flows
        Dim JctIndexIndex As Integer
        Dim PipeIndex As Integer

        For JctIndexIndex = 1 To MaxJctIndex
            With JctObj(JctIndexIndex)
                Select Case .JctType
                    Case 9 'Control Valve
                        With .JControlValve
                            Select Case .ValveType
                                ' Only ValveType 2 has its ControlCalFlow rebuilt. A flow-type
                                ' control value is turned into mass rate as upstream density ×
                                ' value × CFS factor; otherwise the value is converted straight to
                                ' lbm/s. A closed valve ends at 0.
                                Case 2 ' ADD ALL CONTROL VALVES.
                                    If UnitsExist(.ControlUnits) Then
                                        If .ControlType = ControlValveControlTypeEnum.cvcontrolvalueFlow Then
                                            'Control valve flow
                                            .ControlCalFlow = UpJctDensity(JctIndexIndex) * .ControlValue * Units_Mod.Convert_To_CFS(.ControlUnits)
                                        Else
                                            'Mass rate of flow
                                            .ControlCalFlow = .ControlValue * Units_Mod.Convert_To_lbm_s(.ControlUnits, -1)
                                        End If
                                    Else
                                        .ControlCalFlow = 0.0#
                                    End If
                                    If .ValveState = ControlValveStateEnum.cvstateClosed Then .ControlCalFlow = 0
                            End Select
                            ' An active high-flow override replaces ControlCalFlow for every valve
                            ' type, after any ValveType 2 recalculation, so the override wins.
                            If .OverrideState = cvoverrideStateEnum.cvoverrideStateOverrideActive Then
                                If .OverrideFunction = cvoverrideFunctionEnum.cvoverrideFunctionHighFlow Then
                                    'Force to control condition
                                    .ControlCalFlow = .OverrideControlSolver
                                End If
                            End If
                        End With
                    Case 3 'Fixed mass flow
                        With .JFlowKnown
                            If UnitsExist(.FlowUnits) Then
                                ' Position 0 keeps the converted mass rate as entered, and
                                ' Position 1 negates it so the flow counts as leaving the
                                ' junction; other Position values keep it positive.
                                .FlowSolver = .FlowValue * Units_Mod.Convert_To_lbm_s(.FlowUnits, -1)
                                Select Case .Position
                                    Case 0 'No action required
                                    Case 1 'Negate mass flow rate to specify flow exiting jct
                                        .FlowSolver = -.FlowSolver
                                End Select
                            Else
                                .FlowSolver = 0.0#
                            End If
                        End With
                    Case 18 'Jet Pump
                        With .JJetPump
                            If UnitsExist(.SupplyFlowUnits) Then
                                Select Case .SupplyFlowType
                                    Case 0 'Vol actual flow exiting nozzle
                                        'Reset pump flow reported to the acutal flow at the suction link
                                        .FlowSolver = .SupplyFlow * Units_Mod.Convert_To_CFS(.SupplyFlowUnits) * PipeObj(JctObj(JctIndexIndex).PipeIndex(1)).rho
                                    Case 1 'Mass flow (equiv volum flow)
                                        .FlowSolver = .SupplyFlow * Units_Mod.Convert_To_lbm_s(.SupplyFlowUnits, -1)
                                End Select
                            Else
                                .FlowSolver = 0.0#
                            End If
                        End With
                    Case 17 'Pump
                        With .JPump
                            PipeIndex = JctObj(JctIndexIndex).PipeIndex(1)
                            ' Fixed flow/head and fixed mass pumps get the per-pump computed flow
                            ' × NumberParallelPumps × SlurryFlowMultiplier. For example, 10 per
                            ' pump, 2 pumps and a multiplier of 1.1 give 22. The GoTo then skips
                            ' the rest of the pump handling.
                            If .PumpType = clsJunction.PumpTypeEnum.FixedFlowHeadPump And UnitsExist(.DesignFlowHeadUnits) Then
                                'Reset pump flow reported to the acutal flow at the suction link
                                .PumpCalFlow = CalculateFixedPumpFlow(.DesignFlowHead, .DesignFlowHeadUnits, JctIndexIndex) * .NumberParallelPumps
                                .PumpCalFlow = .PumpCalFlow * .SlurryFlowMultiplier
                                GoTo EndJctType18
                            ElseIf .PumpType = clsJunction.PumpTypeEnum.FixedMassFlowPump And UnitsExist(.DesignFlowHeadUnits) Then
                                .PumpCalFlow = CalculateFixedPumpMASSFlow(.DesignFlowHead, .DesignFlowHeadUnits, JctIndexIndex) * .NumberParallelPumps
                                .PumpCalFlow = .PumpCalFlow * .SlurryFlowMultiplier
                                GoTo EndJctType18
                            Else
                                ' Control-flow and control CH/CQ pumps that have design units, and
                                ' both external-curve pump types, keep their current PumpCalFlow
                                ' unchanged.
                                If .PumpType = clsJunction.PumpTypeEnum.ControlFlowRatePump Then
                                    If UnitsExist(.DesignFlowHeadUnits) Then ' IF UNITS DO NOT EXIST ARE NO PUMPS IN THE SUPP GROUP
                                        GoTo EndJctType18 ' don't reset flows in lower loop
                                    End If
                                ElseIf .PumpType = clsJunction.PumpTypeEnum.ControlCHCQPump Then
                                    If UnitsExist(.DesignFlowHeadUnits) Then ' IF UNITS DO NOT EXIST ARE NO PUMPS IN THE SUPP GROUP
                                        GoTo EndJctType18 ' don't reset flows in lower loop
                                    End If
                                Else
                                    If .PumpType = clsJunction.PumpTypeEnum.ExternalCurvePump Then GoTo EndJctType18
                                    If .PumpType = clsJunction.PumpTypeEnum.ExternalCurveHomologousPump Then GoTo EndJctType18
                                End If
                                ' Remaining pumps with both pressure and flow units either keep
                                ' their flow (pressure-controlled pumps) or take PumpControlFlow
                                ' scaled by the slurry multiplier (flow-controlled pumps).
                                If UnitsExist(.PressureUnits) And UnitsExist(.FlowUnits) Then
                                    'Control pressure pump. Whether in supp group or not, its flow is unavailable
                                    If .IsControlDischargePressurePump Or .IsControlSuctionPressurePump Then
                                        'Do nothing
                                    ElseIf .IsControlFlowPump Then
                                        .PumpCalFlow = .PumpControlFlow
                                        .PumpCalFlow = .PumpCalFlow * .SlurryFlowMultiplier
                                    End If
                                End If
                            End If
EndJctType18:
                        End With
                    Case 24 'Dandapani junctions
                        'Set the direct fetch flows
                        With .JDandLPt
                            ' DandLFlow is reloaded from DirectFetchVolumes on every reset.
                            .DandLFlow = .DirectFetchVolumes
                        End With
                End Select
                ' Runs for every junction after the type handling: Inactive, Cooling and Warming
                ' junctions get FlowJct = 0, and all other statuses keep their current FlowJct.
                If .ModelStatus = StatusEnum.Inactive Then
                    .FlowJct = 0.0#
                ElseIf .ModelStatus = StatusEnum.Cooling Or .ModelStatus = StatusEnum.Warming Then
                    .FlowJct = 0.0#
                End If
            End With
        Next JctIndexIndex
    End Sub

End Module
