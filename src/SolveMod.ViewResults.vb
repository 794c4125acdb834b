Option Compare Text
Option Strict Off
Option Explicit On

Partial Module SolveMod

	'view the results
	Friend Sub ViewResults(ByVal FromArchiveData As Boolean, ByRef CallFromRun As Boolean, Optional ByRef SetupOutput As Boolean = True, Optional ByRef TimeStep As Integer = -1)
		'need separate routine to view input

		Dim TabCtr As Integer
		'UPGRADE_NOTE: Msg was upgraded to Msg_Renamed. Click for more: 'ms-help://MS.VSCC.11.0/DFCT/1033/vbup1061.htm'
		Dim Msg_Renamed As String
		Dim CheckMSFileStatus As MultiScenErrorEnum
		Dim NumTransSteps As Integer
		Dim ctr As Integer
		Dim StepFreq As Integer
		Dim StartTime As Single
		Dim StepSize As Single

		Dim SteadyState As Boolean

		Dim AutoArchive As Boolean = False


		FORMOutput.LoadingResults = True

		If BatchMode Then
			' Saving a PDF or exporting needs the full window contents, so these batch runs take
			' the same display path as interactive runs.
			If BatchFlagSavePDFFile Then         'TFS 5273:  Make sure batch mode output window contains updated results before saving PDF
				AutoArchive = True
			ElseIf BatchFlagConvertFiles Then
				' The below does nothing, one option is when BatchFlagConvertFiles is True and other is when it is False with a condition
			ElseIf BatchFlagExportOutput Then  	   ' Auto export after solve
				AutoArchive = True
			End If
		End If

		' Settling-slurry output parameters are adjusted only interactively, for both steady and
		' transient tables.
		If SlurryMode() = slurrymodeEnum.slurrymodeSettling And BatchMode = False Then
			ChangeSlurryOutputParameters(SlurryOutputParams)
			ChangeSlurryOutputParameters(SlurryTransOutputParams)
		End If

		If BatchMode = False Then
			FORMMDI.displayStatus("Preparing Output -- Setting Up Scenario Information")
			'UPGRADE_WARNING: DoEvents has a new behavior. Click for more: 'ms-help://MS.VSCC.11.0/DFCT/1033/vbup1001.htm'
			System.Windows.Forms.Application.DoEvents()
		End If

		MultiScenarioOutputWarningExists = False

		'Make sure to setup output files if reading multiscenario data from run results
		If (OutputData.MultiScenDisplay = 1) = True And BatchMode = False Then

			' Reuses the scenario list built by an earlier call and only reopens its files.
			If SetupOutput = False Then
				'Open up the multiscenario output files  (set to 1 for the current scenario)
				OpenMSOutputFiles()
			Else
				' The current solve file is closed before the scenario files are opened again.
				TransOutFile.CloseFile(False)
				'Setup the multiScenOutput transient data
				Call ClearMSOutputParams()

				'Load the data for the other scenarios
				ReDim MSOutputTransFile(ScenarioMgr.NumScenarios + 1)

				'If this is a steady state run, then TimeStep will be set to -1 (last step)
				Select Case FORMMDI.AnalysisType
					Case GlobalDeclarations.analysisTypeEnum.analysisTypeSteady
						SteadyState = True
						TimeStep = -1
					Case GlobalDeclarations.analysisTypeEnum.analysisTypeTransientXTS
						SteadyState = False
						' A value of -1 means no step was asked for, so the step currently shown
						' in the output window is used.
						If TimeStep = -1 Then TimeStep = FORMOutput.CurrentStep
						' 3-20-2015 Changed to allow scenario manager to use currently selected time step as the default time step
						With TransientControl
							NumTransSteps = .TotalTimeSteps
							StepFreq = .Frequency
							StartTime = .StartTimeSeconds
							StepSize = .TimeStepSeconds
						End With
				End Select

				'***Setup the current scenario transient data
				If ScenarioMgr.MSOutputDispCurrent = ScenarioManager.outscenDispCurrentEnum.outscenDispCurrentFirst Or ScenarioMgr.MSOutputDispCurrent = ScenarioManager.outscenDispCurrentEnum.outscenDispCurrentBoth Then
					' The slot after the last accepted scenario is a trial slot. The count only
					' moves up once the file opens and passes the check. A rejected file is closed
					' and its slot is taken by the next attempt.
					MSOutputTransFile(MSOutputNumScenarios + 1) = New TransientOutputFile()
					' Starts as no error, so a steady-state file that opens is accepted; the
					' consistency check below runs only for transient runs.
					CheckMSFileStatus = MultiScenErrorEnum.multiscenerrorNone

					MSOutputTransFile(MSOutputNumScenarios + 1).OpenFile(SteadyState, ScenarioMgr.CurrentNumber, False, False)
					If MSOutputTransFile(MSOutputNumScenarios + 1).FileIsOpen Then
						'Add in current scenario to the list of open scenarios
						If SteadyState = False Then  'check to see if the transient data is consistent between scenarios
							' A transient file must match the current step count, frequency, start
							' time and step size. Any mismatch rejects it, so all loaded scenarios
							' share one time axis.
							CheckMSFileStatus = MSOutputTransFile(MSOutputNumScenarios + 1).CheckMultiScenFile(NumTransSteps, StepFreq, StartTime, StepSize)
						End If
						If CheckMSFileStatus = MultiScenErrorEnum.multiscenerrorNone Then
							MSOutputNumScenarios = MSOutputNumScenarios + 1
							' These four arrays grow together. Position n in each one describes
							' the same loaded scenario, so they must always be resized as a group.
							ReDim Preserve MSOutputScenarioIndex(MSOutputNumScenarios)
							ReDim Preserve MSOutputScenarioColor(MSOutputNumScenarios)
							ReDim Preserve MSOutputTransFileIndex(MSOutputNumScenarios)

							ReDim Preserve MSOutputMsgManager(MSOutputNumScenarios)
							MSOutputMsgManager(MSOutputNumScenarios) = New MessageMgr()
							'Find the current scenario
							With ScenarioMgr
								MSOutputScenarioIndex(MSOutputNumScenarios) = .CurrentNumber
								' The colour is found through the scenario's order number. The
								' loop below instead reads colour by list position ctr.
								MSOutputScenarioColor(MSOutputNumScenarios) = .MSOutputScenarioColor(.GetMSOutputScenarioOrderNumber(.CurrentNumber))
							End With

							MSOutputTransFileIndex(MSOutputNumScenarios) = MSOutputNumScenarios
						Else
							Call MSOutputTransFile(MSOutputNumScenarios + 1).CloseFile(False)
						End If
					Else
						'Must throw out this scenario
						CheckMSFileStatus = MultiScenErrorEnum.multiscenerrorNoOutputFile
					End If

					'Go through the output list and set the status appropriately
					For ctr = 1 To ScenarioMgr.NumMSOutputScenarios
						' Only the first list entry matching the current scenario gets the status.
						If ScenarioMgr.MSOutputScenarioIndex(ctr) = ScenarioMgr.CurrentNumber Then
							ScenarioMgr.MSOutputScenarioError(ctr) = CheckMSFileStatus
							Exit For
						End If
					Next
				End If

				'This may not be the correct solution, but for now, do not include current file twice
				'Now find the transient files to load
				For ctr = 1 To ScenarioMgr.NumMSOutputScenarios

					CheckMSFileStatus = MultiScenErrorEnum.multiscenerrorNone

					'Check to see if this is the current scenario being solved
					If ScenarioMgr.MSOutputScenarioIndex(ctr) = ScenarioMgr.CurrentNumber And ScenarioMgr.MSOutputDispCurrent = ScenarioManager.outscenDispCurrentEnum.outscenDispCurrentFirst Then
						'Make sure to skip this
					ElseIf ScenarioMgr.MSOutputScenarioIndex(ctr) = ScenarioMgr.CurrentNumber And ScenarioMgr.MSOutputDispCurrent = ScenarioManager.outscenDispCurrentEnum.outscenDispCurrentBoth And MSOutputNumScenarios > 0 Then

						' Only when the current scenario was accepted first does it get a second
						' entry here. That entry points at the same file object as slot 1, so the
						' file is not opened again.
						If MSOutputScenarioIndex(1) = ScenarioMgr.CurrentNumber Then
							'Add the current scenario
							MSOutputTransFile(MSOutputNumScenarios + 1) = New TransientOutputFile()
							MSOutputNumScenarios = MSOutputNumScenarios + 1
							ReDim Preserve MSOutputScenarioIndex(MSOutputNumScenarios)
							ReDim Preserve MSOutputScenarioColor(MSOutputNumScenarios)
							ReDim Preserve MSOutputTransFileIndex(MSOutputNumScenarios)
							ReDim Preserve MSOutputMsgManager(MSOutputNumScenarios)
							MSOutputMsgManager(MSOutputNumScenarios) = New MessageMgr()
							MSOutputScenarioIndex(MSOutputNumScenarios) = ScenarioMgr.MSOutputScenarioIndex(ctr)
							MSOutputScenarioColor(MSOutputNumScenarios) = ScenarioMgr.MSOutputScenarioColor(ctr)
							MSOutputTransFileIndex(MSOutputNumScenarios) = MSOutputNumScenarios
							MSOutputTransFile(MSOutputNumScenarios) = MSOutputTransFile(1)
						End If
					Else
						MSOutputTransFile(MSOutputNumScenarios + 1) = New TransientOutputFile()
						MSOutputTransFile(MSOutputNumScenarios + 1).OpenFile(SteadyState, ScenarioMgr.MSOutputScenarioIndex(ctr), False, False)
						If MSOutputTransFile(MSOutputNumScenarios + 1).FileIsOpen Then
							If SteadyState = False Then  'check to see if the transient data is consistent between scenarios
								CheckMSFileStatus = MSOutputTransFile(MSOutputNumScenarios + 1).CheckMultiScenFile(NumTransSteps, StepFreq, StartTime, StepSize)
							End If
							If CheckMSFileStatus = MultiScenErrorEnum.multiscenerrorNone Then
								MSOutputNumScenarios = MSOutputNumScenarios + 1
								ReDim Preserve MSOutputScenarioIndex(MSOutputNumScenarios)
								ReDim Preserve MSOutputScenarioColor(MSOutputNumScenarios)
								ReDim Preserve MSOutputTransFileIndex(MSOutputNumScenarios)
								ReDim Preserve MSOutputMsgManager(MSOutputNumScenarios)
								MSOutputMsgManager(MSOutputNumScenarios) = New MessageMgr()
								MSOutputScenarioIndex(MSOutputNumScenarios) = ScenarioMgr.MSOutputScenarioIndex(ctr)
								MSOutputScenarioColor(MSOutputNumScenarios) = ScenarioMgr.MSOutputScenarioColor(ctr)
								MSOutputTransFileIndex(MSOutputNumScenarios) = MSOutputNumScenarios
							Else
								Call MSOutputTransFile(MSOutputNumScenarios + 1).CloseFile(False)
							End If
							'Go through the output list and set the status appropriately
							ScenarioMgr.MSOutputScenarioError(ctr) = CheckMSFileStatus
						Else
							'Must throw out this scenario
							ScenarioMgr.MSOutputScenarioError(ctr) = MultiScenErrorEnum.multiscenerrorNoOutputFile
						End If
					End If

				Next ctr

				If UseOutputFileOnly = True Then
					Call SetTransFileToCurrentMSFileObj()
				End If

				'check if anything was returned, otherwise throw an error
				If UseOutputFileOnly = True AndAlso MSOutputNumScenarios = 0 Then
					CheckMSFileStatus = MultiScenErrorEnum.multiscenerrorNoOutputFile
					ShowNoOutputCaution()
					Call TransOutFile.CloseFile(False)

					FORMOutput.LoadingResults = False
					Exit Sub
				End If
			End If
		Else
			'Open solve file only for scenario list.
			If SetupOutput = False Then
				'load the last scenario and check
				Call MSOutputTransFile(1).OpenFile(False, ScenarioMgr.CurrentNumber, False, False)

				'check if anything was returned, otherwise throw an error
				If MSOutputTransFile(1).FileIsOpen = False Then
					GoTo errTrap
				End If

			Else
				Call ClearMSOutputParams()
				' Single-scenario display: the count is fixed at 1 and slot 1 holds the current
				' scenario.
				MSOutputNumScenarios = 1
				ReDim MSOutputTransFile(MSOutputNumScenarios)
				MSOutputTransFile(1) = New TransientOutputFile()
				TransOutFile.CloseFile(False)
				ReDim Preserve MSOutputScenarioIndex(MSOutputNumScenarios)
				ReDim Preserve MSOutputScenarioColor(MSOutputNumScenarios)
				ReDim Preserve MSOutputTransFileIndex(MSOutputNumScenarios)
				ReDim Preserve MSOutputMsgManager(MSOutputNumScenarios)
				MSOutputMsgManager(MSOutputNumScenarios) = New MessageMgr()
				MSOutputScenarioIndex(1) = ScenarioMgr.CurrentNumber
				MSOutputTransFileIndex(1) = 1
				ScenarioMgr.MSOutputScenarioError(1) = MultiScenErrorEnum.multiscenerrorNone

				' This done to make sure the TransientOutputFile opens solve output file
				' with a valid scenario number, transient data would load otherwise.
				Select Case FORMMDI.AnalysisType
					Case GlobalDeclarations.analysisTypeEnum.analysisTypeSteady
						MSOutputTransFile(1).OpenFile(True, -1, False, False)
						TimeStep = -1
					Case GlobalDeclarations.analysisTypeEnum.analysisTypeTransientXTS

						MSOutputTransFile(1).OpenFile(False, -1, False, False)

						' Only the transient branch checks the open here. The steady branch relies
						' on the UseOutputFileOnly check below.
						If Not MSOutputTransFile(1).FileIsOpen Then
							GoTo errTrap
						End If

						If TimeStep = -1 Then TimeStep = FORMOutput.CurrentStep

				End Select

				If UseOutputFileOnly Then
					If (Not (MSOutputTransFile(1).FileIsOpen)) Then
						CheckMSFileStatus = MultiScenErrorEnum.multiscenerrorNoOutputFile
						GoTo errTrap
					End If
				End If
				' TransOutFile and slot 1 now refer to one object, so both closes near the end act
				' on this file.
				TransOutFile = MSOutputTransFile(1)
			End If
		End If

		'Create a current object from the solve file and load in the data
		If UseOutputFileOnly Then
			' Final values must be loaded before the pressure-drop and resistance passes that read
			' them.
			GSCManager.UpdateFinalValues(True)
		End If

		'Link up the pipes to the junctions
		Call CalcFinalDP(True, TimeStep)
		Call CalcFinalKPipe(True, TimeStep)

		If SetupOutput = True Then
			Call CalcFinalDT()

			'Delete the stored line coordinates to avoid problem if a pipe is moved or junction is moved in viewrun

			If BatchMode = False Or AutoArchive = True Then       'TFS 5273:  Make sure batch mode output window contains updated results before saving PDF

				Call ClearVR()
				Call CheckJctDeltas()            'see if any vaporization happened in the loop
			End If

			' Sorting must happen before the result grids are filled, since they are built in tag
			' order.
			Call SortOutputByTag()

		End If

		If SetupOutput = True Then
			' Each grid gets a fresh multi-scenario object, dropping whatever the previous display
			' held.
			MSPipeOutput = New MultiScenarioOutput
			MSPipeOutput.GridType = objtypesEnum.objtypePipe
			Call ResetOutputGridInformation(MSPipeOutput)
			MSJctOutput = New MultiScenarioOutput
			MSJctOutput.GridType = objtypesEnum.objtypeJct
			Call ResetOutputGridInformation(MSJctOutput)
			MSPumpSumOutput = New MultiScenarioOutput
			MSPumpSumOutput.GridType = objtypesEnum.objtypePumpSummary
			Call ResetOutputGridInformation(MSPumpSumOutput)
			MSValveSumOutput = New MultiScenarioOutput
			MSValveSumOutput.GridType = objtypesEnum.objtypeValveSummary
			Call ResetOutputGridInformation(MSValveSumOutput)
			MSHexSumOutput = New MultiScenarioOutput
			MSHexSumOutput.GridType = objtypesEnum.objtypeHexSummary
			Call ResetOutputGridInformation(MSHexSumOutput)
			MSTankSumOutput = New MultiScenarioOutput
			MSTankSumOutput.GridType = objtypesEnum.objtypeTankSummary
			Call ResetOutputGridInformation(MSTankSumOutput)
			MSOptPipeOutput = New MultiScenarioOutput
			MSOptPipeOutput.GridType = objtypesEnum.objtypePipeOptOutput
			Call ResetOutputGridInformation(MSOptPipeOutput)
			MSSlurryOutput = New MultiScenarioOutput
			MSSlurryOutput.GridType = objtypesEnum.objtypeSlurryOutput
			Call ResetOutputGridInformation(MSSlurryOutput)
		End If

		'special condition for batch file - don't generate file to work collection data
		If BatchMode = True And AutoArchive = False Then
			' Batch runs without archiving still need the general data, but pass False for both
			' archive flags.
			DispGeneralData(False, False)
		Else
			If SetupOutput Then
				FORMMDI.displayStatus("Preparing Output -- General Section Information")
				'UPGRADE_WARNING: DoEvents has a new behavior. Click for more: 'ms-help://MS.VSCC.11.0/DFCT/1033/vbup1001.htm'
				System.Windows.Forms.Application.DoEvents()

				DispGeneralData(AutoArchive, FromArchiveData)

			End If
		End If



		' Skip slow output if in batch mode
		If BatchMode = False Or AutoArchive = True Then       'TFS 5273:  Make sure batch mode output window contains updated results before saving PDF

			If NumberOfComponentTypes(17) > 0 Then
				DispGenPumpData(SetupOutput, TimeStep)
			End If

			' Same five type counts as the valve alert test further down; keep both lists in step.
			If NumberOfComponentTypes(8) + NumberOfComponentTypes(21) + NumberOfComponentTypes(10) + NumberOfComponentTypes(9) + NumberOfComponentTypes(27) > 0 Then
				DispGenVlvData(SetupOutput, TimeStep)
			End If

			If NumberOfComponentTypes(15) > 0 Then
				DispGenHexData(SetupOutput, TimeStep)
			End If

			If NumberOfComponentTypes(2) > 0 Then
				DispGenTankData(SetupOutput, TimeStep)
			End If

			If (OutputData.BalanceDetail = -1) Then
				DispGenMassEnergyBalance(SetupOutput, TimeStep)
			End If

		End If

		'and archive the output if necessary
		If (CallFromRun And SetupOutput And Not FromArchiveData) = True Then
			'TFS 5273:  Make sure batch mode output window contains updated results before saving PDF
			If BatchMode = True And AutoArchive = False Then
				Call ScenarioMgr.ArchiveOutput(False)
			Else
				FORMMDI.displayStatus("Preparing Output -- Archiving Results")
				'UPGRADE_WARNING: DoEvents has a new behavior. Click for more: 'ms-help://MS.VSCC.11.0/DFCT/1033/vbup1001.htm'
				System.Windows.Forms.Application.DoEvents()

				Call ScenarioMgr.ArchiveOutput(False)

			End If
		End If

		'special condition for batch file - don't generate file to work collection data
		If BatchMode = True And AutoArchive = False Then
			If IsAutomatedSizingUsedAny() Then
				Optimization_Mod.DispPipeConstraintOutput(PipeIndexFromRow)
			End If
		Else
			FORMMDI.displayStatus("Preparing Output -- Pipe Results")
			'UPGRADE_WARNING: DoEvents has a new behavior. Click for more: 'ms-help://MS.VSCC.11.0/DFCT/1033/vbup1001.htm'
			System.Windows.Forms.Application.DoEvents()

			Call DispPipeResults(SetupOutput, TimeStep)
		End If


		' Design alerts are built in every mode, batch included, because the alert lists are read
		' later.
		Call DispPipeDesignAlerts(SetupOutput, TimeStep)



		If BatchMode = True And AutoArchive = False Then
			If IsAutomatedSizingUsedAny() Then
				Optimization_Mod.DispJctConstraintOutput(17, JctIndexFromRow)
				Optimization_Mod.DispJctConstraintOutput(9, JctIndexFromRow)
				Optimization_Mod.DispJctConstraintOutput(0, JctIndexFromRow)
			End If
		Else

			FORMMDI.displayStatus("Preparing Output -- Junction Results")
			'UPGRADE_WARNING: DoEvents has a new behavior. Click for more: 'ms-help://MS.VSCC.11.0/DFCT/1033/vbup1001.htm'
			System.Windows.Forms.Application.DoEvents()

			Call DispJctResults(SetupOutput, TimeStep, CallFromRun)
		End If



		Call DispJctDesignAlerts(SetupOutput, TimeStep)
		If NumberOfComponentTypes(17) > 0 Then
			Call DispPumpDesignAlerts(SetupOutput, TimeStep)
		End If
		' Must list the same type counts as the valve data test above.
		If NumberOfComponentTypes(8) + NumberOfComponentTypes(21) + NumberOfComponentTypes(10) + NumberOfComponentTypes(9) + NumberOfComponentTypes(27) > 0 Then
			Call DispValveDesignAlerts(SetupOutput, TimeStep)
		End If
		If NumberOfComponentTypes(15) > 0 Then Call DispHexDesignAlerts(SetupOutput, TimeStep)
		If NumberOfComponentTypes(2) > 0 Then
			Call DispTankDesignAlerts(SetupOutput, TimeStep)
		End If

		' Skip slow output if in batch mode
		If BatchMode = False Or AutoArchive = True Then       'TFS 5273:  Make sure batch mode output window contains updated results before saving PDF
			Call DispGenGSCVariables(SetupOutput, TimeStep)
			Call DispGenGSCGoals(SetupOutput, TimeStep)
		End If

		If FORMMDI.NFPAMode = NFPAmodeEnum.NFPAmodeQuickEasy Or FORMMDI.NFPAMode = NFPAmodeEnum.NFPAmodeExhaustive Then
			If BatchMode = True And AutoArchive = False Then
				ChecNFPAGroupFlows()
			Else
				DispNFPAReport()
			End If
		End If

		' Skip slow output if in batch mode
		If BatchMode = False Or AutoArchive = True Then       'TFS 5273:  Make sure batch mode output window contains updated results before saving PDF
			DispWarnings()
			DispDesignAlerts()
		End If

		'Archive output list for back compatibilty
		If FromArchiveData = False Then
			' Skipped for archived data so an archive is not rewritten from itself.
			ScenarioMgr.ArchiveMsgMgrOutput()
		End If

		If BatchMode = False Or AutoArchive = True Then       'TFS 5273:  Make sure batch mode output window contains updated results before saving PDF
			If SetupOutput = True And (FORMMDI.AnalysisType = GlobalDeclarations.analysisTypeEnum.analysisTypeTransientXTS Or FORMMDI.AnalysisType = GlobalDeclarations.analysisTypeEnum.analysisTypeTransientWH) Then
				' The time-step slider is only set up on full setup of a transient analysis.
				FORMOutput.SetupSlider(TimeStep)
			End If


			If IsSettlingSlurryMode() Then
				If Not FORMOutput.TAB_PipeOutput.TabPageFromKey("Slurry_Output_Table") Is Nothing Then
					FORMOutput.TAB_PipeOutput.SelectedTab = FORMOutput.TAB_PipeOutput.TabPageFromKey("Slurry_Output_Table")
				End If
			End If

			If (FromArchiveData = False) And SetupOutput Then Call ChangeMenus(3)

			FORMMenus.tb_View_SelectGraphData.Enabled = True

			If SetupOutput = True Then
				With FORMOutput
					Dim ShowMessagesTab As Boolean = False
					Dim ShowDesignAlertTab As Boolean = False
					Dim ShowWarningsRed As Boolean = False

					' Tab choice follows severity. Critical, warning or error opens Warnings in
					' red. Otherwise design alerts open their tab. Otherwise caution, info or a
					' multi-scenario warning opens Warnings in normal colour.
					If MessageManager.NumMessagesOfLevel(warninglevelEnum.warninglevelCritical) > 0 Or _
					   MessageManager.NumMessagesOfLevel(warninglevelEnum.warninglevelWarning) > 0 Or _
					   MessageManager.NumMessagesOfLevel(warninglevelEnum.warninglevelError) > 0 Then
						ShowMessagesTab = True
						ShowWarningsRed = True
					ElseIf MessageManager.NumDesignAlerts > 0 Then
						ShowDesignAlertTab = True
					ElseIf MessageManager.NumMessagesOfLevel(warninglevelEnum.warninglevelCaution) > 0 Or _
						   MessageManager.NumMessagesOfLevel(warninglevelEnum.warninglevelInfo) > 0 Then
						ShowMessagesTab = True

					ElseIf MultiScenarioOutputWarningExists Then
						ShowMessagesTab = True

					End If

					If ShowMessagesTab Then
						.TAB_GeneralOutput.SelectedTab = .TAB_GeneralOutput.TabPageFromKey("Warnings")
					ElseIf ShowDesignAlertTab Then
						.TAB_GeneralOutput.SelectedTab = .TAB_GeneralOutput.TabPageFromKey("Design Alerts")
					Else
						.TAB_GeneralOutput.SelectedTab = .TAB_GeneralOutput.TabPageFromKey("General")
					End If

					If ShowWarningsRed Then
						.LST_GeneralOutput.ForeColor = Color.Red
					Else
						.LST_GeneralOutput.ForeColor = SystemColors.WindowText
					End If

					.Refresh()
				End With


			End If
		End If

		'Close the solve file
		TransOutFile.CloseFile(False)        'close the solve file
		Call CloseMSOutputFiles()

		'And close up
		OutputData.IsThereOutput = -1

		'Clear it from view
		If BatchMode = True Then
			' In batch mode no window reads the multi-scenario data after this, so it is cleared
			' now.
			Call ClearMSOutputParams()
		Else
			With FORMOutput
				.ShowLabelDirections(False)
			End With

			TabCtr = VisualOutput.CurrentVRImage
			' A negative image index means the graph or output page was active; it is treated as
			' image 0.
			If TabCtr < 0 Then TabCtr = 0           'either on graph page or output page

			If Not OutputData.IsThereOutput Then
				VisualOutput.CurrentVRImage = 0
				TabCtr = 0
			ElseIf VisualOutput.NumTotalParams(TabCtr) = 0 Then
				If XTSEnabled And FORMMDI.AnalysisType = GlobalDeclarations.analysisTypeEnum.analysisTypeTransientXTS Then
					TabCtr = 2
				ElseIf FORMMDI.AnalysisType = GlobalDeclarations.analysisTypeEnum.analysisTypeTransientWH Then
					TabCtr = 2
				Else
					TabCtr = 1
				End If
			End If

			VisualOutput.CurrentVRImage = TabCtr
			' A minimized visual window is not redrawn.
			If VisualOutput.AutoRefresh And FORMVisual.WindowState <> System.Windows.Forms.FormWindowState.Minimized Then
				If Not BatchMode Then RefreshVRGraphics(CallFromRun)
			End If


			SetFormStyles(FORMOutput, 0)

			With FORMOutput.GRD_CostReport
				.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Columns
			End With

			With FORMOutput.GRD_JunctionLoss
				.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Columns
			End With

			With FORMOutput.GRD_JunctionTransient
				.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Columns
			End With

			With FORMOutput.GRD_PipeOptOutput
				.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Columns
			End With

			With FORMOutput.GRD_PipeOutput
				.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Columns
			End With

			With FORMOutput.GRD_PipeSlurry
				.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Columns
			End With

			With FORMOutput.GRD_PipeSlurryTransient
				.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Columns
			End With

			With FORMOutput.GRD_TransientPipeOutput
				.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Columns
			End With

			With FORMOutput.GRD_PipeHeatTransfer
				.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Columns
			End With

			Dim AllJctFlxGrds As AFTGrid
			' Empty entries in the grid list are skipped.
			For Each AllJctFlxGrds In FORMOutput.GRDLST_JunctionOutput
				If Not AllJctFlxGrds Is Nothing Then
					With AllJctFlxGrds
						.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Columns
					End With
				End If
			Next AllJctFlxGrds

			Dim AllSumFlxGrds As AFTGrid
			For Each AllSumFlxGrds In FORMOutput.GRDLST_Summary
				If Not AllSumFlxGrds Is Nothing Then
					With AllSumFlxGrds
						.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Columns
					End With
				End If
			Next AllSumFlxGrds


			FORMMDI.displayStatus(GetTrimmedScenarioName(ScenarioMgr.CurrentPathName, "Scenario: "))
			'UPGRADE_WARNING: DoEvents has a new behavior. Click for more: 'ms-help://MS.VSCC.11.0/DFCT/1001.htm'
			System.Windows.Forms.Application.DoEvents()

			' Calls the zoom handler directly so the new grids pick up the current zoom.
			If SetupOutput = True Then FORMOutput.tb_ZoomGlobalTrack_ValueChanged(FORMOutput.tb_ZoomGlobalTrack, New System.EventArgs())

			'Lock the sizing options that were selected for optimization
			If IsAutomatedSizingUsedAny() Then
				If OptimizationData.LockAfterRun = True Then
					FORMSizingPanel.LockAllSizingControls()
				End If
			End If


			OutputNotesMgr.RefreshOutputGridNotes()
		End If

		FORMMDI.DisplayAlerts()

		'DONE with loading results
		FORMOutput.LoadingResults = False

		If FORMOutput.ViewResultsQueue.Count > 0 Then
			' Process items in ViewResultsQueue 
			Dim ProcessResultsList As New List(Of Tuple(Of Boolean, Boolean, Boolean, Integer))
			' The queue is emptied into a local list before replaying, so each replayed call
			' starts with an empty queue. Requests queued during a replay are drained by that
			' replay's own tail, not by this loop.
			While FORMOutput.ViewResultsQueue.Count <> 0
				ProcessResultsList.Add(FORMOutput.ViewResultsQueue.Dequeue)
			End While
			For Each processOutputTuple As Tuple(Of Boolean, Boolean, Boolean, Integer) In ProcessResultsList
				ViewResults(CBool(processOutputTuple.Item1), CBool(processOutputTuple.Item2), CBool(processOutputTuple.Item3), CInt(processOutputTuple.Item4))
			Next
		End If

		' Save Initial Guess
		If FORMMDI.tb_DeveloperAPI.Checked Then
			SaveResultsAsInitialGuess(False)
		End If

		' The recovery timer is restarted only on the normal exit; the error path below does not
		' restart it.
		FORMMDI.StartRecoveryFileTimer()

		Exit Sub

