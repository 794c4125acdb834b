' Runs checks during and after a flow solve and reports problems through MessageManager or the
' progress and reference-pressure forms. IsWater decides whether the working fluid counts as
' water. ChkRelax warns when relaxation is no larger than the relative tolerances.
' CheckSpecialValveState reports closed check valves and control valves that failed or needed
' added pressure. CheckFlowSolutionProgress spots stalled flow convergence and steps FlowRelax and
' RelFlowTolerance down. ChkSysPress verifies that every leg can get a defined pressure, and the
' Save/Load pair snapshots junction and pipe outputs so a later solve state can be restored.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Module SolveMod

    ''' <summary>
    ''' Returns a Boolean held in an Object. With variable properties it checks the fluid of the
    ''' junction's first connected pipe; otherwise it checks the first project fluid. It is False
    ''' unless one of the matching cases below sets it.
    ''' </summary>
    Private Function IsWater(ByVal JctIndex) As Object

        Dim PipeIndex As Integer
        ' Connection 1 is read even when variable properties are off, but it is only used in the
        ' first branch.
        PipeIndex = JctObj(JctIndex).PipeIndex(1)
        IsWater = False
        ' With variable properties each pipe carries its own fluid, so the pipe is asked.
        ' Otherwise the single project fluid at index 1 decides.
        If SystemData.VariableProperties Then
            Select Case PipeObj(PipeIndex).FluidType
                Case fluidtypeEnum.fluidLiquid
                    ' Option Compare Text makes these string comparisons case-insensitive, so
                    ' "water", "Water" and "WATER" match alike. The rest of each literal, such as
                    ' " (liquid)", must still match exactly.
                    If PipeObj(PipeIndex).FluidName = "Water (liquid)" Then
                        IsWater = True
                    End If
                Case fluidtypeEnum.FluidMixture
                    If PipeObj(PipeIndex).FluidName = "water" Then
                        IsWater = True
                    End If
                Case fluidtypeEnum.FluidHeat
                    If PipeObj(PipeIndex).FluidName = "Water" Then
                        IsWater = True
                    End If
                ' Steam counts as water whatever its FluidName.
                Case fluidtypeEnum.fluidSteam
                    IsWater = True
            End Select
        Else
            ' Same tests as above, applied to the project-wide fluid instead of a pipe's own
            ' fluid.
            Select Case SystemData.ProjectFluid(1).FluidType
                Case fluidtypeEnum.fluidLiquid
                    If SystemData.ProjectFluid(1).FluidName = "Water (liquid)" Then
                        IsWater = True
                    End If
                Case fluidtypeEnum.FluidMixture
                    If SystemData.ProjectFluid(1).FluidName = "water" Then
                        IsWater = True
                    End If
                Case fluidtypeEnum.FluidHeat
                    If SystemData.ProjectFluid(1).FluidName = "Water" Then
                        IsWater = True
                    End If
                ' As with the per-pipe branch, steam needs no name check.
                Case fluidtypeEnum.fluidSteam
                    IsWater = True
            End Select
        End If
    End Function

    ''' <summary>
    ''' Posts a general warning, with no junction number (-1) and no arguments, for each active
    ''' convergence criterion whose relaxation is at or below its relative tolerance.
    ''' </summary>
    Private Sub ChkRelax()

        ' The pressure check is skipped when pressure convergence is turned off (Neither), since
        ' no relative pressure tolerance applies then.
        If SolutionData.PressureType <> FlowCalc.pressuretypeEnum.Neither Then
            If PressureRelax <= RelPressureTolerance Then
                Dim ewmessages As New List(Of String)
                MessageManager.addMessage(MessageMgr.messageTypeEnum.RelaxationLowerPressureTolerance, ewmessages, -1, False)
            End If
        End If
        ' Likewise, flow relaxation is only compared when a flow criterion is in use.
        If SolutionData.FlowType <> flowCalc.flowtypeEnum.NoFlowRate Then
            If FlowRelax <= RelFlowTolerance Then
                Dim ewmessages As New List(Of String)
                MessageManager.addMessage(MessageMgr.messageTypeEnum.RelaxationLowerFlowTolerance, ewmessages, -1, False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Walks junctions in row order, so messages appear in the same order as the junction rows.
    ''' Check valves produce one message when closed. Control valves produce one failure message
    ''' when the valve failed, or one added-pressure message chosen by SolverFailureState.
    ''' </summary>
    Private Sub CheckSpecialValveState()
        ' ----------------------------------------------------------------------------------------------------------------------------
        '   This routine checks certain flow/pressure states for control valves. This includes:
        '       Closed Check Valves
        ' ----------------------------------------------------------------------------------------------------------------------------
        Dim ValveLegIndex As Integer
        Dim ValvePipeIndex As Integer
        Dim InFlowPipe As Boolean
        Dim ValveFailed As Boolean
        Dim ValveFlow As Double
        Dim ValveFactor As Single
        ' Stays 0 unless the steady-state computation below runs. A value of 0 selects the shorter
        ' messages that carry no pressure numbers.
        Dim FullOpenDp As Double = 0.0
        Dim CVAnacapa As Single
        Dim AddedPressureRequired As Double = 0.0
        Dim PECV As Double = 0.0
        Dim JctIndex As Integer
        ' Reused for every control valve. Each branch below assigns it from the valve type, and
        ' the failure state too when pressure was added.
        Dim PRVMessage As MessageMgr.messageTypeEnum = CodeBase.MessageMgr.messageTypeEnum.PRVCouldntControlPressure
        Dim Messages As List(Of String)
        Dim ValveNum As Integer
        Dim WarnMessages As New List(Of String)
        Dim ShowMessage As Boolean
        Dim ValveState As Integer

        ' JctIndexFromRow turns the display row into a junction index, so messages follow the row
        ' order rather than the storage order.
        For RowIndex As Integer = 1 To MaxJctIndex
            JctIndex = JctIndexFromRow(RowIndex)
            If JctObj(JctIndex).JctType = ComponentType.Check_Valve Then
                ' Closed check valves on an empty leg are not reported.
                If JctObj(JctIndex).GetJctState = jctstatusEnum.jctstatusClosed And JctObj(JctIndex).SpecialCondition <> jctSpecialConditionEnum.JctEmptyLeg Then
                    Messages = New List(Of String)
                    Messages.Add(JctObj(JctIndex).NumberAndName(False, 1, True))
                    MessageManager.addMessage(MessageMgr.messageTypeEnum.ChkValveClosed,
                                              Messages, JctObj(JctIndex).Number, False)
                End If
            ElseIf JctObj(JctIndex).JctType = ComponentType.Control_Valve Then
                If JctObj(JctIndex).JControlValve.ValveFailed Then
                    With JctObj(JctIndex).JControlValve
                        ' Only in the transient analysis: when the user chose non-default failure
                        ' actions and the solver ended up using different inlet or outlet actions,
                        ' a separate message says defaults were used.
                        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                            If Not .UseDefaultFailureAction Then
                                If .FailureActionInlet <> .FailureActionInletSolver Or .FailureActionOutlet <> .FailureActionOutletSolver Then
                                    Messages = New List(Of String)
                                    Messages.Add(JctObj(JctIndex).NumberAndName(False, 1, True))
                                    MessageManager.addMessage(MessageMgr.messageTypeEnum.JctDefaultActionsUsed,
                                                              Messages, JctObj(JctIndex).Number, False)
                                End If
                            End If
                        End If
                    End With
                    ' The failure message list starts with the valve's number and name. In
                    ' transient mode the failure time is appended below.
                    ValveFailed = JctObj(JctIndex).JControlValve.ValveFailed
                    ShowMessage = False
                    Messages = New List(Of String)
                    Messages.Add(JctObj(JctIndex).NumberAndName(False, 1, True))

                    ' One generic "couldn't control" message per valve type. A PRV and a PSV
                    ' report pressure, an FCV reports flow.
                    Select Case JctObj(JctIndex).JControlValve.ValveType
                        Case ControlValve.cvTypeEnum.PRV
                            PRVMessage = CodeBase.MessageMgr.messageTypeEnum.PRVCouldntControlPressure
                        Case ControlValve.cvTypeEnum.PSV
                            PRVMessage = CodeBase.MessageMgr.messageTypeEnum.PSVCouldntControlPressure
                        Case ControlValve.cvTypeEnum.FCV
                            PRVMessage = CodeBase.MessageMgr.messageTypeEnum.FCVCouldntControlFlow
                    End Select

                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                        ' Transient runs append the nearest output time step to the failure time
                        ' and set ShowMessage to True. Steady runs pass False.
                        Messages.Add(FORMOutput.CurrentTimeText(GetNearestTimeStep(JctObj(JctIndex).JControlValve.ValveFailureTime, True), True))
                        ShowMessage = True
                    End If


                    MessageManager.addMessage(PRVMessage, Messages, JctObj(JctIndex).Number, ShowMessage)

                Else
                    ' A valve that did not fail but needed pressure added to stay in control.
                    ' Which message is posted depends on the valve type and on SolverFailureState.
                    If JctObj(JctIndex).JControlValve.ValveAddedPressure Then
                        ValvePipeIndex = JctObj(JctIndex).PipeIndex(1)

                        ' Flow is taken from the pipe at connection 1 of the valve. Only a
                        ' positive flow goes on to the full-open pressure drop calculation.
                        ValveFlow = PipeObj(ValvePipeIndex).OutputFlowPipe
                        FullOpenDp = 0.0

                        ' Full-open data is only computed for steady-state runs with forward flow.
                        ' In every other case FullOpenDp stays 0 and the shorter message variants
                        ' are used.
                        If ValveFlow > 0 And FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                            Dim JctArr(1) As Double
                            Dim JctIndexArr(1) As Integer
                            JctIndexArr(1) = JctIndex
                            ' Fetches output variable 4 of this single valve, in psid, into
                            ' JctArr(1). Both one-element arrays are used from index 1.
                            GetValveSumOutputVars(1, JctIndexArr, JctArr, 4, "psid", 1,
                                                  True, -1, False)
                            PECV = JctArr(1)
                            CVAnacapa = GetKCorrectForNonnewtonian(JctIndex, JctObj(JctIndex).PipeIndex(1), 0, -1, -1.2201901E+20F, False)
                            ValveFactor = CVAnacapa
                            ' Pressure drop the valve would have when fully open at the current
                            ' flow, using the non-Newtonian-corrected valve factor.
                            FullOpenDp = JctObj(JctIndex).JControlValve.GetFullOpenDP(ValveFlow, ValveFactor)
                            ' Pressure that would have to be added, still in psid. For example, a
                            ' full-open drop of 12 psid and a PECV of 5 psid give 7 psid.
                            AddedPressureRequired = FullOpenDp - PECV

                            ' All three values are converted only after the subtraction.
                            ' Differential units have no offset, so converting the difference
                            ' gives the same result as subtracting converted values.
                            PECV = ConvertPressure(PECV, "psid", ParameterData.PreferredUnits(ParamMods.ParameterUnitsToIndex.PressureDifferential), -1)
                            FullOpenDp = ConvertPressure(FullOpenDp, "psid", ParameterData.PreferredUnits(ParamMods.ParameterUnitsToIndex.PressureDifferential), -1)
                            AddedPressureRequired = ConvertPressure(AddedPressureRequired, "psid", ParameterData.PreferredUnits(ParamMods.ParameterUnitsToIndex.PressureDifferential), -1)

                        End If
                        ShowMessage = False
                        ValveNum = JctObj(JctIndex).Number
                        Messages = New List(Of String)
                        Messages.Add(JctObj(JctIndex).NumberAndName(False, 1, True))

                        ' The FullOpenDp variants add four arguments after the valve's number and
                        ' name: another name form, the required added pressure with its unit, the
                        ' full-open drop, and PECV. The last two carry no unit text.
                        Select Case JctObj(JctIndex).JControlValve.ValveType
                            Case ControlValve.cvTypeEnum.PRV
                                Select Case JctObj(JctIndex).JControlValve.SolverFailureState
                                    Case ControlValve.cvFailureEnum.PressureAdded
                                        PRVMessage = CodeBase.MessageMgr.messageTypeEnum.PRVCouldntControlPressurePressureAdded
                                        ' A positive FullOpenDp means the steady-state calculation
                                        ' above ran, so the figures are available to show.
                                        If FullOpenDp > 0 Then
                                            PRVMessage = CodeBase.MessageMgr.messageTypeEnum.PRVCouldntControlPressurePressureAddedFullOpenDp
                                            Messages.Add(JctObj(JctIndex).NumberAndName(True, 1, False))
                                            Messages.Add(FormattedNumber(AddedPressureRequired, AddedPressureRequired, AddedPressureRequired, OutputData.Digits) & " " & ParameterData.PreferredUnits(ParamMods.ParameterUnitsToIndex.PressureDifferential))
                                            Messages.Add(FormattedNumber(FullOpenDp, FullOpenDp, FullOpenDp, OutputData.Digits))
                                            Messages.Add(FormattedNumber(PECV, PECV, PECV, OutputData.Digits))
                                        End If
                                    Case ControlValve.cvFailureEnum.ReverseFlow
                                        PRVMessage = CodeBase.MessageMgr.messageTypeEnum.PRVCouldntControlPressureReverseFlow
                                    Case ControlValve.cvFailureEnum.ReverseFlowPressureAdded
                                        PRVMessage = CodeBase.MessageMgr.messageTypeEnum.PRVCouldntControlPressureReverseFlowPressureAdded
                                    Case ControlValve.cvFailureEnum.FlowChoked
                                        PRVMessage = CodeBase.MessageMgr.messageTypeEnum.PRVCouldntControlPressureFlowChoked
                                End Select
                            ' PSV failure states use the Backflow names of the enum, but they map
                            ' onto the same PressureAdded, ReverseFlow and FlowChoked message
                            ' families as for a PRV.
                            Case ControlValve.cvTypeEnum.PSV
                                Select Case JctObj(JctIndex).JControlValve.SolverFailureState
                                    Case ControlValve.cvFailureEnum.BackflowAdded
                                        PRVMessage = CodeBase.MessageMgr.messageTypeEnum.PSVCouldntControlPressurePressureAdded
                                        If FullOpenDp > 0 Then
                                            PRVMessage = CodeBase.MessageMgr.messageTypeEnum.PSVCouldntControlPressurePressureAddedFullOpenDp
                                            Messages.Add(JctObj(JctIndex).NumberAndName(True, 1, False))
                                            Messages.Add(FormattedNumber(AddedPressureRequired, AddedPressureRequired, AddedPressureRequired, OutputData.Digits) & " " & ParameterData.PreferredUnits(ParamMods.ParameterUnitsToIndex.PressureDifferential))
                                            Messages.Add(FormattedNumber(FullOpenDp, FullOpenDp, FullOpenDp, OutputData.Digits))
                                            Messages.Add(FormattedNumber(PECV, PECV, PECV, OutputData.Digits))
                                        End If
                                    Case ControlValve.cvFailureEnum.BackFlow
                                        PRVMessage = CodeBase.MessageMgr.messageTypeEnum.PSVCouldntControlPressureReverseFlow
                                    Case ControlValve.cvFailureEnum.BackflowPressureAdded
                                        PRVMessage = CodeBase.MessageMgr.messageTypeEnum.PSVCouldntControlPressureReverseFlowPressureAdded
                                    Case ControlValve.cvFailureEnum.FlowChoked
                                        PRVMessage = CodeBase.MessageMgr.messageTypeEnum.PSVCouldntControlPressureFlowChoked
                                End Select
                            ' An FCV does not distinguish failure states. It always gets the
                            ' pressure-added message, with figures when FullOpenDp is positive.
                            Case ControlValve.cvTypeEnum.FCV
                                PRVMessage = CodeBase.MessageMgr.messageTypeEnum.FCVCouldntControlFlowPressureAdded
                                If FullOpenDp > 0 Then
                                    PRVMessage = CodeBase.MessageMgr.messageTypeEnum.FCVCouldntControlFlowPressureAddedFullOpenDp
                                    Messages.Add(JctObj(JctIndex).NumberAndName(True, 1, False))
                                    Messages.Add(FormattedNumber(AddedPressureRequired, AddedPressureRequired, AddedPressureRequired, OutputData.Digits) & " " & ParameterData.PreferredUnits(ParamMods.ParameterUnitsToIndex.PressureDifferential))
                                    Messages.Add(FormattedNumber(FullOpenDp, FullOpenDp, FullOpenDp, OutputData.Digits))
                                    Messages.Add(FormattedNumber(PECV, PECV, PECV, OutputData.Digits))
                                End If
                        End Select

                        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                            Messages.Add(FORMOutput.CurrentTimeText(GetNearestTimeStep(JctObj(JctIndex).JControlValve.ValveFailureTime, True), True))
                            ShowMessage = True
                        End If

                        ' ValveNum was captured before the message arguments were built, so the
                        ' message stays tied to this valve's junction number.
                        MessageManager.addMessage(PRVMessage, Messages, ValveNum, ShowMessage)
                    End If
                End If
            End If
        Next RowIndex
    End Sub

    ''' <summary>
    ''' Called once per iteration with the largest absolute and relative flow changes. It counts how
    ''' many iterations have passed since either change set a new low. When that count exceeds
    ''' MaxIterBetweenFlowChangeLowering, fixed or auto-when-fixed relaxation steps FlowRelax down
    ''' one rung and RelFlowTolerance is kept no greater than FlowRelax/100.
    ''' </summary>
    Private Sub CheckFlowSolutionProgress(ByRef MaxAbsFlowrateChange As Single,
                                          ByRef MaxRelFlowrateChange As Single,
                                          ByRef ShowFormIterateMessages As Boolean)
        Const percent As Integer = 100
        Dim PreferredUnit As String
        Dim PercEndString As String
        Dim FlowString As String
        Dim ErrMess As String

        ' Counts every call. The checks below reset it whenever either change reaches a new
        ' minimum.
        NumIterationsSinceFlowChangeLowered += 1
        ' The absolute change is ignored in Relative mode, and the relative change is ignored when
        ' no flow criterion is used, so an unused measure cannot reset the stall counter.
        If MaxAbsFlowrateChange < LowestAbsFlowChange And SolutionData.FlowType <> FlowCalc.flowtypeEnum.Relative Then
            NumIterationsSinceFlowChangeLowered = 0
            LowestAbsFlowChange = MaxAbsFlowrateChange
        End If
        If MaxRelFlowrateChange < LowestRelFlowChange And SolutionData.FlowType <> FlowCalc.flowtypeEnum.NoFlowRate Then
            NumIterationsSinceFlowChangeLowered = 0
            LowestRelFlowChange = MaxRelFlowrateChange
        End If
        ' Stall detected. The counter restarts, so the next rung can only be reached after another
        ' full stall period.
        If NumIterationsSinceFlowChangeLowered > SolutionData.MaxIterBetweenFlowChangeLowering Then
            NumIterationsSinceFlowChangeLowered = 0
            If SolutionData.RelaxationType = FlowCalc.AutoManualRelaxEnum.FixedRelax Or
               SolutionData.UseAutoRelaxWhenFixed Then
                ' The rungs are 0.1, 0.05, 0.01, 0.005 and 0.001. Each threshold sits a little
                ' above its rung so a value already on that rung moves to the next one. For
                ' example, 0.5 becomes 0.1, and on the next stall 0.1 is not greater than 0.10001,
                ' so it becomes 0.05.
                If FlowRelax > 0.10001 Then
                    FlowRelax = 0.1
                    ErrMess = "Flow rate relaxation lowered to 0.1"
                    FlowRelaxLoweredVal = FlowRelax
                ElseIf FlowRelax > 0.05001 Then
                    FlowRelax = 0.05
                    ErrMess = "Flow rate relaxation lowered to 0.05"
                    FlowRelaxLoweredVal = FlowRelax
                ElseIf FlowRelax > 0.01001 Then
                    FlowRelax = 0.01
                    ErrMess = "Flow rate relaxation lowered to 0.01"
                    FlowRelaxLoweredVal = FlowRelax
                ElseIf FlowRelax > 0.00501 Then
                    FlowRelax = 0.005
                    ErrMess = "Flow rate relaxation lowered to 0.005"
                    FlowRelaxLoweredVal = FlowRelax
                ElseIf FlowRelax > 0.00101 Then
                    FlowRelax = 0.001
                    ErrMess = "Flow rate relaxation lowered to 0.001"
                    FlowRelaxLoweredVal = FlowRelax
                Else
                    ' At the bottom rung relaxation is not lowered any further. ErrMess stays
                    ' empty, and only genetic-algorithm sizing runs are flagged as failed.
                    If IsAutomatedSizingUsedAny() Then
                        ' And binds tighter than Or, so this is true for the genetic algorithm
                        ' method in any status, or for a GA continuous-type method only while
                        ' scanning.
                        If OptimizationData.Method = Optimization_Mod.solutionMethodEnum.genetic_algorithm Or IsGAContinuousTypeMethod() And CurrentOptimizationStatus = CodeBase.Optimization_Mod.optMessageStatusEnum.GA_Scanning Then
                            GAFailed = True
                        End If
                    End If
                End If

                If ShowFormIterateMessages = True Then
                    ' ErrMess is never assigned when the bottom rung is reached. Len of an
                    ' unassigned string is 0, so the label is left unchanged in that case.
                    If Len(ErrMess) > 0 Then
                        FORMSolutionProgress.LBL_Relaxation.Text = "Automatic: " & ErrMess
                        ' Lets the progress form repaint during the solve loop.
                        Application.DoEvents()
                    End If
                End If
                With SolutionData
                    If .FlowType <> FlowCalc.flowtypeEnum.NoFlowRate Then
                        ' Keeps the relative flow tolerance no greater than FlowRelax/100, with a
                        ' 0.00001 slack to absorb rounding. For example, FlowRelax 0.05 gives a
                        ' limit of 0.0005, so a tolerance of 0.001 is lowered to 0.0005.
                        If RelFlowTolerance > FlowRelax / percent + 0.00001 Then
                            RelFlowTolerance = FlowRelax / CSingle(percent, False, False)
                            If ShowFormIterateMessages = True Then
                                ErrMess = "Relative flow tolerance lowered to " & Format(RelFlowTolerance, "0.0#####E+00") & " because relaxation was reduced automatically."
                                AddMessageToIterateForm(ErrMess)
                                ' FlowTolLoweredVal is recorded only when iterate messages are
                                ' shown.
                                FlowTolLoweredVal = RelFlowTolerance
                            End If
                            ' Fifteen spaces indent the second label line so it lines up under the
                            ' value on the first line.
                            PercEndString = "".PadLeft(15)
                            If ParameterData.FlowType = GlobalDeclarations.FlowTypeEnum.Volume Then
                                FlowString = "Vol. Flow Rate: "
                                PreferredUnit = ParameterData.PreferredUnits(ParamMods.ParameterUnitsToIndex.FlowRateVolumetric)
                            Else
                                FlowString = "Mass Flow Rate: "
                                PreferredUnit = ParameterData.PreferredUnits(ParamMods.ParameterUnitsToIndex.FlowRateMass)
                            End If
                            ' Rebuilds the flow tolerance label to show the new relative
                            ' tolerance. The NoFlowRate case cannot occur here because of the
                            ' check above.
                            If ShowFormIterateMessages Then
                                With FORMSolutionProgress.LBL_Flow
                                    Select Case SolutionData.FlowType
                                        Case flowCalc.flowtypeEnum.Relative
                                            .Text = FlowString & Format(RelFlowTolerance, "0.0#####E+00") & " Relative Change"
                                            .Text = .Text & vbNewLine & PercEndString & "Not used (Absolute Change " & PreferredUnit & ")"
                                        Case flowCalc.flowtypeEnum.Absolute
                                            .Text = FlowString & Format(SolutionData.AbsFlow, "0.0#####E+00") & " " & SolutionData.FlowUnits & " Absolute Change"
                                            .Text = .Text & vbNewLine & PercEndString & "OR " & Format(RelFlowTolerance, "0.0#####E+00") & " Relative Change"
                                        Case flowCalc.flowtypeEnum.AbsoluteAndRelative
                                            .Text = FlowString & Format(SolutionData.AbsFlow, "0.0#####E+00") & " " & SolutionData.FlowUnits & " Absolute Change"
                                            .Text = .Text & vbNewLine & PercEndString & "AND " & Format(RelFlowTolerance, "0.0#####E+00") & " Relative Change"
                                    End Select
                                End With
                            End If
                        End If
                    End If
                End With
            End If
        End If
    End Sub


    ''' <summary>
    ''' Restores each junction's and each pipe's output from the values saved by
    ''' SaveRecentOutputToTempVars. It then rebuilds every solver leg's flow from the restored flow
    ''' of the leg's first pipe.
    ''' </summary>
    Private Sub LoadRecentOutputFromTempVars()
        ' ----------------------------------------------------------------------------------------------------------------------------
        '   This routine loads output data from variables with "Temp" suffix.
        ' ----------------------------------------------------------------------------------------------------------------------------
        For JctIndex As Integer = 1 To MaxJctIndex
            JctObj(JctIndex).LoadRecentOutputFromTempVars()
        Next JctIndex
        For PipeIndex As Integer = 1 To MaxPipeIndex
            PipeObj(PipeIndex).LoadRecentOutputFromTempVars()
        Next PipeIndex
        For LegIndex As Integer = 1 To NumSolverLegObjs
            SolverLegObj(LegIndex).FlowLeg = 1.0
        Next LegIndex
        For LegIndex As Integer = 1 To NumSolverLegObjs
            With SolverLegObj(LegIndex)
                ' The sign of the leg's first signed pipe index gives the pipe's direction within
                ' the leg. For example, PipeIndexSigned(1) = -7 with a pipe flow of 3.2 gives
                ' FlowLeg = -3.2.
                .FlowLeg = Math.Sign(.PipeIndexSigned(1)) * PipeObj(.PipeIndex(1)).OutputFlowPipe
            End With
        Next LegIndex
    End Sub
    ''' <summary>
    ''' Counterpart of LoadRecentOutputFromTempVars. Only junction and pipe outputs are saved,
    ''' because leg flows are derived from pipe flows again on load.
    ''' </summary>
    Private Sub SaveRecentOutputToTempVars()
        ' ----------------------------------------------------------------------------------------------------------------------------
        '   This routine saves output data to variables with "Temp" suffix.
        ' ----------------------------------------------------------------------------------------------------------------------------
        For JctIndex As Integer = 1 To MaxJctIndex
            JctObj(JctIndex).SaveRecentOutputToTempVars()
        Next JctIndex
        For PipeIndex As Integer = 1 To MaxPipeIndex
            PipeObj(PipeIndex).SaveRecentOutputToTempVars()
        Next PipeIndex
    End Sub

    ''' <summary>
    ''' Returns True when every leg with a type below 8 can get a defined pressure. Otherwise it
    ''' returns False and, outside batch mode, shows a grid of the junctions at the undefined legs,
    ''' labelled by side. LineNumArray is indexed by leg; -1 marks a leg whose pressure is settled
    ''' and 0 one that is not yet settled.
    ''' </summary>
    Private Function ChkSysPress(Optional ByRef ShowFormIterateMessages As Boolean = False,
                                 Optional ByRef ErrorFlag As Boolean = False,
                                 Optional ByRef IsSystemCurve As Boolean = False,
                                 Optional ByVal IsAfterSpecialJctChange As Boolean = False) As Boolean
        ' *************************************************************************************************
        '       Description of how routine works:
        '           The solver pressure solution cannot solve the system if there no legs without
        '       an open source of pressure exist.  The situation can result from the open pressure 
        '       source being "best-guess" to fulfill mass conservation law in isolated leg(s).
        '           The Open source of pressure can be a reference pressure, reference grade,
        '       flow-independent constant pressure element, PRV or free jet or open
        '       pipe ("OpenLeg" must be true for these open sources of pressure, except for the "best-guess" case).
        ' *************************************************************************************************

        Dim LineNumArray(NumSolverLegObjs) As Integer
        Dim LegTemp As Integer
        Dim LegWithOpenSourceOfPres As Integer
        Dim Index As Integer
        Dim JctTypeSave As Integer

        Dim JctTemp As Integer
        Dim JctPosn As Integer
        Dim LegPosn As Integer
        Dim AnotherLegTemp As Integer
        Dim AnotherJctTemp As Integer
        Dim PipeFluid As Integer
        Dim FirstPass As Boolean
        Dim JctCouldSetPressureThisLeg As Boolean
        Dim AnotherJctSetPressureThisPipe As Boolean
        Dim PipeAtAnotherEnd As Integer
        Dim EndOfPipeBetweenStartAndOtherJct As Integer
        Dim JAtMaxUpstreamP As Integer
        Dim JAtMaxDownstreamP As Integer
        Dim ValveNum As Integer
        Dim EndOfLeg As Integer
        Dim PipeIndex As Integer
        Dim JctIndex As Integer
        Dim MatrixRow As Integer
        Dim JctNum As Integer
        Dim LegIndex As Integer
        Dim JCtCanSetPres As Integer
        Dim tempLeg As Integer
        Dim Messgs(4) As String
        Messgs(1) = "Upstream"
        Messgs(2) = "Downstream"
        Messgs(3) = "Both Sides"
        Messgs(4) = "All Sides"
        ChkSysPress = True

        For Index = 1 To MaxJctIndex
            If JctObj(Index).JctType = ComponentType.Control_Valve Then
                If JctIsPRV(Index) Then

                    ' Seed legs: a PRV settles the leg on its connection-2 pipe, and a PSV the leg
                    ' on its connection-1 pipe.
                    LineNumArray(PipeObj(JctObj(Index).PipeIndex(2)).PipeInWhichLeg) = -1
                ElseIf JctIsPSV(Index) Then
                    LineNumArray(PipeObj(JctObj(Index).PipeIndex(1)).PipeInWhichLeg) = -1
                End If
            ElseIf Pump_Mod.PumpCtrlState(Index) >= PumpPresetEnum.PresetStartup Then

                If JctObj(Index).JPump.IsControlDischargePressurePump Then
                    If Not IsSubmergedPump(Index) Then
                        LineNumArray(PipeObj(JctObj(Index).PipeIndex(2)).PipeInWhichLeg) = -1
                    Else
                        LineNumArray(PipeObj(JctObj(Index).PipeIndex(1)).PipeInWhichLeg) = -1
                    End If

                ElseIf JctObj(Index).JPump.IsControlSuctionPressurePump Then

                    LineNumArray(PipeObj(JctObj(Index).PipeIndex(1)).PipeInWhichLeg) = -1
                End If
            Else

                ' Other junctions that can set leg pressure seed every leg attached to them.
                JCtCanSetPres = JctCanSetLegPressure(0, Index)
                ' JCtCanSetPres is an Integer. With Option Strict Off this test passes for -1, the
                ' value a Boolean True converts to.
                If JCtCanSetPres = True Then
                    ' Allow leg to be set next to pressure free junction even if end point is blocked with isolating connection.
                    'Check the legs at JCt
                    For tempLeg = 1 To JctObj(Index).NumLegsAtJct
                        LegTemp = JctObj(Index).LegsAtJct(tempLeg)
                        LineNumArray(LegTemp) = -1
                    Next
                End If
            End If
        Next Index
        ' Index is reused as a change flag. Each pass sets it to 0, and marking a leg sets it to
        ' -1, so the loop ends after a pass that marks nothing. Legs only move from 0 to -1, so at
        ' most NumSolverLegObjs + 1 passes run.
        Index = -1
        Do While Index <> 0

            Index = 0
            For LegIndex = 1 To NumSolverLegObjs
                If LineNumArray(LegIndex) = 0 Then

                    ' Each unsettled leg is tested from end 1 and then from end 2, stopping as
                    ' soon as it becomes settled.
                    EndOfLeg = 1

                    Do
                        JctIndex = SolverLegObj(LegIndex).JctIndexAtEndPoint(EndOfLeg)
                        JctCouldSetPressureThisLeg = False
                        ' Junctions flagged here (non-PDCV control valves not inadequate, flow or
                        ' controlled pumps, exits, PVB or bullet relief valves) skip the neighbour
                        ' test below. A settled leg on the other side of such a junction does not
                        ' settle this leg.
                        If JctObj(JctIndex).JctType = ComponentType.Control_Valve And CBool(JctIsPDCV(JctIndex)) = False And
                                JctObj(JctIndex).GetJctState <> jctstatusEnum.jctstatusInadequate Then
                            JctCouldSetPressureThisLeg = True
                        ElseIf CBool(JctIsFlowPump(JctIndex)) Or Pump_Mod.PumpCtrlState(JctIndex) >= PumpPresetEnum.PresetStartup - 1 Then
                            JctCouldSetPressureThisLeg = True
                        ElseIf Is_Exit_Type(JctIndex) Then
                            JctCouldSetPressureThisLeg = True
                        ElseIf JctObj(JctIndex).JctType = ComponentType.Relief_Valve Then
                            With JctObj(JctIndex).JReliefValve
                                Select Case .ValveType
                                    Case ReliefValve.rvTypeEnum.PVB, ReliefValve.rvTypeEnum.Bullet
                                        JctCouldSetPressureThisLeg = True
                                    Case Else

                                End Select
                            End With
                        End If
                        If Not JctCouldSetPressureThisLeg Then
                            'Check for the type of junctions with toppings (total number of toppings must be greater than zero)
                            For tempLeg = 1 To JctObj(JctIndex).NumLegsAtJct
                                AnotherLegTemp = JctObj(JctIndex).LegsAtJct(tempLeg)
                                ' An ordinary junction passes a settled pressure along: any other
                                ' settled leg with a type below 8 settles this leg.
                                If AnotherLegTemp <> LegIndex And LineNumArray(AnotherLegTemp) = -1 And SolverLegObj(AnotherLegTemp).LegType < 8 Then
                                    LineNumArray(LegIndex) = -1
                                    Index = -1
                                    Exit For
                                End If
                                ' A pump, valve or pressure source down or upstream of a topping this leg means
                                ' Pressures can be resolved backwards since we know the pressure/dp across toppings.
                                If GetToppingArrIndex(JctIndex, 2) > 0 Then
                                    LineNumArray(LegIndex) = -1
                                    Index = -1
                                    Exit For
                                End If
                                If SolverLegObj(LegIndex).LegType = SolverLegObject.legtypeEnum.legtypeClosed Then
                                    LineNumArray(LegIndex) = -1
                                    Index = -1
                                    Exit For
                                End If

                            Next tempLeg
                        End If
                        ' End 2 is not examined once end 1 has settled the leg.
                        If LineNumArray(LegIndex) = -1 Then Exit Do
                        EndOfLeg += 1
                    Loop While EndOfLeg <= 2
                End If

            Next LegIndex
        Loop

        ' Counts the legs with a type below 8 that remain unsettled after propagation. Any such
        ' leg makes the function fail.
        Dim NumLegsAccountedFor As Integer
        NumLegsAccountedFor = 0
        For LegTemp = 1 To NumSolverLegObjs
            If LineNumArray(LegTemp) = 0 And SolverLegObj(LegTemp).LegType < 8 Then
                NumLegsAccountedFor += 1
            End If
        Next LegTemp
        If NumLegsAccountedFor > 0 Then
            ChkSysPress = False
            ' Both arrays are used from index 1. JctDefined holds the Messgs index for a junction:
            ' 1 Upstream, 2 Downstream, 3 Both Sides, 4 All Sides.
            Dim LineNumAry(MaxJctIndex) As Integer 'Jct array containing the jcts for which pressure cannot be determined
            Dim JctDefined(MaxJctIndex) As Integer 'indicates if the jct is already part of the Jcts for which pressure cannot be determined.
            Dim JctCounter As Integer = 0
            'Find the jcts for pressure is not defined
            For LegTemp = 1 To NumSolverLegObjs
                If LineNumArray(LegTemp) <> 0 Then Continue For
                If SolverLegObj(LegTemp).LegType < 8 Then
                    'get the junction that is at the blocking connection.
                    For EndOfLeg = 1 To 2
                        Dim JctNumber As Integer = 0
                        Dim PipeIndexReq As Integer
                        ' For each end of an unsettled leg, find the end junction and the leg's
                        ' pipe touching it: the first pipe at end 1, the last pipe at end 2.
                        JctIndex = SolverLegObj(LegTemp).JctIndexAtEndPoint(EndOfLeg)
                        If EndOfLeg = 1 Then
                            PipeIndexReq = SolverLegObj(LegTemp).PipeIndex(1)
                        Else 'EndOfLeg = 2
                            PipeIndexReq = SolverLegObj(LegTemp).LastPipeIndex(False)
                        End If
                        ' Only these boundary types are recorded: non-reference known-flow
                        ' reservoirs, PRV, PSV and FCV valves, flow and pressure-control pumps,
                        ' and spring relief valves. ValveNum gives the side, 1 or 2, from whether
                        ' the leg's pipe flows into the junction.
                        If JctObj(JctIndex).JctType = ComponentType.Reservoir_Junction And Not JctObj(JctIndex).IsReferencePressure Then
                            JctNumber = -1
                            If JctObj(JctIndex).JFlowKnown.Position = ReservoirFlowKnownEnum.rvFlowIn Then
                                ValveNum = 2
                            Else
                                ValveNum = 1
                            End If
                        ElseIf JctObj(JctIndex).JctType = ComponentType.Control_Valve Then
                            If JctIsPRV(JctIndex) And CBool(IsPipeInFlow(JctIndex, PipeIndexReq)) Then
                                JctNumber = -1
                                ValveNum = 1
                            ElseIf JctIsPSV(JctIndex) And Not CBool(IsPipeInFlow(JctIndex, PipeIndexReq)) Then
                                JctNumber = -1
                                ValveNum = 2
                            ElseIf JctIsFCV(JctIndex) Then
                                If CBool(IsPipeInFlow(JctIndex, PipeIndexReq)) Then
                                    JctNumber = -1
                                    ValveNum = 1
                                Else
                                    JctNumber = -1
                                    ValveNum = 2
                                End If
                            End If
                        ElseIf JctObj(JctIndex).JctType = ComponentType.Pump Then
                            If JctIsFlowPump(JctIndex) Then
                                If CBool(IsPipeInFlow(JctIndex, PipeIndexReq)) Then
                                    JctNumber = -1
                                    ValveNum = 1
                                Else
                                    JctNumber = -1
                                    ValveNum = 2
                                End If
                            ElseIf JctIsControlDischargePressurePump(JctIndex) And CBool(IsPipeInFlow(JctIndex, PipeIndexReq)) Then
                                JctNumber = -1
                                ValveNum = 1
                            ElseIf JctIsControlSuctionPressurePump(JctIndex) And Not CBool(IsPipeInFlow(JctIndex, PipeIndexReq)) Then
                                JctNumber = -1
                                ValveNum = 2
                            End If
                        ElseIf JctObj(JctIndex).JctType = ComponentType.Relief_Valve Then
                            If JctObj(JctIndex).JReliefValve.ValveType = ReliefValve.rvTypeEnum.Spring Then
                                If CBool(IsPipeInFlow(JctIndex, PipeIndexReq)) Then
                                    JctNumber = -1
                                    ValveNum = 1
                                Else
                                    JctNumber = -1
                                    ValveNum = 2
                                End If
                            End If
                        End If
                        If JctNumber = -1 Then
                            ' A junction reached a second time, from another leg or from the other
                            ' end, becomes 3, "Both Sides".
                            If JctDefined(JctIndex) > 0 Then
                                JctDefined(JctIndex) = 3
                            Else
                                JctCounter += 1
                                LineNumAry(JctCounter) = JctObj(JctIndex).Number
                                JctDefined(JctIndex) = ValveNum
                            End If
                        End If
                    Next EndOfLeg
                End If
            Next LegTemp
            ' Fallback when no boundary junction was found: every end junction of every unsettled
            ' leg is listed, and JctDefined counts how many times each was hit.
            If JctCounter = 0 Then
                For LegTemp = 1 To NumSolverLegObjs
                    If LineNumArray(LegTemp) <> 0 Then Continue For
                    If SolverLegObj(LegTemp).LegType >= 8 Then Continue For
                    'get jcts from the other leg
                    For EndOfLeg = 1 To 2
                        JctIndex = SolverLegObj(LegTemp).JctIndexAtEndPoint(EndOfLeg)
                        If JctDefined(JctIndex) = 0 Then
                            JctCounter += 1
                            LineNumAry(JctCounter) = JctObj(JctIndex).Number
                            JctDefined(JctIndex) = 1
                        Else
                            JctDefined(JctIndex) += 1
                        End If
                    Next
                Next
                ' After counting, any junction whose value is not 3 or 4 becomes 4, "All Sides".
                ' For example, one or two hits give 4, while exactly three hits keep 3, "Both
                ' Sides".
                For JctIndex = 1 To MaxJctIndex
                    If JctDefined(JctIndex) <> 3 And JctDefined(JctIndex) <> 4 Then
                        JctDefined(JctIndex) = 4 'need to select all of the pipes connected to this junction if they are leging to this junction.

                    End If
                Next
            End If
            ' Sorts the first JctCounter entries so the grid lists junctions by number.
            CommonSort.Sort_Integer_Array(LineNumAry, JctCounter)
            ' In batch mode no dialog appears and ErrorFlag is left as it was. The function still
            ' returns False.
            If Not BatchMode Then
                Dim refPressureneeded As New RefPressureNeeded_Form
                With refPressureneeded.GRD_PressuresNotDefined
                    ' Row 0 holds the headers, and rows 1 to JctCounter hold one junction each.
                    .Rows = JctCounter + 1
                    .Cols = 3
                    .Row = 0
                    .Col = 0
                    .Text = "Jct"
                    .Col = 1
                    .Text = "Name"
                    .Col = 2
                    .Text = "Pressure Not" & vbCrLf & "Defined"
                    Dim jcount As Integer = 0
                    For j As Integer = 1 To JctCounter
                        ' The stored value is the junction number, so it is mapped back to an
                        ' array index before reading the name and side label.
                        JctTemp = JctIndexFromTag(LineNumAry(j))
                        Messgs(0) = ToSTR(LineNumAry(j)) & vbTab & JctObj(JctTemp).Name & vbTab & Messgs(JctDefined(JctTemp))
                        .Row = j
                        .Col = 0
                        .Text = ToSTR(LineNumAry(j))
                        .Col = 1
                        .Text = " " & JctObj(JctTemp).Name
                        .Col = 2
                        .Text = " " & Messgs(JctDefined(JctTemp))
                    Next
                    .FixedAlignment(0) = C1.Win.C1FlexGrid.Classic.AlignmentSettings.flexAlignLeftBottom
                    .FixedAlignment(1) = C1.Win.C1FlexGrid.Classic.AlignmentSettings.flexAlignLeftBottom
                    .FixedAlignment(2) = C1.Win.C1FlexGrid.Classic.AlignmentSettings.flexAlignLeftBottom
                End With
                If ShowFormIterateMessages = True Then
                    ' Closes the progress form when it was showing iterate messages. The owner
                    ' check below then finds it no longer visible.
                    FORMSolutionProgress.Close()

                End If
                ErrorFlag = True
                refPressureneeded.IsSystemCurve = IsSystemCurve
                refPressureneeded.IsAfterSpecialJctChange = IsAfterSpecialJctChange
                ' Restores the default cursor before the modal dialog is shown.
                Cursor.Current = Cursors.Default
                ' The dialog is owned by the progress form only while that form exists and is
                ' visible.
                If FORMSolutionProgress Is Nothing Then
                    refPressureneeded.ShowDialog()
                Else
                    If FORMSolutionProgress.Visible = True Then
                        refPressureneeded.ShowDialog(FORMSolutionProgress)
                    Else
                        refPressureneeded.ShowDialog()
                    End If
                End If
                ' Disposed once the modal dialog returns, since it was created here for a single
                ' use.
                refPressureneeded.Dispose()
            End If

        End If

    End Function

End Module
