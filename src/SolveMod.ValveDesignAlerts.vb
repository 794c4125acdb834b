' Checks valve-summary design alerts against computed valve results, posts a warning message for
' each limit crossed, and shades the matching cells in the valve summary and transient summary
' grids. It also builds the NFPA report tab when NFPA output data is available.
' DispValveDesignAlerts first gathers object IDs from several junction-like types, listing
' valve-summary objects twice (positive and negated) so both grid rows of a valve get checked. It
' then walks each object's design alert sets, reads values per analysis type, and compares them
' with each alert limit. For a steady-plus-transient run, the transient output file is opened
' before the loop and closed after it under the same condition.
Option Strict Off
Option Explicit On

Imports System.Console
Imports System.Math
Imports CodeBase.MathUtils
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Office.Utils
Imports DevExpress.XtraSpreadsheet.Location
Imports DevExpress.XtraSpreadsheet.Utils.Drawing

Partial Module SolveMod

#Region "DispValveDesignAlerts"
	' ********************************************************************************************************
	'     Sub DispValveDesignAlerts
	' *******************************************************************************************************

	Private Sub DispValveDesignAlerts(Optional ByRef SetupOutput As Boolean = True, Optional ByRef TimeStep As Integer = -1)
		' This routine gets the max/min information for valves and displays a warning message if the value is not within the desired range
		' indicated by the user...

		Dim vals() As Double
		Dim CurrentJct As Integer
		Dim JNum As Integer
		Dim ParamID As Integer
		Dim DisplayAlert As Boolean
		Dim OutputString As String
		Dim UpstreamString As String
		Dim DownstreamString As String
		Dim NoLocString As String
		Dim UnitAbbr As String
		Dim CurVal As Double
		Dim Max As Double
		Dim Min As Double
		Dim MaxTime As String
		Dim MinTime As String
		Dim MinFlag As Boolean
		Dim MaxFlag As Boolean
		Dim OutObjIndex As Integer
		' Sized for twice the junction index range because each valve-summary object takes two
		' slots, one positive ID and one negated ID.
		Dim JctObjID(2 * MaxJctIndex) As Integer
		Dim NumComps As Integer
		Dim GridParam As Integer
		Dim MinMaxFlag As MaxMinEnum
		Dim DesignAlertIndex As Integer
		Dim DANum As Integer
		Dim ParamNum As Integer
		Dim NumParams As Integer
		Dim LocIndex As Integer
		Dim UnusedInt As Integer
		Dim RowSubscript As Integer
		Dim ColSubscript As Integer
		Dim ValveIndexOffset As Integer
		' Scratch buffer that FillJctArray refills for each object type before its entries are
		' appended to JctObjID.
		Dim TempJctID(MaxJctIndex) As Integer
		Dim NumObjID As Integer
		Dim AlertFound As Boolean
		' The transient highlighting loop reads this as a time series over indices 0 to MaxMinLoc
		' after the time-range call fills it.
		Dim TransVals(1) As Double
		Dim MaxMinLoc As Integer
		Dim Counter As Integer
		Dim ArrIndex As Integer
		Dim msgType As MessageMgr.messageTypeEnum
		Dim DAMessageArgs As List(Of String)
		Dim AddedNumMsg As Boolean
		Dim TransRow As Integer
		Dim TransAlert As Boolean
		Dim j As Integer

		' The leading space lets the location word be appended straight after the junction number
		' and name in the message text.
		UpstreamString = " " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Upstream", "", "", "", "", "", "")
		DownstreamString = " " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Downstream", "", "", "", "", "", "")
		NoLocString = ""

