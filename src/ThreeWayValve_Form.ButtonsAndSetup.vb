' Provides the button, keyboard and setup logic for the three-way valve junction window: it builds
' the percent-open grid headers, turns the two transient grids into the valve's transient data and
' graphs it, and commits, cancels or jumps away from the junction being edited. Edits flow from
' the controls into FormJctObj, and UnloadJctData or DataOnCloseOK decide whether the window may
' close. JctObj(0) serves as a scratch junction while data is copied from another junction or the
' parent. LoadFlag is raised while controls are being filled, so that combo handlers fired by that
' filling return early. JumpToJctIndex and JumpToPipeIndex carry a pending navigation target
' between the F5 handler, BTN_Jump_Click and the caller.
Option Compare Text
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Partial Friend Class ThreeWayValve_Form
    Inherits System.Windows.Forms.Form
    Implements Junction_Mod.iCommonJunctionForm, Junction_Mod.iCommonJunctionTransientform


	''' <summary>
	''' Sizes the percent-open grid to NumRows data rows plus header row 0, so NumRows = 10 gives
	''' Rows = 11 with row labels 1 to 10. Column 1 holds open percent, columns 2 and 4 hold the
	''' per-pipe loss coefficients, and columns 3 and 5 hold the per-pipe flow areas. NumRows is
	''' only read here.
	''' </summary>
	Private Sub LoadPctOpenGridHeaders(ByRef NumRows As Integer)

            Dim i As Integer
            With GRD_PctOpen
                .Rows = NumRows + 1
                .TextMatrix(0, 0) = ""
                .TextMatrix(0, 1) = "Open Pct."
                ' The flow area headers embed whatever unit text the units combo shows at the
                ' moment this runs.
                .TextMatrix(0, 3) = "Flow Area #1" & vbCrLf & AddParen(CMB_FlowAreaUnits.Text, False)
                .TextMatrix(0, 5) = "Flow Area #2" & vbCrLf & AddParen(CMB_FlowAreaUnits.Text, False)
            For i = 1 To .Rows - 1
                .TextMatrix(i, 0) = ToSTR(i)
            Next
            ' Columns 2 and 4 are left to UpdateGridHeaderCvKvText, so their labels follow the
            ' loss option from a single place.
            UpdateGridHeaderCvKvText()

            .FixedAlignment(0) = C1.Win.C1FlexGrid.Classic.AlignmentSettings.flexAlignCenterBottom
            For i = 1 To .Cols - 1
                .FixedAlignment(i) = C1.Win.C1FlexGrid.Classic.AlignmentSettings.flexAlignCenterBottom
                .ColAlignment(i) = C1.Win.C1FlexGrid.Classic.AlignmentSettings.flexAlignGeneral
            Next
            .AutoSize(0)
            ' Only data rows 1 to Rows-1 of the two flow area columns are shaded, and the label
            ' below uses the same color, to mark those columns as optional input.
            .Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpBackColor, 1, 3, .Rows - 1, 3) = OptionalColor
            .Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpBackColor, 1, 5, .Rows - 1, 5) = OptionalColor

        End With
        LBL_OpenPctOptionalData.BackColor = OptionalColor

	End Sub

    ''' <summary>
    ''' Any loss option other than constant Cv gets the Kv labels, so the Kv text is the fallback
    ''' rather than a separate check.
    ''' </summary>
    Private Sub UpdateGridHeaderCvKvText()

        With GRD_PctOpen
            If OPT_Loss_CvConstant.Checked Then
                .TextMatrix(0, 2) = "Cv" & vbCrLf & "Pipe #1"
                .TextMatrix(0, 4) = "Cv" & vbCrLf & "Pipe #2"
            Else
                .TextMatrix(0, 2) = "Kv" & vbCrLf & "Pipe #1"
                .TextMatrix(0, 4) = "Kv" & vbCrLf & "Pipe #2"
            End If
        End With
    End Sub
    ''' <summary>
    ''' Rebuilds transient set 0 from the first grid or set 1 from the second grid, then graphs it;
    ''' any other Index does nothing. The stored set is cleared first, so it holds only what is in
    ''' the grid now.
    ''' </summary>
    Private Sub UpdateTransGraph(ByRef Index As Integer)

        Dim i As Integer
        Select Case Index
            Case 0
                With GRD_TransientData_FirstTransient
                    FormJctObj.JThreeWayValve.ClearAllTransientData(Index, False)
                    ' Rows whose column 1 or column 2 is not numeric are skipped instead of ending
                    ' the loop. For example, rows (0, 100), (blank, 50) and (5, 0) give two
                    ' points.
                    For i = 1 To .Rows - 1
                        If IsNumeric(.TextMatrix(i, 1)) Then
                            If IsNumeric(.TextMatrix(i, 2)) Then
                                FormJctObj.JThreeWayValve.AddTransientData(Index, CSingle(.TextMatrix(i, 1), False, False), CSingle(.TextMatrix(i, 2), False, False))
                            End If
                        End If
                    Next i
                End With
                With FormJctObj.JThreeWayValve.TransientData(Index)
                    ' Units come from the grid's header row, and nothing is graphed when no row
                    ' produced a point.
                    If .NumDataPoints > 0 Then
                        .XUnits = GRD_TransientData_FirstTransient.TextMatrix(0, 1)
                        .YUnits(1) = GRD_TransientData_FirstTransient.TextMatrix(0, 2)

                        DisplayQuickGraphData(Me, FormJctObj.JThreeWayValve.TransientData(Index), "", "", "Junction J" & ToSTR(FormJctObj.Number) & " Transient Data", 0, "", "", "", 1.0F, -1.0F, 100000.0F, -1.0F, -1.0F, True)
                    End If
                End With

            ' Same steps as case 0, but reading the second transient grid into set 1.
            Case 1
                With GRD_TransientData_SecondTransient
                    FormJctObj.JThreeWayValve.ClearAllTransientData(Index, False)
                    For i = 1 To .Rows - 1
                        If IsNumeric(.TextMatrix(i, 1)) Then
                            If IsNumeric(.TextMatrix(i, 2)) Then
                                FormJctObj.JThreeWayValve.AddTransientData(Index, CSingle(.TextMatrix(i, 1), False, False), CSingle(.TextMatrix(i, 2), False, False))
                            End If
                        End If
                    Next i
                End With
                With FormJctObj.JThreeWayValve.TransientData(Index)
                    If .NumDataPoints > 0 Then
                        .XUnits = GRD_TransientData_SecondTransient.TextMatrix(0, 1)
                        .YUnits(1) = GRD_TransientData_SecondTransient.TextMatrix(0, 2)

                        DisplayQuickGraphData(Me, FormJctObj.JThreeWayValve.TransientData(Index), "", "", "Junction J" & ToSTR(FormJctObj.Number) & " Transient Data", 0, "", "", "", 1.0F, -1.0F, 100000.0F, -1.0F, -1.0F, True)
                    End If
                End With
        End Select

    End Sub

    ''' <summary>
    ''' A checked box turns into a true value, which disables the size label and combo. When the box
    ''' is unchecked, the combo is preset to the workspace default icon size, and any failure to
    ''' find that index is ignored.
    ''' </summary>
    Private Sub CHK_DefaultIconSize_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CHK_DefaultIconSize.CheckStateChanged
        LBL_IconSize.Enabled = Not CBoolean(ToSTR(CHK_DefaultIconSize.CheckState))
        CMB_IconSize.Enabled = LBL_IconSize.Enabled
        If CHK_DefaultIconSize.CheckState = System.Windows.Forms.CheckState.Unchecked Then
            Try
                CMB_IconSize.SelectedIndex = GetWSJctIconSizeIndex(WorkspacePref.JunctionIconSize)
            Catch ex As Exception
            End Try
        End If
    End Sub

	''' <summary>
	''' Marks the form cancelled and resets SuppressClearOutput before closing with a Cancel result.
	''' </summary>
	Private Sub BTN_Cancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_Cancel.Click
        Cancelled = True
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        SuppressClearOutput = False
        Me.Close()
    End Sub
    ''' <summary>
    ''' The notes tab is rechecked right after clearing, so its state matches the now-empty text.
    ''' </summary>
    Private Sub BTN_ClearText_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_ClearText.Click
        TXT_Notes.Text = ""
        CheckNotesOnTab(TAB_Notes, TXT_Notes.Text)
    End Sub
	Private Sub TXT_Notes_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles TXT_Notes.Leave
		CheckNotesOnTab(TAB_Notes, TXT_Notes.Text)
	End Sub
    Private Sub BTN_Help_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_Help.Click
        AFTHelp(HelpEnum.Three_Way_Valve_Specifications_Window).OpenHelpFile()
    End Sub

	''' <summary>
	''' Saves the current junction through UnloadJctData before going anywhere. If that fails,
	''' pending targets are cleared and the window stays put. With no pending target, the find
	''' dialog is shown. A target preset by the F5 handler is handed to the dialog object without
	''' showing it.
	''' </summary>
	Private Sub BTN_Jump_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_Jump.Click
		Dim PreviousJctIndex As Integer
		Dim NewJctForm As New FindWkspcObjects_Form

        ' When EXE_Mode is set, runtime errors in this method skip to the next statement instead
        ' of stopping it.
        If EXE_Mode Then On Error Resume Next

        If UnloadJctData() = False Then
            JumpToJctIndex = 0
            JumpToPipeIndex = 0
            NewJctForm.Dispose()
            Return
        End If

        PreviousJctIndex = CurrentJctIndex

        If JumpToPipeIndex = 0 And JumpToJctIndex = 0 Then
            NewJctForm.ShowJump(Me)
            NewJctForm.ShowDialog(Me)
        Else
            If JumpToPipeIndex > 0 Then
                NewJctForm.JumpToPipeIndex = JumpToPipeIndex
                NewJctForm.JumpToJctIndex = 0
            ElseIf JumpToJctIndex > 0 Then
                NewJctForm.JumpToPipeIndex = 0
                NewJctForm.JumpToJctIndex = JumpToJctIndex
            End If
        End If

        ' Staying on the same junction is treated like a cancel. Both pending targets are cleared,
        ' and Cancel stays disabled from then on.
        If NewJctForm.DialogResult = System.Windows.Forms.DialogResult.Cancel Or NewJctForm.JumpToJctIndex = PreviousJctIndex Then
            BTN_Cancel.Enabled = False
            JumpToPipeIndex = 0
            JumpToJctIndex = 0
            NewJctForm.Dispose()
            Exit Sub
        End If

        If NewJctForm.JumpToJctIndex > 0 Then
            ' A junction of the same type as the one being edited is loaded into this same window.
            ' SetFormObj runs before CurrentJctIndex changes, and New_JctLoad runs after.
            If JctObj(NewJctForm.JumpToJctIndex).JctType = JctObj(PreviousJctIndex).JctType Then
                SetFormObj()
                CurrentJctIndex = NewJctForm.JumpToJctIndex
                FORMInput.JumpToJctIndex = CurrentJctIndex
                SelectObjectGraphics(CurrentJctIndex, False)
                New_JctLoad()
                JumpToPipeIndex = 0
                JumpToJctIndex = 0
            Else
                ' For a junction of another type, the targets are left set and the window closes
                ' with OK, so the caller can open the matching window.
                JumpToJctIndex = NewJctForm.JumpToJctIndex
                JumpToPipeIndex = NewJctForm.JumpToPipeIndex
                FORMInput.JumpToJctIndex = JumpToJctIndex
                SelectObjectGraphics(JumpToJctIndex, False)
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        Else
            JumpToJctIndex = NewJctForm.JumpToJctIndex
            JumpToPipeIndex = NewJctForm.JumpToPipeIndex
            FORMInput.JumpToPipeIndex = JumpToPipeIndex
            ' Pipes are passed to SelectObjectGraphics as a negative index, to set them apart from
            ' junction indexes.
            SelectObjectGraphics(-JumpToPipeIndex, False)
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
        NewJctForm.Dispose()

	End Sub
    ''' <summary>
    ''' OK closes only when UnloadJctData accepts the form data; otherwise the window stays open for
    ''' correction.
    ''' </summary>
    Private Sub BTN_OK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_OK.Click
        If EXE_Mode Then On Error Resume Next
        If UnloadJctData() = False Then Exit Sub
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

	''' <summary>
	''' Lets other code load a custom library entry into this window by its index.
	''' </summary>
	Public Sub cShowCustomJctEdit(ByRef CustomIndex As Integer) Implements iCommonJunctionForm.cShowCustomJctEdit
        If EXE_Mode Then On Error Resume Next
        LoadDataFromCustomObj(CustomIndex)
	End Sub


    ''' <summary>
    ''' Picking "What is this?" opens help and reloads the list, with LoadFlag raised so the reload
    ''' does not re-enter this handler. The list is filled through a local variable and then
    ''' assigned back to the control.
    ''' </summary>
    Private Sub CMB_CustomList_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMB_CustomList.SelectedIndexChanged
        Dim CustomIndex As Integer
        Dim PrivateCMB_CustomList As AFTComboBox

        Try

            'If the user clicked on the "What is this" choice then go to help and reset the
            'combo box back to its previous setting

            If LoadFlag = False And CMB_CustomList.Text = "What is this?" Then
                AFTHelp(HelpEnum.Adding_Custom_Junction_Data_to_the_Component_Database).OpenHelpFile()
                LoadFlag = True
                PrivateCMB_CustomList = CMB_CustomList
                ' 27 is the same junction type code this class passes to InitializeJctType.
                LoadCustomData(PrivateCMB_CustomList, 27)
                CMB_CustomList = PrivateCMB_CustomList
                LoadFlag = False
                Exit Sub
            End If

            ' "(None)" or no selection leaves the junction data unchanged.
            If CMB_CustomList.Text = "(None)" Or CMB_CustomList.SelectedIndex < 0 Then
                Exit Sub
            End If

            'Check for recursive calling of this routine and exit if necessary
            If LoadFlag Then Exit Sub
            LoadFlag = True

            'Write the data from this custom valve type to the junction data object
            CustomIndex = GetCustomCompIndex(CMB_CustomList.Text)
            ' A name that no longer resolves to a library entry (index 0 or below) is reported,
            ' and the guard is lowered again.
            If CustomIndex <= 0 Then
                ShowMessage("Could not find specified custom junction type in user library.", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation, Me, -1, System.Windows.Forms.MessageBoxDefaultButton.Button1, Nothing)
                LoadFlag = False
                Exit Sub
            End If

            LoadDataFromCustomObj(CustomIndex)

        Catch ex As Exception
            ShowMessage(ex, Me, "")
        End Try

    End Sub

    ''' <summary>
    ''' Marking every keystroke handled means the list can only be changed by picking an item.
    ''' </summary>
    Private Sub CMB_SameAs_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CMB_SameAs.KeyPress
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Copies from the parent junction when its entry is picked at list position 0. Otherwise it
    ''' copies from the chosen junction, and choosing the junction being edited does nothing.
    ''' </summary>
    Private Sub CMB_SameAs_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMB_SameAs.SelectedIndexChanged

		Dim JctTag, OtherJctIndex As Integer
		Dim CopyParentData As Boolean

		If EXE_Mode Then On Error Resume Next
        If LoadFlag Then Exit Sub

        Dim temp As String
        temp = CMB_SameAs.Text
        If String.IsNullOrEmpty(temp) Then Exit Sub

        If temp = "Parent Junction Data" And CMB_SameAs.AFTListGetIndex(CMB_SameAs.AFTListSelectedValue) = 0 Then

            OtherJctIndex = CMB_SameAs.AFTListSelectedValue
            CopyOtherJct(OtherJctIndex, 0, True)
        Else

            OtherJctIndex = CMB_SameAs.AFTListSelectedValue
			JctTag = JctObj(OtherJctIndex).Number

			If OtherJctIndex = CurrentJctIndex Then Exit Sub

			CopyOtherJct(OtherJctIndex, JctTag, False)
        End If

        'reset to nothing so that if you select an item with no change it will still be "selected"
        CMB_SameAs.SelectedIndex = -1

		If HighlightOn = True Then ToggleHighlightTwice()

	End Sub

    ''' <summary>
    ''' Pushes the form's current edits into FormJctObj, copies them to scratch slot JctObj(0), lets
    ''' the copy dialog work on that slot, and then writes the slot back into FormJctObj and reloads
    ''' the controls. Index 0 is refused, and so is a parent copy while CurrentJctIndex is 0.
    ''' </summary>
    Private Sub CopyOtherJct(ByRef OtherJctIndex As Integer, ByRef OtherJctTag As Integer, ByRef CopyParentData As Boolean)

		If EXE_Mode Then On Error Resume Next

		If OtherJctIndex = 0 Then Exit Sub
		If CopyParentData = True And CurrentJctIndex = 0 Then Exit Sub

		Dim CopyForm As CopyDataFromPipeJct_Form

		'Transfer any changes on the form and copy the junction data to object (0) (no user prompt asked)
		If CurrentJctIndex > 0 Or JctObj(0) Is Nothing Then
			JctObj(0) = Nothing
            JctObj(0) = New JunctionCommon()
			JctObj(0).InitializeJctType(27)
		End If
        Transfer_ThreeWayValve_Data(False)
        JctObj(0).CopyMeFrom(FormJctObj, 5)

		'Create a new CopyDataFromPipe form object and assign the other object index
			CopyForm = New CopyDataFromPipeJct_Form()
			With CopyForm
				.OtherObjTag = OtherJctTag
				.OtherObjIndex = OtherJctIndex

				If CopyParentData = True Then
                    .OtherJctType = FormJctObj.JctType
					.ShowJctSameAsParent(Me)
				Else
					.ShowJctSameAs(Me)
				End If

				' On cancel the form is left unchanged, and the scratch object is dropped only
				' when a real junction is being edited.
				If .Cancelled = True Then
					If CurrentJctIndex > 0 Then JctObj(0) = Nothing
					CopyForm = Nothing
					Exit Sub
				End If

			End With

			CopyForm = Nothing

		'Write the data from object (0) back to the form's junction object if they decided to overwrite
        FormJctObj.CopyMeFrom(JctObj(0), 5)
        ' LoadFlag stays raised during the reload, so selection events fired by filling the
        ' controls return early.
        LoadFlag = True
			Load_ThreeWayValveData()
        LoadFlag = False
			If CurrentJctIndex > 0 Then JctObj(0) = Nothing
			If HighlightOn = True Then ToggleHighlightTwice()


	End Sub

    ''' <summary>
    ''' Selects the junction's custom name in the list only when that name still exists in the
    ''' library; otherwise the selection is cleared.
    ''' </summary>
    Private Sub CustomValveSetup()
        Dim ComboChangeOK As Boolean

        If EXE_Mode Then On Error Resume Next

        If GetCustomCompIndex(FormJctObj.CustomName) > 0 Then
            ComboChangeOK = Change_ComboBox_ListIndex(CMB_CustomList, FormJctObj.CustomName, False, False, False)
        Else
            CMB_CustomList.SelectedIndex = -1
        End If
    End Sub


    ''' <summary>
    ''' Returns -1 when the window may close and 0 when it must stay open. Each check may set
    ''' KeepFormLoaded. CloseFormFlag is raised at the start, and if it has been lowered by the end
    ''' of the checks, the window is also kept.
    ''' </summary>
    Private Function DataOnCloseOK() As Integer
        If EXE_Mode Then On Error Resume Next
		DataOnCloseOK = -1
        Dim KeepFormLoaded As Boolean
		CloseFormFlag = True

        KeepFormLoaded = False

        'Check jct number changes are kosher
        If CurrentJctIndex > 0 Then
            ' An emptied junction number box is refilled from the stored junction instead of being
            ' validated.
            If String.IsNullOrEmpty(TXT_JctNumber.Text) Then
                TXT_JctNumber.Text = ToSTR(JctObj(CurrentJctIndex).Number)
            Else
                ChkJctNum(Me, KeepFormLoaded)
            End If
        End If

        'Check specified initial temperature
        CheckSpecWinTemperature(TXT_InitialTemperature, CMB_InitialTemperatureUnits, KeepFormLoaded)


        'Check the Design Factor data'
        CheckParameterMagnitude(TXT_DesignFactorJct, "Design Factor", 0.0F, 1, 0.0F, 2, KeepFormLoaded, False)


        'Check specified pressure
        CheckSpecWinPressure(TXT_InitialPressure, CMB_InitialPressureUnits, "Initial Pressure", KeepFormLoaded, OPT_InitialPressure_Pressure.Checked)

        If CloseFormFlag = False Then KeepFormLoaded = True
        If KeepFormLoaded Then DataOnCloseOK = 0

	End Function

    ''' <summary>
    ''' Handles the DoubleClick event of the ThreeWayForm control.
    ''' </summary>
    ''' <param name="eventSender">The source of the event.</param>
    ''' <param name="eventArgs">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub ThreeWayForm_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.DoubleClick
        ' A double-click on the form acts exactly like pressing F2.
        ThreeWayForm_KeyDown(Me, New System.Windows.Forms.KeyEventArgs(Keys.F2))
    End Sub

    ''' <summary>
    ''' Handles the KeyDown event of the ThreeWayForm control.
    ''' </summary>
    ''' <param name="eventSender">The source of the event.</param>
    ''' <param name="eventArgs">The <see cref="System.Windows.Forms.KeyEventArgs" /> instance containing the event data.</param>
    Private Sub ThreeWayForm_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Dim KeyCode As Integer = eventArgs.KeyCode
        Dim Shift As Integer = eventArgs.KeyData \ &H10000

		If EXE_Mode Then On Error Resume Next
        ' F2 flips the local highlight and calls the main window's highlight menu handler whenever
        ' the local setting no longer matches ParameterData.Highlight. The event value boxes are
        ' colored only when the chosen transient start option uses them, and turning highlight off
        ' resets both boxes.
        If KeyCode = Keys.F2 Then
            'Toggle Highlight - Local and Parent
            HighlightOn = Not HighlightOn
            If HighlightOn <> ParameterData.Highlight Then
                FORMMDI.MNU_OptionsHighlight(True)
            End If
            Dim YellowColor, BackGroundColor As Color
            If HighlightOn = True Then
                YellowColor = GetHighlightColor()
                BackGroundColor = YellowColor

                If OPT_StartTransient_Single.Checked Or OPT_StartTransient_DualCyclic.Checked Or OPT_StartTransient_DualSequential.Checked Then
                    TXT_EventValue_FirstEvent.BackColor = YellowColor
                End If
                If OPT_StartTransient_DualCyclic.Checked Or OPT_StartTransient_DualSequential.Checked Then
                    TXT_EventValue_SecondEvent.BackColor = YellowColor
                End If
            Else
                YellowColor = System.Drawing.SystemColors.Window
                BackGroundColor = System.Drawing.SystemColors.Control
                TXT_EventValue_FirstEvent.BackColor = YellowColor
                TXT_EventValue_SecondEvent.BackColor = YellowColor
            End If
            TXT_Elevation.BackColor = YellowColor
            CMB_PctOpen.BackColor = YellowColor
            ' EventOperatorUndefinedCheck runs after the colors are set.
            EventOperatorUndefinedCheck()
            Exit Sub

        ElseIf eventArgs.Modifiers = System.Windows.Forms.Keys.Control And eventArgs.KeyCode = System.Windows.Forms.Keys.K Then
            'Control-K is for data export so we want to ignore this keystroke.
            Exit Sub
        ElseIf KeyCode = Keys.F5 And MaxJctIndex > 1 And FormUsage <> specwinUsageEnum.specwinUsageNormalNoJump Then
            Select Case eventArgs.Modifiers
				Case Keys.Control
                    Me.JumpToJctIndex = Junction_Mod.FindNextJct(-CurrentJctIndex, False)
				Case Keys.Shift
                    Me.JumpToJctIndex = Junction_Mod.FindNextJct(CurrentJctIndex, True)
				Case Keys.Shift + Keys.Control
                    Me.JumpToJctIndex = Junction_Mod.FindNextJct(-CurrentJctIndex, True)
				Case Else
                    Me.JumpToJctIndex = Junction_Mod.FindNextJct(CurrentJctIndex, False)
            End Select
            Call BTN_Jump_Click(BTN_Jump, New System.EventArgs())
            KeyCode = 0
        ElseIf KeyCode = Keys.F1 Then
            Call BTN_Help_Click(BTN_Help, New System.EventArgs())
            KeyCode = 0
        End If
	End Sub

    ''' <summary>
    ''' Resets the cancel and jump state, then SetFormObj runs before the tab icons, the layout and
    ''' New_JctLoad. The three grids are sized last, after their data has been loaded.
    ''' </summary>
    Private Sub SetupFormBeforeLoad()

        Cancelled = False
        JumpToJctIndex = 0
        JumpToPipeIndex = 0

        If Not AFTComboBoxesInitialized Then
        End If

        If Not AFTListBoxesInitialized Then
            Me.ForeColor = SystemColors.WindowText
        End If


        SetFormObj()
        SetTabIconImages()
        TAB_Specs.ImageList = TabIcons

        ArrangeForm()

        New_JctLoad()

        SizeGridGeneric(GRD_PctOpen, 10, 0, False, False)

        SizeGridGeneric(GRD_TransientData_FirstTransient, 10, 0, False, False)

        SizeGridGeneric(GRD_TransientData_SecondTransient, 10, 0, False, False)

	End Sub

	Private Sub Load_CustomValves()

    If EXE_Mode Then On Error Resume Next
    ' Fills the custom list with library entries for the junction type code 27 used throughout
    ' this class.
    LoadCustomData(CMB_CustomList, 27)

    End Sub

	Private Sub Load_Units()
		If EXE_Mode Then On Error Resume Next
        ' Fills the temperature unit combo, then the flow area unit combo, whose text
        ' LoadPctOpenGridHeaders puts into the flow area headers.
        Load_Temperature_Units(CMB_InitialTemperatureUnits)
        LoadUnitsInCombo(CMB_FlowAreaUnits, 1)
	End Sub

End Class