errTrap:

		' On error the solve file is always closed first.
		TransOutFile.CloseFile(False)

		'don't display message if solve file is closed
		If UseOutputFileOnly AndAlso MSOutputTransFile(1).OutFileName Is Nothing Then
			Call ClearOutputWindows(False, False, False, False, False)
		Else

			Msg_Renamed = "Error writing results to Output window."
			'UPGRADE_WARNING: Screen property Screen.MousePointer has a new behavior. Click for more: 'ms-help://MS.VSCC.11.0/DFCT/1033/vbup1037.htm'
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
			Common_Mod.ShowMessage(Msg_Renamed, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, Nothing, HelpSource.HelpEnum.helpNone, MessageBoxDefaultButton.Button1, Nothing)
			ClearOutputWindows(False, True, False, False, False)

		End If

		' Clear warning level if results unavailiable to the output file
		' This ensures that the output warning icon is correctly displayed on the RTT bar
		FORMOutput.ClearWarningLevel()

		FORMMDI.displayStatus(GetTrimmedScenarioName(ScenarioMgr.CurrentPathName, "Scenario: "))
		'UPGRADE_WARNING: DoEvents has a new behavior. Click for more: 'ms-help://MS.VSCC.11.0/DFCT/1001.htm'
		System.Windows.Forms.Application.DoEvents()

		' The error path clears the loading flag but does not replay queued requests.
		FORMOutput.LoadingResults = False

	End Sub
End Module
