' Builds the solver's legs from the pipe and junction network, and also shows the automated sizing
' assistant dialog. SetupSolverLegObjects first refreshes junction states through
' SetupBasicInternalJctArrays and clears old legs. It then calls CreateLegsRecursive in ordered
' passes: fixed-flow and dead-end known-flow junctions, then pressure-type junctions, then leg end
' points, then any leftover pipes and junctions, and last the closed items. The PipeDone and
' JctDone arrays are shared by every pass, so each later pass sees what the earlier ones claimed.
' Finally it writes each leg's membership and position back onto JctObj and PipeObj. Option
' Compare Text makes the string "=" tests case-insensitive.
Option Compare Text

#Region "Imports"

Imports System.Data.Common
Imports EGIS.ShapeFileLib
Imports AFTWinForms
Imports System.Web.UI
Imports System.Web
Imports System.Threading.Thread
Imports DevExpress.Spreadsheet
Imports System.CodeDom
Imports C1.Win.C1FlexGrid

#End Region

Partial Module SolveMod


#Region "Legs"


	''' <summary>
	''' When IncludeClosed is False, closed pipes and junctions are skipped in the main passes and
	''' are only picked up by the final closed-item passes.
	''' </summary>
	Private Sub SetupSolverLegObjects(ByRef IncludeClosed As Boolean)
		Dim J As Integer
		Dim I As Integer
		Dim PipeDone() As Boolean
		Dim JctDone() As Boolean
		Dim PrevPipeIndex As Integer
		Dim UseCurrent As Boolean
		Dim IsInLeg As Boolean
		Dim I1 As Integer
		Dim LeftOverLegs As Boolean

		' Junction valve, pump and sprinkler states are refreshed before any leg is traced.
		' NumSolverLegObjs must start at zero because the write-back loop at the end walks legs 1
		' To NumSolverLegObjs.
		SetupBasicInternalJctArrays()
		ClearSolverLegObjs()

		NumSolverLegObjs = 0

		' An empty model produces no legs and leaves junction and pipe leg fields untouched.
		If MaxPipeIndex + MaxJctIndex = 0 Then Exit Sub

		' Both arrays are indexed from 1. When there are no items, a two-slot dummy is allocated
		' so that the later ByRef passing and the IsBoolArrayAll calls still get a valid array.
		If MaxPipeIndex > 0 Then
			ReDim PipeDone(MaxPipeIndex)
			For J = 1 To MaxPipeIndex
				PipeDone(J) = False
			Next J
		Else
			ReDim PipeDone(1)
		End If

		If MaxJctIndex > 0 Then
			ReDim JctDone(MaxJctIndex)
			For J = 1 To MaxJctIndex
				JctDone(J) = False
			Next J
		Else
			ReDim JctDone(1)
		End If

		If GeneralDebugFlag = gendebugEnum.gendebugModelRun Then
			WriteDebugLineToFile("SetupSolverLegObjects: Starting to setup legs:" + ToSTR(MaxJctIndex))
		End If

		'Find the legs starting from the flows
		For I = 1 To MaxJctIndex
			' Crossing junctions never start a leg in this pass. A fixed-flow system-curve
			' junction always starts from its designated flow pipe, even if that pipe is already
			' done. Other junctions start only if they are dead ends (one pipe) with
			' JFlowKnown.Position = 0, are not reference-pressure, and are open or IncludeClosed
			' is set.
			If JctObj(I).JctType <> jcttypeEnum.jcttypeCrossing Then
				If JctObj(I).SystemCurveIsFixedFlow Then
					PrevPipeIndex = JctObj(I).SystemCurvePipeIndexWithFlow
					CreateLegsRecursive(I, PrevPipeIndex, PipeDone, JctDone, IncludeClosed, IsInLeg)
				Else
					If JctObj(I).JFlowKnown.Position = 0 And JctObj(I).NumberOfPipes = 1 Then
						If (String.IsNullOrEmpty(JctObj(I).JctClosedBy) Or IncludeClosed) And Not JctObj(I).JFlowKnown.UseReferencePressure Then
							PrevPipeIndex = JctObj(I).PipeIndex(1)
							If Not PipeDone(PrevPipeIndex) Then
								CreateLegsRecursive(I, PrevPipeIndex, PipeDone, JctDone, IncludeClosed, IsInLeg)
							End If
						End If
					End If
				End If
			End If
		Next I

		If GeneralDebugFlag = gendebugEnum.gendebugModelRun Then
			WriteDebugLineToFile("SetupSolverLegObjects: Done with flows:" + ToSTR(NumSolverLegObjs))
		End If

		'Find the legs starting from the tanks, pumps, control valves that do not have a special setting (are fully open or closed), etc.
		For I = 1 To MaxJctIndex
			UseCurrent = False
			With JctObj(I)
				' Reservoirs always qualify. Tanks qualify only as reference pressure, and valves
				' and orifices only when their exit type is not normal.
				Select Case .JctType
				Case jcttypeEnum.jcttypeReservoir
					UseCurrent = True

				Case jcttypeEnum.jcttypeTank
					If .JTank.IsReferencePressure Then UseCurrent = True

				Case jcttypeEnum.jcttypeValve
					If .JValve.ExitType <> valvetypeEnum.valvetypeNormal Then UseCurrent = True

				Case jcttypeEnum.jcttypeOrifice
					If .JOrifice.ExitType <> valvetypeEnum.valvetypeNormal Then UseCurrent = True

				End Select
			End With

			' Fixed-flow junctions were already traced in the first pass, so they are excluded
			' here regardless of type.
			If JctObj(I).SystemCurveIsFixedFlow Then UseCurrent = False

			If UseCurrent Then
				With JctObj(I)
					For J = 1 To .NumberOfPipes
						' Only connections whose signed pipe index is negative start a leg from a
						' pressure junction. Each one must also be not yet done and open, unless
						' IncludeClosed is set.
						If .PipeIndexSigned(J) < 0 Then
							PrevPipeIndex = .PipeIndex(J)
							If Not PipeDone(PrevPipeIndex) Then
								If PipeObj(.PipeIndex(J)).PipeClosedBy = "" Or IncludeClosed Then
									CreateLegsRecursive(I, PrevPipeIndex, PipeDone, JctDone, IncludeClosed, IsInLeg)
								End If
							End If
						End If
					Next J
				End With
			End If
		Next I

		If GeneralDebugFlag = gendebugEnum.gendebugModelRun Then
			WriteDebugLineToFile("SetupSolverLegObjects: Done with pressures:" + ToSTR(NumSolverLegObjs))
		End If

		' True while any pipe or junction is still unclaimed. Each later pass is skipped once
		' everything is done.
		LeftOverLegs = Not (IsBoolArrayAll(True, PipeDone, MaxPipeIndex) And IsBoolArrayAll(True, JctDone, MaxJctIndex))

		'Next find all other legs that terminate at this node
		If LeftOverLegs Then
			For I = 1 To MaxJctIndex
				I1 = JctAtLegEndPoint(I, IncludeClosed)
				If I1 <> 0 Then
					With JctObj(I)
						For J = 1 To .NumberOfPipes
							' A pipe index of zero or less from GetNthPipeIndex means no usable
							' pipe at that slot, so it is skipped.
							PrevPipeIndex = GetNthPipeIndex(I, J, False)
							If PrevPipeIndex > 0 Then
								If Not PipeDone(PrevPipeIndex) And
								 (String.IsNullOrEmpty(PipeObj(PrevPipeIndex).PipeClosedBy) Or IncludeClosed) Then
									CreateLegsRecursive(I, PrevPipeIndex, PipeDone, JctDone, IncludeClosed, IsInLeg)
								End If
							End If
						Next J
					End With
				End If
			Next I

			LeftOverLegs = Not (IsBoolArrayAll(True, PipeDone, MaxPipeIndex) And IsBoolArrayAll(True, JctDone, MaxJctIndex))
		End If

		If GeneralDebugFlag = gendebugEnum.gendebugModelRun Then
			WriteDebugLineToFile("SetupSolverLegObjects: Done with terminating junctions:" + ToSTR(NumSolverLegObjs))
		End If

		If GeneralDebugFlag = gendebugEnum.gendebugModelRun Then
			WriteDebugLineToFile("SetupSolverLegObjects: SomeNotDone= " + ToSTR(LeftOverLegs))
		End If

		'Now find other legs starting from the pipes or junctions that have inflows
		If LeftOverLegs Then

			'pipes first
			For I = 1 To MaxPipeIndex
				' Leftover open pipes start from their upstream junction when they have one.
				' Otherwise they start from junction 0, meaning no starting junction.
				If Not PipeDone(I) Then
					With PipeObj(I)
						If (String.IsNullOrEmpty(.PipeClosedBy) Or IncludeClosed) Then
							If PipeObj(I).UpstreamJctIndex > 0 Then
								CreateLegsRecursive(.UpstreamJctIndex, I, PipeDone, JctDone, IncludeClosed, IsInLeg)
							Else
								CreateLegsRecursive(0, I, PipeDone, JctDone, IncludeClosed, IsInLeg)
							End If
						End If
					End With
				End If
			Next I

			If GeneralDebugFlag = gendebugEnum.gendebugModelRun Then
				WriteDebugLineToFile("SetupSolverLegObjects: Done with pipes:" + ToSTR(NumSolverLegObjs))
			End If

			'junctions next...
			For I = 1 To MaxJctIndex
				' Leftover junctions trace each unclaimed pipe. A junction with no pipes at all
				' gets its own leg, with pipe 0 passed as the start.
				If Not JctDone(I) Then
					With JctObj(I)
						If String.IsNullOrEmpty(.JctClosedBy) Or IncludeClosed Then
							If .NumberOfPipes > 0 Then
								If .NumberOfPipes > 0 Then
									For J = 1 To .NumberOfPipes
										PrevPipeIndex = GetNthPipeIndex(I, J, False)
										If PrevPipeIndex > 0 Then
											If Not PipeDone(PrevPipeIndex) Then
												CreateLegsRecursive(I, PrevPipeIndex, PipeDone, JctDone, IncludeClosed, IsInLeg)
											End If
										End If
									Next J
								End If
							Else
								CreateLegsRecursive(I, 0, PipeDone, JctDone, IncludeClosed, IsInLeg)
							End If
						End If
					End With
				End If
			Next I

			LeftOverLegs = Not (IsBoolArrayAll(True, PipeDone, MaxPipeIndex) And IsBoolArrayAll(True, JctDone, MaxJctIndex))

			If GeneralDebugFlag = gendebugEnum.gendebugModelRun Then
				WriteDebugLineToFile("SetupSolverLegObjects: Done with junctions:" + ToSTR(NumSolverLegObjs))
			End If

			If GeneralDebugFlag = gendebugEnum.gendebugModelRun Then
				WriteDebugLineToFile("SetupSolverLegObjects: SomeNotDone= " + ToSTR(LeftOverLegs))
			End If
		End If

		' This runs only when closed items were excluded and something is still unclaimed. The
		' endpoint pass is repeated with True forced into CreateLegsRecursive, so closed pipes at
		' leg end points become legs.
		If Not IncludeClosed And LeftOverLegs Then
			'Next find all other legs with closed pipes that terminate at this node
			For I = 1 To MaxJctIndex
				If JctAtLegEndPoint(I, True) <> 0 Then
					With JctObj(I)
						For J = 1 To .NumberOfPipes
							PrevPipeIndex = GetNthPipeIndex(I, J, False)
							If PrevPipeIndex > 0 Then
								If Not PipeDone(PrevPipeIndex) Then

									CreateLegsRecursive(I, PrevPipeIndex, PipeDone, JctDone, True, IsInLeg)
								End If
							End If
						Next J
					End With
				End If
			Next I

			LeftOverLegs = Not (IsBoolArrayAll(True, PipeDone, MaxPipeIndex) And IsBoolArrayAll(True, JctDone, MaxJctIndex))

			If GeneralDebugFlag = gendebugEnum.gendebugModelRun Then
				WriteDebugLineToFile("SetupSolverLegObjects: Done with closed terminating junctions:" + ToSTR(NumSolverLegObjs))
			End If

			If GeneralDebugFlag = gendebugEnum.gendebugModelRun Then
				WriteDebugLineToFile("SetupSolverLegObjects: SomeNotDone= " + ToSTR(LeftOverLegs))
			End If

			If LeftOverLegs Then
				'pipes first
				For I = 1 To MaxPipeIndex
					' Unlike the open pass, there is no closed check here, so every remaining pipe
					' is traced. IncludeClosed is still passed through as given.
					If Not PipeDone(I) Then
						With PipeObj(I)
							If PipeObj(I).UpstreamJctIndex > 0 Then
								CreateLegsRecursive(.UpstreamJctIndex, I, PipeDone, JctDone, IncludeClosed, IsInLeg)
							Else
								CreateLegsRecursive(0, I, PipeDone, JctDone, IncludeClosed, IsInLeg)
							End If
						End With
					End If
				Next I

				If GeneralDebugFlag = gendebugEnum.gendebugModelRun Then
					WriteDebugLineToFile("SetupSolverLegObjects: Done with closed pipes:" + ToSTR(NumSolverLegObjs))
				End If

				If GeneralDebugFlag = gendebugEnum.gendebugModelRun Then
					WriteDebugLineToFile("SetupSolverLegObjects: SomeNotDone= " + ToSTR(LeftOverLegs))
				End If

				'junctions next...
				For I = 1 To MaxJctIndex
					' This mirrors the open junction pass, but without the JctClosedBy filter, so
					' closed junctions left over are traced too.
					If Not JctDone(I) Then
						With JctObj(I)
							If .NumberOfPipes > 0 Then
								If .NumberOfPipes > 0 Then
									For J = 1 To .NumberOfPipes
										PrevPipeIndex = GetNthPipeIndex(I, J, False)
										If PrevPipeIndex > 0 Then
											If Not PipeDone(PrevPipeIndex) Then
												CreateLegsRecursive(I, PrevPipeIndex, PipeDone, JctDone, IncludeClosed, IsInLeg)
											End If
										End If
									Next J
								End If
							Else
								CreateLegsRecursive(I, 0, PipeDone, JctDone, IncludeClosed, IsInLeg)
							End If
						End With
					End If
				Next I

				If GeneralDebugFlag = gendebugEnum.gendebugModelRun Then
					WriteDebugLineToFile("SetupSolverLegObjects: Done with closed junctions:" + ToSTR(NumSolverLegObjs))
				End If

				If GeneralDebugFlag = gendebugEnum.gendebugModelRun Then
					WriteDebugLineToFile("SetupSolverLegObjects: SomeNotDone= " + ToSTR(LeftOverLegs))
				End If
			End If
		End If

		'Track all other legs that have leaky junctions with no other connections
		For I = 1 To MaxJctIndex
			' Every junction gets this call before the write-back loop below registers each leg's
			' end junctions.
			JctObj(I).AddLegToJct(0, False)
		Next I

		If GeneralDebugFlag = gendebugEnum.gendebugModelRun Then
			WriteDebugLineToFile("SetupSolverLegObjects: Setting leg info:" + ToSTR(NumSolverLegObjs))
		End If

		If GeneralDebugFlag = gendebugEnum.gendebugModelRun Then
			WriteDebugLineToFile("SetupSolverLegObjects: Error =" + ToSTR(ErrorToString()))
		End If

		' The first junction is registered with the negative leg number and the last with the
		' positive one, so a junction can tell which end of the leg it sits on. A junction
		' touching exactly one leg takes that leg and a position. A junction shared by several
		' legs gets JctInWhichLeg 0 and LegPositionIndex -1.
		For I = 1 To NumSolverLegObjs
			With SolverLegObj(I)
				If .FirstJctIndex > 0 Then
					JctObj(.FirstJctIndex).AddLegToJct(-I)
					' For a closed leg, a junction already assigned to another leg keeps its first
					' assignment.
					If .LegType = SolverLegObject.legtypeEnum.legtypeClosed And JctObj(.FirstJctIndex).JctInWhichLeg > 0 Then
						'leave it alone - this Jct can be in more than one closed leg, which gives it both infinite pressures...
					Else
						If JctObj(.FirstJctIndex).NumLegsAtJct = 1 Then
							JctObj(.FirstJctIndex).JctInWhichLeg = I
							' With the starting junction present, positions run 0 to NumJcts-1.
							' With it missing, they run 1 to NumJcts. For example, NumJcts = 4
							' gives the first end 0 and the last end 3, or 1 and 4 respectively.
							If Not .StartingJctMissing Then
								JctObj(.FirstJctIndex).LegPositionIndex = 0
							Else   'must be a reference tank - this must be a closed leg
								JctObj(.FirstJctIndex).LegPositionIndex = 1
							End If
						Else
							JctObj(.FirstJctIndex).JctInWhichLeg = 0
							JctObj(.FirstJctIndex).LegPositionIndex = -1
						End If
					End If

					If .LegType = SolverLegObject.legtypeEnum.legtypeClosed Then
						JctObj(.FirstJctIndex).NumClosedLegsAtJct += 1
					End If
				End If

				' The last end is handled only for legs with more than one junction, because a
				' one-junction leg's only junction was already handled as the first end.
				If .LastJctIndex > 0 And .NumJcts > 1 Then
					JctObj(.LastJctIndex).AddLegToJct(I, False)
					If .LegType = SolverLegObject.legtypeEnum.legtypeClosed And JctObj(.LastJctIndex).JctInWhichLeg > 0 Then
						'leave it alone - this Jct can be in more than one closed leg, which gives it both infinite pressures...
					Else
						If JctObj(.LastJctIndex).NumLegsAtJct = 1 Then
							JctObj(.LastJctIndex).JctInWhichLeg = I
							If Not .StartingJctMissing Then
								JctObj(.LastJctIndex).LegPositionIndex = .NumJcts - 1
							Else
								JctObj(.LastJctIndex).LegPositionIndex = .NumJcts
							End If
						Else
							' When a leg starts and ends at the same junction, the first-end
							' assignment above is not cleared.
							If .LastJctIndex <> .FirstJctIndex Then
								JctObj(.LastJctIndex).JctInWhichLeg = 0
								JctObj(.LastJctIndex).LegPositionIndex = -1
							End If
						End If
					End If

					If .LegType = SolverLegObject.legtypeEnum.legtypeClosed Then
						JctObj(.LastJctIndex).NumClosedLegsAtJct += 1
					End If
				End If

				'pipes
				For J = 1 To .NumPipes
					If .PipeIndex(J) > 0 Then
						PipeObj(.PipeIndex(J)).PipeInWhichLeg = I
						PipeObj(.PipeIndex(J)).LegPositionIndex = J
					End If
				Next J

				'junctions
				For J = 1 To .NumJcts
					' With the starting junction present, JctIndex(J-1) receives position J-1, and
					' the last junction is excluded because it was set above. For NumJcts = 4,
					' JctIndex(1) and JctIndex(2) get positions 1 and 2, while JctIndex(3) is the
					' last end. With the start missing, subscript J is the position, and both ends
					' are excluded.
					If Not .StartingJctMissing Then
						If J > 1 And Not .JctIndex(J - 1) = .LastJctIndex Then '20200318 - changed from none equal to not equal).
							If .JctIndex(J - 1) > 0 Then

								JctObj(.JctIndex(J - 1)).JctInWhichLeg = I
								JctObj(.JctIndex(J - 1)).LegPositionIndex = J - 1

							End If
						End If
					Else
						If .JctIndex(J) > 0 And Not .JctIndex(J) = .FirstJctIndex And Not .JctIndex(J) = .LastJctIndex Then
							JctObj(.JctIndex(J)).JctInWhichLeg = I
							JctObj(.JctIndex(J)).LegPositionIndex = J
						End If
					End If
				Next J
			End With
		Next I

		If GeneralDebugFlag = gendebugEnum.gendebugModelRun Then
			WriteDebugLineToFile("SetupSolverLegObjects: Number of Pipes =" + ToSTR(MaxPipeIndex))
		End If
		If GeneralDebugFlag = gendebugEnum.gendebugModelRun Then
			WriteDebugLineToFile("SetupSolverLegObjects: Number of Junctions =" + ToSTR(MaxJctIndex))
		End If
		If GeneralDebugFlag = gendebugEnum.gendebugModelRun Then
			WriteDebugLineToFile("SetupSolverLegObjects: Number of Legs =" + ToSTR(NumSolverLegObjs))
		End If
		If GeneralDebugFlag = gendebugEnum.gendebugModelRun Then
		End If

		If GeneralDebugFlag = gendebugEnum.gendebugModelRun Then
			WriteDebugLineToFile("SetupSolverLegObjects: Error =" + ToSTR(ErrorToString()))
		End If

	End Sub