#Region "AddJunctions "

		' NumComps is both the running count and the base offset, so each type's IDs land right
		' after the previous type's.
		NumComps = 0

		If NumberOfComponentTypes(objtypesEnum.objtypeJunction) > 0 Then
			FillJctArray(ObjSelectEnum.ObjSelectAll, TempJctID, NumObjID, True, -1, objtypesEnum.objtypeJunction)

			For Counter = 1 To NumObjID

				' Add junction item
				JctObjID(Counter + NumComps) = TempJctID(Counter)
			Next
			NumComps = NumComps + NumObjID

		End If

		If NumberOfComponentTypes(objtypesEnum.objtypeDemand) > 0 Then
			FillJctArray(ObjSelectEnum.ObjSelectAll, TempJctID, NumObjID, True, -1, objtypesEnum.objtypeDemand)

			For Counter = 1 To NumObjID

				' Add junction item
				JctObjID(Counter + NumComps) = TempJctID(Counter)
			Next
			NumComps = NumComps + NumObjID
		End If

		If NumberOfComponentTypes(objtypesEnum.objtypeReservoir) > 0 Then
			FillJctArray(ObjSelectEnum.ObjSelectAll, TempJctID, NumObjID, True, -1, objtypesEnum.objtypeReservoir)

			For Counter = 1 To NumObjID

				' Add junction item
				JctObjID(Counter + NumComps) = TempJctID(Counter)
			Next
			NumComps = NumComps + NumObjID

		End If

		If NumberOfComponentTypes(objtypesEnum.objtypeSurgeAnalysis) > 0 Then
			FillJctArray(ObjSelectEnum.ObjSelectAll, TempJctID, NumObjID, True, -1, objtypesEnum.objtypeSurgeAnalysis)

			For Counter = 1 To NumObjID

				' Add junction item
				JctObjID(Counter + NumComps) = TempJctID(Counter)
			Next
			NumComps = NumComps + NumObjID

		End If

		If NumberOfComponentTypes(objtypesEnum.objtypeValveSummary) > 0 Then

			FillJctArray(ObjSelectEnum.ObjSelectAll, TempJctID, NumObjID, True, -1, objtypesEnum.objtypeValveSummary)
			' Each valve-summary ID is stored twice, as +ID then -ID; for example ID 7 with
			' NumComps 3 fills slots 4 and 5 with 7 and -7, and NumComps grows by 2 per valve.
			ArrIndex = NumComps + 1
			For Counter = 1 To NumObjID
				JctObjID(ArrIndex) = TempJctID(Counter)
				JctObjID(ArrIndex + 1) = -TempJctID(Counter)
				ArrIndex = ArrIndex + 2
			Next
			NumComps = NumComps + NumObjID * 2
		End If

		' Return immediately if there are no junctions
		If NumComps = 0 Then Exit Sub
