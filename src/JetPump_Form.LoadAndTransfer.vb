' Jet pump junction editor form code that loads a junction into the controls, checks the entries
' on close and writes them back to the junction object. SetupFormBeforeLoad calls New_JctLoad,
' which copies the stored junction (or the index 0 template) into FormJctObj and fills the combos.
' It then calls Load_JetPumpData to fill the controls. DataOnCloseOK runs range checks that share
' one ChngFlag, and Transfer_JetPump_Data copies control values back into FormJctObj.JJetPump, the
' optimization flag and the design alerts. The F2 handler toggles highlight colors and is also
' called from code during load and by ToggleHighlightTwice; LoadFlag marks the loading period.
#Region "Imports"

Imports System.Math
Imports CodeBase.Units_Mod
Imports CodeBase.CommonControls
Imports CodeBase.Junction_Mod
#End Region

Partial Class JetPump_Form
    Inherits System.Windows.Forms.Form
    Implements Junction_Mod.iCommonJunctionForm

#Region "Form Events"
    ''' <summary>
    ''' Returns -1 when no check set ChngFlag and CloseFormFlag is still True at the end, otherwise
    ''' 0, so a single failed check is enough to give 0.
    ''' </summary>
    Private Function DataOnCloseOK() As Integer
        'This function makes sure data is good before user leaves the form.

        If EXE_Mode Then On Error Resume Next

        ' CloseFormFlag is set True here so that a check which clears it can be detected at the
        ' end.
        Dim ReturnCode As Integer = -1
        CloseFormFlag = True
        Dim ChngFlag As Boolean = False

        'for junctions that exist in a scenario, check for duplicate numbers
        If CurrentJctIndex > 0 Then   'make sure the junction exists
            ' A blank junction number is put back from the stored junction instead of being
            ' checked, so the number cannot be left empty.
            If String.IsNullOrEmpty(TXT_JctNumber.Text) Then
                TXT_JctNumber.Text = ToSTR(JctObj(CurrentJctIndex).Number)
            Else
                ChkJctNum(Me, ChngFlag)
            End If
        End If

        ' The state of the initial pressure option is passed with the value so the check can take
        ' it into account.
        CheckSpecWinPressure(TXT_InitialPressure, CMB_InitialPressureUnits,
                             "Initial pressure", ChngFlag, OPT_InitialPressure_Pressure.Checked)
        CheckSpecWinTemperature(TXT_InitialTemperature, CMB_InitialTemperatureUnits, ChngFlag)

        ' Each ratio is checked against a lower bound of 0 given as greater-or-equal, with no
        ' upper limit; all four share ChngFlag, so any failure affects the return code.
        CheckParameterMagnitude(TXT_MaxFlow, "Flow Ratio", 0, magnitudeValueTypeEnum.magnitudeValueGTEQ, 0, magnitudeValueTypeEnum.magnitudeValueNoLimit, ChngFlag, False)
        CheckParameterMagnitude(TXT_PMaxFlow, "Pressure Ratio", 0, magnitudeValueTypeEnum.magnitudeValueGTEQ, 0, magnitudeValueTypeEnum.magnitudeValueNoLimit, ChngFlag, False)
        CheckParameterMagnitude(TXT_PZeroFlow, "Pressure Ratio", 0, magnitudeValueTypeEnum.magnitudeValueGTEQ, 0, magnitudeValueTypeEnum.magnitudeValueNoLimit, ChngFlag, False)
        CheckParameterMagnitude(TXT_SupplyFlow, "Supply Flow Rate", 0, magnitudeValueTypeEnum.magnitudeValueGTEQ, 0, magnitudeValueTypeEnum.magnitudeValueNoLimit, ChngFlag, False)

        CheckSpecWinTemperature(TXT_SupplyTemp, CMB_SupplyTempUnits, ChngFlag)
        CheckParameterMagnitude(TXT_DesignFactorJct, "Design Factor", 0, magnitudeValueTypeEnum.magnitudeValueGTEQ, 0, magnitudeValueTypeEnum.magnitudeValueNoLimit, ChngFlag, False)

        ' Supply pressure is range-checked only when the pressure option is chosen; a head entry
        ' skips this check.
        If OPT_SupplyPressureType_Pressure.Checked = True Then
            CheckSpecWinPressure(TXT_SupplyPressure, CMB_SupplyPressureUnits,
                                 "supply pressure", ChngFlag, OPT_SupplyPressureType_Pressure.Checked)
        End If

        ' A check that cleared CloseFormFlag counts as a change even if it left ChngFlag alone.
        If CloseFormFlag = False Then ChngFlag = True
        If ChngFlag = True Then ReturnCode = 0
        Return ReturnCode
    End Function

    Private Sub JetPumpForm_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.DoubleClick
        ' Double-clicking the form acts like pressing F2 and toggles highlighting.
        JetPumpForm_KeyDown(Me, New System.Windows.Forms.KeyEventArgs(Keys.F2))
    End Sub

    Private Sub CHK_DefaultIconSize_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CHK_DefaultIconSize.CheckStateChanged
        ' The icon size label and combo are enabled together, only when the default size box is
        ' not checked.
        LBL_IconSize.Enabled = Not CBoolean(ToSTR(CHK_DefaultIconSize.CheckState))
        CMB_IconSize.Enabled = LBL_IconSize.Enabled
        ' Unchecking shows the workspace junction icon size as the starting choice; a lookup
        ' failure is ignored and the selection stays as it was.
        If CHK_DefaultIconSize.CheckState = CheckState.Unchecked Then
            Try
                CMB_IconSize.SelectedIndex = GetWSJctIconSizeIndex(WorkspacePref.JunctionIconSize)
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub JetPumpForm_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As Integer = (CInt(eventArgs.KeyCode))
        ' Modifier flags sit above the low 16 bits of KeyData, so integer division by 65536 moves
        ' them down; Shift (65536) gives 1 and Control (131072) gives 2.
        Dim Shift As Integer = (eventArgs.KeyData \ 65536)

        ' F2 is matched on KeyCode alone, so it toggles with or without modifier keys.
        If KeyCode = Keys.F2 Then 'toggle highlight
            HighlightOn = Not HighlightOn
            ' When the form's new state differs from the global highlight setting, the main
            ' window's highlight menu routine is called.
            If HighlightOn <> ParameterData.Highlight Then
                FORMMDI.MNU_OptionsHighlight(True)
            End If

            ' LabelColor goes on the editable text boxes and BackColor on the connected pipe
            ' labels; when highlighted both use the same color, otherwise the text boxes get
            ' Window and the labels get Control.
            Dim LabelColor, BackColor As Color

            If HighlightOn = True Then
                LabelColor = GetHighlightColor()
                BackColor = LabelColor
            Else
                HighlightOn = False
                LabelColor = System.Drawing.SystemColors.Window
                BackColor = System.Drawing.SystemColors.Control
            End If

            Me.LBL_ConnectedPipe_Upstream.BackColor = BackColor
            Me.LBL_ConnectedPipe_Downstream.BackColor = BackColor

            Me.TXT_Elevation.BackColor = LabelColor
            ' The outlet elevation box is highlighted only while "elevation same" is unchecked;
            ' otherwise it keeps the Control color.
            If CHK_ElevationSame.CheckState = CheckState.Unchecked Then
                Me.TXT_ElevationOut.BackColor = LabelColor
            Else
                Me.TXT_ElevationOut.BackColor = System.Drawing.SystemColors.Control
            End If
            Me.TXT_SupplyPressure.BackColor = LabelColor
            ' Supply temperature is recolored only when heat transfer is modeled; otherwise its
            ' color is not touched.
            If IsHeatTransferModeled() Then Me.TXT_SupplyTemp.BackColor = LabelColor

            Me.TXT_SupplyFlow.BackColor = LabelColor
            Me.TXT_PZeroFlow.BackColor = LabelColor
            Me.TXT_PMaxFlow.BackColor = LabelColor
            Me.TXT_MaxFlow.BackColor = LabelColor

        ElseIf eventArgs.Modifiers = Keys.Control And eventArgs.KeyCode = Keys.K Then
            ' Ctrl+K leaves the handler at once, so none of the later key branches run for it.
            Exit Sub
        ElseIf KeyCode = Keys.F5 And MaxJctIndex > 1 And FormUsage <> specwinUsageEnum.specwinUsageNormalNoJump Then
            ' Modifiers pick the FindNextJct arguments: Control negates the index and Shift passes
            ' True. For example, with CurrentJctIndex 4, Ctrl+Shift+F5 calls FindNextJct(-4,
            ' True).
            Select Case eventArgs.Modifiers
                Case Keys.Control 'control key
                    JumpToJctIndex = FindNextJct(-CurrentJctIndex, False)
                Case Keys.Shift 'shift key
                    JumpToJctIndex = FindNextJct(CurrentJctIndex, True)
                Case Keys.Shift Or Keys.Control 'shift+control key
                    JumpToJctIndex = FindNextJct(-CurrentJctIndex, True)
                Case Else
                    JumpToJctIndex = FindNextJct(CurrentJctIndex, False)
            End Select

            ' The jump button handler performs the jump using the JumpToJctIndex just set.
            BTN_Jump_Click(BTN_Jump, New System.EventArgs())
            KeyCode = 0

        ElseIf KeyCode = Keys.F1 Then 'Help
            BTN_Help_Click(BTN_Help, New System.EventArgs())
            KeyCode = 0
        End If
    End Sub

