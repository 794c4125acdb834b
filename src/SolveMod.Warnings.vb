' Fills the output form's warning and design-alert trees, sets the warnings tab icon, and adds
' solver-side checks that post messages for tank pipe elevations and junction flow imbalances,
' plus total inflow and outflow lines. DispWarnings refreshes each displayed scenario's
' MSOutputMsgManager entry first. The current scenario's entry is copied from the shared
' MessageManager, and every other scenario's entry is rebuilt from its archived message lines. In
' multi-scenario mode, a summary section is built ahead of the per-scenario sections.
' DispDesignAlerts reads those same per-scenario managers, so they hold current data only after
' DispWarnings has run. CheckTankPipeElev and DispGenFlowBal add to MessageManager, which reaches
' the tree through that copy.
Imports System
Imports System.Runtime
Imports System.Runtime.InteropServices
Imports System.IO
Imports VB = Microsoft.VisualBasic
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraVerticalGrid
Imports DevExpress.XtraSplashScreen
Imports System.Math
Imports EGIS.ShapeFileLib
Imports System.Drawing

Partial Module SolveMod

#Region "Load Output Warnings"
    ''' <summary>
    ''' Chooses the tab image from FORMOutput.WarningLevel, and any level not listed clears the
    ''' image. The design-alert case builds a new 16x16 Bitmap from the resource on each call
    ''' instead of assigning the resource directly.
    ''' </summary>
    Private Sub UpdateWarningTabIcon()
        Select Case FORMOutput.WarningLevel
            Case WarningMessageIconEnum.NoWarnings
                FORMOutput.TAB_Warnings.Image = My.Resources.aft16_warning_blueCircle
            Case WarningMessageIconEnum.DesignAlert
                Dim bit As New Bitmap(My.Resources.aft16_warning_blueTriangle, New Size(16, 16))
                FORMOutput.TAB_Warnings.Image = bit
            Case WarningMessageIconEnum.Warning
                FORMOutput.TAB_Warnings.Image = My.Resources.aft16_warning_redTriangle
            Case Else
                FORMOutput.TAB_Warnings.Image = Nothing
        End Select
    End Sub

    ''' <summary>
    ''' In single-scenario mode, display is handed to the form's own loader. In multi mode, a
    ''' summary section comes first, then one section per displayed scenario.
    ''' </summary>
    Private Sub DispWarnings()
#If DEBUGBUILD Then
        myStopwatch.CodeBlockLogEnter("Output form display warnings")
#End If
        Dim ScenStr1 As String
        Dim ScenStr2 As String

        ' Both trees are emptied before rebuilding, so a repeated call does not append to the
        ' previous content.
        MessageManager.ClearMessageDuplicates()
        FORMOutput.TREE_Warnings.ClearNodes()
        FORMOutput.TREE_DesignAlerts.ClearNodes()

        ' The unarchive flag is saved, forced off while the per-scenario managers load, and then
        ' put back to its previous value.
        Dim ToggleBackOn As Boolean = ScenarioMgr.ProcessingUnarchive
        ScenarioMgr.ProcessingUnarchive = False
        For i As Integer = 1 To MSOutputNumScenarios
            ' Only the scenario currently loaded takes its messages live from MessageManager; the
            ' others are rebuilt from their stored archive lines.
            If MSOutputScenarioIndex(i) = ScenarioMgr.CurrentNumber Then
                MSOutputMsgManager(i).CopyMeFrom(MessageManager)
            Else
                MSOutputMsgManager(i).loadMsgs(ScenarioMgr.Scenario(MSOutputScenarioIndex(i)).GetAllMsgMgrArchiveLines)
            End If
        Next
        ScenarioMgr.ProcessingUnarchive = ToggleBackOn

        ' The icon is set after the managers reload and before the trees are filled.
        UpdateWarningTabIcon()

        FORMOutput.LST_GeneralOutput.Visible = True
        FORMOutput.TREE_Warnings.Visible = True

        ' Reset on each call; any of the multi-scenario problems found below sets it back to True.
        MultiScenarioOutputWarningExists = False

        If OutputData.MultiScenDisplay = SingleMultiScenOutputEnum.Multi Then

            Dim msMsgMgr As New MessageMgr
            Dim dynList As New List(Of String)
            Dim myScenNode As TreeListNode = Nothing

            Dim foundCurrent As Object = False
            Dim currentErr As Object = False
            Dim scenStr As String
            Dim errStr As String
            ' Same save-and-restore of the unarchive flag, held off until the summary section has
            ' been displayed.
            Dim inID As Boolean = ScenarioMgr.ProcessingUnarchive
            ScenarioMgr.ProcessingUnarchive = False
            For i As Integer = 1 To MSOutputNumScenarios

                ' Each displayed scenario gets a list line with its position i, formatted against
                ' the total count, and its full path; i is also the message id.
                scenStr = "  #" & CommonStrings.FormatIntValue(i, 0, MSOutputNumScenarios) & " -- " & ScenarioMgr.Scenario(MSOutputScenarioIndex(i)).FullPath
                dynList = New List(Of String)
                dynList.Add(scenStr)

                msMsgMgr.addMessage(MessageMgr.messageTypeEnum.MultiScenarioOutputScenarioList, dynList, i)

                If MSOutputScenarioIndex(i) = ScenarioMgr.CurrentNumber Then
                    foundCurrent = True
                End If
            Next


            Dim inRowStr2 As Boolean = False
            Dim foundAnyError As Boolean = False
            ' This loop runs over the requested output scenarios (NumMSOutputScenarios), which can
            ' be more than the displayed ones. foundAnyError is reset only in the None case and
            ' set in every other case, so it always describes the scenario in hand. Only a missing
            ' output file on the current scenario sets currentErr.
            For i As Integer = 1 To ScenarioMgr.NumMSOutputScenarios
                Select Case ScenarioMgr.MSOutputScenarioError(i)
                    Case MultiScenErrorEnum.multiscenerrorNone
                        errStr = ""
                        foundAnyError = False

                    Case MultiScenErrorEnum.multiscenerrorNoOutputFile
                        errStr = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "The output file could not be opened")
                        foundAnyError = True
                        If ScenarioMgr.MSOutputScenarioIndex(i) = ScenarioMgr.CurrentNumber Then
                            currentErr = True
                        End If

                    Case MultiScenErrorEnum.multiscenerrorXTSSteps
                        errStr = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "The number of calculation time steps does not match current scenario")
                        foundAnyError = True

                    Case MultiScenErrorEnum.multiscenerrorXTSFrequency
                        errStr = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "The output data frequency does not match current scenario")
                        foundAnyError = True

                    Case MultiScenErrorEnum.multiscenerrorXTSStartTime
                        errStr = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "The calculation starting time does not match current scenario")
                        foundAnyError = True

                    Case MultiScenErrorEnum.multiscenerrorXTSDeltaTime
                        errStr = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "The calculation time step length does not match current scenario")
                        foundAnyError = True

                    Case Else
                        errStr = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Incompatible output file")
                        foundAnyError = True
                End Select

                ' Only the first failing scenario's message carries the heading as its first
                ' string; later ones get an empty first string, so the heading appears once.
                ' Example: if requested scenarios 2 and 5 fail, scenario 2's message has the
                ' heading and scenario 5's has "".
                If foundAnyError = True Then
                    If inRowStr2 = False Then
                        ScenStr2 = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "The Following Scenarios Could Not Be Shown In The Output")
                        inRowStr2 = True
                    Else
                        ScenStr2 = ""
                    End If
                    dynList = New List(Of String)
                    dynList.Add(ScenStr2)
                    ScenStr2 = "   " & ScenarioMgr.Scenario(ScenarioMgr.MSOutputScenarioIndex(i)).FullPath & " -- " & errStr
                    dynList.Add(ScenStr2)

                    ' The id here is the scenario's index in ScenarioMgr, not the loop position
                    ' used for the list lines above.
                    msMsgMgr.addMessage(MessageMgr.messageTypeEnum.MultiScnearioOutputErrorList, dynList, ScenarioMgr.MSOutputScenarioIndex(i))

                    MultiScenarioOutputWarningExists = True
                End If

            Next

            ' At most one of these four notices is added, in priority order. Some requested but
            ' none displayable comes first, then none requested, then a current scenario without
            ' an output file, then a current scenario left out of the list.
            If MSOutputNumScenarios = 0 And ScenarioMgr.NumMSOutputScenarios > 0 Then     'No scenarios can be shown.  Display a message above everything
                dynList = New List(Of String)
                msMsgMgr.addMessage(MessageMgr.messageTypeEnum.MultiScenarioOutputNoValidOutput, dynList)

                MultiScenarioOutputWarningExists = True

            ElseIf MSOutputNumScenarios = 0 Then         'Display message that no scenarios selected for simulataneous output
                dynList = New List(Of String)
                msMsgMgr.addMessage(MessageMgr.messageTypeEnum.MultiScenarioOutputNoneSelected, dynList)

                MultiScenarioOutputWarningExists = True

            ElseIf currentErr Then      'Display message that the current scenario has no output file
                dynList = New List(Of String)
                msMsgMgr.addMessage(MessageMgr.messageTypeEnum.MultiScenarioOutputCurrentNoOutput, dynList)

                MultiScenarioOutputWarningExists = True

            ElseIf Not foundCurrent Then        'Current scenario not selected for simulataneous output, warning message
                dynList = New List(Of String)
                msMsgMgr.addMessage(MessageMgr.messageTypeEnum.MultiScenarioOutputCurrentNotDisplayed, dynList)

                MultiScenarioOutputWarningExists = True
            End If

            ' The summary header is a root node, and the summary messages hang under it. A blank
            ' root node follows as a spacer before the scenario sections.
            ScenStr1 = "========== " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Multiple Scenario Summary").ToUpper & " =========="
            myScenNode = FORMOutput.TREE_Warnings.AppendNode(New Object() {ScenStr1}, Nothing)
            msMsgMgr.displayMsgs(FORMOutput.TREE_Warnings, myScenNode, 0, False)
            FORMOutput.TREE_Warnings.AppendNode(New Object() {""}, Nothing)

            ScenarioMgr.ProcessingUnarchive = inID

            ' Each displayed scenario gets a root header. When its manager holds no messages, a
            ' single "No Warnings" child is added and the tree is expanded.
            For i As Integer = 1 To MSOutputNumScenarios

                myScenNode = Nothing
                ScenStr1 = "========== " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Scenario").ToUpper & ": " & ScenarioMgr.Scenario(MSOutputScenarioIndex(i)).FullPath & " =========="
                myScenNode = FORMOutput.TREE_Warnings.AppendNode(New Object() {ScenStr1}, Nothing)

                If MSOutputMsgManager(i).NumMessages > 0 Then
                    MSOutputMsgManager(i).displayMsgs(FORMOutput.TREE_Warnings, myScenNode, ScenarioMgr.Scenario(MSOutputScenarioIndex(i)).FullPath, False)
                Else
                    FORMOutput.TREE_Warnings.AppendNode(New Object() {LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "No Warnings")}, myScenNode)      'No Warnings
                    FORMOutput.TREE_Warnings.ExpandAll()
                End If
                FORMOutput.TREE_Warnings.AppendNode(New Object() {""}, Nothing)

            Next

        Else
            ' Single-scenario display lets the form load MessageManager's warnings itself.
            FORMOutput.loadWarningMessages()
        End If
#If DEBUGBUILD Then
        myStopwatch.CodeBlockLogEnter("Output form display warnings")
#End If

    End Sub
#End Region

#Region "Load Design Alerts"
    ''' <summary>
    ''' Uses the per-scenario managers filled by DispWarnings in multi mode; single mode lets the
    ''' form load the alerts.
    ''' </summary>
    Private Sub DispDesignAlerts()
        FORMOutput.LST_GeneralOutput.Visible = True
        FORMOutput.TREE_DesignAlerts.Visible = True

        If OutputData.MultiScenDisplay = SingleMultiScenOutputEnum.Multi Then

            Dim TempStr As String
            Dim LastTreeNode As TreeListNode
            For i As Integer = 1 To MSOutputNumScenarios

                LastTreeNode = Nothing
                TempStr = "========== " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Scenario").ToUpper & ": " & ScenarioMgr.Scenario(MSOutputScenarioIndex(i)).FullPath & " =========="
                Dim LastScenarioNode As TreeListNode = Nothing
                ' LastTreeNode is always Nothing here, so each scenario header and its trailing
                ' blank spacer are root nodes.
                LastScenarioNode = FORMOutput.TREE_DesignAlerts.AppendNode(New Object() {TempStr}, LastTreeNode)
                If MSOutputMsgManager(i).NumDesignAlerts > 0 Then
                    MSOutputMsgManager(i).displayMsgs(FORMOutput.TREE_DesignAlerts, LastScenarioNode, ScenarioMgr.Scenario(MSOutputScenarioIndex(i)).FullPath, True)
                Else
                    Dim tempStr2 As String = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "No Design Alerts Exist")
                    ' The choice between "none exist" and "none defined" uses the global
                    ' DesignAlertMgr set count, not anything stored per scenario.
                    If DesignAlertMgr.NumDesignAlertSets = 0 Then
                        tempStr2 = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "No Design Alerts Defined")
                    End If
                    FORMOutput.TREE_DesignAlerts.AppendNode(New Object() {tempStr2}, LastScenarioNode)      'No Design Alerts Exist
                    FORMOutput.TREE_DesignAlerts.ExpandAll()
                End If
                FORMOutput.TREE_DesignAlerts.AppendNode(New Object() {""}, LastTreeNode)
            Next

        Else
            FORMOutput.loadDesingAlertMessages()
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Runs only for non-steady analyses. For each tank of reference-2-link or surge type, every
    ''' connected pipe whose elevation in feet is below the tank bottom in feet gets one
    ''' PipeElevBelowResevElev message.
    ''' </summary>
    Private Sub CheckTankPipeElev()
        Dim TankIndex As Integer
        Dim JctIndex As Integer
        Dim PipeIndex As Integer
        Dim PipeNum As Integer
        Dim TankElev As Double
        Dim TankElevString As String
        Dim Temp As List(Of String)

        Dim JctError As Boolean = False
        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
            Exit Sub
        End If
        For TankIndex = 1 To ComponentData.NumberOfComponentTypes(ComponentTypeEnum.CompTypeTank)
            With JctTank(TankIndex).JTank
                If .TankType = TankTypeEnum.TANKTYPEref2LinkTank Or .TankType = TankTypeEnum.TANKTYPESurgeTank Then
                    JctIndex = JctTank(TankIndex).JctIndex
                    For PipeNum = 1 To JctTank(TankIndex).NumberOfPipes
                        ' Both sides of the comparison are in feet, so the tank's display units do
                        ' not affect which pipes are reported.
                        If .PipeElevFt(PipeNum) < .BottomTankElevationFt Then
                            PipeIndex = JctTank(TankIndex).PipeIndex(PipeNum)
                            ' Despite its name, TankElev holds the pipe's elevation converted into
                            ' the tank bottom's display units. That keeps the two numbers in the
                            ' message in the same units.
                            TankElev = Units_Mod.Convert_From_Feet(.TankElevationBottomUnits) * .PipeElevFt(PipeNum)
                            ' The number is formatted to 4 digits, with trailing decimal zeros
                            ' stripped, before the unit is appended.
                            TankElevString = CommonNumbers.FormattedNumber(TankElev, TankElev, TankElev, 4) 'Digits 4
                            TankElevString = CommonStrings.RemoveDecimalZeroes(TankElevString)
                            TankElevString &= " " & .TankElevationBottomUnits
                            Temp = New List(Of String)
                            ' The message strings are, in order: pipe, pipe elevation, tank
                            ' junction, and tank bottom as stored in its own units, unformatted.
                            Temp.Add(PipeObj(PipeIndex).NumberAndName)
                            Temp.Add(TankElevString)
                            Temp.Add(JctObj(JctIndex).NumberAndName)
                            Temp.Add(CStr(.TankElevationBottom) & " " & .TankElevationBottomUnits)
                            ' Keyed by the pipe's number, so each offending pipe yields its own
                            ' message.
                            MessageManager.addMessage(MessageMgr.messageTypeEnum.PipeElevBelowResevElev, Temp, PipeObj(PipeIndex).Number)
                        End If
                    Next
                End If
            End With
        Next
    End Sub

    ''' <summary>
    ''' Steady runs only: adds a Total Inflow line and a Total Outflow line to the general output
    ''' list. The second TotalInFlow argument is 1 for inflow and -1 for outflow. Volume flow is
    ''' converted from cfs, and any other flow type is converted from lbm/s into the preferred
    ''' units.
    ''' </summary>
    Private Sub DispGenFlow()
        Dim FlowUnits As String
        Dim Temp As Single


        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
            Select Case ComponentData.ParameterData.FlowType
                Case hydDimensionEnum.FT_Volume
                    FlowUnits = ComponentData.ParameterData.PreferredUnits(Units_Mod.UnitsEnum.unitsFlow)
                    ' Temp is a Single, so the product is held at single precision before it is
                    ' formatted to OutputData.Digits.
                    Temp = Units_Mod.Convert_From_CFS(FlowUnits) * TotalInFlow(ComponentData.ParameterData.FlowType, 1)
                    FORMOutput.LST_GeneralOutput.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOVERALL_VALUES, "Total Inflow") & "= " & CommonNumbers.FormattedNumber(Temp, Temp, Temp, OutputData.Digits) & " " & Units_Mod.GetCustomDisplayUnit(UnitsEnum.unitsFlow, FlowUnits.Trim))
                    Temp = Units_Mod.Convert_From_CFS(FlowUnits) * TotalInFlow(ComponentData.ParameterData.FlowType, -1)
                    FORMOutput.LST_GeneralOutput.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOVERALL_VALUES, "Total Outflow") & "= " & CommonNumbers.FormattedNumber(Temp, Temp, Temp, OutputData.Digits) & " " & Units_Mod.GetCustomDisplayUnit(UnitsEnum.unitsFlow, FlowUnits.Trim))
                Case Else
                    FlowUnits = ComponentData.ParameterData.PreferredUnits(Units_Mod.UnitsEnum.unitsMassFlow)
                    Temp = Units_Mod.Convert_from_lbm_s(FlowUnits) * TotalInFlow(ComponentData.ParameterData.FlowType, 1)
                    FORMOutput.LST_GeneralOutput.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOVERALL_VALUES, "Total Inflow") & "= " & CommonNumbers.FormattedNumber(Temp, Temp, Temp, OutputData.Digits) & " " & Units_Mod.GetCustomDisplayUnit(UnitsEnum.unitsMassFlow, FlowUnits.Trim))
                    Temp = Units_Mod.Convert_from_lbm_s(FlowUnits) * TotalInFlow(ComponentData.ParameterData.FlowType, -1)
                    FORMOutput.LST_GeneralOutput.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOVERALL_VALUES, "Total Outflow") & "= " & CommonNumbers.FormattedNumber(Temp, Temp, Temp, OutputData.Digits) & " " & Units_Mod.GetCustomDisplayUnit(UnitsEnum.unitsMassFlow, FlowUnits.Trim))
            End Select
        End If
    End Sub

    Private Sub DispGenCavModel()
        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
        End If
    End Sub

    ''' <summary>
    ''' Warns when a junction's net flow does not balance. In steady runs one pass is made;
    ''' otherwise each sampled time step is checked for every junction not excluded by type.
    ''' </summary>
    Public Sub DispGenFlowBal()
        Dim FlowUnits As String = GetPreferredFlowUnits(ComponentData.ParameterData.FlowType)
        Dim FlowVal As Single
        Dim FlowVal2 As Single
        Dim JctFlowAry() As Double
        Dim JctFlowTimeAry(,) As Double
        Dim TimeStep As Integer
        Dim JctIndex As Integer
        Dim TS As Single
        Dim WriteWarning As Boolean
        Dim cur As Integer
        Dim last As Integer
        Dim nstep As Integer

        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
            ReDim JctFlowAry(MaxJctIndex)
            GetJctOutputVars(JctFlowAry, JctResultsEnum.JR_JctFlows, "", 0, False)
            For JctIndex = 1 To MaxJctIndex
                ' Entries above the value from GetSpecialOutputFlags(0, True) have their sign
                ' flipped. The same threshold decides at the check further down whether a warning
                ' is considered.
                If JctFlowAry(JctIndex) > GetSpecialOutputFlags(0, True) Then
                    JctFlowAry(JctIndex) = -JctFlowAry(JctIndex)
                End If
            Next
            ' The steady path makes one pass by setting cur, last and nstep to 1. Transient runs
            ' go from 0 to TotalTimeSteps in steps of Frequency. Example: 100 total steps with
            ' Frequency 10 gives steps 0, 10, … 100, which is 11 passes.
            cur = 1
            last = 1
            nstep = 1
        Else
            ReDim JctFlowTimeAry(MaxJctIndex, TransientControl.TotalTimeSteps)
            GetJctOutputVarsTimeRange(JctFlowTimeAry, JctResultsEnum.JR_JctFlows, "", 0, False)
            For JctIndex = 1 To MaxJctIndex
                For TimeStep = 0 To TransientControl.TotalTimeSteps
                    If JctFlowTimeAry(JctIndex, TimeStep) > GetSpecialOutputFlags(0, True) Then
                        JctFlowTimeAry(JctIndex, TimeStep) = -JctFlowTimeAry(JctIndex, TimeStep)
                    End If
                Next
            Next
            cur = 0
            last = TransientControl.TotalTimeSteps
            nstep = TransientControl.Frequency
        End If

        For TimeStep = cur To last Step nstep
            For JctIndex = 1 To MaxJctIndex
                ' VB's And binds tighter than Or, so each "NumberOfPipes = 1" test applies only to
                ' the junction type beside it. A relief valve is skipped when it has one pipe or
                ' when its ReliefValveType is 3.
                If JctObj(JctIndex).JctType = JunctionType.JT_rotaryPump Or JctObj(JctIndex).JctType = JunctionType.JT_FIXED_FLOW_PUMP Or JctObj(JctIndex).JctType = JunctionType.JT_FIXED_POWER_PUMP Or JctObj(JctIndex).JctType = JunctionType.JT_inlineValve And JctObj(JctIndex).NumberOfPipes = 1 Or JctObj(JctIndex).JctType = JunctionType.JT_BALLVALVE And JctObj(JctIndex).NumberOfPipes = 1 Or JctObj(JctIndex).JctType = JunctionType.JT_EndWithOneJct Or JctObj(JctIndex).JctType = JunctionType.JT_exit Or JctObj(JctIndex).JctType = JunctionType.JT_MeterRunStation Or JctObj(JctIndex).JctType = JunctionType.JT_ReliefValve And JctObj(JctIndex).NumberOfPipes = 1 Or JctObj(JctIndex).JctType = JunctionType.JT_ReliefValve And ReliefValveType(JctIndex) = 3 Or JctObj(JctIndex).JctType = JunctionType.JT_SURGE Or JctObj(JctIndex).JctType = JunctionType.JT_startPoint And JctObj(JctIndex).NumberOfPipes = 1 Or JctObj(JctIndex).JctType = JunctionType.JT_Strainer And JctObj(JctIndex).NumberOfPipes = 1 Then
                    Continue For
                End If
                WriteWarning = False
                If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                    FlowVal = JctFlowAry(JctIndex)
                Else
                    FlowVal = JctFlowTimeAry(JctIndex, TimeStep)
                End If
                ' For a pressure boundary with boundary flow units, the specified boundary flow is
                ' subtracted. In steady runs, or when there is no transient, the solver value is
                ' used. Otherwise the control value is evaluated at TimeStep × TimeStepSeconds;
                ' for example, step 20 at 0.05 s is 1.0 s.
                If JctObj(JctIndex).JctType = JunctionType.JT_pressureBC Then
                    If CommonStrings.UnitsExist(JctObj(JctIndex).JBranch.BoundaryFlowUnits) Then
                        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Or Not JctObj(JctIndex).JBranch.TransientExists Then
                            FlowVal = FlowVal - JctObj(JctIndex).JBranch.BoundaryFlowSolver
                        Else
                            TS = TimeStep * TransientControl.TimeStepSeconds
                            FlowVal = FlowVal - GetControlParameterValue(JctIndex, TS, JctObj(JctIndex).JBranch.SteadyFlow, JctObj(JctIndex).JBranch.BoundaryFlowType, -1, False)
                        End If
                    End If
                End If
                ' Volume solutions use an absolute limit of 10 × AbsFlowTolerance. Mass solutions
                ' scale with the junction's largest inflow; for example, RelFlowTolerance 0.0001
                ' and a max inflow of 50 give a limit of 0.05. The test reads
                ' SolutionData.FlowType, while unit conversion below reads ParameterData.FlowType.
                If FlowVal > GetSpecialOutputFlags(0, True) Then
                    If ComponentData.SolutionData.FlowType = hydDimensionEnum.FT_Volume Then
                        If Abs(FlowVal) > 10 * AbsFlowTolerance Then
                            WriteWarning = True
                        End If
                    Else
                        If Abs(FlowVal) > 10 * RelFlowTolerance * MaxFlowIntoJct(JctIndex, hydDimensionEnum.FT_Mass) Then
                            WriteWarning = True
                        End If
                    End If
                    If WriteWarning Then
                        Select Case ComponentData.ParameterData.FlowType
                            Case hydDimensionEnum.FT_Volume
                                ' For volume display, the value is divided by the junction's
                                ' average density and then converted from cfs into FlowVal2. For
                                ' mass display, FlowVal is converted in place from lbm/s.
                                FlowVal2 = FlowVal / Solver3.AvgRhoAtJct(JctIndex) * Units_Mod.Convert_From_CFS(FlowUnits)
                            Case hydDimensionEnum.FT_Mass
                                FlowVal *= Units_Mod.Convert_from_lbm_s(FlowUnits)
                        End Select
                    End If
                    If WriteWarning Then
                        Dim IncludeTime As Boolean = False
                        Dim TempStr As New List(Of String)
                        Select Case ComponentData.ParameterData.FlowType
                            Case hydDimensionEnum.FT_Volume
                                TempStr.Add(JctObj(JctIndex).NumberAndName)
                                TempStr.Add(CommonStrings.ToSTR(FlowVal2) & " " & Units_Mod.GetCustomDisplayUnit(UnitsEnum.unitsFlow, FlowUnits.Trim))
                            Case hydDimensionEnum.FT_Mass
                                TempStr.Add(JctObj(JctIndex).NumberAndName)
                                TempStr.Add(CommonStrings.ToSTR(FlowVal) & " " & Units_Mod.GetCustomDisplayUnit(UnitsEnum.unitsMassFlow, FlowUnits.Trim))
                        End Select
                        ' XTS transient runs add the time text as a third string. The time unit is
                        ' appended to it only when TimeFormatIndex is 0.
                        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                            IncludeTime = True
                            TempStr.Add(FORMOutput.CurrentTimeText(TimeStep, False))
                            If OutputData.TimeFormatIndex = 0 Then
                                TempStr(2) &= " " & Units_Mod.GetCustomDisplayUnit(UnitsEnum.unitsTime, CStr(OutputData.TimeFormat))
                            End If
                        End If
                        ' Keyed by junction number; a junction can be reported once for every
                        ' sampled time step at which it fails.
                        MessageManager.addMessage(MessageMgr.messageTypeEnum.JctFlowImbalance, TempStr, JctObj(JctIndex).Number)
                    End If
                End If
            Next JctIndex
        Next TimeStep
    End Sub


End Module