#End Region

		' Stays zero, so summary grid columns are used exactly as DisplayOrderValveSum gives them.
		ValveIndexOffset = 0

		' Opening happens after the empty-list exit so the file is never left open; the close at
		' the end of the sub uses the identical condition.
		If (Not UseOutputFileOnly AndAlso FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH) And TransientSolverError = SolverErrorEnum.NO_ERRORS Then
			TransOutFile.OpenFile(False, -1, False, False)
			' Without an open transient file, values for this analysis type cannot be read, so no
			' alerts are processed at all.
			If Not TransOutFile.FileIsOpen Then Exit Sub
		End If

		' Loop thru all junctions
		For Counter = 1 To NumComps

			' The sign only marks which of a valve's two rows is meant; the object itself is
			' always looked up by the absolute ID.
			CurrentJct = Abs(JctObjID(Counter))

			' Resized per object before any value request so that vals(1) exists when
			' GetValveSumOutputVars writes into it.
			If JctObj(CurrentJct).NumDesignAlerts > 0 Then ReDim vals(CurrentJct)

			For JNum = 1 To JctObj(CurrentJct).NumDesignAlerts

				DesignAlertIndex = DesignAlertMgr.GetDAIndexFromSetID(JctObj(CurrentJct).DesignAlertSetID(JNum))

				' Only valve-summary alert sets are evaluated, so junction, demand, reservoir and
				' surge entries that carry other alert sets pass through without effect.
				If DesignAlertMgr.DesignAlertSet(DesignAlertIndex).DASetObjType = objtypesEnum.objtypeValveSummary Then

					For DANum = 1 To DesignAlertMgr.DesignAlertSet(DesignAlertIndex).NumDesignAlertParams
						ParamID = 0
						OutObjIndex = 0

						With DesignAlertMgr.DesignAlertSet(DesignAlertIndex).DesignAlertParam(DANum)

							MinMaxFlag = .MinMax

							MinFlag = False
							MaxFlag = False
							' Called with parameter number 0 only to learn NumParams, how many
							' output parameters this alert parameter maps to; the loop below then
							' asks for each one's ParamID and location.
							DesignAlertMgr.GetCalcOutputParamIDFromAlertParam(objtypesEnum.objtypeValveSummary, .Parameter, 0, MinMaxFlag, NumParams, ParamID, LocIndex, OutObjIndex)

							For ParamNum = 1 To NumParams

								DesignAlertMgr.GetCalcOutputParamIDFromAlertParam(objtypesEnum.objtypeValveSummary, .Parameter, ParamNum, MinMaxFlag, UnusedInt, ParamID, LocIndex, OutObjIndex)

								' LocIndex 1 or 2 adds an upstream or downstream word to the
								' location text in the message; any other value adds nothing.
								Select Case LocIndex
									Case 1
										OutputString = UpstreamString
									Case 2
										OutputString = DownstreamString
									Case Else
										OutputString = NoLocString
								End Select

								If ParamID <> 0 And Not MinFlag Then 'collect values

									UnitAbbr = .Units

									Select Case FORMMDI.AnalysisType
										' In steady and steady-plus-transient runs there is a
										' single value, so Max and Min both equal CurVal and the
										' message test below matches the grid test.
										Case analysisTypeEnum.analysisTypeSteady, analysisTypeEnum.analysisTypeTransientWH
											If ParamID >= 0 Then
												Dim ValveSumParams(1) As Integer
												ValveSumParams(1) = JctObjID(Counter)
												GetValveSumOutputVars(1, ValveSumParams, vals, ParamID, UnitAbbr, 1, True, TimeStep, UseOutputFileOnly)
											End If
											CurVal = vals(1)
											Max = CurVal
											Min = CurVal

										Case analysisTypeEnum.analysisTypeTransientXTS
											' The time-range read and the min/max search run only
											' when messages are being set up; otherwise Min, Max
											' and their times are not refreshed here.
											If SetupOutput Then
												GetValveOutputVarsTimeRangeSingleValve(TransVals, MaxMinLoc, ParamID, UnitAbbr, JctObjID(Counter), True)
												Select Case MinMaxFlag
													Case MaxMinEnum.MinFlag
														' The search result for the chosen extreme goes into
														' Min or Max along with its time string, which is
														' used in the message text.
														FindMaxMinLimitInArrayD(TransVals, MaxMinLoc, 0, 0, Min, ArrIndex, 1, MinTime, True, .Value)
													Case MaxMinEnum.MaxFlag
														' This is a transient value that has a time, so also save MAXTIME
														FindMaxMinLimitInArrayD(TransVals, MaxMinLoc, 0, 1, Max, ArrIndex, 1, MaxTime, True, .Value)
												End Select
											End If
											Dim ValveSumIDs(1) As Integer
											ValveSumIDs(1) = JctObjID(Counter)
											' The current-time value is read separately from the
											' time range and drives the summary grid shading.
											GetValveSumOutputVars(1, ValveSumIDs, vals, ParamID, UnitAbbr, 1, True, TimeStep, True)
											CurVal = vals(1)
									End Select

									DisplayAlert = False
									Select Case MinMaxFlag
										Case MaxMinEnum.MinFlag

											' Values not above the value GetSpecialOutputFlags
											' returns are never flagged; for example, with a limit
											' of 50, a CurVal of 40 raises a Min alert only if 40
											' also exceeds that returned value.
											If CurVal < .Value And CurVal > GetSpecialOutputFlags(0, True) Then
												' Record the fact that we need to color the output
												DisplayAlert = True
											End If

										Case MaxMinEnum.MaxFlag

											If CurVal > .Value And CurVal > GetSpecialOutputFlags(0, True) Then
												' Record the fact that we need to color the output
												DisplayAlert = True
											End If

									End Select

									' Messages are built from Min or Max, which in transient runs
									' is the extreme over the time range, while grid shading uses
									' CurVal.
									If SetupOutput Then
										AlertFound = False
										DAMessageArgs = New List(Of String)
										AddedNumMsg = False
										Select Case MinMaxFlag
											Case MaxMinEnum.MinFlag

												If Min < .Value And Min > GetSpecialOutputFlags(0, True) Then
													' Have to add a message, and display it
													If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH Then
														If .Parameter >= 0 Then
															DAMessageArgs.Add(StripAvg(ValveSumOutputParams(.Parameter).OutputCtrlName))
															DAMessageArgs.Add(ToSTR(.Value) & " " & GetCustomDisplayUnit(ValveSumOutputParams(.Parameter).UnitType, .Units))
															DAMessageArgs.Add(JctObj(CurrentJct).NumberAndName(False, 1, True) & OutputString)
															msgType = MessageMgr.messageTypeEnum.DAValveMinSteady
														End If

													Else
														If .Parameter >= 0 Then
															DAMessageArgs.Add(StripAvg(ValveSumOutputParams(.Parameter).OutputCtrlName))
															DAMessageArgs.Add(ToSTR(.Value) & " " & GetCustomDisplayUnit(ValveSumOutputParams(.Parameter).UnitType, .Units))
															DAMessageArgs.Add(JctObj(CurrentJct).NumberAndName(False, 1, True) & OutputString)
															msgType = MessageMgr.messageTypeEnum.DAValveMin
														End If
													End If

													' Only the transient-only analysis has a time for
													' the extreme, so the time in the display format is
													' added in parentheses as an extra argument and
													' AddedNumMsg tells the message manager about it.
													If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
														DAMessageArgs.Add(AddParen(MinTime & " " & GetCustomDisplayUnit(24, OutputData.TimeFormat), False))
														AddedNumMsg = True
													End If

													AlertFound = True
												End If

											Case MaxMinEnum.MaxFlag

												If Max > .Value And Max > GetSpecialOutputFlags(0, True) Then

													If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH Then

														If .Parameter >= 0 Then
															DAMessageArgs.Add(StripAvg(ValveSumOutputParams(.Parameter).OutputCtrlName))
															' When the alert has no units, only the bare limit
															' value goes into the message.
															If UnitsExist(.Units) Then
																DAMessageArgs.Add(StripAvg(ToSTR(.Value) & " " & GetCustomDisplayUnit(ValveSumOutputParams(.Parameter).UnitType, .Units)))
															Else ' no units
																DAMessageArgs.Add(StripAvg(ToSTR(.Value)))
															End If
															DAMessageArgs.Add(JctObj(CurrentJct).NumberAndName(False, 1, True) & OutputString)
															msgType = MessageMgr.messageTypeEnum.DAValveMaxSteady
														End If

													Else
														If .Parameter >= 0 Then
															DAMessageArgs.Add(StripAvg(ValveSumOutputParams(.Parameter).OutputCtrlName))
															If UnitsExist(.Units) Then
																DAMessageArgs.Add(StripAvg(ToSTR(.Value) & " " & GetCustomDisplayUnit(ValveSumOutputParams(.Parameter).UnitType, .Units)))
															Else ' no units
																DAMessageArgs.Add(StripAvg(ToSTR(.Value)))
															End If
															DAMessageArgs.Add(JctObj(CurrentJct).NumberAndName(False, 1, True) & OutputString)
															msgType = MessageMgr.messageTypeEnum.DAValveMax
														End If
													End If

													If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
														DAMessageArgs.Add(AddParen(MaxTime & " " & GetCustomDisplayUnit(24, OutputData.TimeFormat), False))
														AddedNumMsg = True
													End If

													AlertFound = True
												End If
										End Select

										' The message is tied to the junction number, so each
										' crossed limit produces one message for that object.
										If AlertFound And Not MaxFlag Then
											' Post the message.
											MessageManager.addMessage(msgType, DAMessageArgs, JctObj(CurrentJct).Number, AddedNumMsg)
										End If
									End If

									' Set the color for the output grid
									If DisplayAlert And Not MinFlag And Not BatchMode Then

										If JctObj(CurrentJct).ShowInOutput Then
											If ParamID >= 0 Then ' Normally coded this way, meaning that we can display the values

												' The row comes from the object's index in the
												' current scenario; a result of 0 or less means the
												' object has no row and nothing is shaded.
												RowSubscript = GetOutputRowForObjIndex(objtypesEnum.objtypeValveSummary, CurrentJct, ScenarioMgr.CurrentNumber)
												' The negated copy of a valve ID refers to the row
												' directly below the valve's first row.
												If JctObjID(Counter) < 0 Then
													RowSubscript = RowSubscript + 1
												End If

												If RowSubscript > 0 Then
													' Every displayed column whose parameter ID matches
													' is shaded, so a parameter shown in several columns
													' is colored in each.
													For GridParam = 1 To OutputData.NumValveSumParamsUsed
														If OutputData.DisplayOrderValveSum(GridParam).ParamID = ParamID Then

															ColSubscript = OutputData.DisplayOrderValveSum(GridParam).GridColumn + ValveIndexOffset

															' With reversed colors the cell gets the alert back
															' color and then its colors are inverted; otherwise
															' only the back color is set.
															If OutputData.DesignAlertReverseColors Then
																SetGridCellColor(FORMOutput.GRDLST_Summary(3), OutputData.DesignAlertBackColor, RowSubscript, ColSubscript)
																SetGridCellColorInvert(FORMOutput.GRDLST_Summary(3), True, RowSubscript, ColSubscript)
															Else
																SetGridCellColor(FORMOutput.GRDLST_Summary(3), OutputData.DesignAlertBackColor, RowSubscript, ColSubscript)
															End If

														End If
													Next
												End If
											End If
										End If

									End If

									' Set the color for the transient output grid
									If AlertFound And FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then

										' Shading applies only to objects shown in output that
										' have a start row in the transient summary grid.
										If JctObj(CurrentJct).ShowInOutput And JctObj(CurrentJct).OutputSumTransGridStartRow > 0 And Not BatchMode Then

											' Each time point is tested on its own, so only the
											' rows where the limit is crossed are shaded; the Min
											' or Max test keeps special-flag results out.
											For j = 0 To MaxMinLoc
												TransAlert = False
												Select Case MinMaxFlag
													Case MaxMinEnum.MinFlag

														If TransVals(j) < .Value And Min > GetSpecialOutputFlags(0, True) Then
															TransAlert = True
														End If

													Case MaxMinEnum.MaxFlag

														If TransVals(j) > .Value And Max > GetSpecialOutputFlags(0, True) Then
															TransAlert = True
														End If
												End Select

												If TransAlert Then

													If ParamID >= 0 Then

														For GridParam = 1 To OutputData.NumValveTransSumParamsUsed

															If OutputData.DisplayOrderValveTrans(GridParam).ParamID = ParamID Then
																' Rows follow the time index from the object's start
																' row; for example, with start row 10 and MaxMinLoc
																' 4, the positive ID uses rows 10 to 14 and the
																' negated ID uses rows 15 to 19.
																TransRow = JctObj(CurrentJct).OutputSumTransGridStartRow + j
																If JctObjID(Counter) < 0 Then
																	TransRow = TransRow + MaxMinLoc + 1
																End If

																If OutputData.DesignAlertReverseColors Then
																	SetGridCellColor(FORMOutput.GRDLST_Summary(4), OutputData.DesignAlertBackColor, TransRow, OutputData.DisplayOrderValveTrans(GridParam).GridColumn)
																	SetGridCellColorInvert(FORMOutput.GRDLST_Summary(4), True, TransRow, OutputData.DisplayOrderValveTrans(GridParam).GridColumn)
																Else
																	SetGridCellColor(FORMOutput.GRDLST_Summary(4), OutputData.DesignAlertBackColor, TransRow, OutputData.DisplayOrderValveTrans(GridParam).GridColumn)
																End If

															End If
														Next
													End If

												End If

											Next

										End If
									End If

								End If

							Next ParamNum

						End With ' Each Design Alert Parameter in the set
					Next DANum
				End If

			Next JNum ' Number of design alerts for a given junction
		Next Counter ' loop thru all junctions

		' Same condition as the open above, so the file is closed only when this sub opened it.
		If (Not UseOutputFileOnly AndAlso FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH) And TransientSolverError = SolverErrorEnum.NO_ERRORS Then
			TransOutFile.CloseFile(False)
		End If

	End Sub
