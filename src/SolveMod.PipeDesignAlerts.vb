' Checks pipe design-alert limits against solver results, reports the limits that are crossed to
' the message manager and highlights the offending cells in the output grids. DispPipeDesignAlerts
' walks pipes in output-row order, then each pipe's alert sets, then each set's parameters, then
' each calculated output a parameter maps to. It reads each value from steady, slurry or transient
' (XTS) results. A setup pass (SetupOutput True) builds messages and, for XTS, scans the whole
' time history, while a pass with SetupOutput False only recolours current-value cells.
' DispWHDesignAlerts hands all reporting to the design alert manager in one call.
#Region " Imports "

Imports System.Math
Imports System.IO
Imports Microsoft.VisualBasic
Imports System.Runtime.Serialization.Formatters.Binary
Imports DevExpress.XtraSpreadsheet.Commands.Internal
Imports C1.Win.C1Ribbon.Office2007ColorTables
Imports DevExpress.XtraEditors.Mask.Design
Imports DevExpress.XtraEditors
Imports DevExpress.Spreadsheet
Imports System.Linq
Imports System.Security.Cryptography
Imports DevExpress.XtraRichEdit.Model
Imports DevExpress.Data.Mask
Imports C1.C1Excel
Imports C1.Win.C1FlexGrid

#End Region

Partial Module SolveMod

#Region " PipeIndexFromRow "

	' Array holding row location vs. object array index for pipes
	' (used in grid enter and leave area of pipe input form)

#End Region

#Region " LocalDeclarations "

#End Region


