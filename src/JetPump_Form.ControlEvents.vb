' Handles events of a jet pump junction editing form. It commits edited junction data back into
' the model when the form closes, keeps tab icons in step with optional data and design alerts,
' and switches the cost controls on or off. It also reloads unit lists when a type option changes,
' and lets the user jump to or preview the connected pipes. JetPumpForm_Load saves two build
' strings from FormJctObj, and UnloadJctData later compares against them, so load must run before
' unload. Edits live on FormJctObj and reach JctObj(CurrentJctIndex) only at the end of
' UnloadJctData, once every check that can abort has passed.
Option Compare Text
#Region "Visual Basic option statements "
Option Explicit On
#End Region

Partial Friend Class JetPump_Form
    Inherits System.Windows.Forms.Form
    Implements iCommonJunctionForm

    ''' <summary>
    ''' Returns False when the close checks, the renumber confirmation or the property-change check
    ''' stop the commit; otherwise copies FormJctObj into the model junction and returns True. It
    ''' also sets ModelSavedStateAfterClose and SuppressClearOutput along the way.
    ''' </summary>
    Private Function UnloadJctData() As Boolean
        Dim ReturnVal As Boolean
        Dim I As Integer


        ReturnVal = True
        ' When EXE_Mode is set, runtime errors in the rest of this function are skipped rather
        ' than raised.
        If EXE_Mode Then
            On Error Resume Next
        End If
        ' A zero result from DataOnCloseOK aborts before anything is transferred or copied.
        If DataOnCloseOK() = 0 Then Return False


        If FormUsage = specwinUsageEnum.specwinUsageNormal Then
            ' The typed junction number is compared with the object's own number, but only in
            ' normal usage and only for an existing junction (CurrentJctIndex > 0).
            I = CInteger(cTXT_JctNumber.Text)
            If I <> FormJctObj.Number Then
                If CurrentJctIndex > 0 Then
                    ' Setting ReturnVal False here skips the property-change comparison below,
                    ' because the saved state is already forced to require erasing output.
                    ReturnVal = False
                    SuppressClearOutput = False
                    ' On cancel, SuppressClearOutput goes back to True and the saved state reverts
                    ' to ModelSavedFlag, so a cancelled renumber leaves the model's flags as they
                    ' were.
                    If UserCancelCheck() Then
                        SuppressClearOutput = True
                        ModelSavedStateAfterClose = ModelSavedFlag
                        Return False
                    Else
                        ModelSavedStateAfterClose = ModelSaveFlagEnum.modelNotSavedEraseOutputRequired
                    End If
                End If
            End If
        End If

        ' Runs before the comparison and the copy below, both of which read FormJctObj.
        Transfer_JetPump_Data(True)

        If FormUsage = specwinUsageEnum.specwinUsageNormal And ReturnVal = True Then
            ' Compares FormJctObj against the full and output-dependent build strings saved at
            ' form load to pick the new saved state.
            ModelSavedStateAfterClose = FormJctObj.GetSaveStateAndCheckForClearOutput_JunctionPropertyChanges(OutputDependentBuildStringUponEntry, FullBuildStringUponFormEntry)
            ' The value -999 makes the function restore ModelSavedFlag and return False before the
            ' copy.
            If ModelSavedStateAfterClose = CType(-999, ModelSaveFlagEnum) Then
                ModelSavedStateAfterClose = ModelSavedFlag
                Return False
            End If
        End If

        ' Checked before CopyMeFrom overwrites the model junction's ImageSize. A size change flags
        ' graphics only when the junction is selected.
        If FormJctObj.ImageSize <> JctObj(CurrentJctIndex).ImageSize And JctObj(CurrentJctIndex).Selected = True Then
            GraphicsChange = True
        End If
        ' Every early return above comes before this line, so an aborted close leaves
        ' JctObj(CurrentJctIndex) untouched.
        JctObj(CurrentJctIndex).CopyMeFrom(FormJctObj, 2) 'transfer data (but not pipe assignments) to existing jct
        ' The final spec transfer runs for both normal usages, including the no-jump one.
        If FormUsage = specwinUsageEnum.specwinUsageNormal Or FormUsage = specwinUsageEnum.specwinUsageNormalNoJump Then
            DoFinalJctSpecXfer(Me, CurrentJctIndex)
        End If


        With JctObj(CurrentJctIndex)
            With ParameterData
                ' Records the committed elevation and its units in ParameterData only when
                ' ElevationSpecified is 2.
                If .ElevationSpecified = 2 Then '2 = ON
                    .LastElevation = JctObj(CurrentJctIndex).Elevation
                    .LastElevationUnits = JctObj(CurrentJctIndex).ElevationUnits
                End If
            End With
        End With

        Return True
    End Function

    ''' <summary>
    ''' Image 3 marks the tab when at least one design alert is checked; -1 shows no image.
    ''' </summary>
    Private Sub CheckDesignAlertsOnTab()
        With TAB_DesignAlerts
            .Text = TAB_DesignAlerts.Text.Trim
            If LST_DesignAlerts.CheckedItems.Count > 0 Then
                .ImageIndex = 3
            Else
                .ImageIndex = -1
            End If
        End With
    End Sub

    ''' <summary>
    ''' The status list is refreshed only when the status tab is the one now selected. Both tab
    ''' icons are re-evaluated on every page change.
    ''' </summary>
    Private Sub TAB_Specs_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TAB_Specs.SelectedPageChanged
        If TAB_Status.IsSelected Then UpdateStatusList()
        CheckOptionalDataOnTab()
        CheckDesignAlertsOnTab()
    End Sub

    ''' <summary>
    ''' Image 4 marks the tab when a non-default value is present. The design factor is compared as
    ''' text, so "1.0" or "1.00" counts as non-default even though it equals 1.
    ''' </summary>
    Private Sub CheckOptionalDataOnTab()
        With TAB_Optional

            .Text = TAB_Optional.Text.Trim
            If TXT_DesignFactorJct.Text <> "1" Or OPT_SpecialCondition_Closed.Checked Then    'unique defaults..removes red icon if just default values
                .ImageIndex = 4
            Else
                .ImageIndex = -1
            End If
        End With
    End Sub

    ''' <summary>
    ''' The label shows "None" when no pipe is connected. Otherwise its text is the pipe number,
    ''' which PipeIndexFromTag turns into an index.
    ''' </summary>
    Private Sub LBL_ConnectedPipe_Downstream_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles LBL_ConnectedPipe_Downstream.DoubleClick
        If LBL_ConnectedPipe_Downstream.Text = "None" Then Exit Sub
        JumpToPipeIndex = PipeIndexFromTag(CInteger(LBL_ConnectedPipe_Downstream.Text))
        ' JumpToPipeIndex is set first so it is already in place when the jump button's handler is
        ' called directly.
        Me.BTN_Jump_Click(Me.BTN_Jump, New System.EventArgs())
    End Sub

    Private Sub LBL_ConnectedPipe_Upstream_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles LBL_ConnectedPipe_Upstream.DoubleClick
        If LBL_ConnectedPipe_Upstream.Text = "None" Then Exit Sub
        JumpToPipeIndex = PipeIndexFromTag(CInteger(LBL_ConnectedPipe_Upstream.Text))
        Me.BTN_Jump_Click(Me.BTN_Jump, New System.EventArgs())
    End Sub


    ''' <summary>
    ''' This handler disables the cost database controls and then applies the same three-way branch
    ''' as the other two cost option handlers. CheckedChanged fires on both the option being cleared
    ''' and the one being set, so the branch reads which option is checked now rather than this
    ''' sender's state.
    ''' </summary>
    Private Sub OPT_IncludeCost_All_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_IncludeCost_All.CheckedChanged
        Dim ContainerIndex, FirstControlIndex, LastControlIndex As Integer
        Dim TabVar As Object


        LBL_CostDBDesc.Enabled = False
        LST_CostsInfo.Enabled = False
        BTN_SetJctCost.Enabled = False

        If OPT_IncludeCost_DoNotInclude.Checked Then
            ' TAB_Sizing is passed through the Object variable TabVar and written back after the
            ' call.
            TabVar = TAB_Sizing
            ' The arguments are -1, 0, 0 for Do Not Include and 1, 2, 0 for All.
            ContainerIndex = -1 'not on sizing tab
            FirstControlIndex = 0
            LastControlIndex = 0

            CheckOptimizationOnTab(TabVar, ContainerIndex, FirstControlIndex, LastControlIndex)
            TAB_Sizing = TabVar

        ElseIf OPT_IncludeCost_CostReportOnly.Checked Then
            TabVar = TAB_Sizing
            LastControlIndex = 0
            FirstControlIndex = 1
            ContainerIndex = 0  'in container
            CheckOptimizationOnTab(TabVar, LastControlIndex, FirstControlIndex, ContainerIndex)
            TAB_Sizing = TabVar

        ElseIf OPT_IncludeCost_All.Checked Then
            TabVar = TAB_Sizing
            ContainerIndex = 1
            FirstControlIndex = 2
            LastControlIndex = 0
            CheckOptimizationOnTab(TabVar, ContainerIndex, FirstControlIndex, LastControlIndex)
            TAB_Sizing = TabVar

        End If

    End Sub

    ''' <summary>
    ''' Enables the cost database label, list and button only when the cost data type is monetary,
    ''' then runs the same branch as the other cost option handlers.
    ''' </summary>
    Private Sub OPT_IncludeCost_CostReportOnly_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_IncludeCost_CostReportOnly.CheckedChanged
        Dim ContainerIndex, FirstControlIndex, LastControlIndex As Integer
        Dim TabVar As Object

        If CostSettings.CostDataType = optobjCategoryEnum.optobjCatMonetary Then
            LBL_CostDBDesc.Enabled = True
            LST_CostsInfo.Enabled = True
            BTN_SetJctCost.Enabled = True
        Else
            LBL_CostDBDesc.Enabled = False
            LST_CostsInfo.Enabled = False
            BTN_SetJctCost.Enabled = False
        End If
        If OPT_IncludeCost_DoNotInclude.Checked Then
            TabVar = TAB_Sizing
            ContainerIndex = -1 'not on sizing tab
            FirstControlIndex = 0
            LastControlIndex = 0

            CheckOptimizationOnTab(TabVar, ContainerIndex, FirstControlIndex, LastControlIndex)
            TAB_Sizing = TabVar

        ElseIf OPT_IncludeCost_CostReportOnly.Checked Then
            TabVar = TAB_Sizing
            LastControlIndex = 0
            FirstControlIndex = 1
            ContainerIndex = 0  'in container
            CheckOptimizationOnTab(TabVar, LastControlIndex, FirstControlIndex, ContainerIndex)
            TAB_Sizing = TabVar

        ElseIf OPT_IncludeCost_All.Checked Then
            TabVar = TAB_Sizing
            ContainerIndex = 1
            FirstControlIndex = 2
            LastControlIndex = 0
            CheckOptimizationOnTab(TabVar, ContainerIndex, FirstControlIndex, LastControlIndex)
            TAB_Sizing = TabVar

        End If

    End Sub

    ''' <summary>
    ''' Disables the cost database controls, as the All handler does, before the shared branch.
    ''' </summary>
    Private Sub OPT_IncludeCost_DoNotInclude_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_IncludeCost_DoNotInclude.CheckedChanged
        Dim ContainerIndex, FirstControlIndex, LastControlIndex As Integer
        Dim TabVar As Object

        LBL_CostDBDesc.Enabled = False
        LST_CostsInfo.Enabled = False
        BTN_SetJctCost.Enabled = False

        If OPT_IncludeCost_DoNotInclude.Checked Then
            TabVar = TAB_Sizing
            ContainerIndex = -1 'not on sizing tab
            FirstControlIndex = 0
            LastControlIndex = 0

            CheckOptimizationOnTab(TabVar, ContainerIndex, FirstControlIndex, LastControlIndex)
            TAB_Sizing = TabVar

        ElseIf OPT_IncludeCost_CostReportOnly.Checked Then
            TabVar = TAB_Sizing
            LastControlIndex = 0
            FirstControlIndex = 1
            ContainerIndex = 0  'in container
            CheckOptimizationOnTab(TabVar, LastControlIndex, FirstControlIndex, ContainerIndex)
            TAB_Sizing = TabVar

        ElseIf OPT_IncludeCost_All.Checked Then
            TabVar = TAB_Sizing
            ContainerIndex = 1
            FirstControlIndex = 2
            LastControlIndex = 0
            CheckOptimizationOnTab(TabVar, ContainerIndex, FirstControlIndex, LastControlIndex)
            TAB_Sizing = TabVar

        End If

    End Sub

    Private Sub OPT_InitialPressure_Head_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_InitialPressure_Head.CheckedChanged
        ' Passes 0 for head; the pressure handler below passes 1. The same units combo box is
        ' reloaded either way.
        LoadInitialPressureUnits(0, CMB_InitialPressureUnits, False)
    End Sub

    Private Sub OPT_InitialPressure_Pressure_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_InitialPressure_Pressure.CheckedChanged
        LoadInitialPressureUnits(1, CMB_InitialPressureUnits, False)
    End Sub

    Private Sub OPT_SupplyFlowType_Mass_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_SupplyFlowType_Mass.CheckedChanged
        ' ChkCustomVal is skipped while LoadFlag is set, so options set during form loading do not
        ' trigger it. The units list is reloaded in every case.
        If LoadFlag = False Then
            ChkCustomVal(CMB_CustomList)
        End If
        Load_MassFlowRate_Units(CMB_SupplyFlowUnits)
    End Sub

    Private Sub OPT_SupplyFlowType_Volumetric_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_SupplyFlowType_Volumetric.CheckedChanged
        If LoadFlag = False Then
            ChkCustomVal(CMB_CustomList)
        End If
        Load_VolumetricFlowRate_Units(CMB_SupplyFlowUnits)
    End Sub

    Private Sub OPT_SupplyPressureType_Head_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_SupplyPressureType_Head.CheckedChanged
        If LoadFlag = False Then
            ChkCustomVal(CMB_CustomList)
        End If
        ' Head is entered in length units, so the supply pressure combo gets the length list here
        ' and the pressure list in the handler below.
        Load_Length_Units(CMB_SupplyPressureUnits)
    End Sub

    Private Sub OPT_SupplyPressureType_Pressure_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OPT_SupplyPressureType_Pressure.CheckedChanged
        If LoadFlag = False Then
            ChkCustomVal(CMB_CustomList)
        End If
        Load_Pressure_Units(CMB_SupplyPressureUnits)
    End Sub

    ''' <summary>
    ''' A right press shows the popup for the pipe number in the connected-pipe label. Text that
    ''' CInt cannot convert, such as "None", throws and is swallowed, so no popup appears.
    ''' </summary>
    Private Sub LBL_DownstreamPipe_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LBL_DownstreamPipe.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Try
                Dim u As Integer = CInt(LBL_ConnectedPipe_Downstream.Text)
                globalToolTipShow(objtypesEnum.objtypePipe, u, LBL_ConnectedPipe_Downstream, PopUpConstants.popupSelectData, False)
            Catch ex As Exception
                'do nothing
            End Try
        End If
    End Sub

    Private Sub LBL_DownstreamPipe_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LBL_DownstreamPipe.MouseUp
        ' Releasing the right button hides the popup shown on the press.
        If e.Button = Windows.Forms.MouseButtons.Right Then globalToolTip.Hide()
    End Sub

    Private Sub LBL_UpstreamPipe_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LBL_UpstreamPipe.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Try
                Dim u As Integer = CInt(LBL_ConnectedPipe_Upstream.Text)
                globalToolTipShow(objtypesEnum.objtypePipe, u, LBL_ConnectedPipe_Upstream, PopUpConstants.popupSelectData, False)
            Catch ex As Exception
                'do nothing
            End Try
        End If
    End Sub

    Private Sub LBL_UpstreamPipe_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LBL_UpstreamPipe.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then globalToolTip.Hide()
    End Sub

    ''' <summary>
    ''' Same popup behaviour as the pipe caption labels, triggered from the number label itself.
    ''' </summary>
    Private Sub LBL_ConnectedPipe_Downstream_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LBL_ConnectedPipe_Downstream.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Try
                Dim u As Integer = CInt(LBL_ConnectedPipe_Downstream.Text)
                globalToolTipShow(objtypesEnum.objtypePipe, CInt(LBL_ConnectedPipe_Downstream.Text), LBL_ConnectedPipe_Downstream, PopUpConstants.popupSelectData, False)
            Catch ex As Exception
                'do nothing
            End Try
        End If
    End Sub

    Private Sub LBL_ConnectedPipe_Downstream_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LBL_ConnectedPipe_Downstream.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then globalToolTip.Hide()
    End Sub

    ''' <summary>
    ''' Mirrors the downstream handler for the upstream pipe.
    ''' </summary>
    Private Sub LBL_ConnectedPipe_Upstream_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LBL_ConnectedPipe_Upstream.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Try
                Dim u As Integer = CInt(LBL_ConnectedPipe_Upstream.Text)
                globalToolTipShow(objtypesEnum.objtypePipe, CInt(LBL_ConnectedPipe_Upstream.Text), LBL_ConnectedPipe_Upstream, PopUpConstants.popupSelectData, False)
            Catch ex As Exception
                'do nothing
            End Try
        End If
    End Sub

    Private Sub LBL_ConnectedPipe_Upstream_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LBL_ConnectedPipe_Upstream.MouseUp
        If e.Button = Windows.Forms.MouseButtons.Right Then globalToolTip.Hide()
    End Sub

    ''' <summary>
    ''' Chooses whether Enter closes the form through BTN_OK, based on the user preference.
    ''' </summary>
    Private Sub JetPumpForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If GeneralPref.EnterToCloseForm Then
            Me.AcceptButton = Me.BTN_OK
        Else
            Me.AcceptButton = Nothing
        End If

        SetFonts(Me)

        ' SuppressClearOutput starts True, and UnloadJctData sets it False only on the renumber
        ' path.
        SuppressClearOutput = True
        ' The full build string and the output-dependent one (second argument True) are the
        ' baselines UnloadJctData compares against on close.
        FullBuildStringUponFormEntry = CStr(FormJctObj.BuildData(False, False))
        OutputDependentBuildStringUponEntry = CStr(FormJctObj.BuildData(False, True))
    End Sub

    Private Sub LST_DesignAlerts_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles LST_DesignAlerts.ItemCheck
        Dim ID, DAIndex As Integer
        Dim CheckFlag As Boolean

        ' A negative index carries no item, so the handler returns early.
        If e.Index < 0 Then Exit Sub
        ' Each list item's Value holds the design alert set ID, which is then mapped to an alert
        ' index.
        ID = CType(Me.LST_DesignAlerts.Items(e.Index), AFTListItem).Value 'get ID from checked item (name/value pair.. value = ID)
        CheckFlag = CBool(e.NewValue)
        DAIndex = DesignAlertMgr.GetDAIndexFromSetID(ID) 'get index based on setID
        ' Only a positive index is applied, and it is written straight into the model junction
        ' rather than FormJctObj.
        If DAIndex > 0 Then JctObj(CurrentJctIndex).UpdateDesignAlertUsage(DAIndex, CheckFlag)
        CheckDesignAlertsOnTab()
    End Sub

    Private Sub LST_DesignAlerts_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles LST_DesignAlerts.SelectedIndexChanged
        CheckDesignAlertsOnTab()
    End Sub

    Private Sub BTN_DAAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTN_DAAll.Click
        ' ListSelect is called with mode -1 here, 0 for None and 1 for Invert.
        ListSelect(-1, LST_DesignAlerts, True)
        CheckDesignAlertsOnTab()
    End Sub

    Private Sub BTN_DANone_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTN_DANone.Click
        ListSelect(0, LST_DesignAlerts, True)
        CheckDesignAlertsOnTab()
    End Sub

    Private Sub BTN_DAInvert_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTN_DAInvert.Click
        ListSelect(1, LST_DesignAlerts, True)
        CheckDesignAlertsOnTab()
    End Sub

    ''' <summary>
    ''' Opens the manager modally with its object list hidden, then rebuilds the alert list from
    ''' DesignAlertMgr once the dialog is closed and disposed.
    ''' </summary>
    Private Sub BTN_DAManager_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTN_DAManager.Click
        Dim DAMgrForm As DesignAlertMgr_Form
        Dim J, K As Integer
        DAMgrForm = New DesignAlertMgr_Form()
        DAMgrForm.HideObjectList = True
        DAMgrForm.ShowDialog(Me)
        DAMgrForm.Dispose()
        DesignAlertMgr.FillDesignAlertCheckedList(LST_DesignAlerts)
        ' Checks are restored from the alerts stored on the junction, and only for an existing
        ' junction. An alert no longer found in the list gives J < 0 and is skipped.
        If CurrentJctIndex > 0 Then
            For K = 1 To JctObj(CurrentJctIndex).NumDesignAlerts
                J = Find_ListBox_ItemData_ListIndex(LST_DesignAlerts, JctObj(CurrentJctIndex).DesignAlert(K))
                If J >= 0 Then LST_DesignAlerts.SetItemChecked(J, True)
            Next K
        End If
        CheckDesignAlertsOnTab()
    End Sub

    Private Sub LBL_LayersInfoHelp_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LBL_LayersInfoHelp.LinkClicked
        ' Opens the help topic for the layer settings that this link refers to.
        AFTHelp(HelpEnum.Layers_SettingsMoved).OpenHelpFile()
    End Sub

End Class
