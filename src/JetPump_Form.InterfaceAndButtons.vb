' Edits one junction of type 18 through a temporary working object, FormJctObj, and exposes the
' form's controls and state through interface properties so shared junction code can drive it;
' interface members for features this form lacks hand back new unattached controls or Nothing.
' Slot 0 of JctObj serves as a scratch junction that the cost and copy-from dialogs edit, and its
' result is copied back into FormJctObj only when the dialog is accepted. LoadFlag is set while
' controls are refilled so selection-change handlers return early instead of re-entering. OK and
' Jump both require UnloadJctData to succeed before the form closes or moves on. Option Compare
' Text makes the string tests against combo text such as "(None)" and "What is this?"
' case-insensitive.
Option Compare Text

Partial Friend Class JetPump_Form
    Inherits System.Windows.Forms.Form
    Implements iCommonJunctionForm

    Public WithEvents _FRM_DesignAlerts As System.Windows.Forms.Panel
    Public WithEvents Label3 As System.Windows.Forms.Label
    Public WithEvents BTN_DAInvert As System.Windows.Forms.Button
    Public WithEvents BTN_DAAll As System.Windows.Forms.Button
    Public WithEvents BTN_DANone As System.Windows.Forms.Button
    Public WithEvents BTN_DAManager As System.Windows.Forms.Button
    Public WithEvents LST_DesignAlerts As AFTCheckedListBox

    ''' <summary>
    ''' Interface entry point that forwards to this form's own SetupFormBeforeLoad.
    ''' </summary>
    Public Sub cSetupFormBeforeLoad() Implements iCommonJctFormPublic.cSetupFormBeforeLoad

        SetupFormBeforeLoad()

    End Sub
    ''' <summary>
    ''' The interface properties from here on read and write this form's own fields, so shared
    ''' junction code sees the same jump and index state the handlers below use.
    ''' </summary>
    Public Property cJumpToPipeIndex() As Integer Implements iCommonVariables.cJumpToPipeIndex

        Get

            cJumpToPipeIndex = JumpToPipeIndex

        End Get

        Set(ByVal Value As Integer)

            JumpToPipeIndex = Value

        End Set

    End Property
    Public Property cJumpToJctIndex() As Integer Implements iCommonVariables.cJumpToJctIndex

        Get

            cJumpToJctIndex = JumpToJctIndex

        End Get

        Set(ByVal Value As Integer)

            JumpToJctIndex = Value

        End Set

    End Property

    Public ReadOnly Property cCMB_CustomList() As AFTComboBox Implements iCommonJunctionForm.cCMB_CustomList
        Get

            cCMB_CustomList = CMB_CustomList

        End Get
    End Property

    Public ReadOnly Property cCMB_Name() As AFTComboBox Implements iCommonJunctionForm.cCMB_Name
        Get

            cCMB_Name = CMB_Name

        End Get
    End Property
    Public Property cCurrentJctIndex() As Integer Implements iCommonVariables.cCurrentJctIndex

        Get

            cCurrentJctIndex = CurrentJctIndex

        End Get

        Set(ByVal Value As Integer)

            CurrentJctIndex = Value

        End Set

    End Property
    Public Property cFormUsage() As specwinUsageEnum Implements iCommonVariables.cFormUsage

        Get

            cFormUsage = FormUsage

        End Get

        Set(ByVal Value As specwinUsageEnum)

            FormUsage = Value

        End Set

    End Property

    ''' <summary>
    ''' The getter always yields an empty string and the setter discards its value, so nothing
    ''' assigned through the interface is kept.
    ''' </summary>
    Public Property cRawDataFileName() As String Implements iCommonVariables.cRawDataFileName

        Get

            cRawDataFileName = ""

        End Get

        Set(ByVal Value As String)

        End Set

    End Property

    Public ReadOnly Property cTXT_JctNumber() As TextBox Implements iCommonJunctionForm.cTXT_JctNumber
        Get

            cTXT_JctNumber = TXT_JctNumber

        End Get
    End Property

    Public ReadOnly Property cCHK_DefaultIconSize() As CheckBox Implements iCommonJunctionForm.cCHK_DefaultIconSize
        Get

            cCHK_DefaultIconSize = CHK_DefaultIconSize

        End Get
    End Property

    Public ReadOnly Property cCHK_DisplayName() As CheckBox Implements iCommonJunctionForm.cCHK_DisplayName
        Get

            cCHK_DisplayName = CHK_DisplayName

        End Get
    End Property

    Public ReadOnly Property cCHK_DisplayNumber() As CheckBox Implements iCommonJunctionForm.cCHK_DisplayNumber
        Get

            cCHK_DisplayNumber = CHK_DisplayNumber

        End Get
    End Property

    Public ReadOnly Property cCHK_ElevationSame() As CheckBox Implements iCommonJunctionForm.cCHK_ElevationSame
        Get

            cCHK_ElevationSame = CHK_ElevationSame

        End Get
    End Property

    Public ReadOnly Property cCMB_ElevationUnits() As AFTUnitComboBox Implements iCommonJunctionForm.cCMB_ElevationUnits
        Get

            cCMB_ElevationUnits = CMB_ElevationUnits

        End Get
    End Property

    Public ReadOnly Property cCMB_IconSize() As AFTComboBox Implements iCommonJunctionForm.cCMB_IconSize
        Get

            cCMB_IconSize = CMB_IconSize

        End Get
    End Property

    Public ReadOnly Property cCMB_InitialPressureUnits() As AFTUnitComboBox Implements iCommonJunctionForm.cCMB_InitialPressureUnits
        Get

            cCMB_InitialPressureUnits = CMB_InitialPressureUnits

        End Get
    End Property

    Public ReadOnly Property cCMB_InitialTemperatureUnits() As AFTUnitComboBox Implements iCommonJunctionForm.cCMB_InitialTemperatureUnits
        Get

            cCMB_InitialTemperatureUnits = CMB_InitialTemperatureUnits

        End Get
    End Property

    Public ReadOnly Property cFormJCTObj() As JunctionCommon Implements iCommonJunctionForm.cFormJCTObj
        Get

            cFormJCTObj = FormJctObj

        End Get
    End Property

    Public ReadOnly Property cFRM_Icon() As GroupBox Implements iCommonJunctionForm.cFrm_Icon
        Get

            cFRM_Icon = FRM_Icon

        End Get
    End Property

    Public ReadOnly Property cIMG_Icon() As PictureBox Implements iCommonJunctionForm.cIMG_Icon
        Get

            cIMG_Icon = IMG_Icon

        End Get
    End Property

    Public ReadOnly Property cLBL_IconSize() As Label Implements iCommonJunctionForm.cLBL_IconSize
        Get

            cLBL_IconSize = LBL_IconSize

        End Get
    End Property

    Public ReadOnly Property cLBL_InitialTemperature() As Label Implements iCommonJunctionForm.cLBL_InitialTemperature
        Get

            cLBL_InitialTemperature = LBL_InitialTemperature

        End Get
    End Property

    ''' <summary>
    ''' Callers asking for the specs tab receive the notes tab page.
    ''' </summary>
    Public ReadOnly Property cTab_Specs() As AFTTabPage Implements iCommonJunctionForm.cTab_Specs
        Get

            cTab_Specs = TAB_Notes

        End Get
    End Property

    Public ReadOnly Property cTXT_DesignFactorJct() As TextBox Implements iCommonJunctionForm.cTXT_DesignFactorJct
        Get

            cTXT_DesignFactorJct = TXT_DesignFactorJct

        End Get
    End Property

    Public ReadOnly Property cTXT_Elevation() As TextBox Implements iCommonJunctionForm.cTxt_Elevation
        Get

            cTXT_Elevation = TXT_Elevation

        End Get
    End Property

    Public ReadOnly Property cTXT_ElevationOut() As TextBox Implements iCommonJunctionForm.cTxt_ElevationOut
        Get

            cTXT_ElevationOut = TXT_ElevationOut

        End Get
    End Property

    Public ReadOnly Property cTXT_InitialPressure() As TextBox Implements iCommonJunctionForm.cTXT_InitialPressure
        Get

            cTXT_InitialPressure = TXT_InitialPressure

        End Get
    End Property

    Public ReadOnly Property cTXT_InitialTemperature() As TextBox Implements iCommonJunctionForm.cTXT_InitialTemperature
        Get

            cTXT_InitialTemperature = TXT_InitialTemperature

        End Get
    End Property

    Public ReadOnly Property cTXT_Notes() As TextBox Implements iCommonJunctionForm.cTXT_Notes
        Get

            cTXT_Notes = TXT_Notes

        End Get
    End Property

    Public ReadOnly Property cOPT_InitialPressureHead() As RadioButton Implements iCommonJunctionForm.cOPT_InitialPressureHead
        Get

            cOPT_InitialPressureHead = OPT_InitialPressure_Head

        End Get
    End Property
    Public ReadOnly Property cOPT_InitialPressurePressure() As RadioButton Implements iCommonJunctionForm.cOPT_InitialPressurePressure
        Get

            cOPT_InitialPressurePressure = OPT_InitialPressure_Pressure

        End Get
    End Property

    ''' <summary>
    ''' Each read creates a new RadioButton that is not on the form, so any state a caller sets on
    ''' it is lost by the next read; the same holds for the other members below that return New
    ''' controls.
    ''' </summary>
    Public ReadOnly Property cOPT_ApplyTransientIgnore() As RadioButton Implements iCommonJunctionForm.cOPT_ApplyTransientIgnore
        Get

            cOPT_ApplyTransientIgnore = New System.Windows.Forms.RadioButton

        End Get
    End Property

    Public ReadOnly Property cOPT_ApplyTransientNone() As RadioButton Implements iCommonJunctionForm.cOPT_ApplyTransientNone
        Get

            cOPT_ApplyTransientNone = New System.Windows.Forms.RadioButton

        End Get
    End Property
    Public ReadOnly Property cOPT_ApplyTransientInfinitePipe() As RadioButton Implements iCommonJunctionForm.cOPT_ApplyTransientInfinitePipe
        Get

            cOPT_ApplyTransientInfinitePipe = New System.Windows.Forms.RadioButton

        End Get
    End Property
    Public ReadOnly Property cOPT_SpecialCondition_None() As RadioButton Implements iCommonJunctionForm.cOPT_SpecialCondition_None
        Get

            cOPT_SpecialCondition_None = OPT_SpecialCondition_None

        End Get
    End Property

    Public ReadOnly Property cOPT_SpecialCondition_Alt1() As RadioButton Implements iCommonJunctionForm.cOPT_SpecialCondition_Alt1
        Get

            ' The interface's first alternate special condition maps onto this form's Closed
            ' option.
            cOPT_SpecialCondition_Alt1 = OPT_SpecialCondition_Closed

        End Get
    End Property
    Public ReadOnly Property cOPT_SpecialCondition_Alt2() As RadioButton Implements iCommonJunctionForm.cOPT_SpecialCondition_Alt2
        Get

            cOPT_SpecialCondition_Alt2 = New System.Windows.Forms.RadioButton

        End Get
    End Property
    Public ReadOnly Property cOPT_SpecialCondition_Alt3() As RadioButton Implements iCommonJunctionForm.cOPT_SpecialCondition_Alt3
        Get

            ' Returns Nothing, so shared code must check for Nothing before using this option.
            cOPT_SpecialCondition_Alt3 = Nothing

        End Get
    End Property
    Public ReadOnly Property cCMB_BaseAreaType() As AFTComboBox Implements iCommonJunctionForm.cCMB_BaseAreaType
        Get

            ' A new combo box is built on every read, so a value set through one read cannot be
            ' seen through the next.
            cCMB_BaseAreaType = New AFTComboBox

        End Get
    End Property
    Public ReadOnly Property cTXT_UserBaseArea() As System.Windows.Forms.TextBox Implements iCommonJunctionForm.cTXT_UserBaseArea
        Get

            cTXT_UserBaseArea = New System.Windows.Forms.TextBox

        End Get
    End Property

    Public ReadOnly Property cCMB_UserBaseAreaUnits() As AFTUnitComboBox Implements iCommonJunctionForm.cCMB_UserBaseAreaUnits
        Get

            cCMB_UserBaseAreaUnits = New AFTUnitComboBox

        End Get
    End Property
    Public ReadOnly Property cTXT_BaseArea() As System.Windows.Forms.TextBox Implements iCommonJunctionForm.cTxt_BaseArea
        Get

            cTXT_BaseArea = New System.Windows.Forms.TextBox

        End Get
    End Property

    Public ReadOnly Property cLBL_ConnectedPipe_Upstream() As Label Implements iCommonJunctionForm.cLBL_ConnectedPipe_Upstream
        Get

            cLBL_ConnectedPipe_Upstream = LBL_ConnectedPipe_Upstream

        End Get
    End Property
    Public ReadOnly Property cLBL_ConnectedPipe_Downstream() As Label Implements iCommonJunctionForm.cLBL_ConnectedPipe_Downstream
        Get

            cLBL_ConnectedPipe_Downstream = LBL_ConnectedPipe_Downstream

        End Get
    End Property
    Public ReadOnly Property cBTN_Constants() As Button Implements iCommonJunctionForm.cBTN_Constants
        Get
            ' The button, text box and label returned here and below are fresh objects, not part
            ' of the form.
            cBTN_Constants = New Button
        End Get
    End Property
    Public ReadOnly Property cTXT_Loss() As TextBox Implements iCommonJunctionForm.cTXT_Loss
        Get
            cTXT_Loss = New TextBox
        End Get
    End Property


    Public ReadOnly Property cLBL_Loss() As Label Implements iCommonJunctionForm.cLBL_Loss
        Get
            cLBL_Loss = New Label
        End Get
    End Property
    ''' <summary>
    ''' Releases the form's controls as it closes; any exception is swallowed so closing still
    ''' completes.
    ''' </summary>
    Private Sub FrmClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Try
            DisposeControls(Me)

        Catch ex As Exception
            ' just close the form
        End Try

    End Sub

    ''' <summary>
    ''' The sizing tab survives only when no automated sizing is in use and full cost mode is on; it
    ''' is then relabelled as a cost tab, its "All" option is hidden and its frame shrinks by 20
    ''' pixels to close the gap. In every other case the tab is hidden.
    ''' </summary>
    Private Sub ArrangeForm()

        Dim NumItems As Integer

        SetFormStyles(Me, rdmFormStyles.frmStyles.edtFrmStyle)

        If IsAutomatedSizingUsedAny() = False Then

            If FORMMDI.costcalcMode = costcalcmodeEnum.costcalcFullCost Then
                TAB_Sizing.Text = "Cost"
                OPT_IncludeCost_DoNotInclude.Text = "Do Not Inclu&de Cost in &Report"
                OPT_IncludeCost_CostReportOnly.Text = "Include Cost in &Report"
                OPT_IncludeCost_All.Visible = False
                FRM_Sizing.Height = FRM_Sizing.Height - 20
                FRM_Sizing.Text = "Cost Report"
            Else
                TAB_Sizing.TabVisible = False
            End If
        Else
            TAB_Sizing.TabVisible = False
        End If

        ' Sets one tab stop at 50 in the costs list so its columns line up.
        NumItems = SetTabStopsInAFTListBox(LST_CostsInfo, New Integer() {50})

        ' Opens the form on the first tab page.
        TAB_Specs.SelectedIndex = 0


    End Sub

    ''' <summary>
    ''' Setting global edit usage hides the status tab; other usage values leave tab visibility
    ''' unchanged.
    ''' </summary>
    Public Property FormUsage() As specwinUsageEnum

        Get

            FormUsage = mvarFormUsage

        End Get

        Set(ByVal Value As specwinUsageEnum)

            Dim NumItems As Integer

            mvarFormUsage = Value

            If mvarFormUsage = specwinUsageEnum.specwinUsageGlobalEdit Then TAB_Status.TabVisible = False

        End Set

    End Property


    ''' <summary>
    ''' Lets the cost manager edit costs on a scratch copy in JctObj slot 0. When editing an
    ''' existing junction, the slot is rebuilt with the same junction type and filled from
    ''' FormJctObj using copy mode 9; when CurrentJctIndex is 0 the slot is used as it stands. Only
    ''' an OK result copies slot 0 back with the same mode and refreshes the costs list, so a cancel
    ''' leaves FormJctObj unchanged.
    ''' </summary>
    Private Sub BTN_SetJctCost_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_SetJctCost.Click


        Dim UserResponse As System.Windows.Forms.DialogResult
        Dim NewForm As CostApplicationMgr_Form

        'Copy the form object to the junction object
        '##########################################################################
        If (CurrentJctIndex > 0) Then

            JctObj(0) = Nothing
            JctObj(0) = New JunctionCommon

            JctObj(0).InitializeJctType(FormJctObj.JctType)

            JctObj(0).CopyMeFrom(FormJctObj, 9)

        End If

        NewForm = New CostApplicationMgr_Form
        ' Points the cost manager at junction index 0, which is the scratch slot prepared above.
        NewForm.SetupForm(objtypesEnum.objtypeJct, 0)

        UserResponse = NewForm.ShowDialog(Me)
        ' The dialog result was captured before disposal, so it is still valid for the check
        ' below.
        NewForm.Dispose()

        'update the costs info list box
        If UserResponse = Windows.Forms.DialogResult.OK Then

            'Copy the no-click form object data back to the form object
            '##########################################################################
            Call FormJctObj.CopyMeFrom(JctObj(0), 9)

            Call FillJctCostInfo(LST_CostsInfo, FormJctObj)

        End If

    End Sub

    ''' <summary>
    ''' Replaces the working object with a new temporary junction of type 18; Jump calls this before
    ''' loading another junction into the same form.
    ''' </summary>
    Private Sub SetFormObj()

        FormJctObj = Nothing
        FormJctObj = New JunctionCommon

        FormJctObj.ThisIsATempObj = True
        FormJctObj.InitializeJctType(18)

    End Sub
    ''' <summary>
    ''' Transfer_JetPump_Data(False) runs before the status list is built from FormJctObj, the same
    ''' order CopyOtherJct uses before copying FormJctObj. In EXE_Mode, errors skip to the next
    ''' statement instead of stopping.
    ''' </summary>
    Private Sub UpdateStatusList()

        If EXE_Mode Then On Error Resume Next

        Call Transfer_JetPump_Data(False)

        Call FormJctObj.ShowSpecWindowStatus(LST_Undefined)

    End Sub

    ''' <summary>
    ''' Hides OK, renames Cancel to Close, and disables jump, same-as and custom-list selection. The
    ''' read-only label then takes the OK button's position.
    ''' </summary>
    Private Sub SetupReadOnly()

        BTN_OK.Visible = False
        BTN_Cancel.Text = "Close"

        BTN_Jump.Enabled = False

        CMB_SameAs.Enabled = False
        LBL_SameAs.Enabled = False

        CMB_CustomList.Enabled = False
        LBL_CustomList.Enabled = False

        With LBL_ReadOnly
            .Left = BTN_OK.Left
            .Top = BTN_OK.Top
            .Visible = True
        End With

    End Sub

    ''' <summary>
    ''' Loads a custom library entry into FormJctObj and then refills the controls. LoadFlag stays
    ''' True throughout so the combo handlers fired by the refill return early. The custom data is
    ''' set up before the copy and unloaded again once the name and optimization data have been
    ''' taken, and only after that are the controls reloaded. When highlighting is on (-1) it is
    ''' toggled twice so it reapplies to the new values.
    ''' </summary>
    Private Sub LoadDataFromCustomObj(ByRef CustomIndex As Integer)

        If EXE_Mode Then On Error Resume Next

        LoadFlag = True

        CustomJctObj(CustomIndex).SetUpCustomData()

        Call FormJctObj.SetInternalToCustomJct(CustomJctObj(CustomIndex))

        'Set the form text to the custom name.
        FormJctObj.CustomName = CustomJctObj(CustomIndex).CustomName

        Call TransferOptimizationData()

        Call CustomJctObj(CustomIndex).UnloadCustomData()

        Call Load_JetPumpData()

        LoadFlag = False

        If HighlightOn = -1 Then ToggleHighlightTwice()


    End Sub


    ''' <summary>
    ''' Checked disables the outlet elevation, clears it and paints it in the form's colour.
    ''' Unchecked re-enables it, seeds it with the inlet elevation text and focuses it only if it
    ''' can take focus. An indeterminate state changes nothing.
    ''' </summary>
    Private Sub CHK_ElevationSame_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CHK_ElevationSame.CheckStateChanged

        Select Case CHK_ElevationSame.CheckState

            Case System.Windows.Forms.CheckState.Checked   'Set all out elevations for this combined junction

                TXT_ElevationOut.Enabled = False

                TXT_ElevationOut.Cursor = Cursor
                TXT_ElevationOut.BackColor = Me.BackColor
                TXT_ElevationOut.Text = ""


            Case System.Windows.Forms.CheckState.Unchecked

                TXT_ElevationOut.Enabled = True

                TXT_ElevationOut.Cursor = System.Windows.Forms.Cursors.IBeam
                TXT_ElevationOut.BackColor = TXT_Elevation.BackColor
                TXT_ElevationOut.Text = TXT_Elevation.Text


                With TXT_ElevationOut
                    If (.Enabled = True And .Visible = True) Then
                        .Focus()
                    End If
                End With


        End Select

    End Sub

    ''' <summary>
    ''' Marks the form cancelled and resets SuppressClearOutput to False before closing with a
    ''' Cancel result.
    ''' </summary>
    Private Sub BTN_Cancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_Cancel.Click

        Cancelled = True

        DialogResult = Windows.Forms.DialogResult.Cancel

        SuppressClearOutput = False

        Me.Close()

    End Sub

    Private Sub BTN_ChangeIcon_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_ChangeIcon.Click

        Call ChangeJctIcon(IMG_Icon, FormJctObj)

    End Sub

    ''' <summary>
    ''' Clearing the notes also refreshes the notes tab through CheckNotesOnTab, the same call made
    ''' when the notes box loses focus.
    ''' </summary>
    Private Sub BTN_ClearText_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_ClearText.Click

        TXT_Notes.Text = ""

        'update the status window
        '###############################################################################
        Call CheckNotesOnTab(TAB_Notes, TXT_Notes.Text)

    End Sub

    Private Sub TXT_Notes_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TXT_Notes.Leave

        'update the status window
        '###############################################################################
        Call CheckNotesOnTab(TAB_Notes, TXT_Notes.Text)

    End Sub

    Private Sub BTN_Help_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_Help.Click

        AFTHelp(HelpEnum.Jet_Pump_Specifications_Window).OpenHelpFile()

    End Sub

    ''' <summary>
    ''' Commits the current junction first; if UnloadJctData fails, any pending jump is dropped and
    ''' the form stays as it is. With no pending target the finder dialog is shown. Otherwise the
    ''' pending pipe index, or failing that the junction index, is handed to the finder without
    ''' showing it. For example, a pending pipe index of 4 sets the finder to pipe 4 and junction 0,
    ''' which leads to the pipe branch.
    ''' </summary>
    Private Sub BTN_Jump_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_Jump.Click


        Dim NewForm As FindWkspcObjects_Form
        Dim SaveIndex As Integer

        NewForm = New FindWkspcObjects_Form

        If EXE_Mode Then On Error Resume Next


        If UnloadJctData() = False Then

            JumpToJctIndex = 0
            JumpToPipeIndex = 0
            NewForm.Dispose()
            Exit Sub

        End If

        SaveIndex = CurrentJctIndex


        If JumpToPipeIndex = 0 And JumpToJctIndex = 0 Then

            NewForm.ShowJump(Me)

            NewForm.ShowDialog(Me)

        Else

            If JumpToPipeIndex > 0 Then

                NewForm.JumpToPipeIndex = JumpToPipeIndex
                NewForm.JumpToJctIndex = 0

            Else

                If JumpToJctIndex > 0 Then
                    NewForm.JumpToPipeIndex = 0
                    NewForm.JumpToJctIndex = JumpToJctIndex
                End If

            End If

        End If


        ' The finder is not shown when a pending target was preset, so in that case only a target
        ' equal to the current junction takes this branch. Cancel is disabled and the pending
        ' indices are cleared.
        If NewForm.DialogResult = Windows.Forms.DialogResult.Cancel Or (NewForm.JumpToJctIndex = SaveIndex) Then

            BTN_Cancel.Enabled = False

            JumpToPipeIndex = 0
            JumpToJctIndex = 0

            NewForm.Dispose()
            Exit Sub

        Else

            ' A junction of the same type is reloaded into this open form. One of another type is
            ' stored as the jump target, and the form closes with OK.
            If NewForm.JumpToJctIndex > 0 Then

                'Jump to a new junction
                '######################################################################
                If JctObj(NewForm.JumpToJctIndex).JctType = JctObj(SaveIndex).JctType Then


                    ' A fresh working object is created before New_JctLoad so that no data from
                    ' the previous junction carries over.
                    Call SetFormObj()

                    CurrentJctIndex = NewForm.JumpToJctIndex
                    FORMInput.JumpToJctIndex = CurrentJctIndex

                    Call SelectObjectGraphics(CurrentJctIndex)

                    Call New_JctLoad()

                    JumpToPipeIndex = 0
                    JumpToJctIndex = 0

                Else

                    JumpToJctIndex = NewForm.JumpToJctIndex
                    JumpToPipeIndex = NewForm.JumpToPipeIndex

                    FORMInput.JumpToJctIndex = JumpToJctIndex

                    Call SelectObjectGraphics(JumpToJctIndex)

                    DialogResult = Windows.Forms.DialogResult.OK

                    Me.Close()

                End If

            Else
                '**********************************************************************
                'Jump to a new pipe
                '**********************************************************************

                JumpToJctIndex = NewForm.JumpToJctIndex
                ' The pipe is selected in the graphics by passing its index negated, whereas
                ' junctions are passed as positive indices. The form then closes with OK, leaving
                ' the jump target in JumpToPipeIndex.
                JumpToPipeIndex = NewForm.JumpToPipeIndex

                FORMInput.JumpToPipeIndex = JumpToPipeIndex

                Call SelectObjectGraphics(-JumpToPipeIndex)


                DialogResult = Windows.Forms.DialogResult.OK

                Me.Close()


            End If


        End If

        ' Reached after both junction-jump outcomes, so the finder is disposed even after
        ' Me.Close.
        NewForm.Dispose()

    End Sub

    ''' <summary>
    ''' The form closes with OK only when UnloadJctData succeeds; otherwise it stays open for
    ''' correction.
    ''' </summary>
    Private Sub BTN_OK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_OK.Click


        If EXE_Mode Then On Error Resume Next

        If UnloadJctData() = False Then Exit Sub


        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()


    End Sub
    ''' <summary>
    ''' Interface entry point that loads the custom library entry at CustomIndex into this form.
    ''' </summary>
    Public Sub cShowCustomJctEdit(ByRef CustomIndex As Integer) Implements iCommonJunctionForm.cShowCustomJctEdit


        If EXE_Mode Then On Error Resume Next

        Call LoadDataFromCustomObj(CustomIndex)


    End Sub

    ''' <summary>
    ''' Choosing "What is this?" opens help and reloads the custom list under LoadFlag so the
    ''' reload's selection changes are ignored. "(None)", no selection, or a load already in
    ''' progress ends the handler. An index of 0 or below means the name was not found. That path
    ''' reports the problem and clears LoadFlag itself, while the success path leaves
    ''' LoadDataFromCustomObj to clear it.
    ''' </summary>
    Private Sub CMB_CustomList_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMB_CustomList.SelectedIndexChanged

        Dim CustomIndex As Integer
        Dim Msg As String


        'Capture global errors
        '#######################################################################################
        If EXE_Mode Then On Error Resume Next


        If LoadFlag = False And CMB_CustomList.Text = "What is this?" Then

            AFTHelp(HelpEnum.Adding_Custom_Junction_Data_to_the_Component_Database).OpenHelpFile()

            LoadFlag = True

            Call LoadCustomData(CMB_CustomList, 18)

            LoadFlag = False

        Else

            If CMB_CustomList.Text = "(None)" Or CMB_CustomList.SelectedIndex < 0 Then Exit Sub

            If LoadFlag = True Then Exit Sub

            LoadFlag = True

            CustomIndex = GetCustomCompIndex(CMB_CustomList.Text)

            If CustomIndex <= 0 Then

                Msg = "Could not find specified custom junction type in user library."
                Call ShowMessage(Msg, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, Me)

                LoadFlag = False

            Else

                Call LoadDataFromCustomObj(CustomIndex)


            End If

        End If

    End Sub

    ''' <summary>
    ''' Marks every keypress handled, so text cannot be typed into the same-as box and a choice can
    ''' only be made from its list.
    ''' </summary>
    Private Sub CMB_SameAs_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CMB_SameAs.KeyPress
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Only the first item with the "Parent Junction Data" text copies parent data, using tag 0.
    ''' Any other item copies from the junction at the selected index, tagged with that junction's
    ''' Number. Picking the junction being edited returns before the selection is reset.
    ''' </summary>
    Private Sub CMB_SameAs_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMB_SameAs.SelectedIndexChanged

        Dim OtherJctIndex As Integer
        Dim OtherJctTag As Integer
        Dim OtherObjText As String

        'Careful to prevent loops from being programmed into the next 2 lines!!

        If EXE_Mode Then On Error Resume Next

        If LoadFlag = True Then Exit Sub        'LoadFlag prevents call back into this sub

        OtherObjText = CMB_SameAs.Text

        If String.IsNullOrEmpty(OtherObjText) Then Exit Sub

        If OtherObjText = "Parent Junction Data" And CMB_SameAs.SelectedIndex = 0 Then

            OtherJctIndex = CMB_SameAs.AFTListSelectedValue
            OtherJctTag = 0

            CopyOtherJct(OtherJctIndex, OtherJctTag, True)

        Else

            OtherJctIndex = CMB_SameAs.AFTListSelectedValue
            OtherJctTag = JctObj(OtherJctIndex).Number

            If OtherJctIndex = CurrentJctIndex Then Exit Sub

            Call CopyOtherJct(OtherJctIndex, OtherJctTag, False)

        End If

        'Reset the sameas combo so that it is obvious
        'that each "SameAs" choice (the last one in this case)
        'can be set again
        '############################################################
        CMB_SameAs.SelectedIndex = -1

        If HighlightOn = -1 Then ToggleHighlightTwice()


    End Sub


    ''' <summary>
    ''' An index of 0 is ignored, and parent data is never copied when the form is editing slot 0
    ''' itself. Slot 0 is rebuilt as a type 18 junction when editing a real junction or when the
    ''' slot is empty; otherwise it is reused. FormJctObj is copied into it with mode 5, and the
    ''' copy dialog works on that scratch object. On cancel, or at the end, slot 0 is released only
    ''' when CurrentJctIndex is above 0, so a slot being edited directly is kept.
    ''' </summary>
    Private Sub CopyOtherJct(ByRef OtherJctIndex As Integer, ByRef OtherJctTag As Integer, ByRef CopyParentData As Boolean)

        Dim NewForm As CopyDataFromPipeJct_Form

        If EXE_Mode Then On Error Resume Next

        'Note CopyParentData indicates whether its coming from the correct place
        'or whether it was done ByRef by mistake by someone

        If OtherJctIndex = 0 Then Exit Sub

        If CopyParentData = True And CurrentJctIndex = 0 Then Exit Sub

        If CurrentJctIndex > 0 Or (JctObj(0) Is Nothing) Then   '...copy data from the form object for jct/pipes (jct object index 0)
            'to the no-click junction object.

            JctObj(0) = Nothing
            JctObj(0) = New JunctionCommon
            JctObj(0).InitializeJctType(18)

        End If

        ' Transfer_JetPump_Data(False) runs first so that FormJctObj is up to date before it is
        ' copied into slot 0.
        Call Transfer_JetPump_Data(False)

        Call JctObj(0).CopyMeFrom(FormJctObj, 5)

        'setup the form to copy from another junction
        '#####################################################################################
        NewForm = New CopyDataFromPipeJct_Form

        With NewForm

            .OtherObjTag = OtherJctTag
            .OtherObjIndex = OtherJctIndex

            If CopyParentData = True Then

                .OtherJctType = FormJctObj.JctType

                .ShowJctSameAsParent(Me)

            Else

                .ShowJctSameAs(Me)

            End If

            If .Cancelled = True Then

                If CurrentJctIndex > 0 Then JctObj(0) = Nothing
                NewForm = Nothing

                Exit Sub

            End If

        End With

        NewForm = Nothing


        'Copy the no-click form object data back to the form object
        '##########################################################################
        Call FormJctObj.CopyMeFrom(JctObj(0), 5)


        'Load_JetPumpData() can make call backs into CopyOtherJct()
        LoadFlag = True

        ' The controls are refilled from the copied data while LoadFlag is True, so change events
        ' raised by the refill cannot start another copy.
        Call Load_JetPumpData()

        LoadFlag = False

        If CurrentJctIndex > 0 Then JctObj(0) = Nothing

        If HighlightOn = -1 Then ToggleHighlightTwice()


    End Sub
End Class
