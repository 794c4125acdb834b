' Connects the three-way valve junction form's controls to its data and layout, mostly by calling
' shared helpers in CommonControls and Junction_Mod. Several handlers share form state:
' PreviousType holds the last transient start mode, each pipe combo's Tag holds its previous
' index, and LoadFlag and HighlightOn gate extra work. The cost radio buttons and constraint
' buttons all end in the same CheckOptimizationOnTab call. The transient start options rebuild the
' event frames and tab titles. The grid, button and menu handlers share one context menu,
' mEditGrid, and show or hide its time items depending on which control raised the event.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Windows.Forms

Partial Friend Class ThreeWayValve_Form
    Inherits System.Windows.Forms.Form
    Implements Junction_Mod.iCommonJunctionForm , Junction_Mod.iCommonJunctionTransientform

    Private Sub BTN_ShowCVOpenPctGraph_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs
                                             ) Handles BTN_ShowCVOpenPctGraph.Click

        ' Copies the percent-open loss entries into the junction object first, so the graph reads
        ' FormJctObj.JThreeWayValve.OpenPctInfo as the user last edited it rather than as it was
        ' stored before.
        Call TransferPercentLossDataToObject()

        Call CommonControls.DisplayQuickGraphData(Me, FormJctObj.JThreeWayValve.OpenPctInfo, "Open Percent", "CV", "Junction J" & CommonStrings.ToSTR(FormJctObj.Number), 3, "", "Cv #1", "Cv #2", 1, -1, 100000, -1, -1, True)
    End Sub

    ''' <summary>
    ''' Each constraint-selection button applies ListSelect with its own mode and then reruns the
    ''' same cost-option check. The check is repeated because the number of selected constraints
    ''' changes and is passed to CheckOptimizationOnTab. The modes are -1 to select all, 1 to invert
    ''' and 0 to deselect, as the comments show.
    ''' </summary>
    Private Sub BTN_SelectConstraint_All_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs
                                               ) Handles BTN_SelectConstraint_All.Click

        ' SELECT ALL
        CommonControls.ListSelect(-1, LST_Constraints, True)

        ' CHECK TO SEE IF COST TAB SHOULD BE TURNED ON
        If OPT_IncludeCost_DoNotInclude.Checked = True Then

            ' Each cost option passes a fixed pair of values: (-1, 0) for do not include, (0, 1)
            ' for report only and (1, 2) for all. The same mapping is repeated in every handler
            ' here that calls CheckOptimizationOnTab, so a change to one branch must be copied to
            ' all of them. If no cost option is checked, no call is made.
            Call Junction_Mod.CheckOptimizationOnTab(TAB_Sizing, -1, 0, LST_Constraints.SelectedItems.Count)

        ElseIf OPT_IncludeCost_CostReportOnly.Checked = True Then

            Call Junction_Mod.CheckOptimizationOnTab(TAB_Sizing, 0, 1, LST_Constraints.SelectedItems.Count)

        ElseIf OPT_IncludeCost_All.Checked = True Then

            Call Junction_Mod.CheckOptimizationOnTab(TAB_Sizing, 1, 2, LST_Constraints.SelectedItems.Count)

        End If
    End Sub
    Private Sub BTN_SelectConstraint_Invert_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs
                                                  ) Handles BTN_SelectConstraint_Invert.Click

        CommonControls.ListSelect(1, LST_Constraints, True) ' invert selection

        ' CHECK TO SEE IF COST TAB SHOULD BE TURNED ON
        If OPT_IncludeCost_DoNotInclude.Checked = True Then

            Call Junction_Mod.CheckOptimizationOnTab(TAB_Sizing, -1, 0, LST_Constraints.SelectedItems.Count)

        ElseIf OPT_IncludeCost_CostReportOnly.Checked = True Then

            Call Junction_Mod.CheckOptimizationOnTab(TAB_Sizing, 0, 1, LST_Constraints.SelectedItems.Count)

        ElseIf OPT_IncludeCost_All.Checked = True Then

            Call Junction_Mod.CheckOptimizationOnTab(TAB_Sizing, 1, 2, LST_Constraints.SelectedItems.Count)

        End If
    End Sub
    Private Sub BTN_SelectConstraint_None_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs
                                                ) Handles BTN_SelectConstraint_None.Click

        CommonControls.ListSelect(0, LST_Constraints, True) ' deselect all

        ' CHECK TO SEE IF COST TAB SHOULD BE TURNED ON
        If OPT_IncludeCost_DoNotInclude.Checked = True Then

            Call Junction_Mod.CheckOptimizationOnTab(TAB_Sizing, -1, 0, LST_Constraints.SelectedItems.Count)

        ElseIf OPT_IncludeCost_CostReportOnly.Checked = True Then

            Call Junction_Mod.CheckOptimizationOnTab(TAB_Sizing, 0, 1, LST_Constraints.SelectedItems.Count)

        ElseIf OPT_IncludeCost_All.Checked = True Then

            Call Junction_Mod.CheckOptimizationOnTab(TAB_Sizing, 1, 2, LST_Constraints.SelectedItems.Count)

        End If
    End Sub
    ''' <summary>
    ''' The Combined, Split1 and Split2 combos must each hold a different pipe. Each combo's Tag
    ''' stores its previous SelectedIndex as text. A clash is resolved by moving the other combo to
    ''' that previous index, which swaps the two selections.
    ''' </summary>
    Private Sub CMB_Pipes_Combined_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs
                                                        ) Handles CMB_Pipes_Combined.SelectedIndexChanged

        ' When EXE_Mode is set, an error in the rest of this handler is passed over and execution
        ' continues with the next statement.
        If EXE_Mode Then On Error Resume Next

        ' ChkCustomVal is skipped while LoadFlag is True, so filling the combos during loading
        ' does not trigger it.
        If LoadFlag <> True Then

            Call Junction_Mod.ChkCustomVal(CMB_CustomList)
        End If

        If CMB_Pipes_Split1.SelectedIndex = CMB_Pipes_Combined.SelectedIndex Then

            ' Example: Combined is 0 with Tag "0", Split1 is 1 and Split2 is 2, and the user picks
            ' 1 for Combined. Split1 matches, so it is set to 0, which raises Split1's own
            ' handler. There, Combined (1) and Split2 (2) both differ from 0, so that handler only
            ' stores Split1.Tag as "0". Back here, Split2 does not match, and Combined.Tag becomes
            ' "1".
            CMB_Pipes_Split1.SelectedIndex = CommonNumbers.CInteger(CMB_Pipes_Combined.Tag, False)
        End If

        If CMB_Pipes_Split2.SelectedIndex = CMB_Pipes_Combined.SelectedIndex Then

            CMB_Pipes_Split2.SelectedIndex = CommonNumbers.CInteger(CMB_Pipes_Combined.Tag, False)
        End If

        ' The Tag is written last because the clash checks above must read the old index. Writing
        ' it first would move the clashing combo to the new index and leave both combos on the
        ' same pipe.
        CMB_Pipes_Combined.Tag = CommonStrings.ToSTR(CMB_Pipes_Combined.SelectedIndex)
    End Sub

    ''' <summary>
    ''' Same swap rule as the Combined handler, seen from Split1: a clash with Combined or Split2
    ''' moves that combo to Split1's previous index, read from Split1's Tag.
    ''' </summary>
    Private Sub CMB_Pipes_Split1_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs
                                                      ) Handles CMB_Pipes_Split1.SelectedIndexChanged

        If EXE_Mode Then On Error Resume Next

        If LoadFlag <> True Then

            Call Junction_Mod.ChkCustomVal(CMB_CustomList)
        End If

        If CMB_Pipes_Combined.SelectedIndex = CMB_Pipes_Split1.SelectedIndex Then

            CMB_Pipes_Combined.SelectedIndex = CommonNumbers.CInteger(CMB_Pipes_Split1.Tag, False)
        End If

        If CMB_Pipes_Split2.SelectedIndex = CMB_Pipes_Split1.SelectedIndex Then

            CMB_Pipes_Split2.SelectedIndex = CommonNumbers.CInteger(CMB_Pipes_Split1.Tag, False)
        End If

        CMB_Pipes_Split1.Tag = CommonStrings.ToSTR(CMB_Pipes_Split1.SelectedIndex)
    End Sub
    ''' <summary>
    ''' Same swap rule for Split2. The nested handler raised by the swap finds no clash, so the
    ''' chain stops after one extra call.
    ''' </summary>
    Private Sub CMB_Pipes_Split2_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs
                                                      ) Handles CMB_Pipes_Split2.SelectedIndexChanged

        If EXE_Mode Then On Error Resume Next

        If LoadFlag <> True Then

            Call Junction_Mod.ChkCustomVal(CMB_CustomList)
        End If

        If CMB_Pipes_Combined.SelectedIndex = CMB_Pipes_Split2.SelectedIndex Then

            CMB_Pipes_Combined.SelectedIndex = CommonNumbers.CInteger(CMB_Pipes_Split2.Tag, False)
        End If

        If CMB_Pipes_Split1.SelectedIndex = CMB_Pipes_Split2.SelectedIndex Then

            CMB_Pipes_Split1.SelectedIndex = CommonNumbers.CInteger(CMB_Pipes_Split2.Tag, False)
        End If

        CMB_Pipes_Split2.Tag = CommonStrings.ToSTR(CMB_Pipes_Split2.SelectedIndex)
    End Sub
    ''' <summary>
    ''' The cost database label, list and button are enabled only when the cost data type is
    ''' monetary; the report-only handler repeats this test. CheckedChanged fires both for the radio
    ''' being cleared and for the one being set. That is why the tab check reads whichever option is
    ''' checked now rather than this sender's own state.
    ''' </summary>
    Private Sub OPT_IncludeCost_All_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs
                                                   ) Handles OPT_IncludeCost_All.CheckedChanged

        ' CHECK TO SEE IF Label for COST DATABASE SHOULD BE SHOWN/ENABLED
        If CostSettings.CostDataType = optobjCategoryEnum.optobjCatMonetary Then
            LBL_CostDBDesc.Enabled = True
            LST_CostsInfo.Enabled = True
            BTN_SetJctCost.Enabled = True
        Else
            LBL_CostDBDesc.Enabled = False
            LST_CostsInfo.Enabled = False
            BTN_SetJctCost.Enabled = False
        End If

        ' CHECK TO SEE IF COST TAB SHOULD BE TURNED ON
        If OPT_IncludeCost_DoNotInclude.Checked = True Then

            Call Junction_Mod.CheckOptimizationOnTab(TAB_Sizing, -1, 0, LST_Constraints.SelectedItems.Count)

        ElseIf OPT_IncludeCost_CostReportOnly.Checked = True Then

            Call Junction_Mod.CheckOptimizationOnTab(TAB_Sizing, 0, 1, LST_Constraints.SelectedItems.Count)

        ElseIf OPT_IncludeCost_All.Checked = True Then

            Call Junction_Mod.CheckOptimizationOnTab(TAB_Sizing, 1, 2, LST_Constraints.SelectedItems.Count)

        End If
    End Sub
    Private Sub OPT_IncludeCost_CostReportOnly_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs
                                                              ) Handles OPT_IncludeCost_CostReportOnly.CheckedChanged

        ' CHECK TO SEE IF Label for COST DATABASE SHOULD BE SHOWN/ENABLED
        If CostSettings.CostDataType = optobjCategoryEnum.optobjCatMonetary Then
            LBL_CostDBDesc.Enabled = True
            LST_CostsInfo.Enabled = True
            BTN_SetJctCost.Enabled = True
        Else
            LBL_CostDBDesc.Enabled = False
            LST_CostsInfo.Enabled = False
            BTN_SetJctCost.Enabled = False
        End If

        ' CHECK TO SEE IF COST TAB SHOULD BE TURNED ON
        If OPT_IncludeCost_DoNotInclude.Checked = True Then

            Call Junction_Mod.CheckOptimizationOnTab(TAB_Sizing, -1, 0, LST_Constraints.SelectedItems.Count)

        ElseIf OPT_IncludeCost_CostReportOnly.Checked = True Then

            Call Junction_Mod.CheckOptimizationOnTab(TAB_Sizing, 0, 1, LST_Constraints.SelectedItems.Count)

        ElseIf OPT_IncludeCost_All.Checked = True Then

            Call Junction_Mod.CheckOptimizationOnTab(TAB_Sizing, 1, 2, LST_Constraints.SelectedItems.Count)

        End If
    End Sub
    ''' <summary>
    ''' Choosing not to include cost always disables the cost database controls, whatever the cost
    ''' data type is.
    ''' </summary>
    Private Sub OPT_IncludeCost_DoNotInclude_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs
                                                            ) Handles OPT_IncludeCost_DoNotInclude.CheckedChanged

        LBL_CostDBDesc.Enabled = False
        LST_CostsInfo.Enabled = False
        BTN_SetJctCost.Enabled = False

        ' CHECK TO SEE IF COST TAB SHOULD BE TURNED ON
        If OPT_IncludeCost_DoNotInclude.Checked = True Then

            Call Junction_Mod.CheckOptimizationOnTab(TAB_Sizing, -1, 0, LST_Constraints.SelectedItems.Count)

        ElseIf OPT_IncludeCost_CostReportOnly.Checked = True Then

            Call Junction_Mod.CheckOptimizationOnTab(TAB_Sizing, 0, 1, LST_Constraints.SelectedItems.Count)

        ElseIf OPT_IncludeCost_All.Checked = True Then

            Call Junction_Mod.CheckOptimizationOnTab(TAB_Sizing, 1, 2, LST_Constraints.SelectedItems.Count)

        End If
    End Sub
    Private Sub OPT_InitialPressure_Head_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs
                                                        ) Handles OPT_InitialPressure_Head.CheckedChanged

        ' The head option passes 0 to the units loader; the pressure handler below passes 1 to the
        ' same loader for the same combo.
        Call Junction_Mod.LoadInitialPressureUnits(0, CMB_InitialPressureUnits, False)
    End Sub

    Private Sub OPT_InitialPressure_Pressure_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs
                                                            ) Handles OPT_InitialPressure_Pressure.CheckedChanged

        Call Junction_Mod.LoadInitialPressureUnits(1, CMB_InitialPressureUnits, False)
    End Sub

    ''' <summary>
    ''' PreviousType holds the last start mode: 0 is time, 1 single event, 2 dual cyclic and 3 dual
    ''' sequential. Only the event frames the previous mode did not show are rebuilt. Coming from 0,
    ''' both frames are reset; from 1, only the second; from 3, neither, and frames already in use
    ''' are left as they are.
    ''' </summary>
    Private Sub OPT_StartTransient_DualCyclic_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs
                                                             ) Handles OPT_StartTransient_DualCyclic.CheckedChanged

        If PreviousType <> 2 Then
            If PreviousType = 0 Then
                ' Hides every control in the frame and refills its event combo, then shows only
                ' the frame, the combo and its label, leaving the frame's other controls hidden.
                Call CommonControls.HideAllControlsinFrame(Me, FRM_EventTab_FirstEvent)

                Call Junction_Mod.LoadEventsinCombo(CMB_EventParameter_FirstEvent)

                FRM_EventTab_FirstEvent.Visible = True
                CMB_EventParameter_FirstEvent.Visible = True
                LBL_EventParameter_FirstEvent.Visible = True
            End If

            If PreviousType <= 1 Then
                Call CommonControls.HideAllControlsinFrame(Me, FRM_EventTab_SecondEvent)

                Call Junction_Mod.LoadEventsinCombo(CMB_EventParameter_SecondEvent)

                FRM_EventTab_SecondEvent.Visible = True
                CMB_EventParameter_SecondEvent.Visible = True
                LBL_EventParameter_SecondEvent.Visible = True
            End If

            ' In both dual modes, both event tabs and the second transient tab are shown with
            ' numbered titles, and the first transient tab and first event tab are selected.
            TAB_Event_FirstEvent.TabVisible = True
            TAB_Event_SecondEvent.TabVisible = True
            TAB_TransientData_SecondTransient.TabVisible = True

            TAB_Event_FirstEvent.Text = "First Event"
            TAB_Event_SecondEvent.Text = "Second Event"
            TAB_TransientData_FirstTransient.Text = "First Transient"
            TAB_TransientData_SecondTransient.Text = "Second Transient"

            TAB_TransientData.SelectedTab = TAB_TransientData_FirstTransient

            TAB_Event.Visible = True
            TAB_Event.SelectedTab = TAB_Event_FirstEvent
        End If

        ' Stored after the layout change so the next mode switch compares against this mode. When
        ' highlighting is on, ToggleHighlightTwice runs after the set of visible controls has
        ' changed.
        PreviousType = 2
        If HighlightOn Then Call ToggleHighlightTwice()
    End Sub

    ''' <summary>
    ''' Same steps as dual cyclic, in a slightly different order, except that PreviousType becomes
    ''' 3; coming from 2, no frame is rebuilt.
    ''' </summary>
    Private Sub OPT_StartTransient_DualSequential_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs
                                                                 ) Handles OPT_StartTransient_DualSequential.CheckedChanged

        If PreviousType <> 3 Then
            If PreviousType = 0 Then
                Call CommonControls.HideAllControlsinFrame(Me, FRM_EventTab_FirstEvent)

                Call Junction_Mod.LoadEventsinCombo(CMB_EventParameter_FirstEvent)

                FRM_EventTab_FirstEvent.Visible = True
                CMB_EventParameter_FirstEvent.Visible = True
                LBL_EventParameter_FirstEvent.Visible = True
            End If

            If PreviousType <= 1 Then
                Call CommonControls.HideAllControlsinFrame(Me, FRM_EventTab_SecondEvent)

                Call Junction_Mod.LoadEventsinCombo(CMB_EventParameter_SecondEvent)

                FRM_EventTab_SecondEvent.Visible = True
                CMB_EventParameter_SecondEvent.Visible = True
                LBL_EventParameter_SecondEvent.Visible = True
            End If

            TAB_Event_FirstEvent.TabVisible = True
            TAB_Event.SelectedTab = TAB_Event_FirstEvent

            TAB_Event_SecondEvent.TabVisible = True
            TAB_TransientData_SecondTransient.TabVisible = True

            TAB_TransientData_FirstTransient.Text = "First Transient"
            TAB_TransientData_SecondTransient.Text = "Second Transient"

            TAB_Event_FirstEvent.Text = "First Event"
            TAB_Event_SecondEvent.Text = "Second Event"


            TAB_TransientData.SelectedTab = TAB_TransientData_FirstTransient

            TAB_Event.Visible = True
        End If

        PreviousType = 3
        If HighlightOn Then Call ToggleHighlightTwice()
    End Sub
    ''' <summary>
    ''' Single mode resets the first event frame only when coming from time mode. It hides the
    ''' second event tab and second transient tab and drops the numbers from the remaining titles.
    ''' Coming from 2 or 3, the second event frame keeps its controls, but its tab is hidden.
    ''' </summary>
    Private Sub OPT_StartTransient_Single_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs
                                                         ) Handles OPT_StartTransient_Single.CheckedChanged

        If PreviousType <> 1 Then

            If PreviousType = 0 Then
                Call CommonControls.HideAllControlsinFrame(Me, FRM_EventTab_FirstEvent)
                Call Junction_Mod.LoadEventsinCombo(CMB_EventParameter_FirstEvent)
                FRM_EventTab_FirstEvent.Visible = True
                CMB_EventParameter_FirstEvent.Visible = True
                LBL_EventParameter_FirstEvent.Visible = True
            End If

            TAB_Event_FirstEvent.TabVisible = True
            TAB_Event.SelectedTab = TAB_Event_FirstEvent

            TAB_Event_SecondEvent.TabVisible = False
            TAB_TransientData_SecondTransient.TabVisible = False

            TAB_TransientData_FirstTransient.Text = "Transient"
            TAB_Event_FirstEvent.Text = "Event"

            TAB_Event.Visible = True
        End If

        PreviousType = 1
        If HighlightOn Then Call ToggleHighlightTwice()
    End Sub
    ''' <summary>
    ''' Time mode hides the whole event tab control and the second transient tab without touching
    ''' the event frames. Setting PreviousType to 0 makes the next event mode rebuild both frames as
    ''' needed.
    ''' </summary>
    Private Sub OPT_StartTransient_Time_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs
                                                       ) Handles OPT_StartTransient_Time.CheckedChanged

        TAB_Event.Visible = False
        TAB_TransientData_SecondTransient.TabVisible = False

        TAB_TransientData_FirstTransient.Text = "Transient"

        PreviousType = 0
        If HighlightOn Then Call ToggleHighlightTwice()
    End Sub
    ''' <summary>
    ''' Both the absolute and relative options reload the transient grid headers, and they do so
    ''' when an option is cleared as well as when it is set.
    ''' </summary>
    Private Sub OPT_AbsoluteTransient_Absolute_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs
                                                              ) Handles OPT_AbsoluteTransient_Absolute.CheckedChanged

        Call LoadTransientGridHeaders()
    End Sub
    Private Sub OPT_AbsoluteTransient_Relative_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs
                                                              ) Handles OPT_AbsoluteTransient_Relative.CheckedChanged

        Call LoadTransientGridHeaders()
    End Sub
    Private Sub OPT_Loss_CvConstant_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs
                                                   ) Handles OPT_Loss_CvConstant.CheckedChanged

        ' Only the radio being checked relabels the loss fields and grid headers, because
        ' CheckedChanged also fires on the option being cleared.
        If OPT_Loss_CvConstant.Checked = True Then
            LBL_Loss1.Text = "Cv Pipe #1:"
            LBL_Loss2.Text = "Cv Pipe #2:"
            Call UpdateGridHeaderCvKvText()
        End If
    End Sub
    Private Sub OPT_Loss_KvConstant_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs
                                                   ) Handles OPT_Loss_KvConstant.CheckedChanged

        If OPT_Loss_KvConstant.Checked = True Then
            LBL_Loss1.Text = "Kv Pipe #1:"
            LBL_Loss2.Text = "Kv Pipe #2:"
            Call UpdateGridHeaderCvKvText()
        End If
    End Sub
    Private Sub CMB_PctOpen_TabIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs
                                            )

    End Sub

    Private Sub ThreeWayForm_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs
                                  ) Handles MyBase.Load

        ' Enter closes the form through BTN_OK only when the preference is set; otherwise no
        ' accept button is assigned.
        If GeneralPref.EnterToCloseForm Then
            Me.AcceptButton = BTN_OK
        Else
            Me.AcceptButton = Nothing
        End If

        Call CommonControls.SetFonts(Me)

        ' Both build strings are captured when the form loads, before the user edits anything, so
        ' they describe the junction as it was on entry. The two calls differ only in their second
        ' argument.
        SuppressClearOutput = True
        FullBuildStringUponFormEntry = FormJctObj.BuildData(False, False)
        OutputDependentBuildStringUponEntry = FormJctObj.BuildData(False, True)
    End Sub

    Private Sub GRD_TransientData_FirstTransient_SetupEditor(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GRD_TransientData_FirstTransient.SetupEditor

        ' Gives the active cell editor the same mEditGrid menu as the grid, so right-clicking
        ' inside an edit offers the same commands.
        GRD_TransientData_FirstTransient.Editor.ContextMenuStrip = mEditGrid
    End Sub
    Private Sub GRD_TransientData_SecondTransient_SetupEditor(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GRD_TransientData_SecondTransient.SetupEditor

        GRD_TransientData_SecondTransient.Editor.ContextMenuStrip = mEditGrid
    End Sub

    Private Sub GRD_PctOpen_SetupEditor(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GRD_PctOpen.SetupEditor

        GRD_PctOpen.Editor.ContextMenuStrip = mEditGrid
    End Sub

    ''' <summary>
    ''' Keeps the event and transient tab selections paired: first event with first transient and
    ''' second with second, with any other state falling back to the first pair.
    ''' TAB_TransientData_Click does the same in the other direction.
    ''' </summary>
    Private Sub TAB_Event_Click(sender As Object, e As EventArgs) Handles TAB_Event.Click

        If TAB_Event_FirstEvent.IsSelected = True Then
            TAB_TransientData.SelectedTab = TAB_TransientData_FirstTransient
        ElseIf TAB_Event_SecondEvent.IsSelected = True Then
            TAB_TransientData.SelectedTab = TAB_TransientData_SecondTransient
        Else
            TAB_TransientData.SelectedTab = TAB_TransientData_FirstTransient
        End If

    End Sub

    Private Sub TAB_TransientData_Click(sender As Object, e As EventArgs) Handles TAB_TransientData.Click

        If TAB_TransientData_FirstTransient.IsSelected = True Then
            TAB_Event.SelectedTab = TAB_Event_FirstEvent
        ElseIf TAB_TransientData_SecondTransient.IsSelected = True Then
            TAB_Event.SelectedTab = TAB_Event_SecondEvent
        Else
            TAB_Event.SelectedTab = TAB_Event_FirstEvent
        End If

    End Sub
    Private Sub LST_DesignAlerts_ItemCheck(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.ItemCheckEventArgs
                                           ) Handles LST_DesignAlerts.ItemCheck

        ' ItemCheck runs before the list updates its checked state, so the new state comes from
        ' eventArgs.NewValue. CBool maps Unchecked to False and maps both Checked and
        ' Indeterminate to True.
        If eventArgs.Index >= 0 Then
            Dim SetID As Integer = DirectCast(Me.LST_DesignAlerts.Items(eventArgs.Index), AFTListItem).Value
            Dim checked As Boolean = CBool(eventArgs.NewValue)
            ' The item's Value is a set ID that is mapped to a design alert index. Only an index
            ' above 0 updates the junction at CurrentJctIndex in GlobalDeclarations.JctObj, and
            ' the tab check runs either way.
            Dim DA_INDEX As Integer = ComponentData.DesignAlertMgr.GetDAIndexFromSetID(SetID)

            If DA_INDEX > 0 Then
                Call GlobalDeclarations.JctObj(CurrentJctIndex).UpdateDesignAlertUsage(DA_INDEX, checked)
            End If

            Call CheckDesignAlertsOnTab()
        End If
    End Sub
    Private Sub LST_DesignAlerts_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs
                                                      ) Handles LST_DesignAlerts.SelectedIndexChanged

        Call CheckDesignAlertsOnTab()
    End Sub
    Private Sub BTN_DAAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_DAAll.Click

        Call CommonControls.ListSelect(-1, LST_DesignAlerts, True)

        Call CheckDesignAlertsOnTab()
    End Sub
    Private Sub BTN_DANone_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_DANone.Click

        Call CommonControls.ListSelect(0, LST_DesignAlerts, True)

        Call CheckDesignAlertsOnTab()
    End Sub
    Private Sub BTN_DAInvert_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_DAInvert.Click

        Call CommonControls.ListSelect(1, LST_DesignAlerts, True)

        Call CheckDesignAlertsOnTab()
    End Sub
    Private Sub BTN_DAManager_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_DAManager.Click

        Dim DALitem_NetID As Integer
        Dim ip As Integer
        Dim DAMgr As New DesignAlertMgr_Form

        DAMgr.HideObjectList = True ' Hide object list on this form
        DAMgr.ShowDialog(Me)
        DAMgr.Dispose()

        ' The manager dialog is closed and disposed before the list is refilled, so changes made
        ' in the dialog appear here.
        ComponentData.DesignAlertMgr.FillDesignAlertCheckedList(LST_DesignAlerts, 23, True)

        ' Re-checks the junction's own design alert IDs by finding list items by their data,
        ' starting at 1. IDs not found (index below 0) are skipped, and when CurrentJctIndex is 0
        ' or less nothing is checked. Each SetItemChecked that changes a state raises ItemCheck,
        ' which runs the usage update above.
        If CurrentJctIndex > 0 Then
            For ip = 1 To GlobalDeclarations.JctObj(CurrentJctIndex).NumDesignAlerts
                DALitem_NetID = CommonControls.Find_ListBox_ItemData_ListIndex(LST_DesignAlerts, GlobalDeclarations.JctObj(CurrentJctIndex).DesignAlertID(ip))
                If DALitem_NetID >= 0 Then
                    LST_DesignAlerts.SetItemChecked(DALitem_NetID, True)
                End If
            Next ip
        End If

        Call CheckDesignAlertsOnTab()
    End Sub

    Private Sub ShowContextMenuOnButton(ByVal sender As Object, ByVal e As EventArgs) _
    Handles BTN_EditPctOpenGrid.Click, BTN_EditTransGrid_FirstTransient.Click, _
    BTN_EditTransGrid_SecondTransient.Click

        ' ShowContextMenu runs first so the menu items match this button. Because a button sender
        ' leaves isGrid False there, the menu opens only once, here, just below the button at its
        ' Height.
        Call ShowContextMenu(sender, e)
        mEditGrid.Show(DirectCast(sender, Control), 0, DirectCast(sender, Button).Height)

    End Sub

    Private Sub ShowContextMenu(ByVal sender As Object, ByVal e As EventArgs) _
    Handles GRD_TransientData_FirstTransient.BeforeMouseDown, GRD_TransientData_SecondTransient.BeforeMouseDown, _
    GRD_PctOpen.BeforeMouseDown, BTN_EditPctOpenGrid.DropdownRectangleClicked, BTN_EditTransGrid_FirstTransient.DropdownRectangleClicked, _
    BTN_EditTransGrid_SecondTransient.DropdownRectangleClicked

        Dim isGrid As Boolean = False

        ' Setup is skipped when the sender is a ContextMenuStrip. Otherwise sender.Name() is
        ' called late-bound, which Option Strict Off allows.
        If Not (TypeOf sender Is ContextMenuStrip) Then

            Dim objName As Object = sender.Name()

            ' Under Option Compare Text these name comparisons ignore case. The transient buttons
            ' and grids show the add-time item and its separator, while the percent-open button
            ' and grid hide them.
            If objName = "BTN_EditTransGrid_FirstTransient" _
                OrElse objName = "BTN_EditTransGrid_SecondTransient" Then
                ToolStripSeparator1.Visible = True
                mAddTime.Visible = True

            ElseIf objName = "GRD_TransientData_FirstTransient" _
                OrElse objName = "GRD_TransientData_SecondTransient" Then
                isGrid = True
                ToolStripSeparator1.Visible = True
                mAddTime.Visible = True

            ElseIf objName = "BTN_EditPctOpenGrid" Then

                ToolStripSeparator1.Visible = False
                mAddTime.Visible = False

            ElseIf objName = "GRD_PctOpen" Then
                isGrid = True
                ToolStripSeparator1.Visible = False
                mAddTime.Visible = False

            End If
        End If

        ' Only grid senders reach the cast of e to BeforeMouseDownEventArgs. A right click shows
        ' the menu at the mouse position, and setting Cancel stops the grid's own handling of that
        ' mouse-down; other buttons fall through with only the visibility set.
        If isGrid Then
            Dim arg As C1.Win.C1FlexGrid.BeforeMouseDownEventArgs
            arg = DirectCast(e, C1.Win.C1FlexGrid.BeforeMouseDownEventArgs)
            If arg.Button = Windows.Forms.MouseButtons.Right Then
                mEditGrid.Show(DirectCast(sender, Control), arg.X, arg.Y)
                arg.Cancel = True
            End If
        End If

    End Sub


    Private Sub GRD_TransientData_FirstTransient_KeyDownEdit(sender As Object, e As C1.Win.C1FlexGrid.KeyEditEventArgs) Handles GRD_TransientData_FirstTransient.KeyDownEdit
        ' Responds only to Ctrl+V while a cell is being edited; e.Modifiers must equal Control
        ' exactly, so Ctrl+Shift+V does not match. Focus moves to the grid's edit button before
        ' the paste helper runs on the grid.
        If (e.Modifiers = Keys.Control) And (e.KeyCode = Keys.V) Then
            'to get real time validation
            BTN_EditTransGrid_FirstTransient.Focus()
            Call Junction_Mod.SpecWindowPasteMultipliers(GRD_TransientData_FirstTransient, False)
        End If
    End Sub

    Private Sub GRD_TransientData_SecondTransient_KeyDownEdit(sender As Object, e As C1.Win.C1FlexGrid.KeyEditEventArgs) Handles GRD_TransientData_SecondTransient.KeyDownEdit
        ' Same paste handling for the second transient grid, moving focus to its own edit button
        ' before the paste.
        If (e.Modifiers = Keys.Control) And (e.KeyCode = Keys.V) Then
            'to get real time validation
            BTN_EditTransGrid_SecondTransient.Focus()
            Call Junction_Mod.SpecWindowPasteMultipliers(GRD_TransientData_SecondTransient, False)
        End If
    End Sub

End Class
