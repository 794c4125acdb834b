#Region "Imports"

Imports System.Windows.Forms
Imports DevExpress.XtraEditors.Filtering.Templates

#End Region  'Imports

Friend Class OptionsInterfaceNFPA_UC
    Inherits UserControl
 
    Friend NFPAData As AnalysisSetup.MiscData  

    Friend Sub New(NFPADataIn As AnalysisSetup.MiscData)

        MyBase.New()

        Call InitializeComponent()

        ForeColor = SystemColors.WindowText

        ' Edits go into this new instance rather than into NFPADataIn itself.
        NFPAData = New AnalysisSetup.MiscData
        NFPAData.CopyMeFrom(NFPADataIn, AnalysisSetup.Section.ALL_SECTIONS_IN_GROUP)

    End Sub

    Private Sub OptionGenOther_Load(sender As Object, e As EventArgs) Handles Me.Load

        CommonControls.SetFonts(Me)

        LoadInterfaceNFPA() 'Load the NFPA interface

    End Sub

    Private Sub LoadInterfaceNFPA()
        'This code was taken and reconciled from both the settings forms in Unit 29 and Unit 31

        Units_Mod.Load_PressureAbsolute_Units(CMB_AmbientPressureUnits)

        'Get and load the group names
        WkspGroups.FillGroupNameList(AFTLST_NFPAGroupSelect, 0, Group_Cls.grouptypeEnum.grouptypeGeneral)

        'Read the NFPA Settings in from Component Data
        With NFPAData

            Select Case .NFPAAccessMode

                Case GlobalDeclarations.NFPAmodeEnum.NFPAmodeUnavailable
                    'The mode is unavailable

                    'set up the GUI
                    CHK_NFPAEnable.Checked = False

                    ' Setting Checked to its current value raises no CheckedChanged event, so the
                    ' handler is called directly to apply the enabled state.
                    OPT_Exhaustive.Checked = True

                    'enable or disable the NFPA control group box
                    CHK_NFPAEnable_CheckedChanged(CHK_NFPAEnable, New System.EventArgs())

                Case Else
                    CHK_NFPAEnable.Checked = True

                    'enable or disable the NFPA control group box
                    CHK_NFPAEnable_CheckedChanged(CHK_NFPAEnable, New System.EventArgs())


                    ' The handler call above has already forced Exhaustive and filled empty boxes
                    ' with defaults. The stored values below then overwrite those defaults.
                    If .NFPAAccessMode = GlobalDeclarations.NFPAmodeEnum.NFPAmodeExhaustive Then

                        OPT_Exhaustive.Checked = True

                    Else

                        OPT_QuickEasy.Checked = True

                    End If

                    'If a HW value is set, then use it
                    If .NFPAHWValue > 0 Then

                        TXT_HWValue.Text = .NFPAHWValue.ToString

                    Else

                        TXT_HWValue.Text = "120"

                    End If

                    'If the pressure units are set, use them
                    If Not CommonControls.Change_ComboBox_ListIndex(CMB_AmbientPressureUnits, .NFPAAmbientPressureUnits.Trim, False, False, False) Then

                        'Set to atm units on fail.
                        TXT_AmbientPressure.Text = "1"
                        ' Unknown stored units discard the stored pressure as well, giving 1 atm.
                        Change_ComboBox_ListIndex(CMB_AmbientPressureUnits, "atm", False, False, False)

                    Else

                        TXT_AmbientPressure.Text = ToSTR(.NFPAAmbientPressure)

                    End If

            End Select

            ' A saved group name takes precedence; otherwise the first group is the default when
            ' the list is not empty.
            If Not EmptyString(.NFPAGroupName) Then
                'Set the group to the last saved group
                AFTLST_NFPAGroupSelect.AFTListSetSelectedItem(.NFPAGroupName, False)
            Else
                'Set the first group in the list as the default
                'group for the NFPA report if the group has not been previously set.
                If AFTLST_NFPAGroupSelect.Items.Count > 0 Then AFTLST_NFPAGroupSelect.SelectedIndex = 0

            End If

        End With

        'Reorder the components to accommodate the invisible configuration frame
        FRM_Configuration.Visible = False
        ' The hidden Configuration frame's space is reused. Example: InitialValues moves to top
        ' 23, its bottom is 108, Label1 moves to 118 and the list to 136.
        FRM_InitialValues.Top = FRM_Configuration.Top
        Label1.Top = FRM_InitialValues.Bottom + 10
        AFTLST_NFPAGroupSelect.Top = Label1.Bottom + 5

        'Adjust the NFPA Enable frame to meet the bottom of the listbox
        FRM_EnableNFPA.Height = AFTLST_NFPAGroupSelect.Bottom + 10

    End Sub

    Private Sub CHK_NFPAEnable_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_NFPAEnable.CheckedChanged

        'If enable nfpa option is checked then enable the frames
        'and radio buttons.
        If CHK_NFPAEnable.CheckState = CheckState.Checked Then

            'Only enable the frames if the NFPA option is enabled.
            EnableControlsInContainer(My.Forms.UserOptions_Form, FRM_EnableNFPA, True, True, True)

            ' With QuickEasy disabled and Exhaustive forced on, Exhaustive is always selected
            ' after enabling, so the check below never selects QuickEasy.
            OPT_QuickEasy.Enabled = False

            OPT_Exhaustive.Checked = True

            'Check to see if either radio button is selected
            'If not the select one of the buttons
            If Not OPT_Exhaustive.Checked And Not OPT_QuickEasy.Checked Then

                OPT_QuickEasy.Checked = True

            End If

            'If there is not a valid HW value then set the
            'default value
            With TXT_HWValue

                If String.IsNullOrEmpty(.Text) Then .Text = "120"

            End With

            'If there is not a valid ambient pressure
            'value then set the default value
            'and set the units to atmosphere (atm)
            With TXT_AmbientPressure

                If String.IsNullOrEmpty(.Text) Then

                    .Text = "1"
                    Change_ComboBox_ListIndex(CMB_AmbientPressureUnits, "atm", False, False, False)

                End If

            End With

        Else 'If the CHK_Enable_NFPA_Options is unchecked disable the controls

            'Only disable the frames if the NFPA option is not enabled.
            EnableControlsInContainer(My.Forms.UserOptions_Form, FRM_EnableNFPA, False, False, False)

        End If

    End Sub

    Friend Function TransferData(ViaTimer As Boolean) As Boolean

        With NFPAData

            If Not CHK_NFPAEnable.Checked Then

                ' Disabling stores fixed defaults of 120 and 1 atm and keeps the previous group
                ' name.
                .NFPAAccessMode = GlobalDeclarations.NFPAmodeEnum.NFPAmodeUnavailable

                .NFPAHWValue = CSng("120")

                .NFPAAmbientPressure = 1

                .NFPAAmbientPressureUnits = "atm"

            Else

                ' Exhaustive is stored whenever NFPA is enabled, whichever radio button is
                ' selected.
                .NFPAAccessMode = GlobalDeclarations.NFPAmodeEnum.NFPAmodeExhaustive

                'Read in the NFPA settings
                If TXT_HWValue.Text.Length > 0 Then .NFPAHWValue = CSingle(TXT_HWValue.Text, False, False) Else .NFPAHWValue = -1

                If TXT_AmbientPressure.Text.Length > 0 Then

                    .NFPAAmbientPressure = CSingle(TXT_AmbientPressure.Text, False, False)
                    .NFPAAmbientPressureUnits = CMB_AmbientPressureUnits.Text

                Else

                    .NFPAAmbientPressure = -1
                    ' Empty pressure stores -1 together with the units text "-1". On reload that
                    ' text fails the combo lookup and the display falls back to 1 atm.
                    .NFPAAmbientPressureUnits = CStr(-1)

                End If

                'Set group index and check for errors
                'in selected group
                Dim GroupIndex As Integer = AFTLST_NFPAGroupSelect.SelectedIndex + 1

                If GroupIndex > 0 Then

                    Dim NFPApipeCount As Integer
                    Dim NFPApipeIndex() As Integer = Nothing    'index of pipes in group
                    
                    ' This runs for both timed and untimed calls; only the error check and the
                    ' group name depend on ViaTimer.
                    WkspGroups(GroupIndex).BuildNFPAFlowPipeList(WkspGroups(GroupIndex).NumPipes, NFPApipeIndex, NFPApipeCount)

                    'Only check for Group errors if not used in the
                    'timed report test
                    If Not ViaTimer Then

                        If Not GroupErrorsExist(GroupIndex) Then

                            .NFPAGroupName = WkspGroups(GroupIndex).GroupName

                        Else

                            ' Returning False here leaves the mode, HW value and pressure already
                            ' written into NFPAData, and only the group name unchanged.
                            Return False

                        End If

                    End If

                End If

            End If

        End With

        Return True

    End Function

    Private Sub ValidateControlInputs(Sender As Object, EventArg As EventArgs) Handles TXT_HWValue.TextChanged, TXT_AmbientPressure.TextChanged

        ' Both boxes are rechecked on any change to either, so both icons stay current.
        If Not ValueOK(TXT_HWValue.Text, 0, False, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            ShowControlUndefinedIcon(Me.TXT_HWValue, ArrowDirection.Right, Nothing, "")
        Else
            HideControlUndefinedIcon(Me.TXT_HWValue)
        End If

        If Not ValueOK(TXT_AmbientPressure.Text, 0, False, Single.MaxValue, True, CommonNumbers.ValidationDataType.Float) Then
            ShowControlUndefinedIcon(Me.TXT_AmbientPressure, ArrowDirection.Right, Nothing, "")
        Else
            HideControlUndefinedIcon(Me.TXT_AmbientPressure)
        End If

    End Sub

End Class
