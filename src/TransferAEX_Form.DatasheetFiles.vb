' Runs the pump datasheet transfer form in import or export mode and keeps the shared document and
' form state in step with the user's choices. ShowImportPump and ShowExportPump set
' AEXPumpTransferFormUsage, and SetControls reads it to choose the visible tab and fill
' placeholder labels. OpenDatasheetFile loads the chosen XML into the xmlDoc field and puts its
' path in LBL_PumpDatasheetFilename; SaveDatasheetFile offers that path as the default name when
' PumpDatasheetIsLoaded is set. BTN_FindMaxSuction_Click reads the selected pump's junction
' pressure from each chosen scenario, keeps the largest in MaxSuctionPressure and
' SpecifiedMaxSuctionScenario, and lists unreadable scenarios in a status dialog.
Option Strict Off
Option Explicit On

Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.TextEditController
Imports DevExpress.XtraEditors.Controls
Imports System.Xml


Partial Friend Class TransferAEX_Form
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sets Flag from the unit's state: 0 for "None" or a repeat of LastUsed, -1 when GetUnitIndex
    ''' returns 0 or less, 1 when GetUnitStatus is 2 (and that unit is disabled), 0 when it is 1.
    ''' For any other status Flag keeps the caller's value, since it is ByRef. Example: a status-2
    ''' unit gives Flag 1 and becomes LastUsed, so calling again with the same unit returns 0 at
    ''' once without another lookup.
    ''' </summary>
    Private Sub CheckAndSetUnits(ByRef Units As String, ByRef FamilyType As Integer, ByRef LastUsed As String, ByRef Flag As Integer)
        'Flag Depends on status of units
        'unitstatus= 2 flag =1
        'unitstatus = 1 ==>flag = 0
        'unit doesn't exist ==> flag=-1

        Dim stat As Integer
        Dim index As Integer

        ' "None" is handled before any lookup, so it never changes LastUsed or a unit's enabled
        ' state.
        If Units = "None" Then
            Flag = 0
            'If unit has already been added, do not let the user uncheck it in the add dialog
        ElseIf Units = LastUsed Then
            Flag = 0
        Else
            index = GetUnitIndex(FamilyType, Units)
            ' Any index of zero or below counts as unknown; LastUsed is left as it was.
            If index <= 0 Then

                Flag = -1
            Else
                stat = GetUnitStatus(FamilyType, index)
                If stat = 2 Then
                    Flag = 1
                    EnableUnits(FamilyType, index, False)
                ElseIf stat = 1 Then
                    Flag = 0
                End If
                ' LastUsed is updated for every unit that was found, even when its status is
                ' neither 1 nor 2.
                LastUsed = Units
            End If

        End If
    End Sub

	Private Function SaveDatasheetFile() As Boolean
		Dim FilterString As String = "Pump Datasheet (*.xml)|*.xml|All (*.*)|*.*"
		Dim result As System.Windows.Forms.DialogResult

        Dim pumpdatasheetpath As String
        Dim errorstring As String
        ' When a datasheet is loaded, the label holds its full path, which becomes the dialog's
        ' default name; otherwise only the extension pattern is offered.
        If PumpDatasheetIsLoaded Then
            pumpdatasheetpath = LBL_PumpDatasheetFilename.Text
        Else
            pumpdatasheetpath = "*.xml"
        End If

        result = DisplaySaveFileDialog("Save Pump Datasheet As", FilterString, ".xml", pumpdatasheetpath, Me, Nothing, True)

        If result = System.Windows.Forms.DialogResult.Cancel Then
            SaveDatasheetFile = False
            Exit Function
        Else
            ' With Option Strict Off, any nonzero Err.Number counts as True; the error text from
            ' CMDialogErrorCheck is placed under a blank line and indented six spaces.
            If Err.Number Then
                SaveDatasheetFile = False
                errorstring = "The following error occurred while saving the file:" & vbCrLf & vbCrLf & "".PadLeft(6) & CMDialogErrorCheck(Err.Number)

                ShowMessage(errorstring, 0, 48, Me, HelpSource.HelpEnum.Undefined, System.Windows.Forms.MessageBoxDefaultButton.Button1, Nothing)
            Else
                ' The function only records the chosen path in the label and writes nothing
                ' itself, so later saves and loads see this name.
                LBL_PumpDatasheetFilename.Text = FORMMDI.CMDialogSave.FileName
                SaveDatasheetFile = True
            End If
        End If

    End Function

    Private Function OpenDatasheetFile() As Boolean
        Dim FilterString As String = "Pump Datasheet (*.xml)|*.xml|All (*.*)|*.*"
        Dim result As System.Windows.Forms.DialogResult
        Dim errstring As String

        result = DisplayOpenFileDialog("Open Pump Datasheet", FilterString, ".xml", "*.xml", Me, Nothing)

        If result = System.Windows.Forms.DialogResult.Cancel Then
            OpenDatasheetFile = False
            ' On cancel the label returns to the prompt text, so it no longer shows the previously
            ' loaded path.
            LBL_PumpDatasheetFilename.Text = "A Pump datasheet must be loaded in order to transfer datasheet information."
            Exit Function
        Else
            If Err.Number Then
                OpenDatasheetFile = False
                LBL_PumpDatasheetFilename.Text = "A Pump datasheet must be loaded in order to transfer datasheet information."
                errstring = "The following error occurred while opening the file:" & vbCrLf & vbCrLf & "".PadLeft(6) & CMDialogErrorCheck(Err.Number)

                ShowMessage(errstring, 0, 48, Me, HelpSource.HelpEnum.Undefined, System.Windows.Forms.MessageBoxDefaultButton.Button1, Nothing)
            Else
                ' A new document replaces any earlier xmlDoc, and whitespace is kept before Load
                ' reads the file.
                xmlDoc = New AEXDocument
                xmlDoc.PreserveWhitespace = True

                ' If Load throws, the exception leaves this function before the label is changed,
                ' so the old label text stays.
                xmlDoc.Load(FORMMDI.CMDialogOpen.FileName)

                LBL_PumpDatasheetFilename.Text = FORMMDI.CMDialogOpen.FileName
                ' Blue marks a loaded file, in contrast to the red used for missing values.
                LBL_PumpDatasheetFilename.ForeColor = System.Drawing.Color.Blue

                OpenDatasheetFile = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Always returns True. Only the two usage values are handled; any other value leaves the tabs
    ''' and labels as they are.
    ''' </summary>
    Private Function SetControls() As Boolean

        Dim status As Integer

        Select Case AEXPumpTransferFormUsage
            Case AEXPumpTransferEnum.IMPORT_PUMP_AEX 'Initialize controls
                TAB_Import.Visible = True
                TAB_Export.Visible = False
                ' Without a datasheet, OK stays disabled and every import field shows a red
                ' "Unspecified"; with one, the labels are not refreshed here.
                If PumpDatasheetIsLoaded = False Then
                    BTN_OK.Enabled = False
                    LBL_ProjectNumberData.Text = "Unspecified"
                    LBL_ProjectNumberData.ForeColor = System.Drawing.Color.Red
                    LBL_ItemTagNumberData.Text = "Unspecified"
                    LBL_ItemTagNumberData.ForeColor = System.Drawing.Color.Red
                    LBL_FluidNameData.Text = "Unspecified"
                    LBL_FluidNameData.ForeColor = System.Drawing.Color.Red
                    LBL_SpecificGravityData.Text = "Unspecified"
                    LBL_SpecificGravityData.ForeColor = System.Drawing.Color.Red
                    LBL_VaporPressureData.Text = "Unspecified"
                    LBL_VaporPressureData.ForeColor = System.Drawing.Color.Red
                    LBL_ViscosityData.Text = "Unspecified"
                    LBL_ViscosityData.ForeColor = System.Drawing.Color.Red

                    LBL_RatedCapacityData.Text = "Unspecified"
                    LBL_RatedCapacityData.ForeColor = System.Drawing.Color.Red
                    LBL_RatedHeadCurveDataAvailable.Text = "Unspecified"
                    LBL_RatedHeadCurveDataAvailable.ForeColor = System.Drawing.Color.Red
                    LBL_RatedEffCurveDataAvailable.Text = "Unspecified"
                    LBL_RatedEffCurveDataAvailable.ForeColor = System.Drawing.Color.Red
                    LBL_RatedNPSHCurveDataAvailable.Text = "Unspecified"
                    LBL_RatedNPSHCurveDataAvailable.ForeColor = System.Drawing.Color.Red

                Else
                    BTN_OK.Enabled = True
                End If

                OPT_AnalysisCase_Rated.Checked = True
                ' The handler is called directly so the controls that depend on it update even
                ' when Rated was already checked and setting Checked raises no CheckedChanged
                ' event.
                OPT_AnalysisCase_Rated_CheckedChanged(OPT_AnalysisCase_Rated, New System.EventArgs())
            Case AEXPumpTransferEnum.EXPORT_PUMP_AEX 'Initialize controls
                TAB_Import.Visible = False
                TAB_Export.Visible = True

                If PumpDatasheetIsLoaded = True Then
                    BTN_OK.Enabled = True

                Else
                    BTN_OK.Enabled = False
                End If

                ' An IsThereOutput of 0 means no results exist, so the rated labels get a red
                ' notice; otherwise GetRatedModelData fills them.
                If OutputData.IsThereOutput = 0 Then
                    LBL_RatedSuctionPressureData.Text = "No Output Available"
                    LBL_RatedSuctionPressureData.ForeColor = System.Drawing.Color.Red
                    LBL_RatedDifferentialHeadData.Text = "No Output Available"
                    LBL_RatedDifferentialHeadData.ForeColor = System.Drawing.Color.Red
                    LBL_RatedHydraulicPowerData.Text = "No Output Available"
                    LBL_RatedHydraulicPowerData.ForeColor = System.Drawing.Color.Red
                    LBL_RatedNPSHAData.Text = "No Output Available"
                    LBL_RatedNPSHAData.ForeColor = System.Drawing.Color.Red
                Else
                    GetRatedModelData()
                End If
                ' The max suction labels are reset only when no search result exists, so a value
                ' found earlier survives a later call.
                If SpecifiedMaxSuctionScenario = False Then
                    LBL_SelectSearchScenarios.Text = "Unspecified"
                    LBL_SelectSearchScenarios.ForeColor = System.Drawing.Color.Red
                    LBL_MaxSuctionPressureData.Text = "Unspecified"
                    LBL_MaxSuctionPressureData.ForeColor = System.Drawing.Color.Red
                End If
                LBL_MaxSuctionSearchError.Visible = False

        End Select

        SetControls = True


    End Function

    ''' <summary>
    ''' The usage and caption are set before Show, so code that runs while the form appears sees
    ''' import mode.
    ''' </summary>
    Friend Sub ShowImportPump()
        Me.AEXPumpTransferFormUsage = AEXPumpTransferEnum.IMPORT_PUMP_AEX
        Me.Text = " Import AEX Pump Data"
        Me.Show()
    End Sub

    Friend Sub ShowExportPump()
        Me.AEXPumpTransferFormUsage = AEXPumpTransferEnum.EXPORT_PUMP_AEX
        Me.Text = " Export AEX Pump Data"
        Me.Show()
    End Sub

    Private Sub BTN_Cancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_Cancel.Click
        ' Drops the document and node references so a cancelled transfer leaves no datasheet
        ' behind.
        xmlDoc = Nothing
        xmlNode = Nothing
        Me.Close()
    End Sub

    Private Sub BTN_FindMaxSuction_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_FindMaxSuction.Click
        Dim ScenarioIndex, ScenarioFileIndex, ErrorStatus As Integer
        Dim q, mask, interval As Integer
        Dim pressval As Single
        Dim IsErrorsFound As Boolean
        Dim StatusMessage As String()
        Dim CurrentErrorStatus As Integer
        Dim SavedCursor As System.Windows.Forms.Cursor


        'Clear scenario selection (set all to 0 and set 0 count)
        ScenarioMgr.ClearSelectedScenarios()

        ' The selection is cleared first, so the dialog's result is the only set searched; any
        ' result other than OK exits with the earlier maximum and labels untouched.
        Dim frmselscen As SelectScenario_Form
        frmselscen = New SelectScenario_Form
        frmselscen.ShowDialog(Me)

        'Get selected scenarios
        If frmselscen.DialogResult = System.Windows.Forms.DialogResult.OK Then

            'find pressure constraint in the available scenarios
            'find the scenario with the largest value
        Else
            Exit Sub
        End If

        'calculate the maximum suction pressure requested
        With ScenarioMgr

            ' Slots 1 to 3 hold the header, slot 0 is unused, and CurrentErrorStatus always names
            ' the last filled slot.
            ReDim StatusMessage(3)

            StatusMessage(1) = " "
            StatusMessage(2) = "Unable to read the output files for the following scenarios:"
            StatusMessage(3) = " "
            CurrentErrorStatus = 3
            IsErrorsFound = False
            ' The running maximum starts at 0, so only scenarios whose converted pressure is above
            ' 0 can be chosen.
            MaxSuctionPressure = 0.0
            SpecifiedMaxSuctionScenario = False

            'Validate analysis scenarios
            For ScenarioIndex = 1 To .NumberOfSelectedScenarios

                'Get index of current pump in global array
                mask = CMB_SelectPump.AFTListSelectedValue

                ' Item maps the selection position to the scenario's file index, which the output
                ' read and the Scenario lookup both use.
                ScenarioFileIndex = .Item(ScenarioIndex)

                'get value of quantity for pump
                pressval = GetSpecificDataFromTransFile(ScenarioFileIndex, TransObjTypeEnum.TransObjTypeJct, JctObj(mask).Number, 1, 0.0, 0, mask)

                ' Values below the special output flag count as unreadable output, and that
                ' scenario's path is appended to the message list.
                If pressval < GetSpecialOutputFlags(0, True) Then
                    IsErrorsFound = True
                    CurrentErrorStatus = CurrentErrorStatus + 1
                    ReDim Preserve StatusMessage(CurrentErrorStatus)
                    StatusMessage(CurrentErrorStatus) = .Scenario(.Item(ScenarioIndex)).FullPath
                Else
                    ' The pressure is read in psia and converted to the preferred units before
                    ' comparing, so MaxSuctionPressure and MaxSuctionPressureUnits agree. Example:
                    ' readings of 50 and 80 psia, with psia preferred, leave 80 and the second
                    ' scenario in q.
                    pressval = ConvertPressure(pressval, "psia", ParameterData.PreferredUnits(ParameterEnum.Pressure), -1)

                    If pressval > MaxSuctionPressure Then
                        MaxSuctionPressure = pressval
                        MaxSuctionPressureUnits = ParameterData.PreferredUnits(ParameterEnum.Pressure)
                        ' q keeps the winning scenario so its path can be shown after the loop.
                        q = .Item(ScenarioIndex)
                        SpecifiedMaxSuctionScenario = True
                    End If
                End If
            Next ScenarioIndex
        End With

        If SpecifiedMaxSuctionScenario = True Then
            LBL_SelectSearchScenarios.Text = ScenarioMgr.Scenario(q).FullPath
            LBL_SelectSearchScenarios.ForeColor = Drawing.Color.Blue
            ' Shown with four decimal places followed by the preferred pressure units.
            LBL_MaxSuctionPressureData.Text = Format(MaxSuctionPressure, "#0.0000") & " " & ParameterData.PreferredUnits(ParameterEnum.Pressure)
            LBL_MaxSuctionPressureData.ForeColor = Drawing.Color.Blue
            ' Example: two scenarios with one unreadable fill slot 4 with its path, slot 5 with a
            ' blank and slot 6 with this note, so six lines are passed on.
            If IsErrorsFound Then
                CurrentErrorStatus = CurrentErrorStatus + 1
                ReDim Preserve StatusMessage(CurrentErrorStatus)
                StatusMessage(CurrentErrorStatus) = " "
                CurrentErrorStatus = CurrentErrorStatus + 1
                ReDim Preserve StatusMessage(CurrentErrorStatus)
                StatusMessage(CurrentErrorStatus) = "Maximum Suction Pressure was selected from the remaining scenarios."
            End If
        Else
            'No valid scenarios selected
            ErrorStatus = SetControls()
            ' SetControls runs while SpecifiedMaxSuctionScenario is False, so it resets the max
            ' suction labels to red "Unspecified".
            IsErrorsFound = True
            CurrentErrorStatus = CurrentErrorStatus + 1
            ReDim Preserve StatusMessage(CurrentErrorStatus)
            StatusMessage(CurrentErrorStatus) = " "
            CurrentErrorStatus = CurrentErrorStatus + 1
            ReDim Preserve StatusMessage(CurrentErrorStatus)
            StatusMessage(CurrentErrorStatus) = "Unable to find Maximum Suction Pressure. Errors reading scenario outputs. Please check the scenario results."
        End If

        If IsErrorsFound Then

            'Restore cursor
            SavedCursor = System.Windows.Forms.Cursor.Current
            ' The default cursor is shown for the modal dialog and the saved one restored after it
            ' closes.
            System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default

            Dim frmInfo As New General_Info_Form
            With frmInfo

                'If Help Topic ID is "Undefined" then assign actual ID
                If .HelpTopic = HelpSource.HelpEnum.Undefined Then .HelpTopic = HelpSource.HelpEnum.Global_Pipe_Editing

                'Set the form caption
                .Text = "Max Suction Pressure Search Status"

                'Top description label
                .LBL_Header.Text = "Max Suction Pressure Search Status Messages:"

                'Fill the dialog with the list of errors
                .ShowDataWithArray(0, 0, StatusMessage, CurrentErrorStatus, True, True)

            End With

            'Show the dialog listing the errors
            frmInfo.ShowDialog()

            'Once more, just to clear out the array
            ReDim StatusMessage(1)
            ' Assigning Nothing to an Integer sets it to 0.
            CurrentErrorStatus = Nothing


            'Restore cursor
            System.Windows.Forms.Cursor.Current = SavedCursor

            'Indicate that errors were found during the search
            LBL_MaxSuctionSearchError.Visible = True
        Else
            'Indicate that no search errors were found
            LBL_MaxSuctionSearchError.Visible = False
        End If

    End Sub

End Class