#End Region

	''' <summary>
	''' Returns without showing anything unless automated sizing is used somewhere in the model.
	''' </summary>
	Friend Sub ShowOptimizationAssistant()
		Dim RowCount As Integer


		If IsAutomatedSizingUsedAny() = False Then Exit Sub
		Dim OptAssistantHelp As General_Info_Form = New General_Info_Form
		With OptAssistantHelp
			.HelpTopic = HelpSource.HelpEnum.Optimization_Assistant
			' OptimizeLevel 0 means no sizing is chosen, and zero objective cost types means no
			' goal is set. Only when both are set do the setup and check steps run.
			If Optimization_Mod.OptimizationData.OptimizeLevel = 0 Then
				With .LST_Info
					.AFTListAdd("The model is not being sized. ")
					.AFTListAdd("You can choose the sizing type from the Sizing Control on the Analysis Menu.")
				End With

			ElseIf Optimization_Mod.OptimizationData.NumObjectiveCostTypes = 0 Then
				With .LST_Info
					.AFTListAdd("No goal has been set for the sizing. ")
					.AFTListAdd("Please choose an goal from the Sizing Control on the Analysis Menu.")
				End With
			Else

				SetUniquePipes()

				SetPipeCosts()

				SortOutputByTag()

				' Each check's returned count overwrites RowCount and is not used afterwards. Only
				' the number of items in LST_Info decides which message is shown.
				RowCount = CheckForPipeCosts(PipeIndexFromRow, False)
				RowCount = SetAndCheckJctCosts(JctIndexFromRow, False)
				RowCount = CheckModelSetup(PipeIndexFromRow, JctIndexFromRow, False)
				RowCount = CheckModelSetupNonCritical(PipeIndexFromRow, JctIndexFromRow, False)

			End If

			' An empty list gets a single "no problems" line, so the dialog never opens blank. The
			' title and header are the same in both branches.
			If OptAssistantHelp.LST_Info.Items.Count = 0 Then
				OptAssistantHelp.LST_Info.AFTListAdd("No problems found with model.")
				OptAssistantHelp.Text = "Automated Sizing Assistant"
				OptAssistantHelp.LBL_Header.Text = "Items found analyzing model:"
			Else
				OptAssistantHelp.Text = "Automated Sizing Assistant"
				OptAssistantHelp.LBL_Header.Text = "Items found analyzing model:"
			End If

			OptAssistantHelp.ShowData(0, 0, True)

		End With
		' The form is shown modally and disposed right after it closes.
		OptAssistantHelp.ShowDialog()
		OptAssistantHelp.Dispose()

	End Sub


	''' <summary>
	''' Sets each junction's solver state from its SpecialConditionSolver and ModelStatus codes.
	''' Junction types not listed are left unchanged.
	''' </summary>
	Friend Sub SetupBasicInternalJctArrays()
		Dim I As Integer

		For I = 1 To MaxJctIndex
			With JctObj(I)

				Select Case .JctType
				Case jcttypeEnum.jcttypeControlValve

					' ValveState is reset to 0 unless the junction is inadequate. So the later
					' ValveState = 1 branch can only be reached when an inadequate junction kept
					' state 1, and that branch then forces ModelStatus to 5.
					If Not .GetJctState = jctstatusEnum.jctstatusInadequate Then .JControlValve.ValveState = 0

					' SpecialConditionSolver 1 opens the valve fully, and sets ModelStatus to 1
					' unless it is already 5.
					If .SpecialConditionSolver = 1 Then 'fully open

						If Not .ModelStatus = 5 Then .ModelStatus = 1
						.JControlValve.ValveState = 1


					ElseIf .ModelStatus = 5 Then
						.JControlValve.ValveState = 1


					ElseIf .JControlValve.ValveState = 1 Then
						.ModelStatus = 5
						.JControlValve.ValveState = 1

					ElseIf .SpecialConditionSolver = 2 Then
						.JControlValve.ValveState = 2
					End If


				Case jcttypeEnum.jcttypeReliefValve
					' Code 5 opens the relief valve. Code 2, or ModelStatus 6 or 7, closes it, and
					' any other case opens it.
					If .SpecialConditionSolver = 5 Then
						.JReliefValve.ValveState = 1
					ElseIf .SpecialConditionSolver = 2 Then
						.JReliefValve.ValveState = 0
					ElseIf .ModelStatus = 6 Then
						.JReliefValve.ValveState = 0
					ElseIf .ModelStatus = 7 Then
						.JReliefValve.ValveState = 0
					Else
						.JReliefValve.ValveState = 1
					End If

				Case jcttypeEnum.jcttypeCheckValve
					' This follows the control valve rules without the initial reset: code 1 or
					' ModelStatus 5 gives state 1, and anything else gives state 0.
					If .SpecialConditionSolver = 1 Then
						If Not .ModelStatus = 5 Then .ModelStatus = 1
						.JCheckValve.ValveState = 1

					ElseIf .ModelStatus = 5 Then
						.JCheckValve.ValveState = 1
					Else
						.JCheckValve.ValveState = 0

					End If

				Case jcttypeEnum.jcttypePump
					' Unlike the valves, code 1 on a pump forces ModelStatus to 1 even when it was
					' 5.
					If .SpecialConditionSolver = 1 Then
						.ModelStatus = 1
						.JPump.PumpState = 1
					ElseIf .ModelStatus = 5 Then
						.JPump.PumpState = 1
					Else
						.JPump.PumpState = 0
					End If

				Case jcttypeEnum.jcttypeValve
					' A plain valve is open only when SpecialConditionSolver is 1.
					If .SpecialConditionSolver = 1 Then
						.ModelStatus = 1
						.JValve.ValveState = 1
					Else
						.JValve.ValveState = 0
					End If

				Case jcttypeEnum.jcttypeSprinkler
					' ModelStatus 5 sets FlowState to 1. Code 1 sets only ModelStatus and leaves
					' FlowState as it was. Any other case sets both FlowState and ModelStatus to
					' 0.
					If .ModelStatus = 5 Then
						.JSpray.FlowState = 1

					ElseIf .SpecialConditionSolver = 1 Then
						.ModelStatus = 1

					Else
						.JSpray.FlowState = 0
						.ModelStatus = 0

					End If
				End Select
			End With
		Next I

	End Sub


End Module