#Region " DispPipeDesignAlerts "

	''' <summary>
	''' SetupOutput selects the setup pass that writes messages and finds extremes over all time
	''' steps; TimeStep is passed to GetPipeOutputVars to read the XTS value for one step, with -1
	''' as the default.
	''' </summary>
	Private Sub DispPipeDesignAlerts(Optional ByRef SetupOutput As Boolean = True, Optional ByRef TimeStep As Integer = -1)

		' SetAlertFlag is assigned only inside the SetupOutput block, so on a call with
		' SetupOutput False it keeps its initial False, and the message and transient-grid steps
		' that test it are skipped.
		Dim DesignAlertSetIndex, j, PipeIndex, TestOutputParam, NumPipeDAs,
				k, NumSecCalcOutputs, SecCalcOutput, AlertParamObjClass As Integer

		Dim TestOutputVal, MaxOutputVal, MinOutputVal, AlertPressure() As Double
		Dim OutputSuffix, OutputUnits, MaxTimeString, MinTimeString As String

		Dim AlertFlag, NeedOutputs, PumpOutputSet, AlertsEnabled, SetAlertFlag, TripFlag, SteadyFlag, PipeOutputSet, TimeAlertFlag As Boolean

		Dim TransType As transFilePipeEnum
		Dim ObjectVars(GlobalDeclarations.MaxPipeIndex) As Integer
		Dim MaxMinFlag As MaxMinEnum
		Dim PipeOutputNum, TransGridRow, MaxTimeNum, TempInteger As Integer
		Dim OutVals(1) As Double
		Dim MessageAlertType As MessageMgr.messageTypeEnum

		Dim pComment, pMessage, pOutputString As String

		' pComment and pMessage become the inlet and outlet suffixes appended to the pipe name in
		' messages, picked later by AlertParamObjClass.
		pComment = " " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Inlet", "", "", "", "", "", "") ' "Inlet"
		pMessage = " " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Outlet", "", "", "", "", "", "") ' "Outlet"
		pOutputString = ""
		AlertsEnabled = True
		PipeOutputSet = False

		' ObjectVars is filled with all pipes and, with NumPipeDAs, is consumed only by
		' GetSlurryOutputVars in the steady slurry case.
		NumPipeDAs = GlobalDeclarations.MaxPipeIndex
		FillPipeArray(ObjSelectEnum.ObjSelectAll, ObjectVars, NumPipeDAs, False, -1)

		' For transient WH runs that read live results and have no solver error, the transient
		' output file is opened first; if it fails to open, the sub returns before any alert is
		' checked.
		If Not UseOutputFileOnly AndAlso FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH And TransientSolverError = SolverErrorEnum.NO_ERRORS Then
			' If during this step, no error has yet been found by the Solver,
			' then open the output file.

			TransOutFile.OpenFile(False, -1, False, False)
			If Not (TransOutFile.FileIsOpen) Then
				Exit Sub
			End If
		End If

		' Iterating by output row rather than object index makes messages come out in the same
		' order as the pipe rows on screen.
		For PipeIndexCtr = 1 To GlobalDeclarations.MaxPipeIndex


			PipeIndex = PipeIndexFromRow(PipeIndexCtr)

			If GlobalDeclarations.PipeObj(PipeIndex).NumDesignAlerts > 0 Then
				' The array is resized so that index PipeIndex exists, because the output getters
				' write the pipe's value into AlertPressure(PipeIndex). ReDim also discards
				' whatever an earlier pipe left there.
				ReDim AlertPressure(PipeIndex)
			End If

			For PipeDesignAlertCtr = 1 To GlobalDeclarations.PipeObj(PipeIndex).NumDesignAlerts
				' Each pipe stores set IDs; these are mapped to a position in DesignAlertSet
				' before that set's parameters are read.
				DesignAlertSetIndex = ComponentData.DesignAlertMgr.GetDAIndexFromSetID(GlobalDeclarations.PipeObj(PipeIndex).DesignAlertSetID(PipeDesignAlertCtr))

				For DAParamCount = 1 To ComponentData.DesignAlertMgr.DesignAlertSet(DesignAlertSetIndex).NumDesignAlertParams

					' These are reset for every alert parameter so that values from the previous
					' parameter cannot leak into it.
					TestOutputParam = 0
					TransType = 0
					NeedOutputs = False
					PumpOutputSet = False

					With ComponentData.DesignAlertMgr.DesignAlertSet(DesignAlertSetIndex).DesignAlertParam(DAParamCount)
						MaxMinFlag = .MinMax
						TripFlag = False
						SteadyFlag = False


						' The call with index 0 returns how many calculated outputs this alert
						' parameter maps to, in NumSecCalcOutputs. When that count is 0, the k
						' loop does not run and the parameter is never tested.
						ComponentData.DesignAlertMgr.GetCalcOutputParamIDFromAlertParam(ComponentData.objtypesEnum.objtypePipe,
								.Parameter, 0, MaxMinFlag, NumSecCalcOutputs, TestOutputParam, AlertParamObjClass, TransType)

						For k = 1 To NumSecCalcOutputs
							' Each secondary call puts its count into SecCalcOutput, which leaves
							' NumSecCalcOutputs unchanged. It overwrites TestOutputParam,
							' AlertParamObjClass and TransType for output k.
							ComponentData.DesignAlertMgr.GetCalcOutputParamIDFromAlertParam(ComponentData.objtypesEnum.objtypePipe,
									.Parameter, k, MaxMinFlag, SecCalcOutput, TestOutputParam, AlertParamObjClass, TransType)


							Select Case .Parameter

								' PipeOutputSet is only set after a message for output 8 or 9 has
								' been added and is never cleared inside the loops. Once set, it
								' suppresses the message for the third output of parameter 10 on
								' any later pipe. SteadyFlag then stays set for the remaining
								' outputs of this parameter.
								Case 10
									If PipeOutputSet And (k = 3) Then
										SteadyFlag = True
									End If
								' TripFlag depends only on the downstream junction type, so when
								' it is set it skips every output of this parameter for this pipe.
								Case 151
									If Not (GlobalDeclarations.JctObj(GlobalDeclarations.PipeObj(PipeIndex).DownstreamJctIndex).JctType = 2) Then
										TripFlag = True
									End If
							End Select


							' Class 1 gets the inlet suffix and class 2 the outlet suffix; any
							' other class gets pOutputString.
							Select Case AlertParamObjClass
								Case 1
									OutputSuffix = pComment
								Case 2
									OutputSuffix = pMessage
								Case Else
									OutputSuffix = pOutputString
							End Select

							' A TestOutputParam of 0 means there is no output to test, so the
							' whole check, message and colouring block is skipped.
							If TestOutputParam <> 0 And Not TripFlag Then
								OutputUnits = .Units
								Select Case GlobalDeclarations.FORMMDI.AnalysisType
									Case analysisTypeEnum.analysisTypeSteady

										' The sign selects the source: a nonnegative ID is a pipe
										' output, a negative ID is a slurry output whose magnitude
										' is the slurry parameter ID.
										If TestOutputParam >= 0 Then
											GetPipeOutputVars(AlertPressure, TestOutputParam, OutputUnits, PipeIndex, False, True, -1, UseOutputFileOnly)
										Else
											GetSlurryOutputVars(NumPipeDAs, ObjectVars, AlertPressure, System.Math.Abs(TestOutputParam), OutputUnits, PipeIndex, True, -1, UseOutputFileOnly)
										End If

										TestOutputVal = AlertPressure(PipeIndex)
										' A steady run has a single value, so the setup-pass
										' extremes are set to that value and the message test
										' below reduces to the current-value test.
										MaxOutputVal = TestOutputVal
										MinOutputVal = TestOutputVal
									Case analysisTypeEnum.analysisTypeTransientXTS

										' Only the extreme that matches MaxMinFlag is updated, so
										' the other one may still hold a value from an earlier
										' parameter; the comparisons below read only the matching
										' one.
										If SetupOutput Then
											' Need to setup variables to track max/min over all time steps
											Call GetPipeOutputVarsTimeRangeSinglePipe(OutVals, MaxTimeNum, TestOutputParam, OutputUnits, PipeIndex, False, True)
											Select Case MaxMinFlag
												Case MaxMinEnum.MinFlag
													' Find the minimum value over all time steps
													Call FindMaxMinLimitInArrayD(OutVals, MaxTimeNum, 0,
																		 MaxMinEnum.MinFlag, MinOutputVal, TempInteger,
																		  1, MinTimeString, True, .Value)
												Case MaxMinEnum.MaxFlag
													' Find the maximum value over all time steps
													Call FindMaxMinLimitInArrayD(OutVals, MaxTimeNum, 0, MaxMinEnum.MaxFlag,
												  MaxOutputVal, TempInteger,
														   1, MaxTimeString, True, .Value)
											End Select
										End If

										' Get current outputs and extract current time output value
										Call GetPipeOutputVars(AlertPressure, TestOutputParam,
														   OutputUnits, PipeIndex, False, True, TimeStep, True)
										TestOutputVal = AlertPressure(PipeIndex)
								End Select

								' The current value is checked against the limit and must exceed
								' GetSpecialOutputFlags(0, True). For example, with a Min limit of
								' 20, a value of 15 alerts and a value of 25 does not.
								AlertFlag = False
								Select Case MaxMinFlag
									Case MaxMinEnum.MinFlag
										If TestOutputVal < .Value And TestOutputVal > GetSpecialOutputFlags(0, True) Then
											AlertFlag = True
										End If
									Case MaxMinEnum.MaxFlag
										If TestOutputVal > .Value And TestOutputVal > GetSpecialOutputFlags(0, True) Then
											AlertFlag = True
										End If
								End Select

								If SetupOutput Then
									SetAlertFlag = False
									Dim OutputStrings As New List(Of String)
									Dim SetOutputComma As Boolean = False

									' The message arguments go in this order: the output name, the
									' limit (with display units when .Units exists), and the pipe
									' number and name plus the suffix. XTS runs then add the time
									' of the extreme in parentheses.
									Select Case MaxMinFlag
										Case MaxMinEnum.MinFlag
											If MinOutputVal < .Value And MinOutputVal > GetSpecialOutputFlags(0, True) Then

												If GlobalDeclarations.FORMMDI.AnalysisType = GlobalDeclarations.analysisTypeEnum.analysisTypeTransientWH Then
													' Nonnegative parameters, and all parameters when
													' slurry mode is off, take their name and unit type
													' from PipeOutputParams. Otherwise,
													' SlurryOutputParams is indexed by the absolute
													' parameter value.
													If .Parameter >= 0 Or SlurryMode() = slurrymodeEnum.slurrymodeNone Then
														OutputStrings.Add(StripAvg(PipeOutputParams(CInt(.Parameter)).OutputCtrlName))
														If CommonStrings.UnitsExist(.Units) Then
															OutputStrings.Add(StripAvg(ToSTR(.Value) & " " & GetCustomDisplayUnit(PipeOutputParams(CInt(.Parameter)).UnitType, .Units)))
														Else
															OutputStrings.Add(StripAvg(ToSTR(.Value)))
														End If
														OutputStrings.Add(PipeObj(PipeIndex).NumberAndName(False, 1, True) & OutputSuffix)
													Else
														OutputStrings.Add(StripAvg(SlurryOutputParams(Abs(.Parameter)).OutputCtrlName))
														If CommonStrings.UnitsExist(.Units) Then
															OutputStrings.Add(StripAvg(ToSTR(.Value) & " " & GetCustomDisplayUnit(SlurryOutputParams(Abs(.Parameter)).UnitType, .Units)))
														Else
															OutputStrings.Add(StripAvg(ToSTR(.Value)))
														End If
														OutputStrings.Add(PipeObj(PipeIndex).NumberAndName(False, 1, True) & OutputSuffix)
													End If
													MessageAlertType = MessageMgr.messageTypeEnum.DAPipeMinSteady
												Else
													If .Parameter >= 0 Or SlurryMode() = slurrymodeEnum.slurrymodeNone Then

														OutputStrings.Add(StripAvg(PipeOutputParams(CInt(.Parameter)).OutputCtrlName))
														If CommonStrings.UnitsExist(.Units) Then
															OutputStrings.Add(StripAvg(ToSTR(.Value) & " " & GetCustomDisplayUnit(PipeOutputParams(CInt(.Parameter)).UnitType, .Units)))
														Else
															OutputStrings.Add(StripAvg(ToSTR(.Value)))
														End If
														OutputStrings.Add(PipeObj(PipeIndex).NumberAndName(False, 1, True) & OutputSuffix)


													Else
														OutputStrings.Add(StripAvg(SlurryOutputParams(Abs(.Parameter)).OutputCtrlName))
														If CommonStrings.UnitsExist(.Units) Then
															OutputStrings.Add(StripAvg(ToSTR(.Value) & " " & GetCustomDisplayUnit(SlurryOutputParams(Abs(.Parameter)).UnitType, .Units)))
														Else
															OutputStrings.Add(StripAvg(ToSTR(.Value)))
														End If
														OutputStrings.Add(PipeObj(PipeIndex).NumberAndName(False, 1, True) & OutputSuffix)
													End If
													MessageAlertType = MessageMgr.messageTypeEnum.DAPipeMin
												End If

												' Only XTS runs have a time of the extreme, and
												' SetOutputComma is passed through to addMessage
												' along with it.
												If GlobalDeclarations.FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
													OutputStrings.Add(AddParen(MinTimeString & " " & GetCustomDisplayUnit(24, OutputData.TimeFormat), False))
													SetOutputComma = True
												End If
												SetAlertFlag = True
											End If
										Case MaxMinEnum.MaxFlag
											' For a Max limit of 100, an XTS history peaking at
											' 120 raises a message even if the current step is
											' below 100, because MaxOutputVal, not TestOutputVal,
											' is tested here.
											If MaxOutputVal > .Value And MaxOutputVal > GetSpecialOutputFlags(0, True) Then
												If GlobalDeclarations.FORMMDI.AnalysisType = GlobalDeclarations.analysisTypeEnum.analysisTypeTransientWH Then
													If .Parameter >= 0 Or SlurryMode() = slurrymodeEnum.slurrymodeNone Then

														OutputStrings.Add(StripAvg(PipeOutputParams(CInt(.Parameter)).OutputCtrlName))
														If CommonStrings.UnitsExist(.Units) Then
															OutputStrings.Add(StripAvg(ToSTR(.Value) & " " & GetCustomDisplayUnit(PipeOutputParams(CInt(.Parameter)).UnitType, .Units)))
														Else
															OutputStrings.Add(StripAvg(ToSTR(.Value)))
														End If
														OutputStrings.Add(PipeObj(PipeIndex).NumberAndName(False, 1, True) & OutputSuffix)
													Else
														OutputStrings.Add(StripAvg(SlurryOutputParams(Abs(.Parameter)).OutputCtrlName))
														If CommonStrings.UnitsExist(.Units) Then
															OutputStrings.Add(StripAvg(ToSTR(.Value) & " " & GetCustomDisplayUnit(SlurryOutputParams(Abs(.Parameter)).UnitType, .Units)))
														Else
															OutputStrings.Add(StripAvg(ToSTR(.Value)))
														End If
														OutputStrings.Add(PipeObj(PipeIndex).NumberAndName(False, 1, True) & OutputSuffix)

													End If
													MessageAlertType = MessageMgr.messageTypeEnum.DAPipeMaxSteady
												Else
													If .Parameter >= 0 Or SlurryMode() = slurrymodeEnum.slurrymodeNone Then

														OutputStrings.Add(StripAvg(PipeOutputParams(CInt(.Parameter)).OutputCtrlName))
														If CommonStrings.UnitsExist(.Units) Then
															OutputStrings.Add(StripAvg(ToSTR(.Value) & " " & GetCustomDisplayUnit(PipeOutputParams(CInt(.Parameter)).UnitType, .Units)))
														Else
															OutputStrings.Add(StripAvg(ToSTR(.Value)))
														End If
														OutputStrings.Add(PipeObj(PipeIndex).NumberAndName(False, 1, True) & OutputSuffix)


													Else
														OutputStrings.Add(StripAvg(SlurryOutputParams(Abs(.Parameter)).OutputCtrlName))
														If CommonStrings.UnitsExist(.Units) Then
															OutputStrings.Add(StripAvg(ToSTR(.Value) & " " & GetCustomDisplayUnit(SlurryOutputParams(Abs(.Parameter)).UnitType, .Units)))
														Else
															OutputStrings.Add(StripAvg(ToSTR(.Value)))
														End If
														OutputStrings.Add(PipeObj(PipeIndex).NumberAndName(False, 1, True) & OutputSuffix)
													End If
													MessageAlertType = MessageMgr.messageTypeEnum.DAPipeMax
												End If
												If GlobalDeclarations.FORMMDI.AnalysisType = GlobalDeclarations.analysisTypeEnum.analysisTypeTransientXTS Then
													OutputStrings.Add(AddParen(MaxTimeString & " " & GetCustomDisplayUnit(24, OutputData.TimeFormat), False))
													SetOutputComma = True
												End If
												SetAlertFlag = True
											End If
									End Select

									If SetAlertFlag And Not SteadyFlag Then

										' For class 2, the same class that gets the outlet suffix,
										' the pipe number is passed negated; otherwise it is
										' passed as is.
										If AlertParamObjClass = 2 Then
											MessageManager.addMessage(MessageAlertType,
															OutputStrings, -GlobalDeclarations.PipeObj(PipeIndex).Number, SetOutputComma)
										Else
											MessageManager.addMessage(MessageAlertType,
															OutputStrings, GlobalDeclarations.PipeObj(PipeIndex).Number, SetOutputComma)
										End If

										If TestOutputParam = 8 Or TestOutputParam = 9 Then
											' Set to true so we do not bother printing this
											PipeOutputSet = True
										End If
									End If
								End If

								' Cell colouring uses the current value, not the extremes, so it
								' also runs on passes with SetupOutput False; batch runs skip all
								' grid work.
								If AlertFlag And Not TripFlag And Not GlobalDeclarations.BatchMode Then


									If GlobalDeclarations.PipeObj(PipeIndex).ShowInOutput And GlobalDeclarations.PipeObj(PipeIndex).OutputGridRow > 0 Then

										' Every displayed column whose ParamID matches is
										' coloured, so a parameter shown in more than one column
										' gets all of them highlighted.
										If TestOutputParam >= 0 Then
											For j = 1 To OutputData.NumPipeParamsUsed
												If OutputData.DisplayOrderPipe(j).ParamID = TestOutputParam Then
													If OutputData.DesignAlertReverseColors = True Then
														With FORMOutput
															CommonControls.SetGridCellColor(.GRD_PipeOutput, OutputData.DesignAlertBackColor, PipeObj(PipeIndex).OutputGridRow, OutputData.DisplayOrderPipe(j).GridColumn)
															CommonControls.SetGridCellColorInvert(.GRD_PipeOutput, True, PipeObj(PipeIndex).OutputGridRow, OutputData.DisplayOrderPipe(j).GridColumn)
														End With
													Else
														With FORMOutput
															CommonControls.SetGridCellColor(.GRD_PipeOutput, OutputData.DesignAlertBackColor, PipeObj(PipeIndex).OutputGridRow, OutputData.DisplayOrderPipe(j).GridColumn)
														End With
													End If
												End If
											Next
										Else
											For j = 1 To OutputData.NumSlurryParamsUsed
												If OutputData.DisplayOrderSlurry(j).ParamID = Abs(TestOutputParam) Then
													' The slurry grid row is looked up for the current
													' scenario rather than taken from OutputGridRow,
													' which belongs to the pipe grid.
													PipeOutputNum = GetOutputRowForObjIndex(objtypesEnum.objtypeSlurryOutput, PipeIndex, ScenarioMgr.CurrentNumber)
													If OutputData.DesignAlertReverseColors = True Then
														With FORMOutput
															CommonControls.SetGridCellColor(.GRD_PipeSlurry, OutputData.DesignAlertBackColor, PipeOutputNum, OutputData.DisplayOrderSlurry(j).GridColumn)

															CommonControls.SetGridCellColorInvert(.GRD_PipeSlurry, True, PipeOutputNum, OutputData.DisplayOrderSlurry(j).GridColumn)
														End With
													Else
														With FORMOutput
															CommonControls.SetGridCellColor(.GRD_PipeSlurry, OutputData.DesignAlertBackColor, PipeOutputNum, OutputData.DisplayOrderSlurry(j).GridColumn)
														End With
													End If

												End If
											Next

										End If

									End If

								End If

								' This runs only when the setup pass found a crossing, and it
								' colours every time-step row whose value crosses the limit, not
								' just the current step.
								If SetAlertFlag And (GlobalDeclarations.FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS) Then
									If GlobalDeclarations.PipeObj(PipeIndex).ShowInOutput And GlobalDeclarations.PipeObj(PipeIndex).OutputTransGridStartRow > 0 And Not BatchMode Then
										For TimeIndex = 0 To MaxTimeNum
											TimeAlertFlag = False
											Select Case MaxMinFlag
												Case MaxMinEnum.MinFlag
													' The limit test uses each step's own value, while
													' the special-value test uses the overall extreme.
													If OutVals(TimeIndex) < .Value And MinOutputVal > GetSpecialOutputFlags(0, True) Then
														TimeAlertFlag = True
													End If
												Case MaxMinEnum.MaxFlag
													If OutVals(TimeIndex) > .Value And MaxOutputVal > GetSpecialOutputFlags(0, True) Then
														TimeAlertFlag = True
													End If
											End Select

											If TimeAlertFlag Then
												' Only pipe outputs are coloured in the transient
												' grid; negative (slurry) IDs get no transient
												' colouring.
												If TestOutputParam >= 0 Then
													For j = 1 To OutputData.NumPipeTransParamsUsed
														' Now using GridColumn instead of display order so can eliminate certain columns
														If OutputData.DisplayOrderPipeTrans(j).ParamID = TestOutputParam Then
															' Each time step has its own row after the pipe's
															' start row, for example a start row of 12 and
															' TimeIndex 3 gives row 15.
															TransGridRow = GlobalDeclarations.PipeObj(PipeIndex).OutputTransGridStartRow + TimeIndex

															If OutputData.DesignAlertReverseColors = True Then

																With FORMOutput
																	CommonControls.SetGridCellColor(.GRD_TransientPipeOutput, OutputData.DesignAlertBackColor, TransGridRow, OutputData.DisplayOrderPipeTrans(j).GridColumn)

																	CommonControls.SetGridCellColorInvert(.GRD_TransientPipeOutput, True, TransGridRow, OutputData.DisplayOrderPipeTrans(j).GridColumn)
																End With
															Else
																With FORMOutput
																	CommonControls.SetGridCellColor(.GRD_TransientPipeOutput, OutputData.DesignAlertBackColor, TransGridRow, OutputData.DisplayOrderPipeTrans(j).GridColumn)
																End With
															End If

														End If
													Next
												End If

											End If
										Next TimeIndex
									End If
								End If

							End If

						Next k
					End With 'ComponentData.DesignAlertMgr.DesignAlertSet(DesignAlertSetIndex).DesignAlertParam(DAParamCount)
				Next DAParamCount
			Next PipeDesignAlertCtr
		Next PipeIndexCtr


		' This repeats the opening condition, so the file is closed only in the case where this
		' sub opened it.
		If Not UseOutputFileOnly AndAlso GlobalDeclarations.FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH And TransientSolverError = SolverErrorEnum.NO_ERRORS Then
			TransOutFile.CloseFile(False)
		End If



	End Sub

#End Region

#Region " DispWHDesignAlerts "

	''' <summary>
	''' This sub builds no strings, reads no outputs and colours no cells itself; it relies on
	''' DesignAlertMgr already holding the alert hits it is asked to publish.
	''' </summary>
	Friend Sub DispWHDesignAlerts()


		' All design alerts are now added to the message manager in a central location, by object, to allow
		' for the concept of primary and secondary design alerts (e.g. for pump curves, summary messages, 
		' and pipe deviations from curve points for override and restricted condittions).  In that case,
		' only the top level message is output which summarizes the list below.  The user can get to any level of 
		' detail that the used wants (max of pump and its component effs/KWs).
		ComponentData.DesignAlertMgr.AddDAHitsToMessageManager()
	End Sub

#End Region

End Module