#End Region

#Region "Data File Read/Write"

    ''' <summary>
    ''' Resets the cancel and jump state, then builds the form object, tab icons and layout before
    ''' New_JctLoad fills the data, which relies on them.
    ''' </summary>
    Private Sub SetupFormBeforeLoad()
        Cancelled = False
        JumpToJctIndex = 0
        JumpToPipeIndex = 0

        Me.ForeColor = System.Drawing.SystemColors.WindowText

        SetFormObj()
        SetTabIconImages()
        TAB_Specs.ImageList = TabIcons
        ArrangeForm()
        New_JctLoad()
    End Sub

    Private Sub Load_JetPumpData()
        If EXE_Mode Then On Error Resume Next

        Dim I As Integer

        'Load Basic Junction Data 
        SetupJctName(Me)
        If CurrentJctIndex > 0 Then
            SetConnectedPipeLabels()
        End If

        ' OriginalCustomData stays empty unless a custom name is set; the snapshot taken here is
        ' later compared by Transfer_JetPump_Data to decide whether the custom link survives.
        OriginalCustomData = ""
        If Not EmptyString(FormJctObj.CustomName) Then
            SetCustomCombo(Me)
            OriginalCustomData = FormJctObj.JJetPump.BuildJctTypeData(True)
        End If

        With FormJctObj.JJetPump
            ' Each handler is called directly after setting Checked because CheckedChanged does
            ' not fire when the option is already checked, and the dependent controls still need
            ' setting up.
            Select Case .SupplyFlowType
                Case JetPump.SupplyFlowTypeEnum.SupplyFlowTypeVolumetric
                    OPT_SupplyFlowType_Volumetric.Checked = True
                    OPT_SupplyFlowType_Volumetric_CheckedChanged(OPT_SupplyFlowType_Volumetric, New EventArgs())

                Case JetPump.SupplyFlowTypeEnum.SupplyFlowTypeMass
                    OPT_SupplyFlowType_Mass.Checked = True
                    OPT_SupplyFlowType_Mass_CheckedChanged(OPT_SupplyFlowType_Mass, New EventArgs())

            End Select

            Select Case .SupplyPressureType
                Case JetPump.SupplyPressureTypeEnum.supplyhead
                    OPT_SupplyPressureType_Head.Checked = True
                    OPT_SupplyPressureType_Head_CheckedChanged(OPT_SupplyPressureType_Head, New EventArgs())

                Case JetPump.SupplyPressureTypeEnum.supplypressure
                    OPT_SupplyPressureType_Pressure.Checked = True
                    OPT_SupplyPressureType_Pressure_CheckedChanged(OPT_SupplyPressureType_Pressure, New EventArgs())

            End Select

            ' Ratios are shown only when greater than 0, so the -1 that Transfer_JetPump_Data
            ' stores for a blank field, and a stored 0, both reload as blank.
            TXT_PZeroFlow.Text = ""
            TXT_PMaxFlow.Text = ""
            TXT_MaxFlow.Text = ""
            TXT_SupplyTemp.Text = ""

            If .PRatioZeroFlowRatio > 0 Then
                TXT_PZeroFlow.Text = ToSTR(.PRatioZeroFlowRatio)
            Else
                TXT_PZeroFlow.Text = ""
            End If

            If .PRatioMaxFlowRatio > 0 Then
                TXT_PMaxFlow.Text = ToSTR(.PRatioMaxFlowRatio)
            Else
                TXT_PMaxFlow.Text = ""
            End If

            If .MaxFlowRatio > 0 Then
                TXT_MaxFlow.Text = ToSTR(.MaxFlowRatio)
            Else
                TXT_MaxFlow.Text = ""
            End If

            Select Case .SupplyFlowType
                Case JetPump.SupplyFlowTypeEnum.SupplyFlowTypeVolumetric
                    OPT_SupplyFlowType_Volumetric.Checked = True
                    OPT_SupplyFlowType_Volumetric_CheckedChanged(OPT_SupplyFlowType_Volumetric, New EventArgs())

                Case JetPump.SupplyFlowTypeEnum.SupplyFlowTypeMass
                    OPT_SupplyFlowType_Mass.Checked = True
                    OPT_SupplyFlowType_Mass_CheckedChanged(Me.OPT_SupplyFlowType_Mass, New EventArgs())

            End Select

            TXT_SupplyFlow.Text = ""
            ' The supply flow value is shown only when its units string exists and the units combo
            ' accepts it; otherwise the field stays blank so no number appears without units.
            If UnitsExist(.SupplyFlowUnits) Then
                If Change_ComboBox_ListIndex(CMB_SupplyFlowUnits, .SupplyFlowUnits, False, False, False) Then
                    TXT_SupplyFlow.Text = ToSTR(.SupplyFlow)
                End If
            End If

            Select Case .SupplyPressureType
                Case JetPump.SupplyPressureTypeEnum.supplyhead
                    OPT_SupplyPressureType_Head.Checked = True
                    OPT_SupplyPressureType_Head_CheckedChanged(OPT_SupplyPressureType_Head, New EventArgs())

                Case JetPump.SupplyPressureTypeEnum.supplypressure
                    OPT_SupplyPressureType_Pressure.Checked = True
                    OPT_SupplyPressureType_Pressure_CheckedChanged(OPT_SupplyPressureType_Pressure, New EventArgs())

            End Select

            TXT_SupplyPressure.Text = ""
            If UnitsExist(.SupplyPressureUnits) Then
                If Change_ComboBox_ListIndex(CMB_SupplyPressureUnits, .SupplyPressureUnits, False, False, False) Then
                    TXT_SupplyPressure.Text = ToSTR(.SupplyPressure)
                End If
            End If

            ' Without heat transfer the temperature frame is disabled and the supply temperature
            ' text stays empty from the clearing above.
            If IsHeatTransferModeled() Then
                TXT_SupplyTemp.Text = ""
                If UnitsExist(.SupplyTemperatureUnits) Then
                    If Change_ComboBox_ListIndex(CMB_SupplyTempUnits, .SupplyTemperatureUnits, False, False, False) Then
                        TXT_SupplyTemp.Text = ToSTR(.SupplyTemperature)
                    End If
                End If
            Else
                EnableControlsInContainer(Me, FRM_Temp, False, False, True)
                FRM_Temp.Enabled = False
            End If

            'Set up the Analysis Type Frame
            ClearOptions(FRM_Sizing)

            ' After ClearOptions, the "costs options anyway" flag leaves every option unchecked
            ' when automated sizing is used anywhere; TransferOptimizationData then leaves
            ' OptimizeFlag unchanged.
            Select Case .OptimizeFlag
                Case Table.SpecWinOptimizeFlagEnum.optimizeNone
                    OPT_IncludeCost_DoNotInclude.Checked = True
                Case Table.SpecWinOptimizeFlagEnum.optimizeCosts
                    OPT_IncludeCost_CostReportOnly.Checked = True
                Case Table.SpecWinOptimizeFlagEnum.optimizeCostsOptionsAnyway
                    If IsAutomatedSizingUsedAny() Then
                    Else
                        OPT_IncludeCost_CostReportOnly.Checked = True
                    End If
            End Select

            'cost information  
            FillJctCostInfo(LST_CostsInfo, FormJctObj)

        End With 'FormJctObj.JJetPump

        'Design Alerts 
        With FormJctObj
            ' The original alert IDs are saved in a 1-based array; element 0 is allocated but not
            ' filled.
            NumSaveDAIDs = .NumDesignAlerts
            ReDim SaveDAIDs(NumSaveDAIDs)
            For I = 1 To .NumDesignAlerts
                SaveDAIDs(I) = .DesignAlertID(I)
            Next I
            DesignAlertMgr.FillDesignAlertCheckedList(LST_DesignAlerts, 1, False)
            ' Only alerts with version 2 or higher are checked; IDs not found in the list return a
            ' negative index and are skipped. Transfer_JetPump_Data writes version 2 for every
            ' checked alert.
            For I = 1 To .NumDesignAlerts
                If (.DesignAlertVersion(I) >= 2) Then
                    Dim Index As Integer = Find_ListBox_ItemData_ListIndex(LST_DesignAlerts, .DesignAlertID(I))
                    If Index >= 0 Then
                        LST_DesignAlerts.SetItemChecked(Index, True)
                    End If
                End If
            Next I
        End With

        ' Common junction data is loaded after the jet pump fields, and the tab indicators are
        ' updated last so they reflect everything loaded.
        LoadCommonJctData(Me)

        CheckOptionalDataOnTab()
        CheckDesignAlertsOnTab()
    End Sub

    ''' <summary>
    ''' Writes 0, 2 or 3 from the option chosen; if no option is checked, OptimizeFlag keeps its
    ''' loaded value.
    ''' </summary>
    Private Sub TransferOptimizationData()
        If EXE_Mode Then On Error Resume Next

        With FormJctObj.JJetPump
            If OPT_IncludeCost_DoNotInclude.Checked Then
                .OptimizeFlag = 0
            ElseIf OPT_IncludeCost_CostReportOnly.Checked Then
                .OptimizeFlag = 2
            ElseIf OPT_IncludeCost_All.Checked Then
                .OptimizeFlag = 3
            End If
        End With
    End Sub
    'Set up control array for units
    Private Sub Load_Units()
        Load_Temperature_Units(CMB_InitialTemperatureUnits)
        Load_Temperature_Units(CMB_SupplyTempUnits)
    End Sub

    ''' <summary>
    ''' LoadFlag stays True throughout so ToggleHighlightTwice does nothing until loading ends.
    ''' </summary>
    Private Sub New_JctLoad()
        If EXE_Mode Then On Error Resume Next
        BTN_Cancel.Enabled = True
        LoadFlag = True 'we are busy loading things

        Dim PipeNum As Integer
        Dim I As Integer

        ' Index 0 means the junction has no stored entry. Only global edit and custom review copy
        ' the whole template JctObj(0); other cases copy just its icon index and rotation.
        If CurrentJctIndex = 0 Then 'data has not been saved
            SetGlblEdt()
            If FormUsage = specwinUsageEnum.specwinUsageCustomJctReview Then
                FormJctObj.CopyMeFrom(JctObj(0), 1)
            Else
                With FormJctObj
                    .IconIndex = JctObj(0).IconIndex
                    .IconRotation = JctObj(0).IconRotation
                End With
            End If

            If FormUsage = specwinUsageEnum.specwinUsageGlobalEdit Then
                FormJctObj.CopyMeFrom(JctObj(0), 1)
            End If
        Else    'data has been saved
            ' The stored junction refreshes its connected pipes before it is copied, so the pipe
            ' labels see current pipe numbers.
            PipeNum = JctObj(CurrentJctIndex).SetConnectedPipes(True, False)
            FormJctObj.CopyMeFrom(JctObj(CurrentJctIndex), 1)
            TXT_JctNumber.Text = ToSTR(FormJctObj.Number)
            FormJctObj.JctIndex = CurrentJctIndex
            ' The specific junction type keeps the parent index as a negative number.
            FormJctObj.SpecificJunctionType.ParentJctIndex = CInt(-CurrentJctIndex)
        End If

        ' Unit combos are filled before Load_JetPumpData, which selects units in them.
        Load_Units()

        'Load Custom Lists
        LoadCustomData(CMB_CustomList, 18)
        'Load same as units
        LoadJctsIntoCombo(CMB_SameAs, 18, False, FormJctObj.Number, False, False, True, False)

        'Add "Current Junction Values" to the begining of the CMB_SameAs list
        'if there is data from the parent scenario that can be compared to
        I = ScenarioMgr.FindParentArrayIndex(1, JctObj(CurrentJctIndex).Number)  'looking for the parent junction
        ' A found parent junction is inserted at the top of the "same as" list, and the selection
        ' is cleared so nothing is applied automatically.
        If I > 0 Then
            CMB_SameAs.AFTListInsert(0, "Parent Junction Data", I)
            CType(CMB_SameAs, ComboBox).SelectedIndex = -1
        End If

        Load_JetPumpData()

        ' Review usages and read-only scenarios make the form read-only; otherwise the no-jump
        ' usage only disables the jump button.
        If FormUsage = specwinUsageEnum.specwinUsageDataReview Or FormUsage = specwinUsageEnum.specwinUsageCustomJctReview Then
            SetupReadOnly()
        ElseIf ScenarioMgr.ActiveScenario.ReadOnlyScenarioFlag > 0 Then
            SetupReadOnly()
        ElseIf FormUsage = specwinUsageEnum.specwinUsageNormalNoJump Then
            BTN_Jump.Enabled = False
        End If

        With Me.TXT_JctNumber
            .SelectionStart = 0
            .SelectionLength = Me.TXT_JctNumber.Text.Length
        End With

        CloseFormFlag = False
        ' The F2 call below inverts this value, so the final HighlightOn is the opposite of what
        ' CheckHighlight returns, and the matching colors are applied.
        HighlightOn = CheckHighlight()
        'Ensure that data is highlighted on form load
        JetPumpForm_KeyDown(Me, New System.Windows.Forms.KeyEventArgs(Keys.F2))
        ' LoadFlag is cleared before the elevation default is set, so later highlight refreshes
        ' run.
        LoadFlag = False 'we were busy loading things and we are done. 
        If String.IsNullOrEmpty(TXT_Elevation.Text) Then
            SetLastElevationData(CMB_ElevationUnits, TXT_Elevation)
        End If
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub
#End Region

#Region "Undefined Effects Event Methods"
    Private Sub LST_Undefined_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles LST_Undefined.SelectedIndexChanged
        With LST_Undefined
            ' The selection is cleared whenever the list has items, so the list only displays
            ' entries and never keeps a selection.
            If .AFTList.Count > 0 Then .SelectedIndex = -1
        End With
    End Sub

#End Region

#Region "Common Junction Form Code"

    ''' <summary>
    ''' Positive pipe numbers mark the upstream pipe and negative ones the downstream pipe, shown as
    ''' absolute values. For example, PipeNumber(1) = -7 and PipeNumber(2) = 3 show 3 upstream and 7
    ''' downstream; two positive numbers show the first upstream and "None" downstream.
    ''' </summary>
    Private Sub SetConnectedPipeLabels()
        If EXE_Mode Then On Error Resume Next

        'The number displayed in the Connected Pipe Labels (LBLs 27 & 28) MUST match the junction.PipeNumber(x) data
        'If a pipe is defined as going out of the junction then the PipeNumber(X) data is negative and the data in the
        'pipe label MUST be positive! No negative numbers can be displayed in the labels

        Dim Pipe1Num As Integer = FormJctObj.PipeNumber(1)
        Dim Pipe2Num As Integer = FormJctObj.PipeNumber(2)

        If Pipe1Num > 0 Then
            LBL_ConnectedPipe_Upstream.Text = ToSTR(Pipe1Num)
        ElseIf Pipe2Num > 0 Then
            LBL_ConnectedPipe_Upstream.Text = ToSTR(Pipe2Num)
        Else
            LBL_ConnectedPipe_Upstream.Text = "None"
        End If

        If Pipe1Num < 0 Then
            LBL_ConnectedPipe_Downstream.Text = ToSTR(Abs(Pipe1Num))
        ElseIf Pipe2Num < 0 Then
            LBL_ConnectedPipe_Downstream.Text = ToSTR(Abs(Pipe2Num))
        Else
            LBL_ConnectedPipe_Downstream.Text = "None"
        End If

    End Sub

    'Set junction number to blank, unable to jump 
    'next or back and connected pipe number = none 
    'so that you won't mixa current global junction
    'data with other junction data in the database 
    'and cause problems.
    Private Sub SetGlblEdt()
        TXT_JctNumber.Text = ""
        TXT_JctNumber.Enabled = False
        LBL_JctNumber.Enabled = False
        BTN_Jump.Enabled = False
        LBL_UpstreamPipe.Enabled = False
        LBL_DownstreamPipe.Enabled = False
        LBL_ConnectedPipe_Upstream.Text = "None"
        LBL_ConnectedPipe_Upstream.Enabled = False
        LBL_ConnectedPipe_Downstream.Text = "None"
        LBL_ConnectedPipe_Downstream.Enabled = False
    End Sub
    ''' <summary>
    ''' Two F2 toggles leave HighlightOn unchanged but reapply the colors, picking up state changes
    ''' such as the elevation checkbox; it does nothing while loading.
    ''' </summary>
    Private Sub ToggleHighlightTwice()
        If LoadFlag = False Then
            JetPumpForm_KeyDown(Me, New System.Windows.Forms.KeyEventArgs(Keys.F2))
            JetPumpForm_KeyDown(Me, New System.Windows.Forms.KeyEventArgs(Keys.F2))
        End If
    End Sub

    Private Sub Transfer_JetPump_Data(ByVal ChangeTag As Boolean)
        If EXE_Mode Then On Error Resume Next
        Dim TypeData As String
        Dim Usage As datasourceEnum
        Dim ScenarioData As String

        'Basic Junction Data
        XferCommonJctData(Me, ChangeTag)

        'Jet Pump Data
        With FormJctObj.JJetPump

            ' A blank ratio is stored as -1, which Load_JetPumpData shows as blank again.
            If Not String.IsNullOrEmpty(TXT_PZeroFlow.Text) Then
                .PRatioZeroFlowRatio = CSingle(TXT_PZeroFlow.Text, False, False)
            Else
                .PRatioZeroFlowRatio = -1
            End If
            If Not String.IsNullOrEmpty(TXT_PMaxFlow.Text) Then
                .PRatioMaxFlowRatio = CSingle(TXT_PMaxFlow.Text, False, False)
            Else
                .PRatioMaxFlowRatio = -1
            End If
            If Not String.IsNullOrEmpty(TXT_MaxFlow.Text) Then
                .MaxFlowRatio = CSingle(TXT_MaxFlow.Text, False, False)
            Else
                .MaxFlowRatio = -1
            End If

            If OPT_SupplyFlowType_Volumetric.Checked Then
                .SupplyFlowType = JetPump.SupplyFlowTypeEnum.SupplyFlowTypeVolumetric
            ElseIf OPT_SupplyFlowType_Mass.Checked Then
                .SupplyFlowType = JetPump.SupplyFlowTypeEnum.SupplyFlowTypeMass
            End If
            ' Supply flow and pressure are converted without a blank check, unlike the ratios
            ' above.
            .SupplyFlow = CSingle(TXT_SupplyFlow.Text, False, False)
            .SupplyFlowUnits = CMB_SupplyFlowUnits.Text

            If OPT_SupplyPressureType_Head.Checked Then
                .SupplyPressureType = JetPump.SupplyPressureTypeEnum.supplyhead
            ElseIf OPT_SupplyPressureType_Pressure.Checked Then
                .SupplyPressureType = JetPump.SupplyPressureTypeEnum.supplypressure
            End If
            .SupplyPressure = CSingle(TXT_SupplyPressure.Text, False, False)
            .SupplyPressureUnits = CMB_SupplyPressureUnits.Text

            ' Without heat transfer the supply temperature is stored as 0 with units "None".
            If IsHeatTransferModeled() Then
                .SupplyTemperature = CSingle(TXT_SupplyTemp.Text, False, False)
                .SupplyTemperatureUnits = CMB_SupplyTempUnits.Text
            Else
                .SupplyTemperature = 0
                .SupplyTemperatureUnits = "None"
            End If

        End With

        'Set Optimizations
        TransferOptimizationData()

        'Write Custom Data
        If Not EmptyString(FormJctObj.CustomName) Then
            ' The rebuilt type data is compared with the OriginalCustomData snapshot. If any field
            ' in the result is not null, the custom name is set to "None" and the custom link is
            ' dropped.
            TypeData = FormJctObj.JJetPump.BuildJctTypeData(True)
            ScenarioData = FormJctObj.JJetPump.BuildJctTypeScenarioData(3, 2, TypeData, 0, 2, OriginalCustomData, 0, 0, Usage, "", -1, 0, 0, 0)
            ' Outside custom edit, non-custom fields are removed so only custom fields decide
            ' whether the link is dropped.
            If FormUsage <> specwinUsageEnum.specwinUsageCustomJctEdit Then ScenarioData = FormJctObj.JJetPump.RemoveNonCustomData(ScenarioData)
            If Not AreAllFieldsNull(ScenarioData, 0) Then
                FormJctObj.CustomName = "None"
            End If
        End If

        'Transfer Design Alerts
        With FormJctObj
            ' Alerts are rebuilt from scratch out of the checked items, each at version 2, which
            ' matches the version filter in Load_JetPumpData.
            .ClearAllDesignAlerts()
            For Each DjctDA As AFTListItem In LST_DesignAlerts.CheckedItems
                .AddDesignAlert(DjctDA.Value, 2, objtypesEnum.objtypeJct)
            Next DjctDA
        End With

    End Sub


#End Region

End Class