#End Region

#Region "DispNFPAReport"
	''' <summary>
	''' Adds a tab page holding the NFPA spreadsheet to the general output tab, but only when
	''' OutputNFPAData reports that there is data to show.
	''' </summary>
	Friend Sub DispNFPAReport()
		Dim Tab As AFTTab
		Dim Page As AFTTabPage

		' Clears earlier NFPA results before they are produced again, so a repeated call starts
		' from an empty report.
		ResetNFPAOutput()

		If OutputNFPAData() Then

			Tab = FORMOutput.TAB_GeneralOutput
			Page = New AFTTabPage

			With Page
				.Name = "NFPA_Report"

				.Text = LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "NFPA Report", "", "", "", "", "", "")

				' The control is left without a size cap before it is added; Dock Fill then sizes
				' it to the page.
				NFPASpreadSheetControl.MaximumSize = System.Drawing.Size.Empty
				' The shared spreadsheet control is hosted on the newly created page.
				.Controls.Add(NFPASpreadSheetControl)

				.BackColor = SystemColors.Control
			End With

			NFPASpreadSheetControl.Dock = DockStyle.Fill
			' The page is attached to the tab only after its name, text, control and color are
			' set.
			Tab.TabPages.Add(Page)

			' Called only after the report page exists, and only when OutputNFPAData returned
			' True.
			ChecNFPAGroupFlows()
		End If
	End Sub
#End Region

End Module
