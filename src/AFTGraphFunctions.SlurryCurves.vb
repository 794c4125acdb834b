Partial Module AFTGraphFunctions

	''' <summary>
	''' Builds one pump curve, one slurry system curve and, if requested, a water system curve along
	''' the slurry flow path. It changes the shared junction and pipe objects while solving.
	''' Everything after End Try restores them, re-solves the model and reloads the stored output.
	''' </summary>
	Public Function BuildPvSSeries_Slurry_AllCurves(Instruction As AFTGraphInstruction_PumpvSystem) As List(Of AFTSeries)

		'---------------------------------------------------------------------
		' This function will build a series of one pump curve and a set of 
		' system curves for one slurry.
		' The function varies the system curve input flow over the curve range.
		' These results are then plotted for each point on the pump curve.
		'---------------------------------------------------------------------

		Dim Series As New List(Of AFTSeries)

		' init the disp and press vars.
		Dim TmpDblArr(MaxJctIndex) As Double
		Dim uIndexC As Integer, uIndexSys As Integer
		Dim uIndexPipeC As Integer, uIndexPipeSys As Integer

		' init the press vars.
		Dim PE_Begin_Pump As Double, PE_End_Pump As Double
		Dim InitialPressure As Single, FinalPressure As Single

		' The flow path must hold at least one junction and one pipe. The first and last entries
		' are the system ends.
		uIndexC = Instruction.SlurryFlowPath.JctIndices(0)
		uIndexSys = Instruction.SlurryFlowPath.JctIndices(Instruction.SlurryFlowPath.JctIndices.Count - 1)
		uIndexPipeC = Instruction.SlurryFlowPath.PipeIndices(0)
		uIndexPipeSys = Instruction.SlurryFlowPath.PipeIndices(Instruction.SlurryFlowPath.PipeIndices.Count - 1)

		'  GET THE PRESSURE AT THE BEGINNING AND END OF THE PUMP
		GetJctOutputVars(TmpDblArr, 36, "", uIndexC, False, -1, False, 3, True)
		PE_Begin_Pump = TmpDblArr(uIndexC)
		GetJctOutputVars(TmpDblArr, 51, "", uIndexSys, False, -1, False, 3, True)
		PE_End_Pump = TmpDblArr(uIndexSys)

		' We need to save the pump speed because the call to solve can modify it based on
		' the system flowrate results.
		Dim NumPumps As Integer = 0, NumVFDPumps As Integer = 0
		Dim VFDPumpSpeedDict As New Dictionary(Of Integer, Single)
		For Each i In Instruction.SlurryFlowPath.JctIndices
			With JctObj(i)
				If .JctType = 17 Then
					NumPumps += 1
					' Every type 17 junction gets a speed entry, and the pump-curve loop below
					' relies on it. A junction index listed twice on the path would make Add
					' throw.
					VFDPumpSpeedDict.Add(i, GetPumpSpeedLocal(i, False))
				ElseIf .JctType = 9 Then
					NumVFDPumps += 1
				End If
			End With
		Next

		' 0 means no flow-known junction was found. If several type 3 junctions are on the path,
		' the last one wins.
		Dim FlowJunctionIndex As Object = 0
		Dim FlowJCFlowKnownMdot As Single = 0
		For Each i In Instruction.SlurryFlowPath.JctIndices
			If JctObj(i).JctType = 3 Then
				FlowJunctionIndex = i
				FlowJCFlowKnownMdot = JctObj(i).JFlowKnown.Flow
			End If
		Next

		' Both ends fix pressure and nothing fixes flow, so the last junction is made to carry the
		' system-curve flow. This flag is cleared again after End Try.
		If FlowJunctionIndex = 0 Then
			If IsJctAPressTypeBoundary(uIndexC) And IsJctAPressTypeBoundary(uIndexSys) Then
				' If neither junction is a flow known type, set the flow in the last junction so the slurry
				' pipe flowrate is set to an estimated value. The flowrate will be over-written
				' in the system curve loop.
				JctObj(uIndexSys).SystemCurveIsFixedFlow = True
				JctObj(uIndexSys).SystemCurvePipeIndexWithFlow = Instruction.SlurryFlowPath.PipeIndices(Instruction.SlurryFlowPath.PipeIndices.Count - 1) ' Use last pipe to set the Flow at last junction.
			End If
		End If

		' build tempobjects so that we don't mess anything up
		Dim TempJctObj As New Dictionary(Of Integer, JunctionCommon)
		Dim TempPumpObj As New Dictionary(Of Integer, PumpConfig)
		For Each i In Instruction.SlurryFlowPath.JctIndices
			If JctObj(i).JctType = 17 Then
				TempJctObj.Add(i, New JunctionCommon)

				With TempJctObj(i)

					.InitializeJctType(17)

					.ThisIsATempObj = True
					.CopyMeFrom(JctObj(i), 5)

					TempPumpObj.Add(i, New PumpConfig)

					TempPumpObj(i) = .JPump.PumpConfig(.JPump.CurrentConfig)

				End With
			End If
		Next

		Dim TempFlowKnownObject As New Dictionary(Of Integer, JunctionCommon)
		For Each i In Instruction.SlurryFlowPath.JctIndices
			If JctObj(i).JctType = 9 Then
				TempFlowKnownObject.Add(i, New JunctionCommon)

				With TempFlowKnownObject(i)
					.InitializeJctType(9)

					.ThisIsATempObj = True
					.CopyMeFrom(JctObj(i), 5)

					JctObj(i).SpecialCondition = 2
				End With
			End If
		Next

		Dim Convert_FlowUnitsTo_lbm_s_Workvariable As Single

		Dim Slurry As SlurryInfo = Instruction.SlurryInfo
		With Slurry
			Select Case Instruction.SlurryFlowParamName
				Case "Mass Flowrate"
					Convert_FlowUnitsTo_lbm_s_Workvariable = Convert_To_lbm_s(Instruction.FlowUnits, -1)

				Case "Velocity"
					' Flow per unit velocity. Example: SlurryMdot 100 lbm/s at SlurryV 5 ft/s
					' gives 20 lbm/s per ft/s.
					Convert_FlowUnitsTo_lbm_s_Workvariable = Convert_to_FPS(Instruction.FlowUnits) * .SlurryMdot / .SlurryV

				Case "Volumetric Flowrate"
					' Example: 2 ft³/s at SlurryRho 62.4 lbm/ft³ gives 124.8 lbm/s. A param name
					' not listed leaves the factor at 0.
					Convert_FlowUnitsTo_lbm_s_Workvariable = Convert_To_CFS(Instruction.FlowUnits) * .SlurryRho

				Case "8V/D"
					Convert_FlowUnitsTo_lbm_s_Workvariable = 1 / Convert_To_seconds(Instruction.FlowUnits) * .SlurryMdot * .SlurryID / .SlurryV
			End Select
		End With

		Dim slurryDP As Single
		' Pressure per foot of slurry head. Dividing pump pressure rise by it gives feet, as the
		' "Head" cases below expect.
		slurryDP = Slurry.SlurryRho * ComponentData.SystemData.Gravity * 0.0069444438888889

		' Find the max or min flowrate.
		Dim qMin As Single = Instruction.FlowRange.Item2 * Convert_FlowUnitsTo_lbm_s_Workvariable
		Dim qMax As Single = Instruction.FlowRange.Item3 * Convert_FlowUnitsTo_lbm_s_Workvariable

		Dim qStep As Single = (qMax - qMin) / (Instruction.NumberOfPointsPerCurve - 1)
		' A zero lower bound is replaced by one step, so no point is solved at zero flow. Example:
		' 0 to 100 with 11 points gives a step of 10 and points 10, 19, 28 … 100.
		' NumberOfPointsPerCurve must be at least 2 or the step is not finite.
		If qMin = 0 Then qMin = qStep

		Dim SLurryLength As Single = 0.0
		For Each i In Instruction.SlurryFlowPath.PipeIndices
			SLurryLength = SLurryLength + PipeObj(i).LengthTotalFeet
		Next

		Dim StringMsg As String = "Generating slurry system curve:" & vbCrLf

		'shows in FormGraphCancel for one cycle only
		Graph.FormGraphCancel.DisplayStatus(StringMsg, True)

		' variables for handling water curve
		Dim PipeInfoForWaterCurve As New Dictionary(Of Integer, Tuple(Of Single, Single))

		' Any exception, including one from the solver, ends curve building. The series finished
		' so far are returned, and the restore steps after End Try still run.
		Try

			''''''''''''''  LOOP START  for SYSTEM & PUMP CURVES ''''''''''''''''
			' Create a collection of pump curve values 
			Dim dObj1 As New List(Of Single)
			Dim mObj1 As New List(Of Single)

			' Add the pump curve to the graph object.
			' Only builds a single pump curve.
			If Slurry.SlurryPumpsExistAllHaveCurves And Instruction.SlurryShowPumpCurve Then

				' We only handle one pump for the slurry curve if there are multiple pumps.
				Dim FirstPumpIndex As Integer
				' Takes the first key the dictionary yields. Only that pump's runout limits the
				' curve.
				For Each PumpIndex In TempPumpObj.Keys
					FirstPumpIndex = PumpIndex
					Exit For
				Next

				Dim FirstPumpConfig As PumpConfig = TempPumpObj(FirstPumpIndex)
				Dim FirstPumpJct As JunctionCommon = TempJctObj(FirstPumpIndex)
				Dim pMaxFlow As Single = -1

				If FirstPumpConfig.RunoutFlow > 0 Then
					If FirstPumpJct.JPump.FlowType = 0 Then
						pMaxFlow = FirstPumpConfig.RunoutFlow * Convert_To_CFS(FirstPumpJct.JPump.FlowUnits) * Slurry.SlurryRho
					Else
						pMaxFlow = FirstPumpConfig.RunoutFlow * Convert_To_lbm_s(FirstPumpJct.JPump.FlowUnits, -1)
					End If
				End If

				' Runout flow scales with speed and impeller ratio. Example: 200 lbm/s at speed
				' 0.9 and ratio 1 gives 180 lbm/s. A speed of exactly 1 falls back to the saved
				' VFD speed.
				If pMaxFlow > 0 Then
					' FORMULA V9 (26-b)
					If JctObj(FirstPumpIndex).JPump.Speed <> 1.0 Then
						pMaxFlow = pMaxFlow * JctObj(FirstPumpIndex).JPump.Speed * JctObj(FirstPumpIndex).JPump.ImpellerRatio
					Else
						pMaxFlow = pMaxFlow * VFDPumpSpeedDict(FirstPumpIndex) * JctObj(FirstPumpIndex).JPump.ImpellerRatio
					End If
				End If

				Dim SaveHt As Single = 0
				' Loop and build the pump curve.
				Dim MdotOnPumpCurve As Single
				Dim x As Single
				Dim y As Single

				For i = 1 To Instruction.NumberOfPointsPerCurve
					' Note: qMin and qMax are in lbm/s
					MdotOnPumpCurve = (i - 1) / (Instruction.NumberOfPointsPerCurve - 1) * (qMax - qMin) + qMin

					Dim WaterHead As Single = 0
					' Loop across all pumps
					For Each PumpIndex In Instruction.SlurryFlowPath.JctIndices

						If JctObj(PumpIndex).JctType = 17 Then

							' Heads of all type 17 pumps on the path are summed as pumps in
							' series. A negative head at high flow counts as zero.
							Dim PumpHead As Single = PumpDP(PumpIndex, MdotOnPumpCurve, True, False, VFDPumpSpeedDict(PumpIndex), False, False)
							If PumpHead < 0 Then PumpHead = 0
							WaterHead += PumpHead

						End If

					Next

					Select Case Instruction.SlurryPressureParamName
						Case "Head Total", "Head Frictional"
							WaterHead = WaterHead / slurryDP * GetConversionFactor(0, "Feet", Instruction.PressureUnits)

						Case "Pressure Total", "Pressure Frictional"
							WaterHead = WaterHead * Convert_From_psid(Instruction.PressureUnits)

						Case "Tau"
							WaterHead = WaterHead / slurryDP /
								SLurryLength * Slurry.SlurryID *
								Slurry.SlurryRho * 0.0069444438888889 / 4 * ConvertPressure(1, "", Instruction.PressureUnits, -1)

						Case "Im"
							WaterHead = WaterHead / slurryDP / SLurryLength *
								PipeObj(uIndexPipeC).SLROutput_Sm *
										Convert_From_FtPerFt(Instruction.PressureUnits)

						Case "Jm"
							WaterHead = WaterHead / slurryDP / SLurryLength *
										Convert_From_FtPerFt(Instruction.PressureUnits)

						Case "SEC"
							Call WriteLog()
					End Select


					'Adjust the data so it is saved correctly
					If MdotOnPumpCurve <= pMaxFlow Or pMaxFlow <= 0 Then
						x = MdotOnPumpCurve / Convert_FlowUnitsTo_lbm_s_Workvariable
						y = WaterHead

						dObj1.Add(x)
						mObj1.Add(y)
					Else

						' Beyond the runout flowrate the last point is repeated.
						dObj1.Add(x)
						mObj1.Add(y)

					End If

					SaveHt = CommonNumbers.Maximum(WaterHead, SaveHt)
				Next

				' add the pump series
				Series.Add(New AFTSeries(LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, "Pump Curve", "", "", "", "", "", ""), dObj1, mObj1, Nothing, GraphTypeEnum.PumpVsSystemCurve, 1))
				dObj1.Clear()
				mObj1.Clear()
			End If

			' Applied to the live pumps only after the pump curve is built. The state before this
			' is restored from TempJctObj.
			For Each PumpIndex In Instruction.SlurryFlowPath.JctIndices
				If JctObj(PumpIndex).JctType = 17 Then
					JctObj(PumpIndex).SpecialCondition = 2
				End If
			Next


			' IF FLOW THROUGH A JUNCTION IS SET, CONVERT THE FLOW RANGE TO ITS UNITS
			If FlowJunctionIndex > 0 Then

				' FORMULA V9 (2-3a), (2-3b), (2-3c), (2-3d)
				Select Case JctObj(FlowJunctionIndex).JFlowKnown.FlowType
					Case 1
						qMin *= Convert_from_lbm_s(JctObj(FlowJunctionIndex).JFlowKnown.FlowUnits, -1, -1, -1)
						qMax *= Convert_from_lbm_s(JctObj(FlowJunctionIndex).JFlowKnown.FlowUnits, -1, -1, -1)

					Case 0
						qMin = qMin / Slurry.SlurryRho * Convert_From_CFS(JctObj(FlowJunctionIndex).JFlowKnown.FlowUnits)
						qMax = qMax / Slurry.SlurryRho * Convert_From_CFS(JctObj(FlowJunctionIndex).JFlowKnown.FlowUnits)

				End Select
			End If

			' Recompute for other inputs
			qStep = (qMax - qMin) / (Instruction.NumberOfPointsPerCurve - 1)
			If qMin = 0 Then qMin = qStep

			' First time through the loop does the slurry curve. 
			' Vars are set to redraw the water curve.
			For iSlurryWaterLoopCounter = 0 To 1

				For i = 1 To Instruction.NumberOfPointsPerCurve

					' Find the flowrate for the system curve
					Dim MdotSysCurve As Single = (i - 1) / (Instruction.NumberOfPointsPerCurve - 1) * (qMax - qMin) + qMin

					Dim SolverMsg As String = " System Curve, Plot Point # = " & ToSTR(i) & ", Flow = " & ToSTR(MdotSysCurve) & " " & GetCustomDisplayUnit(Instruction.FlowUnits)

					If FlowJunctionIndex > 0 Then
						If iSlurryWaterLoopCounter = 0 Then
							' The slurry pass divides by SlurryFlowMultiplier. The water pass uses
							' the flow unscaled.
							JctObj(FlowJunctionIndex).JFlowKnown.Flow = MdotSysCurve / JctObj(FlowJunctionIndex).JFlowKnown.SlurryFlowMultiplier
						Else
							' Use water-only flowrate for the water curve
							JctObj(FlowJunctionIndex).JFlowKnown.Flow = MdotSysCurve
						End If
					Else
						' Set the last junction system curve flowrate
						JctObj(uIndexSys).SystemCurveMdot = MdotSysCurve
					End If

					Dim Cancel As Boolean = False
					Graph.FormGraphCancel.DisplayStatus(StringMsg & " Point " & ToSTR(i) & " of " & ToSTR(Instruction.NumberOfPointsPerCurve) &
												  ", Flow = " & ToSTR(MdotSysCurve) & " " & Instruction.FlowUnits & " .", True)
					' Lets the cancel button be processed between solves.
					Application.DoEvents()

					If Graph.FormGraphCancel.DisplayStatusCancel Then
						Cancel = True
						' Exit Try skips any remaining curves but not the restore code after End
						' Try. The curve being built when cancel is pressed is not added.
						Exit Try
					End If

					' Run the system for the plot point flowrate
					RunSolver(runsolverEnum.runsolverGraph, Cancel, SolverMsg)
					' A solver cancel leaves only the point loop. The partly filled curve is still
					' added as a series below, and the water pass can still run.
					If Cancel Then
						Exit For
					End If

					' GET THE PRESSURE AT THE BEGINNING AND END OF THE SYSTEM.
					GetJctOutputVars(TmpDblArr, 9, "", uIndexC, False, -1, False, 3, True)
					InitialPressure = TmpDblArr(uIndexC)
					GetJctOutputVars(TmpDblArr, 10, "", uIndexSys, False, -1, False, 3, True)
					FinalPressure = TmpDblArr(uIndexSys)

					' Compute the total difference in press/head between the system ends
					Dim PressureDifference As Single
					Select Case Instruction.SlurryPressureParamName
						' The "Total" cases add the end-to-end term captured before the loop. The
						' frictional cases use only the solved difference.
						Case "Head Total"
							PressureDifference = (InitialPressure - FinalPressure _
								+ PE_End_Pump - PE_Begin_Pump) * GetConversionFactor(0, "Feet", Instruction.PressureUnits)

						Case "Pressure Total"
							PressureDifference = (InitialPressure - FinalPressure _
								+ PE_End_Pump - PE_Begin_Pump) *
								Slurry.SlurryRho * ComponentData.SystemData.Gravity * 0.0069444438888889 * Convert_From_psid(Instruction.PressureUnits)

						Case "Head Frictional"
							PressureDifference = (InitialPressure - FinalPressure) * GetConversionFactor(0, "Feet", Instruction.PressureUnits)

						Case "Im"
							' The slurry pass scales by Sm and the water pass by Sf.
							If iSlurryWaterLoopCounter = 0 Then
								PressureDifference = (InitialPressure - FinalPressure) /
									SLurryLength *
									PipeObj(uIndexPipeC).SLROutput_Sm * Convert_From_FtPerFt(Instruction.PressureUnits)

							Else
								PressureDifference = (InitialPressure - FinalPressure) /
									SLurryLength *
									PipeObj(uIndexPipeC).SLROutput_Sf * Convert_From_FtPerFt(Instruction.PressureUnits)

							End If

						Case "Jm"
							PressureDifference = (InitialPressure - FinalPressure) / SLurryLength * Convert_From_FtPerFt(Instruction.PressureUnits)


						Case "Pressure Frictional"
							PressureDifference = (InitialPressure - FinalPressure) * Slurry.SlurryRho * ComponentData.SystemData.Gravity * 0.0069444438888889 * Convert_From_psid(Instruction.PressureUnits)

						Case "SEC"
							PressureDifference = (InitialPressure - FinalPressure) / SLurryLength * PipeObj(uIndexPipeC).SLROutput_Sm
							PressureDifference = PressureDifference / Slurry.SlurrySs / Slurry.SlurryCvd * Convert_From_DecimalSEC(Instruction.PressureUnits)

						Case "Tau"
							PressureDifference = (InitialPressure - FinalPressure) /
								SLurryLength *
								Slurry.SlurryID * Slurry.SlurryRho * 0.0069444438888889 / 4 * ConvertPressure(1, "", Instruction.PressureUnits, -1)
					End Select


					' Converts the x value back to the instruction's flow units, through lbm/s
					' when a flow junction set it.
					If FlowJunctionIndex > 0 Then

						' FORMULA V9 (3-1a), (3-1b), (3-1c), (3-1d)
						Select Case JctObj(FlowJunctionIndex).JFlowKnown.FlowType

							Case 1
								MdotSysCurve = MdotSysCurve * Convert_To_lbm_s(JctObj(FlowJunctionIndex).JFlowKnown.FlowUnits, -1) / Convert_FlowUnitsTo_lbm_s_Workvariable
							Case 0
								MdotSysCurve = MdotSysCurve * Convert_To_CFS(JctObj(FlowJunctionIndex).JFlowKnown.FlowUnits) * Slurry.SlurryRho / Convert_FlowUnitsTo_lbm_s_Workvariable
						End Select
					Else
						MdotSysCurve /= Convert_FlowUnitsTo_lbm_s_Workvariable
					End If

					' Add the points to the collection
					' The first time through the loop does the slurry curve. 
					' Second time does the water.
					dObj1.Add(MdotSysCurve)
					mObj1.Add(PressureDifference)


				Next ' Looping for number of points


				If iSlurryWaterLoopCounter = 0 Then
					' Add the slurry to graph object.
					Series.Add(New AFTSeries(LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, "System Curve", "", "", "", "", "", ""), dObj1, mObj1, Nothing, GraphTypeEnum.PumpVsSystemCurve, 1))

				Else
					' Add the all-water system curve, if present, to the graph object
					Series.Add(New AFTSeries(LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, "Water System Curve", "", "", "", "", "", ""), dObj1, mObj1, Nothing, GraphTypeEnum.PumpVsSystemCurve, 1))

				End If

				If Instruction.SlurryShowWaterCurve Then
					If iSlurryWaterLoopCounter = 0 Then
						' Prepare the variables to run the water curve.

						dObj1.Clear()
						mObj1.Clear()

						'' Disable access to the slurry form before building the water curve given changes to the solver.
						FORMMDI.SlurryModulesAccess = slurrymodulesAccessEnum.slurrymodulesDisable

						' Save pipe properties for water curve
						For iPipe = 1 To MaxPipeIndex
							' The original density and viscosity are saved per pipe, from 1 to
							' MaxPipeIndex, and written back after End Try.
							PipeInfoForWaterCurve.Add(iPipe, Tuple.Create(Of Single, Single)(PipeObj(iPipe).rho, PipeObj(iPipe).mu))

							' Change the pipe density, viscosity
							If ComponentData.SystemData.VariableProperties = 1 Then ' yes
								PipeObj(iPipe).rho = CType(ComponentData.SystemData.ProjectFluid(PipeObj(iPipe).FluidIndex).DensityPureFluid * 0.06242796548856326, Single)
								PipeObj(iPipe).mu = CType(ComponentData.SystemData.ProjectFluid(PipeObj(iPipe).FluidIndex).ViscosityPureFluid * 0.6719690688969898, Single)
							Else
								' Assigns fluid in series. No fluids exist with more than a single location.
								PipeObj(iPipe).rho = CType(ComponentData.SystemData.ProjectFluid(1).DensityPureFluid * 0.06242796548856326, Single)
								PipeObj(iPipe).mu = CType(ComponentData.SystemData.ProjectFluid(1).ViscosityPureFluid * 0.6719690688969898, Single)
							End If
						Next iPipe

						With Slurry
							' Save the density/viscosity and then the flowrate in short-hand notation.
							.SlurryRho = PipeObj(uIndexPipeC).rho
							.SlurryMdot = Math.Abs(PipeObj(uIndexPipeC).OutputFlowPipe)
							.SlurryQ = .SlurryMdot / .SlurryRho
							.SlurryV = .SlurryQ / PipeObj(uIndexPipeC).Area(diaChangeEnum.diaSolverReduced)
							.SlurrySs = PipeObj(uIndexPipeC).SLROutput_Ss
							.SlurryCvd = PipeObj(uIndexPipeC).SLROutput_Cvd

							' * REBUILD THE FLOW CONVERSION BECAUSE THE DENSITY, VISCOSITY HAVE CHANGED
							Select Case Instruction.SlurryFlowParamName
								Case "Mass Flowrate"
									Convert_FlowUnitsTo_lbm_s_Workvariable = Convert_To_lbm_s(Instruction.FlowUnits, -1)

								Case "Velocity"
									Convert_FlowUnitsTo_lbm_s_Workvariable = Convert_to_FPS(Instruction.FlowUnits) * .SlurryMdot / .SlurryV

								Case "Volumetric Flowrate"
									Convert_FlowUnitsTo_lbm_s_Workvariable = Convert_To_CFS(Instruction.FlowUnits) * .SlurryRho

								Case "8V/D"
									Convert_FlowUnitsTo_lbm_s_Workvariable = 1 / Convert_To_seconds(Instruction.FlowUnits) * .SlurryMdot * .SlurryID / .SlurryV

							End Select
						End With

						' RECALC THE slurryDP with the density of water
						slurryDP = Slurry.SlurryRho * ComponentData.SystemData.Gravity * 0.0069444438888889

						' Find the max or min flowrate.
						qMin = Instruction.FlowRange.Item2 * Convert_FlowUnitsTo_lbm_s_Workvariable
						qMax = Instruction.FlowRange.Item3 * Convert_FlowUnitsTo_lbm_s_Workvariable

						If FlowJunctionIndex > 0 Then

							' FORMULA V9 (2-3a), (2-3b), (2-3c), (2-3d)
							Select Case JctObj(FlowJunctionIndex).JFlowKnown.FlowType
								Case 1
									qMin *= Convert_from_lbm_s(JctObj(FlowJunctionIndex).JFlowKnown.FlowUnits, -1, -1, -1)
									qMax *= Convert_from_lbm_s(JctObj(FlowJunctionIndex).JFlowKnown.FlowUnits, -1, -1, -1)

								Case 0
									qMin = qMin / Slurry.SlurryRho * Convert_From_CFS(JctObj(FlowJunctionIndex).JFlowKnown.FlowUnits)
									qMax = qMax / Slurry.SlurryRho * Convert_From_CFS(JctObj(FlowJunctionIndex).JFlowKnown.FlowUnits)

							End Select
						End If

						qStep = (qMax - qMin) / (Instruction.NumberOfPointsPerCurve - 1)
						If qMin = 0 Then qMin = qStep

					End If

					' If unselected, the water curve will not be drawn
				Else

					Exit For

				End If
			Next


			' This message should be displayed while waiting for the data to be drawn on the chart or plot.
			StringMsg = "Curve data has been generated. Please wait for data to be displayed. "
			Graph.FormGraphCancel.DisplayStatus(StringMsg, True)

		Catch ex As Exception
		End Try
		''''''''''''''  LOOP END  for SYSTEM & PUMP CURVES ''''''''''''''''

		If Instruction.SlurryShowWaterCurve Then

			FORMMDI.SlurryModulesAccess = slurrymodulesAccessEnum.slurrymodulesSettling

			' reset the pipe densities and viscosities
			If PipeInfoForWaterCurve.Count > 0 Then
				For iPipe = 1 To MaxPipeIndex
					PipeObj(iPipe).rho = PipeInfoForWaterCurve(iPipe).Item1
					PipeObj(iPipe).mu = PipeInfoForWaterCurve(iPipe).Item2
				Next
			End If

		End If

		' restore the temporary objects to the regular ones.
		For Each TempObjIdx In Instruction.SlurryFlowPath.JctIndices
			If TempJctObj.ContainsKey(TempObjIdx) Then
				JctObj(TempObjIdx).CopyMeFrom(TempJctObj(TempObjIdx), 5)
			ElseIf TempFlowKnownObject.ContainsKey(TempObjIdx) Then
				JctObj(TempObjIdx).CopyMeFrom(TempFlowKnownObject(TempObjIdx), 5)
			End If
		Next

		' restore the original flow of the flow junction
		If FlowJunctionIndex > 0 Then
			JctObj(FlowJunctionIndex).JFlowKnown.Flow = FlowJCFlowKnownMdot
		End If
		JctObj(uIndexSys).SystemCurveIsFixedFlow = False
		SolverError = SolverErrorEnum.NO_ERRORS
		' The model is re-solved and the stored output reloaded so the results shown are the
		' model's own, not those of the last graph point.
		RunSolver(CType(3, runsolverEnum), False, "")
		' set back to get the original output 
		ComponentData.ScenarioMgr.UnarchiveOutput(1, False)
		SortOutputByTag()

		Graph.FormGraphCancel.DisplayStatus("", True)
		Return Series

	End Function
End Module
