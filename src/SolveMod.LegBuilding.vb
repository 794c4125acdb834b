Option Compare Text
Imports AFT
Imports AFT.FathMath
Imports AFT.FathMath.Solver
Imports EngineeringMath
Partial Module SolveMod

	Friend Sub GetSlurryTextOnlyVars(ByRef NumDataObjs As Integer, ByRef RowPipeIndex() As Integer, ByRef TempStrArray() As String, ByRef OutType As GlobalDeclarations.SlurryOutputEnum, ByRef Index As Integer)
		'Purpose:   Transfer slurry data from the database to the strings used in the form.
		Dim StartIndex, EndIndex As Integer
		' Index above 0 fills one row, -1 fills every item of MSSlurryOutput, and 0 or any other
		' negative value fills rows 1 to NumDataObjs. TempStrArray must reach EndIndex.
		If Index > 0 Then
			StartIndex = Index
			EndIndex = Index
		ElseIf Index = -1 Then
			StartIndex = 1
			EndIndex = MSSlurryOutput.NumItems
		Else
			StartIndex = 1
			EndIndex = NumDataObjs
		End If
		Dim PipeIndex As Integer
		Dim PumpHead As Double
		Dim i As Integer
		' Only the name output is filled; for any other OutType the array is left unchanged.
		Select Case OutType
			Case GlobalDeclarations.SlurryOutputEnum.slurryoutName
				For i = StartIndex To EndIndex
					GetSlurryPipeIndexOrValueFromOutFile(Index, i, RowPipeIndex, CommonNumbers.CInteger(OutType, False), 0, False, PipeIndex, PumpHead)
					' A row with no pipe gets the not-applicable text instead of a name.
					If PipeIndex > 0 Then
						TempStrArray(i) = GlobalDeclarations.PipeObj(PipeIndex).Name
					Else
						TempStrArray(i) = Common_Mod.GetSpecialOutputTextNA()
					End If
				Next i
		End Select
	End Sub

	Private Function IsJctABoundary(ByRef JctIndex As Integer) As Boolean

		'Purpose:     Determine if the junction is a pressure, temperature or flow boundary.
		With GlobalDeclarations.JctObj(JctIndex)
			IsJctABoundary = False
			' A junction that skips both solves is never a boundary, even with a fixed-flow system
			' curve.
			If .SpecialConditionSolver = GlobalDeclarations.TempPressSolverEnum.SkipBoth Then Exit Function
			' Not an early return: the tests below can only set the flag, never clear it.
			If GlobalDeclarations.JctObj(JctIndex).SystemCurveIsFixedFlow Then IsJctABoundary = True

			If IsJctAPressTypeBoundary(JctIndex) Then
				'If a pressure type boundary (because of disconnected or Ref press tank (or exit pipe), or exit- type valve, then set the boundary flag to show that.
				IsJctABoundary = True
			ElseIf .JctType = GlobalEnums.NodeType.TFlowKnown Then
				IsJctABoundary = True
			ElseIf .JctType = GlobalEnums.NodeType.TBranch Then
				' A branch is a boundary only when its flow is nonzero and its units are set.
				If .JBranch.BoundaryFlow <> 0 And CommonStrings.UnitsExist(.JBranch.BoundaryFlowUnits) Then IsJctABoundary = True
			End If
		End With
	End Function

	Friend Function IsJctAPressTypeBoundary(ByRef JctIndex As Integer) As Boolean
		'Purpose:     Determine if the junction is a pressure type based boundary.  The definition for a pressure type based boundary is
		'a non-controlled boundary that has a defined pressure profile.

		Dim A1 As Boolean = False
		With GlobalDeclarations.JctObj(JctIndex)

			' A fixed-flow junction is excluded, so it is treated as a flow boundary and never as
			' a pressure boundary.
			If GlobalDeclarations.JctObj(JctIndex).SystemCurveIsFixedFlow Then Return False
			If .SpecialConditionSolver = GlobalDeclarations.TempPressSolverEnum.SkipBoth Then Return False

			If .JctType = GlobalEnums.NodeType.TTank Then
				If .JTank.IsReferencePressure Then
					A1 = True
				End If
			ElseIf .JctType = GlobalEnums.NodeType.TGas Then
				'If a pressure type boundary (because of disconnected or Ref press tank (or exit pipe), then set the boundary flag to show that.
				A1 = True
			ElseIf (.JctType = GlobalEnums.NodeType.TPump And IsSubmergedPump(JctIndex)) Then
				A1 = True
			ElseIf (.JctType = GlobalEnums.NodeType.TValve Or .JctType = GlobalEnums.NodeType.TValvePowOp) And Is_Exit_Type(JctIndex) Then 'If a pressure type boundary (because of exit- type valve, except closed relief valves which may be boundary flows (for flow boundary solve), then set the boundary flag to show that.
				A1 = True
			' A closed relief valve, or one set as a flow condition, is not a pressure boundary;
			' IsJctABoundary can still count it through its other tests.
			ElseIf .JctType = GlobalEnums.NodeType.TReliefSpecialBC And Is_Exit_Type(JctIndex) And .GetJctState <> GlobalDeclarations.jctstatusEnum.jctstatusClosed And .SpecialCondition <> GlobalEnums.BoundaryCondition.Flow Then
				A1 = True
			ElseIf .JctType = GlobalEnums.NodeType.TSpray Then
				If SprayJctIsOpen(JctIndex) Then
					A1 = True
				End If
			ElseIf .JctType = GlobalEnums.NodeType.TWeir Then
				' Only a negative UseDownstreamAreaData value makes a weir a pressure boundary.
				If .JWeir.UseDownstreamAreaData < 0 Then
					A1 = True
				End If
			End If
		End With

		Return A1

	End Function

	Private Sub SetupModelToRun(ByRef RunningSolver As Boolean, ByRef ShowFormIterateMessages As Boolean, ByRef ResetLegs As Boolean)
		Dim MultiFluidAssigned As Boolean

		For PipeCount As Integer = 1 To GlobalDeclarations.MaxPipeIndex
			If GlobalDeclarations.PipeObj(PipeCount).isJctConnector Then GlobalDeclarations.PipeObj(PipeCount).SetPipeAsJunctionConnector()
		Next PipeCount

		SetSolverObjConnectionIndexes(ComponentData.objtypesEnum.objtypeBoth, 0)

		' Models that are not multi-fluid assign their fluid indices before SetModelStatus. The
		' multi-fluid case assigns them after it, below.
		If ComponentData.SystemData.VariableProperties <> ComponentData.PropertyType.TPMultiFluid Then MultiFluidAssigned = AssignMultiFluidIndices(ShowFormIterateMessages)

		SetupTPLimits()
		SetupSolverOnlyArrays_Fathom(ShowFormIterateMessages)
		Call ResetControllingPumps()

		Call SetModelStatus(RunningSolver, ShowFormIterateMessages, ResetLegs)

		If ComponentData.SystemData.VariableProperties = ComponentData.PropertyType.TPMultiFluid Then
			' On failure the rest of the setup, including leg status and pipe orientation, is
			' skipped. Callers must check SolverError.
			If Not AssignMultiFluidIndices(ShowFormIterateMessages) Then
				SolverError = SolverErrorEnum.MULTIFLUID_ERROR
				Exit Sub
			End If
		End If


		Call Solver3.ChangeProperties()
		Call SetSolidInformationInPipes()

		If GlobalDeclarations.TVSimpleType <> TVSimpleTypeEnum.NoTVSimple Then Call SetupCachedFrictionConstants()

		Call SetupSolutionControl()

		Call SetJctSpecificData(True, False, True)

		If GlobalDeclarations.DemoType = GlobalEnums.DemoVersion.DEMOFathomD Then SetupSystemData(True)

		Call UpdatePumpData(True)
		Call DetermineLegStatus(ShowFormIterateMessages)

		'Pump curves have been resized when setting up the speed and or the liquid so the constants in the junction loss must be
		'recalculated.
		Call ReCalcJctLossConstants()
		Call ComponentData.DesignAlertMgr.ReMapAllObjectsAndSets()
		Call ComponentData.DesignAlertMgr.ClearAllDAHitStatus(False)

		If ShowFormIterateMessages Then
			Call SetFormIterate()
		End If


		' Pipe orientation is set last, after leg status and junction data have been prepared.
		Call SetPipeOrientation()

	End Sub

	Private Function SolverParameterValue(ByVal ParamVal As Double, Optional ByVal FlowType As Integer = -1, Optional ByVal PressureType As Integer = -1, Optional ByVal PressureTypeDiffential As Boolean = False, Optional ByVal rho As Single = 0, Optional ByVal TargetElevation As Single = 0) As Double
		'Purpose:   Return the value of the passed in variable from the solver.
		'
		'Inputs:  ParamVal - The original value passed into the solver.
		'      FlowType - integer for the MaxVar (-1 means do not apply this type).
		'      PressureType - integer for the MaxVar (-1 means do not apply this type).
		'Returns:   double   - new variable that was converted.
		If FlowType = 0 Then
			Return ParamVal * rho
		ElseIf PressureType = 0 Then
			If PressureTypeDiffential Then
				'Converting lbf/in2 to psid
				Return ParamVal * rho * 0.0069444438888889
			Else
				'Calculate a pressure base from the elevation.
				Return (ParamVal - TargetElevation) * rho * pCon
			End If
		Else
			Return ParamVal         'No conversion necessary.
		End If
	End Function

	Friend Function GetLocalTransientTime(CurrentTime As Single, TransientData As RawDataSet, RepeatTransient As Boolean, Optional EventStartTime As Single = 0, Optional EventStartTimeOffset As Single = 0) As Single
		'Purpose:    Find the time variable into the transient based on the current time and start time of the event minus the Store Extra Initial Time.
		GetLocalTransientTime = CurrentTime - EventStartTime + EventStartTimeOffset 'Start at t=0 + EventStartTimeOffset.
		With TransientData
			' For example, with MinXSolver 0, MaxXSolver 10 and a local time of 23, repeating
			' gives Remainder(23, 10) + 0 = 3. Without RepeatTransient the local time is not
			' limited.
			If (CurrentTime > .MaxXSolver - .MinXSolver) And RepeatTransient Then   'Check to see if the run time is greater than the transient duration, and if so the begin the transient again.
				GetLocalTransientTime = CSng(CommonNumbers.Remainder(GetLocalTransientTime, (.MaxXSolver - .MinXSolver)) + .MinXSolver)
			End If
		End With
	End Function


	Friend Function NumberOfJctEventMessages() As Integer
		Dim JctCount As Integer
		NumberOfJctEventMessages = 0
		For JctCount = 1 To GlobalDeclarations.MaxJctIndex
			NumberOfJctEventMessages = NumberOfJctEventMessages + GlobalDeclarations.JctObj(JctCount).NumTransientMessages
		Next JctCount
	End Function

	Friend Sub ClearSolverLegObjs()

		Dim LegNum As Integer
		For LegNum = 1 To NumSolverLegObjs
			SolverLegObj(LegNum) = Nothing
		Next LegNum
		SolverLegObj = Nothing
		NumSolverLegObjs = 0
	End Sub


	Friend Sub ClearSolverLoopObjs()

		Dim LoopNum As Integer
		For LoopNum = 1 To NumSolverLoopObjs
			SolverLoopObj(LoopNum) = Nothing
		Next LoopNum
		SolverLoopObj = Nothing
		NumSolverLoopObjs = 0
	End Sub

	''' <summary>
	''' Builds one leg by walking pipe to junction to pipe from the start junction and pipe, and
	''' appends it to SolverLegObj. Legs met at an end junction are built by recursive calls, so the
	''' leg count grows during this call.
	''' </summary>
	Private Sub CreateLegsRecursive(ByRef StartJctIndex As Integer, ByRef StartPipeIndex As Integer, ByRef PipeDone() As Boolean, ByRef JctDone() As Boolean, ByRef IncludeClosed As Boolean, ByRef ReverseLegFlag As Boolean)

		Dim LastPipeIndex As Integer
		Dim LastJctIndex As Integer
		Dim NextPipeIndex As Integer
		Dim NextJctIndex As Integer
		Dim IsAnEndPoint As Boolean
		Dim LegIndex As Integer
		Dim CheckPipeIndex As Integer
		Dim PipeCount As Integer
		Dim JctPipeIndex As Integer
		Dim IsGoingUpstream As Boolean
		Dim ReverseThisLeg As Boolean = False
		Dim NegativePipeAdded As Boolean = False


		NumSolverLegObjs = NumSolverLegObjs + 1
		' The index is kept because recursive calls raise NumSolverLegObjs; everything after this
		' must use LegIndex, not the count.
		LegIndex = NumSolverLegObjs
		' The first leg starts a fresh array without Preserve, so ClearSolverLegObjs must reset
		' the count to 0 before a new build. The arrays are 1-based and element 0 is unused.
		If NumSolverLegObjs = 1 Then
			ReDim SolverLegObj(NumSolverLegObjs)
		Else
			ReDim Preserve SolverLegObj(NumSolverLegObjs)
		End If
		SolverLegObj(NumSolverLegObjs) = New SolverLegObject

		With SolverLegObj(LegIndex)
			If StartJctIndex > 0 Then
				.AddJct(GlobalDeclarations.JctObj(StartJctIndex).Number, StartJctIndex, 0)
				JctDone(StartJctIndex) = True
				If GlobalDeclarations.JctObj(StartJctIndex).JctType = GlobalEnums.NodeType.TPump And Pump_Mod.PumpCtrlState(StartJctIndex) <= 3 Then
					.IsAPumpInLeg = True
				End If
			End If
			If StartPipeIndex > 0 Then
				' A negative signed index means the pipe is walked against its own direction,
				' because its upstream junction is not the one the walk came from.
				If GlobalDeclarations.PipeObj(StartPipeIndex).UpstreamJctIndex = StartJctIndex Or StartJctIndex = 0 Then
					.AddPipe(GlobalDeclarations.PipeObj(StartPipeIndex).Number, StartPipeIndex)
				Else
					.AddPipe(GlobalDeclarations.PipeObj(StartPipeIndex).Number, -StartPipeIndex)
					NegativePipeAdded = True   'A -PipeIndex has been added must be checked for an orientation problem.
				End If
				PipeDone(StartPipeIndex) = True 'Terminate the current pipe.
				' One closed pipe marks the whole leg as closed.
				If Not String.IsNullOrEmpty(GlobalDeclarations.PipeObj(StartPipeIndex).PipeClosedBy) Then .LegType = SolverLegObject.legtypeEnum.legtypeClosed
			End If
		End With

		LastJctIndex = StartJctIndex
		LastPipeIndex = StartPipeIndex

		Do

			'Get the index of the next junction.
			If LastPipeIndex > 0 Then
				NextJctIndex = GlobalDeclarations.PipeObj(LastPipeIndex).GetOtherJctIndex(LastJctIndex) 'Get the next junction.
			Else
				NextJctIndex = 0 'Start at the beginning.
			End If

			If NextJctIndex > 0 Then


				With GlobalDeclarations.JctObj(NextJctIndex)        'Get the pipe connected to this junction.
					SolverLegObj(LegIndex).AddJct(.Number, NextJctIndex, LastPipeIndex)
					JctDone(NextJctIndex) = True 'Terminate the current junction.
					If .JctType = GlobalEnums.NodeType.TPump And Pump_Mod.PumpCtrlState(NextJctIndex) <= 3 Then
						SolverLegObj(LegIndex).IsAPumpInLeg = True
					End If

					'See if this has only one unclosed pipe.  If so, then the leg is terminated.
					IsAnEndPoint = JctAtLegEndPoint(NextJctIndex, IncludeClosed)
					If Not IsAnEndPoint Then
						If .NumberOfPipes = 1 Then IsAnEndPoint = True
					End If
					If Not IsAnEndPoint Then
						JctPipeIndex = 0
						' Takes the first unvisited pipe other than the one just walked. Closed
						' pipes count only when IncludeClosed is set.
						For PipeCount = 1 To .NumberOfPipes     'Find the next unchecked pipe.
							IsGoingUpstream = False
							CheckPipeIndex = Junction_Mod.GetNthPipeIndex(NextJctIndex, PipeCount, IsGoingUpstream)
							If CheckPipeIndex <> LastPipeIndex And CheckPipeIndex > 0 Then
								If Not PipeDone(CheckPipeIndex) Then
									If GlobalDeclarations.PipeObj(CheckPipeIndex).PipeClosedBy = "" Or IncludeClosed Then
										JctPipeIndex = CheckPipeIndex
										Exit For
									End If
								End If
							End If
						Next PipeCount

						If JctPipeIndex = 0 Then
							IsAnEndPoint = True 'The next pipe has already been added to the leg and therefore the leg must end.
						Else

							If GlobalDeclarations.PipeObj(JctPipeIndex).UpstreamJctIndex = NextJctIndex Then
								SolverLegObj(LegIndex).AddPipe(GlobalDeclarations.PipeObj(JctPipeIndex).Number, JctPipeIndex)
							Else
								SolverLegObj(LegIndex).AddPipe(GlobalDeclarations.PipeObj(JctPipeIndex).Number, -JctPipeIndex)
								NegativePipeAdded = True
							End If
							PipeDone(JctPipeIndex) = True 'Terminate the current pipe.
							LastPipeIndex = JctPipeIndex
							If Not String.IsNullOrEmpty(GlobalDeclarations.PipeObj(JctPipeIndex).PipeClosedBy) Then SolverLegObj(LegIndex).LegType = SolverLegObject.legtypeEnum.legtypeClosed
						End If
					Else
						' At an end junction, only unvisited pipes that GetNthPipeIndex reports
						' with a negative index start new legs here. Other pipes are left for
						' other starts.
						For PipeCount = 1 To .NumberOfPipes     'Find the last pipe connecting to this junction.
							CheckPipeIndex = Junction_Mod.GetNthPipeIndex(NextJctIndex, PipeCount, True)
							If Math.Abs(CheckPipeIndex) <> LastPipeIndex Then  'So only the last pipe is skipped.
								If CheckPipeIndex < 0 Then  'This is for a junction that terminates this leg.
									CheckPipeIndex = Math.Abs(CheckPipeIndex)
									If Not PipeDone(CheckPipeIndex) Then
										If GlobalDeclarations.PipeObj(CheckPipeIndex).PipeClosedBy = "" Or IncludeClosed Then
											CreateLegsRecursive(NextJctIndex, CheckPipeIndex, PipeDone, JctDone, IncludeClosed, ReverseLegFlag)
										End If
									End If
								End If
							End If
						Next PipeCount
					End If
				End With
				LastJctIndex = NextJctIndex

			End If
		Loop While Not (IsAnEndPoint Or NextJctIndex = 0)

		'Make sure the leg is not oriented the wrong way (instead of at a negative reservoir/ blow down valve), swap the entrance and exit.
		'A leg is oriented in the wrong way if both ends have a tank, reservoir/blow down valve (negative), or relief/blow down valve open negative to atm.
		If Not ReverseThisLeg Then
			With SolverLegObj(LegIndex)
				If .NumPipes > 0 Then
					' If both end pipes run against their direction, the leg is reversed without
					' further checks.
					If .PipeIndexSigned(1) < 0 And .PipeIndexSigned(.NumPipes) < 0 Then
						ReverseThisLeg = True
					End If
					' A leg that starts against pipe direction is reversed when its first end
					' junction is a control valve, a pump, a discharge-to-atmosphere relief valve
					' not set as a flow condition, or a single-pipe flow-known junction on the
					' suction side.
					If .PipeIndexSigned(1) < 0 And Not ReverseThisLeg Then
						NextJctIndex = .JctIndexAtEndPoint(1)
						If NextJctIndex > 0 Then
							Select Case GlobalDeclarations.JctObj(NextJctIndex).JctType
								Case GlobalEnums.NodeType.TControlValve, GlobalEnums.NodeType.TPump
									ReverseThisLeg = True
								Case GlobalEnums.NodeType.TReliefSpecialBC
									If GlobalDeclarations.JctObj(NextJctIndex).JReliefValve.ValveType = GlobalEnums.ValveType.ValveTypeLiqDischargeToAtm And GlobalDeclarations.JctObj(NextJctIndex).SpecialCondition <> GlobalEnums.BoundaryCondition.Flow Then
										ReverseThisLeg = True
									End If
								Case GlobalEnums.NodeType.TFlowKnown
									If GlobalDeclarations.JctObj(NextJctIndex).JFlowKnown.Position = GlobalEnums.PosComp.PosCompSuc And GlobalDeclarations.JctObj(NextJctIndex).NumberOfPipes = 1 Then
										ReverseThisLeg = True
									End If
							End Select
						End If
					End If
					' The same test is applied to the junction at the far end.
					If .PipeIndexSigned(.NumPipes) < 0 And Not ReverseThisLeg Then
						NextJctIndex = .JctIndexAtEndPoint(2)
						If NextJctIndex > 0 Then
							Select Case GlobalDeclarations.JctObj(NextJctIndex).JctType
								Case GlobalEnums.NodeType.TControlValve, GlobalEnums.NodeType.TPump
									ReverseThisLeg = True
								Case GlobalEnums.NodeType.TReliefSpecialBC
									If GlobalDeclarations.JctObj(NextJctIndex).JReliefValve.ValveType = GlobalEnums.ValveType.ValveTypeLiqDischargeToAtm And GlobalDeclarations.JctObj(NextJctIndex).SpecialCondition <> GlobalEnums.BoundaryCondition.Flow Then
										ReverseThisLeg = True
									End If
								Case GlobalEnums.NodeType.TFlowKnown
									If GlobalDeclarations.JctObj(NextJctIndex).JFlowKnown.Position = GlobalEnums.PosComp.PosCompSuc And GlobalDeclarations.JctObj(NextJctIndex).NumberOfPipes = 1 Then
										ReverseThisLeg = True
									End If
							End Select
						End If
					End If
					' Any reversed pipe whose junction is a pump also forces a reversal. The
					' checks stop at the first reason found.
					If NegativePipeAdded And Not ReverseThisLeg Then
						For PipeCount = 1 To .NumPipes
							If .PipeIndexSigned(PipeCount) < 0 Then
								If .JctIndex(PipeCount) > 0 Then
									Select Case GlobalDeclarations.JctObj(.JctIndex(PipeCount)).JctType
										Case GlobalEnums.NodeType.TPump 'A pump at the end of a "closed" leg that is negaive (and has a negative control curve).
											ReverseThisLeg = True
									End Select
								End If
								If ReverseThisLeg Then Exit For
							End If
						Next PipeCount
					End If
				End If
			End With
		End If

		If ReverseThisLeg Then SolverLegObj(LegIndex).ReverseLeg()

	End Sub

	Private Sub DispGenOptWarnings(ByRef List1 As System.Windows.Forms.ListBox)

		'Purpose:   Display warning and messages to the user.
		Dim PipeIndex, JctIndex, JctCount As Integer
		Dim DeltaP As Single
		For JctCount = 1 To GlobalDeclarations.MaxJctIndex
			' Junctions are visited in row order through JctIndexFromRow, which must hold an entry
			' for each row up to MaxJctIndex.
			JctIndex = JctIndexFromRow(JctCount)
			If GlobalDeclarations.JctObj(JctIndex).JctType = GlobalEnums.NodeType.TCheckValve And GlobalDeclarations.JctObj(JctIndex).SpecialConditionSolver = GlobalDeclarations.TempPressSolverEnum.SolveBoth Then
				' Only the first connected pipe is checked. Negative flow there raises the
				' warning.
				PipeIndex = GlobalDeclarations.JctObj(JctIndex).PipeIndex(1)
				If PipeIndex > 0 Then
					If GlobalDeclarations.PipeObj(PipeIndex).OutputFlowPipe < 0 Then
						Dim SendString As List(Of String) = New List(Of String)
						SendString.Add(GlobalDeclarations.JctObj(JctIndex).NumberAndName(False, 1, False))
						GlobalDeclarations.MessageManager.addMessage(MessageMgr.messageTypeEnum.ChkValveNegPressure, SendString, GlobalDeclarations.JctObj(JctIndex).Number, False)
					End If
				End If
			ElseIf GlobalDeclarations.JctObj(JctIndex).JctType = GlobalEnums.NodeType.TReliefSpecialBC And GlobalDeclarations.JctObj(JctIndex).SpecialConditionSolver = GlobalDeclarations.TempPressSolverEnum.SolveBoth Then
				PipeIndex = GlobalDeclarations.JctObj(JctIndex).PipeIndex(1)
				If PipeIndex > 0 Then
					' Warns when the discharge stagnation pressure of the first pipe is at or
					' above the cracking pressure.
					If GlobalDeclarations.PipeObj(PipeIndex).OutputPressureStag(GlobalEnums.PosComp.PosCompDis) >= GlobalDeclarations.JctObj(JctIndex).JReliefValve.PrCrack Then
						Dim SendString As List(Of String) = New List(Of String)
						SendString.Add(GlobalDeclarations.JctObj(JctIndex).NumberAndName(False, 1, False))
						GlobalDeclarations.MessageManager.addMessage(MessageMgr.messageTypeEnum.ReliefValveUpstreamPressureAboveCracking, SendString, GlobalDeclarations.JctObj(JctIndex).Number, False)
					End If
				End If
			ElseIf GlobalDeclarations.JctObj(JctIndex).JctType = GlobalEnums.NodeType.TControlValve And GlobalDeclarations.JctObj(JctIndex).SpecialConditionSolver = GlobalDeclarations.TempPressSolverEnum.SolveBoth Then
				If GlobalDeclarations.JctObj(JctIndex).JControlValve.ValveType <> GlobalEnums.ValveType.ValveTypeDisChlkValve Then
					DeltaP = DP_Jct(JctIndex)
					' A negative drop means the valve added pressure. Drops at or below the value
					' returned by GetSpecialOutputFlags(0, True) are not reported.
					If DeltaP < 0 And DeltaP > Common_Mod.GetSpecialOutputFlags(0, True) Then
						Dim SendString As List(Of String) = New List(Of String)
						SendString.Add(GlobalDeclarations.JctObj(JctIndex).NumberAndName(False, 1, False))
						GlobalDeclarations.MessageManager.addMessage(MessageMgr.messageTypeEnum.CtrlValveAddedPressure, SendString, GlobalDeclarations.JctObj(JctIndex).Number, False)
					End If
				End If
			End If
		Next JctCount

	End Sub

End Module
