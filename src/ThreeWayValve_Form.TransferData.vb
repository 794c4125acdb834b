' Moves the edits on a three-way valve's specification form into a working junction object,
' FormJctObj, and commits them back to the model's junction array when the form closes.
' Transfer_ThreeWayValve_Data is the central step: it copies common data, pipe order, loss type
' and the percent-open table, derives branch coefficients and a closed-branch special condition,
' then transfers optimization, transient and design-alert data. UnloadJctData validates the input,
' runs that transfer, and checks the save state and transient consistency. Only then does it copy
' FormJctObj into JctObj(CurrentJctIndex) and pass specs on to other junctions. The remaining
' handlers keep tab indicator icons, grid edits, and the event and transient sub-tabs in step with
' the data. Option Compare Text makes every string comparison here case-insensitive.
Option Compare Text

Partial Friend Class ThreeWayValve_Form
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' ChangeTag is passed straight to XferCommonJctData. In EXE_Mode a failing statement is
    ''' skipped and the remaining transfers still run.
    ''' </summary>
    Private Sub Transfer_ThreeWayValve_Data(Optional ByVal ChangeTag As Boolean = True)
        'Transfers data on form to data objects

        Dim sTemp As String, DS As datasourceEnum
        ' Pipe numbers use indices 1 to 3 (combined, first split, second split), matching the
        ' argument order of SetPipeOrder.
        Dim TempArray(3) As Integer
        Dim SCIndex As Integer
        Dim AddString As String

        If EXE_Mode Then On Error Resume Next

        ' Data shared by all junction types is transferred before any valve-specific fields.
        XferCommonJctData(Me, ChangeTag)

        With FormJctObj.JThreeWayValve

            ' Connected pipes are refreshed before the pipe order is applied, so SetPipeOrder
            ' works on the current connections.
            FormJctObj.SetConnectedPipes(True)

            ' An index of 1 or more means an existing junction in JctObj. Otherwise the three pipe
            ' combos are rebound with nothing added between BindStart and BindEnd, then disabled,
            ' and no pipe order is set.
            If CurrentJctIndex >= 1 Then
                TempArray(1) = CMB_Pipes_Combined.AFTListSelectedValue
                TempArray(2) = CMB_Pipes_Split1.AFTListSelectedValue
                TempArray(3) = CMB_Pipes_Split2.AFTListSelectedValue
                .SetPipeOrder(FormJctObj, TempArray(1), TempArray(2), TempArray(3))
            Else
                CMB_Pipes_Combined.BindStart()
                CMB_Pipes_Combined.BindEnd()
                CMB_Pipes_Combined.Enabled = False
                CMB_Pipes_Split1.BindStart()
                CMB_Pipes_Split1.BindEnd()
                CMB_Pipes_Split1.Enabled = False
                CMB_Pipes_Split2.BindStart()
                CMB_Pipes_Split2.BindEnd()
                CMB_Pipes_Split2.Enabled = False
            End If
            ' If neither option is checked, LossType keeps its previous value.
            If OPT_Loss_CvConstant.Checked = True Then
                .LossType = ComponentData.lossTypeEnum.CvLoss
            ElseIf OPT_Loss_KvConstant.Checked = True Then
                .LossType = ComponentData.lossTypeEnum.KvLoss
            End If

            ' The table must be in OpenPctInfo before GetInterpolatedValue below reads it;
            ' otherwise the coefficients would come from stale rows.
            TransferPercentLossDataToObject()

            'determine if there is a cv vs. percent open data table
            If Not String.IsNullOrEmpty(CMB_PctOpen.Text) And CSingle(CMB_PctOpen.Text) >= 0 And CSingle(CMB_PctOpen.Text) <= 100 Then
                ' A percent open from 0 to 100 inclusive is interpolated on Y columns 1 and 3 to
                ' give the coefficients of the two branches.
                .PctOpen = CSingle(CMB_PctOpen.Text)
                .CvKv1 = .OpenPctInfo.GetInterpolatedValue(.PctOpen, 1, True)
                .CvKv2 = .OpenPctInfo.GetInterpolatedValue(.PctOpen, 3, True)

            Else
                ' With no valid percent open, all three values are -1. Since -1 is not 0, none of
                ' the closed-branch conditions below is set.
                .PctOpen = -1
                .CvKv1 = -1
                .CvKv2 = -1
            End If
            ' The previous condition is saved, reset to SCNone and recomputed. For example, CvKv1
            ' = 0 and CvKv2 = 5 gives SCFirstBranchClosed; if that differs from the saved value,
            ' the graphics are flagged for redraw.
            SCIndex = FormJctObj.SpecialCondition
            FormJctObj.SpecialCondition = SpecialConditionEnum.SCNone

            If .CvKv1 = 0 And .CvKv2 = 0 Then
                FormJctObj.SpecialCondition = SpecialConditionEnum.SCBothBranchesClosed
            ElseIf .CvKv1 = 0 Then
                FormJctObj.SpecialCondition = SpecialConditionEnum.SCFirstBranchClosed
            ElseIf .CvKv2 = 0 Then
                FormJctObj.SpecialCondition = SpecialConditionEnum.SCSecondBranchClosed
            End If

            If FormJctObj.SpecialCondition <> SCIndex Then GraphicsChange = True

        End With

        'Transfer optimization and transient data
        TransferOptimizationData()
        ' Transient data goes in after the loss data, so the transient arrays are filled last on
        ' FormJctObj.
        TransferTransientData()

        'modify data string for specification alert
        If Not EmptyString(FormJctObj.CustomName) Then
            ' For a named custom junction, the type data string and its scenario data are built so
            ' the code below can tell whether any field beyond the header is present.
            AddString = FormJctObj.JThreeWayValve.BuildJctTypeData(True)
            AddString = FormJctObj.JThreeWayValve.BuildJctTypeScenarioData(3, 2, AddString, 0, 2, OriginalCustomData, 0, 0, DS, "", -1, 0, 0, 0)
            'if we are currently editing a custom junction, include only default data fields for the JthreeWayValve component, recalculated all other fields, not custom fields
            If FormUsage <> specwinUsageEnum.specwinUsageCustomJctEdit Then AddString = FormJctObj.JThreeWayValve.RemoveNonCustomData(AddString)

            'If more than the header data exists then set CustomName to none so that Build_CustomJunction_Group_Structure will be called
            'and will loop through all the junction attributes.
            If Not AreAllFieldsNull(AddString) Then FormJctObj.CustomName = "None"
        End If

        'Transfer design alerts
        With FormJctObj
            ' All alerts are cleared first, so unchecking an item in the list removes that alert
            ' instead of leaving it behind.
            .ClearAllDesignAlerts()

            'save checked design alerts
            For Each item As AFTListItem In LST_DesignAlerts.CheckedItems
                .AddDesignAlert(item.Value, 2, objtypesEnum.objtypeJct)
            Next
        End With

    End Sub


    ''' <summary>
    ''' Returns True only when the data is valid and has been copied into JctObj. It returns False
    ''' if DataOnCloseOK gives 0, if the user cancels after a renumber, if the save-state check
    ''' returns -999, or if the user answers Yes to the transient-consistency prompt. An exception
    ''' is shown and leaves the default False.
    ''' </summary>
    Private Function UnloadJctData() As Boolean
        Dim ErrMsg As String = Nothing
        Dim CheckSaveState As Boolean = True

        Try

            If DataOnCloseOK() = 0 Then
                UnloadJctData = False

            Else 'valid input
                'existing component
                If FormUsage = specwinUsageEnum.specwinUsageNormal Then
                    ' Renumbering an existing junction asks the user whether to proceed. If the
                    ' user proceeds, output erasure is already decided, so CheckSaveState turns
                    ' off the later save-state check.
                    If CInteger(cTXT_JctNumber.Text) <> FormJctObj.Number Then
                        If (cCurrentJctIndex > 0) Then
                            CheckSaveState = False
                            ' SuppressClearOutput is lowered only for the prompt and restored to
                            ' True when the user cancels.
                            SuppressClearOutput = False
                            'Check if GUI should proceed
                            If UserCancelCheck() Then
                                SuppressClearOutput = True
                                ModelSavedStateAfterClose = ModelSavedFlag
                                UnloadJctData = False
                                Exit Function
                            Else
                                ModelSavedStateAfterClose = ModelSaveFlagEnum.modelNotSavedEraseOutputRequired
                            End If
                        End If
                    End If
                End If

                ' The transfer runs after validation and before the comparisons below, so
                ' FormJctObj holds the final edited values.
                Transfer_ThreeWayValve_Data()

                'Check if extended period simulation data needs to be erased
                If FormUsage = specwinUsageEnum.specwinUsageNormal And CheckSaveState Then
                    'Prompt that modeldatasavedflag has been changed so output invalid now 
                    'this subroutine also checks if user data will be lost
                    ModelSavedStateAfterClose = FormJctObj.GetSaveStateAndCheckForClearOutput_JunctionPropertyChanges(OutputDependentBuildStringUponEntry, FullBuildStringUponFormEntry)
                    ' -999 tells the caller to stay on the form; the saved state is restored to
                    ' what it was before closing.
                    If ModelSavedStateAfterClose = -999 Then
                        ModelSavedStateAfterClose = ModelSavedFlag
                        UnloadJctData = False
                        Exit Function
                    End If
                End If

                If FormUsage = specwinUsageEnum.specwinUsageNormal Then
                    'check if transient data is specified for both branches
                    If FormJctObj.JThreeWayValve.SteadyTransientConsistent(FormJctObj, ErrMsg, False) = False Then
                        ' Answering Yes keeps the form open so the user can correct the transient
                        ' data.
                        If ShowMessage(ErrMsg, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.Yes Then
                            UnloadJctData = False
                            Exit Function
                        End If
                    End If
                End If

                'Check if graphical representation needs to be updated
                If FormJctObj.JThreeWayValve.TransientData(0).YDataVaries(1) <> JctObj(CurrentJctIndex).JThreeWayValve.TransientData(0).YDataVaries(1) Then GraphicsChange = True

                ' A change in image size forces a redraw only when the junction is currently
                ' selected.
                If FormJctObj.ImageSize <> JctObj(CurrentJctIndex).ImageSize And JctObj(CurrentJctIndex).Selected Then GraphicsChange = True
                'transfer updated data to object's actual location
                JctObj(CurrentJctIndex).CopyMeFrom(FormJctObj, 0)


                'send specifications to any other junctions that need to have the same specs for this type of junction
                If FormUsage = specwinUsageEnum.specwinUsageNormal Or FormUsage = specwinUsageEnum.specwinUsageNormalNoJump Then Call DoFinalJctSpecXfer(Me, CurrentJctIndex)

                ' Elevation is read from the committed junction. It is remembered for the next new
                ' junction only when elevation is set to re-enter mode.
                With JctObj(CurrentJctIndex)
                    If ParameterData.ElevationSpecified = numericStatusEnum.numericStatusReenter Then
                        ParameterData.LastElevation = .Elevation
                        ParameterData.LastElevationUnits = .ElevationUnits
                    End If
                End With


                ' Reached only after every check has passed and the data has been copied.
                UnloadJctData = True


            End If

        Catch ex As Exception

            ' The message is shown against this form, and the function returns False, so the form
            ' stays open.
            ShowMessage(ex, Me, "")

        End Try

    End Function


    ''' <summary>
    ''' Does nothing when XTSEnabled is False, which leaves the existing transient data unchanged.
    ''' Otherwise it fills both transient arrays, the time options and up to two events.
    ''' </summary>
    Private Sub TransferTransientData()
        'Subroutine transfers grid data into the transient arrays
        'and sets the transient options accordingly

        If XTSEnabled = False Then Exit Sub

        ' i indexes transient 0 (first) and transient 1 (second), and later event 0 and event 1.
        Dim i As Integer


        With FormJctObj.JThreeWayValve

            For i = 0 To 1

                Select Case i

                    Case 0

                        ' Each transient is cleared before the grid is read, so rows deleted from
                        ' the grid do not survive in the object.
                        .ClearAllTransientData(i)
                        .TransientData(i).TransferDataFromGrid(GRD_TransientData_FirstTransient, 1, 1, 1, 0)
                        ' Any CheckState other than Unchecked, including Indeterminate, converts
                        ' to True.
                        .RepeatTransient(i) = CBool(CHK_RepeatTransient_FirstTransient.CheckState)

                    Case 1

                        .ClearAllTransientData(i)
                        .TransientData(i).TransferDataFromGrid(GRD_TransientData_SecondTransient, 1, 1, 1, 0)
                        .RepeatTransient(i) = CBool(CHK_RepeatTransient_SecondTransient.CheckState)

                End Select

            Next

            'transfer time options data

            If OPT_AbsoluteTransient_Absolute.Checked = True Then
                ' If neither option is checked, PctDependentValues keeps its prior value; the same
                ' holds for AbsoluteTime below.
                .PctDependentValues = DPCTransOptions.DPCOptAbsolute
            ElseIf OPT_AbsoluteTransient_Relative.Checked = True Then
                .PctDependentValues = DPCTransOptions.DPCOptRelative
            End If

            If OPT_StartTransient_Time.Checked = True Then
                .AbsoluteTime = AbsTimeOptions.OptTimeStart
            ElseIf OPT_StartTransient_Single.Checked = True Then
                .AbsoluteTime = AbsTimeOptions.OptTimeSingle
            ElseIf OPT_StartTransient_DualCyclic.Checked = True Then
                .AbsoluteTime = AbsTimeOptions.OptTimeDualCyclic
            ElseIf OPT_StartTransient_DualSequential.Checked = True Then
                .AbsoluteTime = AbsTimeOptions.OptTimeDualSequential
            End If

            'Set percent y units
            .TransientData(0).YUnits(1) = "Percent"
            ' Y units are forced to Percent after the grid transfer, whatever the grid supplied.
            .TransientData(1).YUnits(1) = "Percent"

            'transfer start/end event data only if start/end option is selected
            For i = 0 To 1

                'If Transient is start time type, check for first event
                If (i = 0 And .AbsoluteTime >= AbsTimeOptions.OptTimeSingle) _
                    Or (i = 1 And .AbsoluteTime >= AbsTimeOptions.OptTimeDualCyclic) Then

                    'transfer both start/end data
                    Select Case i

                        ' The >= tests rely on the numeric order of AbsTimeOptions. Start-time
                        ' mode stores no events, single mode stores only event 0, and the dual
                        ' modes store both.
                        Case 0

                            .EventParameter(i) = CMB_EventParameter_FirstEvent.AFTListSelectedValue

                            If .EventParameter(i) = eventEnum.eventmulticondition Then
                                ' For a multi-condition event, the operator slot holds the number
                                ' that follows the first character of the control's current ID;
                                ' for example, an ID like M3 stores 3. Value units and locations
                                ' are set to fixed values.
                                .EventOperator(i) = CInteger(CType(FRM_EventTab_FirstEvent.Tag, TransEventMultiCondition_UC).EventMultiConditionCurrentID.Substring(1))
                                .EventValueUnits(i) = "sec"
                                .EventFirstLocation(i) = 0
                                .EventFirstObject(i) = 0
                                .EventSecondLocation(i) = -1
                                .EventSecondObject(i) = -1
                            Else
                                .EventOperator(i) = CMB_EventOperator_FirstEvent.AFTListSelectedValue
                                ' An empty value box stores 0 with units None instead of failing
                                ' in CSingle.
                                If Not String.IsNullOrEmpty(TXT_EventValue_FirstEvent.Text) Then
                                    .EventValue(i) = CSingle(TXT_EventValue_FirstEvent.Text)
                                    .EventValueUnits(i) = CMB_EventValueUnits_FirstEvent.Text.Trim
                                Else
                                    .EventValue(i) = 0
                                    .EventValueUnits(i) = "None"
                                End If

                                ' Each location or object is written only when its combo has a
                                ' selection; otherwise the value already in the object is left as
                                ' it is.
                                If CMB_EventFirstLocation_FirstEvent.SelectedIndex >= 0 Then .EventFirstLocation(i) = CMB_EventFirstLocation_FirstEvent.AFTListSelectedValue
                                If CMB_EventFirstObject_FirstEvent.SelectedIndex >= 0 Then .EventFirstObject(i) = CMB_EventFirstObject_FirstEvent.AFTListSelectedValue
                                If CMB_EventSecondLocation_FirstEvent.SelectedIndex >= 0 Then .EventSecondLocation(i) = CMB_EventSecondLocation_FirstEvent.AFTListSelectedValue
                                If CMB_EventSecondObject_FirstEvent.SelectedIndex >= 0 Then .EventSecondObject(i) = CMB_EventSecondObject_FirstEvent.AFTListSelectedValue
                            End If

                        ' Mirrors event 0, using the second-event controls and index 1.
                        Case 1

                            .EventParameter(i) = CMB_EventParameter_SecondEvent.AFTListSelectedValue

                            If .EventParameter(i) = eventEnum.eventmulticondition Then
                                ' Same ID-to-number rule as event 0, read from the second event's
                                ' user control.
                                .EventOperator(i) = CInteger(CType(FRM_EventTab_SecondEvent.Tag, TransEventMultiCondition_UC).EventMultiConditionCurrentID.Substring(1))
                                .EventValueUnits(i) = "sec"
                                .EventFirstLocation(i) = 0
                                .EventFirstObject(i) = 0
                                .EventSecondLocation(i) = -1
                                .EventSecondObject(i) = -1
                            Else
                                .EventOperator(i) = CMB_EventOperator_SecondEvent.AFTListSelectedValue

                                If Not String.IsNullOrEmpty(TXT_EventValue_SecondEvent.Text) Then
                                    .EventValue(i) = CSingle(TXT_EventValue_SecondEvent.Text)
                                    .EventValueUnits(i) = CMB_EventValueUnits_SecondEvent.Text.Trim
                                Else
                                    .EventValue(i) = 0
                                    .EventValueUnits(i) = "None"
                                End If

                                ' As for event 0, only combos with a selection overwrite the
                                ' stored location and object values.
                                If CMB_EventFirstLocation_SecondEvent.SelectedIndex >= 0 Then .EventFirstLocation(i) = CMB_EventFirstLocation_SecondEvent.AFTListSelectedValue
                                If CMB_EventFirstObject_SecondEvent.SelectedIndex >= 0 Then .EventFirstObject(i) = CMB_EventFirstObject_SecondEvent.AFTListSelectedValue
                                If CMB_EventSecondLocation_SecondEvent.SelectedIndex >= 0 Then .EventSecondLocation(i) = CMB_EventSecondLocation_SecondEvent.AFTListSelectedValue
                                If CMB_EventSecondObject_SecondEvent.SelectedIndex >= 0 Then .EventSecondObject(i) = CMB_EventSecondObject_SecondEvent.AFTListSelectedValue
                            End If

                    End Select

                End If
            Next

            'Reset special condition flag to steady state if all transients are to be deleted
            Select Case mvarFormUsage

                ' A global edit leaves TransientSpecialCondition untouched.
                Case specwinUsageEnum.specwinUsageGlobalEdit

                ' In every other mode, a set transient special condition is cleared to 0 once both
                ' transients have zero data points.
                Case Else
                    If .TransientSpecialCondition > 0 Then
                        If .TransientData(0).NumDataPoints = 0 And .TransientData(1).NumDataPoints = 0 Then
                            .TransientSpecialCondition = 0
                        End If
                    End If

            End Select


        End With

    End Sub

    ''' <summary>
    ''' Trims the tab caption. It shows image 3 when at least one design alert is checked and no
    ''' image (-1) otherwise.
    ''' </summary>
    Private Sub CheckDesignAlertsOnTab()

        With TAB_DesignAlerts

            'check if tab caption needs space removed
            .Text = If(String.IsNullOrEmpty(TAB_DesignAlerts.Text), "", TAB_DesignAlerts.Text.Trim)


            If LST_DesignAlerts.CheckedItems.Count > 0 Then
                .ImageIndex = 3
            Else
                .ImageIndex = -1
            End If

        End With


    End Sub

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '
    '   Event Procedures
    '
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Private Sub BTN_ChangeIcon_Click(eventSender As Object, eventArgs As EventArgs) Handles BTN_ChangeIcon.Click
        ' The chosen icon is applied to the picture box and to FormJctObj.
        ChangeJctIcon(IMG_Icon, FormJctObj)
    End Sub


    ''' <summary>
    ''' DisableTabs runs on every page change, even during loading. While the spec window is
    ''' opening, pending messages are processed and nothing else is refreshed.
    ''' </summary>
    Private Sub TAB_Specs_SelectedIndexChanged(eventSender As Object, eventArgs As EventArgs) Handles TAB_Specs.SelectedPageChanged

        DisableTabs(TAB_Specs)

        If LoadFlag Then Exit Sub

        If FORMWorkspace.OpeningSpecWindow Then
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        Else

            ' Otherwise transient headers are reloaded. The status list is rebuilt only when the
            ' last tab is selected, and then every tab indicator is updated.
            LoadTransientGridHeaders()

            If TAB_Specs.SelectedIndex = TAB_Specs.TabPages.Count - 1 Then UpdateStatusList()

            CheckTransientOnTab()
            CheckOptionalDataOnTab()
            CheckDesignAlertsOnTab()

        End If

    End Sub

    ''' <summary>
    ''' Shows image 4 when the design factor text is anything other than exactly 1. Because this is
    ''' a text comparison, 1.0 also shows the indicator.
    ''' </summary>
    Private Sub CheckOptionalDataOnTab()

        With TAB_Optional

            'check if tab caption needs space removed
            .Text = If(String.IsNullOrEmpty(TAB_Optional.Text), "", TAB_Optional.Text.Trim)


            If TXT_DesignFactorJct.Text <> "1" Then
                .ImageIndex = 4
            Else
                .ImageIndex = -1
            End If

        End With

    End Sub

    Private Sub LST_Undefined_SelectedIndexChanged(eventSender As Object, eventArgs As EventArgs) Handles LST_Undefined.SelectedIndexChanged
        With LST_Undefined
            ' Any selection is cleared at once, so the list only displays items and never keeps a
            ' selected entry.
            If .AFTList.Count > 0 Then .SelectedIndex = -1
        End With

    End Sub

    ''' <summary>
    ''' Returns the value in column 2 of the first row whose column 1 reads 100 after
    ''' RemoveDecimalZeroes, as long as that value is above 0. It returns -1 when no such row
    ''' exists. Row 0 is the header and is skipped.
    ''' </summary>
    Private Function GetMaxCvFromTable() As Single
        'Search the Cv table for the Cv at 100 percent open

        Dim R As Integer, C As Integer
        Dim CvValue As Single


        GetMaxCvFromTable = -1


        With GRD_PctOpen

            C = 1

            For R = 1 To .Rows - 1
                If RemoveDecimalZeroes(.TextMatrix(R, C)) = "100" Then
                    CvValue = CSingle(.TextMatrix(R, C + 1))
                    If CvValue > 0 Then
                        GetMaxCvFromTable = CvValue
                        Exit Function
                    End If

                End If

            Next R

        End With

    End Function

    ''' <summary>
    ''' Rebuilds OpenPctInfo from the table. Any row whose column 1 (percent) is not numeric is
    ''' skipped.
    ''' </summary>
    Private Sub TransferPercentLossDataToObject()
        'transfer valve loss vs. percent open data from table to object
        Dim i As Integer
        Dim ValidFlowArea, ValidFlowRate, ValidCV, ValidKV, ValCriticalFlowFactor As Boolean
        Dim FlowArea, FlowRate, CV, KV, criticalFlowFactor As Single

        With GRD_PctOpen
            FormJctObj.JThreeWayValve.ClearAllOpenPctData()


            'set units for flow area to match units in combobox
            FormJctObj.JThreeWayValve.OpenPctInfo.YUnits(2) = CMB_FlowAreaUnits.Text
            ' Y columns 2 and 4 both take the flow-area units from the combo.
            FormJctObj.JThreeWayValve.OpenPctInfo.YUnits(4) = CMB_FlowAreaUnits.Text

            For i = 1 To .Rows - 1

                If IsNumeric(.TextMatrix(i, 1)) Then
                    ' The columns are 2 for flow area, 3 for Kv, 4 for Cv and 5 for the critical
                    ' flow factor; each is checked separately.
                    ValidFlowArea = IsNumeric(.TextMatrix(i, 2))
                    ValidCV = IsNumeric(.TextMatrix(i, 4))
                    ValidKV = IsNumeric(.TextMatrix(i, 3))
                    ValCriticalFlowFactor = IsNumeric(.TextMatrix(i, 5))
                    ' Cells that are not numeric fall back to the value from
                    ' GetSpecialOutputFlags(3), so a partly filled row is still added.
                    FlowArea = CSingle(ToSTR(GetSpecialOutputFlags(3)))
                    CV = CSingle(ToSTR(GetSpecialOutputFlags(3)))
                    KV = CSingle(ToSTR(GetSpecialOutputFlags(3)))
                    criticalFlowFactor = CSingle(ToSTR(GetSpecialOutputFlags(3)))
                    FlowRate = CSingle(.TextMatrix(i, 1))
                    If ValidFlowArea Then FlowArea = CSingle(.TextMatrix(i, 2))
                    If ValidCV Then CV = CSingle(.TextMatrix(i, 4))
                    If ValidKV Then KV = CSingle(.TextMatrix(i, 3))
                    If ValCriticalFlowFactor Then criticalFlowFactor = CSingle(.TextMatrix(i, 5))

                    ' Arguments are passed in the order percent, area, Kv, Cv, factor. Note that
                    ' the table holds Kv in column 3 and Cv in column 4.
                    FormJctObj.JThreeWayValve.AddOpenPct(FlowRate, FlowArea, KV, CV, criticalFlowFactor)

                End If

            Next i
        End With
    End Sub



    ''' <summary>
    ''' Clamps the percent-open text to 0 to 100; for example, 120 becomes 100 and -5 becomes 0. It
    ''' then shows the two interpolated branch coefficients, or clears them when the table is empty.
    ''' </summary>
    Private Sub CheckPctOpenEffect()
        Dim sTemp As String


        If LoadFlag = True Then Exit Sub

        'first check validity
        If CSingle(CMB_PctOpen.Text) < 0 Then
            CMB_PctOpen.Text = "0"
        ElseIf CSingle(CMB_PctOpen.Text) > 100 Then
            CMB_PctOpen.Text = "100"
        End If

        ' An empty first data cell is taken to mean the table has no data. The user is warned, and
        ' the percent-open and loss boxes are blanked.
        If EmptyString(GRD_PctOpen.TextMatrix(1, 1)) Then

            If Not LoadFlag Then
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                sTemp = "You must enter Cv vs. Percent Open profiles in table below."
                ShowMessage(sTemp, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, Me)
            End If
            CMB_PctOpen.Text = ""
            TXT_Loss1.Text = ""
            TXT_Loss2.Text = ""


        Else

            With FormJctObj.JThreeWayValve.OpenPctInfo
                ' The table is copied into the object before interpolating, so the displayed
                ' values match the current grid.
                TransferPercentLossDataToObject()
                'transfer cv vs. percent open data from table to data object
                If Not EmptyString(CMB_PctOpen.Text) Then
                    TXT_Loss1.Text = FormatStandard(CType(.GetInterpolatedValue(CSingle(CMB_PctOpen.Text), 1, True), Single))
                    TXT_Loss2.Text = FormatStandard(CType(.GetInterpolatedValue(CSingle(CMB_PctOpen.Text), 3, True), Single))
                Else
                    TXT_Loss1.Text = ""
                    TXT_Loss2.Text = ""
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Column 0 holds row labels, and cancelling here keeps it read-only.
    ''' </summary>
    Private Sub GRD_TransientData_FirstTransient_BeforeEdit(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GRD_TransientData_FirstTransient.BeforeEdit
        'do not allow editing of column 0, row data on TransientData_FirstTransient_Grid

        If e.Col < 1 Then
            e.Cancel = True
        End If


    End Sub

    Private Sub GRD_TransientData_SecondTransient_BeforeEdit(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles GRD_TransientData_SecondTransient.BeforeEdit
        'do not allow editing of column 0, row data on TransientData_SecondTransient_Grid

        If e.Col < 1 Then
            e.Cancel = True
        End If


    End Sub

    ''' <summary>
    ''' An empty cell is accepted. Text that Double.TryParse rejects brings up a message and cancels
    ''' the edit.
    ''' </summary>
    Private Sub GRD_TransientData_FirstTransient_ValidateEdit(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.ValidateEditEventArgs) Handles GRD_TransientData_FirstTransient.ValidateEdit
        With GRD_TransientData_FirstTransient
            If Not String.IsNullOrEmpty(.EditText) Then

                Dim result As Double = New Double()

                If Not Double.TryParse(.EditText, result) Then
                    Dim str As String = "Only real numbers are allowed. Please enter a new value."
                    ShowMessage(str, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, Me)
                    e.Cancel = True
                    Exit Sub
                End If
            End If

            e.Cancel = False
        End With
    End Sub

    ''' <summary>
    ''' Same check as the first transient grid, applied to the second.
    ''' </summary>
    Private Sub GRD_TransientData_SecondTransient_ValidateEdit(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.ValidateEditEventArgs) Handles GRD_TransientData_SecondTransient.ValidateEdit
        With GRD_TransientData_SecondTransient
            If Not String.IsNullOrEmpty(.EditText) Then

                Dim result As Double = New Double()

                If Not Double.TryParse(.EditText, result) Then
                    Dim str As String = "Only real numbers are allowed. Please enter a new value."
                    ShowMessage(str, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, Me)
                    e.Cancel = True
                    Exit Sub
                End If
            End If

            e.Cancel = False
        End With
    End Sub

    ''' <summary>
    ''' Rebuilds the first event frame for the chosen parameter, using event index 0. Nothing
    ''' happens while no item is selected.
    ''' </summary>
    Private Sub CMB_EventParameter_FirstEvent_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMB_EventParameter_FirstEvent.SelectedIndexChanged

        With CMB_EventParameter_FirstEvent
            'Skip if parameter is not selected
            If .SelectedIndex < 0 Then Exit Sub

            'Determine parameter
            Call LoadFieldsForEvent((CMB_EventParameter_FirstEvent.AFTListSelectedValue), FRM_EventTab_FirstEvent, Me, 0)

        End With

    End Sub

    ''' <summary>
    ''' Same as the first event, using the second event frame and index 1.
    ''' </summary>
    Private Sub CMB_EventParameter_SecondEvent_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CMB_EventParameter_SecondEvent.SelectedIndexChanged

        With CMB_EventParameter_SecondEvent
            'Skip if parameter is not selected
            If .SelectedIndex < 0 Then Exit Sub

            'Determine parameter
            Call LoadFieldsForEvent((CMB_EventParameter_SecondEvent.AFTListSelectedValue), FRM_EventTab_SecondEvent, Me, 1)

        End With

    End Sub

    ''' <summary>
    ''' Only the frame of the clicked event tab is enabled, so input goes to one event at a time.
    ''' </summary>
    Private Sub TAB_Event_FirstEvent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TAB_Event_FirstEvent.Click
        FRM_EventTab_FirstEvent.Enabled = True
        FRM_EventTab_SecondEvent.Enabled = False
    End Sub

    Private Sub TAB_Event_SecondEvent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TAB_Event_SecondEvent.Click
        FRM_EventTab_FirstEvent.Enabled = False
        FRM_EventTab_SecondEvent.Enabled = True

    End Sub

    ''' <summary>
    ''' Same enable and disable pattern as the event tabs, applied to the two transient frames.
    ''' </summary>
    Private Sub TAB_TransientData_FirstTransient_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TAB_TransientData_FirstTransient.Click
        FRM_TransientTab_FirstTransient.Enabled = True
        FRM_TransientTab_SecondTransient.Enabled = False
    End Sub

    Private Sub TAB_TransientData_SecondTransient_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TAB_TransientData_SecondTransient.Click
        FRM_TransientTab_FirstTransient.Enabled = False
        FRM_TransientTab_SecondTransient.Enabled = True
    End Sub

    ''' <summary>
    ''' The argument is the transient index: 0 for this button and 1 for the second-transient
    ''' button.
    ''' </summary>
    Private Sub BTN_ShowGraph_FirstTransient_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_ShowGraph_FirstTransient.Click
        UpdateTransGraph(0)
    End Sub

    Private Sub BTN_ShowGraph_SecondTransient_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_ShowGraph_SecondTransient.Click
        UpdateTransGraph(1)
    End Sub


End Class
