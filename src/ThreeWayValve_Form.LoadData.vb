' Fills the three-way valve junction form from FormJctObj and its JThreeWayValve data, and
' prepares the form when it opens. New_JctLoad is the entry point. It copies the junction from
' JctObj into FormJctObj, or only selected fields when CurrentJctIndex is 0, then loads units, the
' custom list and the Same As list, and calls Load_ThreeWayValveData. That routine writes the loss
' settings, the percent-open table, both transient tables, the two events, the constraints, the
' cost options and the design alerts into the controls, and calls SetConnectedPipeLabels for a
' real junction to fill the three pipe combos in pipe-number order. LoadFlag is held True through
' the load, so ToggleHighlightTwice does nothing while it runs, and Option Compare Text makes
' string comparisons here case-insensitive.
Option Compare Text

#Region "Imports"

Imports System
Imports System.Collections.Generic

Imports DevExpress.LookAndFeel
Imports DevExpress.XtraEditors

Imports ASCEImports
#End Region

Partial Friend Class ThreeWayValve_Form
    Inherits System.Windows.Forms.Form

#Region "Subs to load data from the database onto the form"
    '************************************************************************************
    'Procedure:  Load_ThreeWayValveData
    '************************************************************************************
    Private Sub Load_ThreeWayValveData()

        ' In EXE_Mode any failing statement is skipped and the fill carries on, so one bad value
        ' or missing list item leaves that control as it was instead of stopping the whole load;
        ' outside EXE_Mode errors reach the caller.
        If EXE_Mode Then
            On Error Resume Next
        End If

        Dim i As Integer, j As Integer
        Dim SelectedListIndex As Integer
        Dim ChangeFlag As Boolean
        Dim TransientLoop As Integer
        'Loss Data**************************************************
        'We already have all the data in our data structure.
        'Fill the our form

        'Name stuff
        SetupJctName(Me)

        ' OriginalCustomData stays empty unless the junction has a custom name, in which case it
        ' holds the type data string built from the valve data as loaded, before any edits are
        ' made on the form.
        OriginalCustomData = ""
        If Not EmptyString(FormJctObj.CustomName) Then
            SetCustomCombo(Me)
            OriginalCustomData = FormJctObj.JThreeWayValve.BuildJctTypeData(True)
        End If

        With FormJctObj.JThreeWayValve

            ' CurrentJctIndex is 0 on the global-edit path set up in New_JctLoad, and pipe labels
            ' are only filled for an actual junction.
            If CurrentJctIndex > 0 Then
                Call SetConnectedPipeLabels()
            End If

            'Data
            TXT_Loss1.Text = ""
            ' The text boxes and the percent-open combo are blanked first, so a negative stored
            ' value further down leaves them empty rather than showing whatever a previous load
            ' put there.
            TXT_Loss2.Text = ""
            CMB_PctOpen.Text = ""

            ' Only the two listed loss types check a radio button; any other LossType leaves both
            ' options as they were.
            Select Case .LossType
                Case Is = 0 'Cv
                    OPT_Loss_CvConstant.Checked = True
                Case Is = 7 'Kv
                    OPT_Loss_KvConstant.Checked = True
            End Select

            'fill the % open table
            GRD_PctOpen.Clear(C1.Win.C1FlexGrid.ClearFlags.Content)
            ' Grid rows 1 to NumDataPoints line up with the 1-based data points, with column 1 for
            ' the X value and columns 2 to 5 for the four Y series; zero points writes no rows
            ' after the header call.
            LoadPctOpenGridHeaders(GRD_PctOpen.Rows)
            With .OpenPctInfo
                For i = 1 To .NumDataPoints
                    GRD_PctOpen.TextMatrix(i, 1) = ToSTR(.XValue(i))
                    ' Each Y value is written only when it is strictly greater than
                    ' GetSpecialOutputFlags(); anything at or below that value is shown as an
                    ' empty cell.
                    If .YValue(i, 1) > GetSpecialOutputFlags() Then _
                        GRD_PctOpen.TextMatrix(i, 2) = ToSTR(.YValue(i, 1)) Else _
                        GRD_PctOpen.TextMatrix(i, 2) = ""
                    If .YValue(i, 2) > GetSpecialOutputFlags() Then _
                        GRD_PctOpen.TextMatrix(i, 3) = ToSTR(.YValue(i, 2)) Else _
                        GRD_PctOpen.TextMatrix(i, 3) = ""
                    If .YValue(i, 3) > GetSpecialOutputFlags() Then _
                        GRD_PctOpen.TextMatrix(i, 4) = ToSTR(.YValue(i, 3)) Else _
                        GRD_PctOpen.TextMatrix(i, 4) = ""
                    If .YValue(i, 4) > GetSpecialOutputFlags() Then _
                        GRD_PctOpen.TextMatrix(i, 5) = ToSTR(.YValue(i, 4)) Else _
                        GRD_PctOpen.TextMatrix(i, 5) = ""
                Next i

                ' The flow-area units combo is set from the units of the second Y series; the
                ' returned flag is overwritten below without being read.
                ChangeFlag = Change_ComboBox_ListIndex(CMB_FlowAreaUnits, .YUnits(2))

            End With 'PctFlow

            'Find the Pct Open in the combo box. If it's not there set the index to -1
            CMB_PctOpen.SelectedIndex = -1
            ' A negative PctOpen selects the first combo item. A non-negative value selects the
            ' matching list item if one exists; if not, for example 37.5 with no such item, the
            ' combo keeps no selection and shows "37.5" as free text.
            If .PctOpen >= 0! Then
                ChangeFlag = Change_ComboBox_ListIndex(CMB_PctOpen, .PctOpen)
                If Not ChangeFlag Then

                    CMB_PctOpen.SelectedIndex = -1
                    CMB_PctOpen.Text = ToSTR(.PctOpen)
                End If
            Else
                CMB_PctOpen.SelectedIndex = 0
            End If

            'Loss data
            If .CvKv1 >= 0! Then TXT_Loss1.Text = FormatStandard(.CvKv1)
            ' Loss coefficients are written only when non-negative; a negative value leaves the
            ' box blank from the clearing above.
            If .CvKv2 >= 0! Then TXT_Loss2.Text = FormatStandard(.CvKv2)

            'Transient Data
            LoadTransientGridHeaders()
            ' TransientLoop 0 fills the first transient grid and its repeat check box, and 1 fills
            ' the second; both branches do the same work on different controls.
            For TransientLoop = 0 To 1
                Select Case TransientLoop
                    Case 0
                        With .TransientData(TransientLoop)
                            For i = 1 To .NumDataPoints
                                ' X values are shown as stored when their units already equal
                                ' PreferredUnits(24). Otherwise they are multiplied by the factor
                                ' from the stored units to those preferred units and formatted, so
                                ' the grid shows preferred units while the stored data keeps its
                                ' own.
                                If ComponentData.ParameterData.PreferredUnits(24) = .XUnits Then
                                    GRD_TransientData_FirstTransient.TextMatrix(i, 1) = ToSTR(.XValue(i))
                                Else
                                    GRD_TransientData_FirstTransient.TextMatrix(i, 1) = FormatStandard(.XValue(i) * GetConversionFactor(24, .XUnits, ComponentData.ParameterData.PreferredUnits(24)))
                                End If
                                ' As in the percent-open table, Y values not above the special
                                ' output flag leave the cell blank.
                                If .YValue(i, 1) > GetSpecialOutputFlags() Then
                                    GRD_TransientData_FirstTransient.TextMatrix(i, 2) = ToSTR(.YValue(i, 1))
                                Else
                                    GRD_TransientData_FirstTransient.TextMatrix(i, 2) = ""
                                End If
                            Next i
                        End With 'TransientData
                        ' The repeat check box takes RepeatTransient at the same 0-based index as
                        ' the transient data it belongs to.
                        SetCheckBox(CHK_RepeatTransient_FirstTransient, .RepeatTransient(TransientLoop))
                    Case 1
                        With .TransientData(TransientLoop)
                            For i = 1 To .NumDataPoints
                                If ComponentData.ParameterData.PreferredUnits(24) = .XUnits Then
                                    GRD_TransientData_SecondTransient.TextMatrix(i, 1) = ToSTR(.XValue(i))
                                Else
                                    GRD_TransientData_SecondTransient.TextMatrix(i, 1) = FormatStandard(.XValue(i) * GetConversionFactor(24, .XUnits, ComponentData.ParameterData.PreferredUnits(24)))
                                End If
                                If .YValue(i, 1) > GetSpecialOutputFlags() Then
                                    GRD_TransientData_SecondTransient.TextMatrix(i, 2) = ToSTR(.YValue(i, 1))
                                Else
                                    GRD_TransientData_SecondTransient.TextMatrix(i, 2) = ""
                                End If
                            Next i
                        End With 'TransientData
                        SetCheckBox(CHK_RepeatTransient_SecondTransient, .RepeatTransient(TransientLoop))
                End Select  'TransientLoop
            Next TransientLoop  'TransientLoop

            'Fill the radio buttons for all the events
            If .PctDependentValues < 0 Then .PctDependentValues = 0
            ' Negative TransientSpecialCondition and AbsoluteTime values are reset to 0 in the
            ' data object itself, as PctDependentValues is on the line above, so each option group
            ' below falls back to its first choice.
            If .TransientSpecialCondition < 0 Then .TransientSpecialCondition = 0
            If .AbsoluteTime < 0 Then .AbsoluteTime = 0
            ' All three option frames are cleared before one button is checked, so a value outside
            ' the listed cases leaves its group with nothing checked.
            ClearOptions(FRM_TransientData)
            ClearOptions(FRM_ApplyTransient)
            ClearOptions(FRM_Event)

            Select Case .PctDependentValues
                Case Is = 0
                    OPT_AbsoluteTransient_Absolute.Checked = True
                Case Is = 1
                    OPT_AbsoluteTransient_Relative.Checked = True
            End Select

            ' AbsoluteTime picks the start option here and, in the loop below, also decides how
            ' many events are loaded.
            Select Case .AbsoluteTime
                Case Is = 0
                    OPT_StartTransient_Time.Checked = True
                Case Is = 1
                    OPT_StartTransient_Single.Checked = True
                Case Is = 2
                    OPT_StartTransient_DualCyclic.Checked = True
                Case Is = 3
                    OPT_StartTransient_DualSequential.Checked = True
            End Select

            ' Index 0 is the first event and 1 the second. The first event's controls are filled
            ' only when AbsoluteTime is at least 1, and the second's only when it is at least 2;
            ' for example, AbsoluteTime 1 loads one event and leaves the second event's combos
            ' untouched.
            For i = 0 To 1

                'Fill the events
                Select Case i
                    Case 0
                        If (i = 0 And .AbsoluteTime >= 1) Or (i = 1 And .AbsoluteTime >= 2) Then

                            'Load Event Parameters
                            LoadEventsinCombo(CMB_EventParameter_FirstEvent)
                            ' With a negative EventParameter none of this event's other controls
                            ' are filled, apart from the parameter list loaded just above.
                            If (.EventParameter(i) >= 0) Then

                                ' The code treats a negative AFTListGetIndex result as "not in the
                                ' list"; each lookup in this block changes a selection only when a
                                ' match was found.
                                j = CMB_EventParameter_FirstEvent.AFTListGetIndex(.EventParameter(i))
                                If (j >= 0) Then CMB_EventParameter_FirstEvent.SelectedIndex = j

                                'Load Event Operator Comparison
                                j = CMB_EventOperator_FirstEvent.AFTListGetIndex(.EventOperator(i))

                                ' For parameters 8, 9 and 10 a found operator is simply selected.
                                ' For any other parameter, operator value 2 or an operator missing
                                ' from the list clears the combo and puts an undefined icon beside
                                ' the event value box.
                                Select Case (.EventParameter(i))

                                    Case 8, 10, 9
                                        If (j >= 0) Then CMB_EventOperator_FirstEvent.SelectedIndex = j

                                    Case Else
                                        If (.EventOperator(i) = 2) Or (j = -1) Then
                                            CMB_EventOperator_FirstEvent.ResetText()
                                            CMB_EventOperator_FirstEvent.SelectedIndex = -1
                                            ShowControlUndefinedIcon(TXT_EventValue_FirstEvent, ArrowDirection.Right)
                                        Else
                                            If (j >= 0) Then CMB_EventOperator_FirstEvent.SelectedIndex = j
                                        End If

                                End Select

                                'Load Value Units
                                If Change_ComboBox_ListIndex(CMB_EventValueUnits_FirstEvent, .EventValueUnits(i)) Then
                                    ' The event value text is filled only when the stored units
                                    ' could be selected in the units combo, so a value does not
                                    ' appear without its matching units.
                                    TXT_EventValue_FirstEvent.Text = ToSTR(.EventValue(i))
                                End If

                                'Load Point Locations
                                j = CMB_EventFirstLocation_FirstEvent.AFTListGetIndex(.EventFirstLocation(i))
                                ' The two location combos and the two object combos are looked up
                                ' independently; a value not in its list leaves that combo's
                                ' selection unchanged.
                                If (j >= 0) Then CMB_EventFirstLocation_FirstEvent.SelectedIndex = j
                                j = CMB_EventFirstObject_FirstEvent.AFTListGetIndex(.EventFirstObject(i))
                                If (j >= 0) Then CMB_EventFirstObject_FirstEvent.SelectedIndex = j
                                j = CMB_EventSecondLocation_FirstEvent.AFTListGetIndex(.EventSecondLocation(i))
                                If (j >= 0) Then CMB_EventSecondLocation_FirstEvent.SelectedIndex = j
                                j = CMB_EventSecondObject_FirstEvent.AFTListGetIndex(.EventSecondObject(i))
                                If (j >= 0) Then CMB_EventSecondObject_FirstEvent.SelectedIndex = j

                            End If
                        End If

                    Case 1
                        ' This repeats the first event's steps with index 1 on the second event's
                        ' controls.
                        If (i = 0 And .AbsoluteTime >= 1) Or (i = 1 And .AbsoluteTime >= 2) Then

                            'Load Event Parameters
                            LoadEventsinCombo(CMB_EventParameter_SecondEvent)
                            If (.EventParameter(i) >= 0) Then

                                j = CMB_EventParameter_SecondEvent.AFTListGetIndex(.EventParameter(i))
                                If (j >= 0) Then CMB_EventParameter_SecondEvent.SelectedIndex = j

                                'Load Event Operator Comparison
                                j = CMB_EventOperator_SecondEvent.AFTListGetIndex(.EventOperator(i))

                                Select Case (.EventParameter(i))

                                    Case 8, 10, 9
                                        If (j >= 0) Then CMB_EventOperator_SecondEvent.SelectedIndex = j

                                    Case Else
                                        If (.EventOperator(i) = 2) Or (j = -1) Then
                                            CMB_EventOperator_SecondEvent.ResetText()
                                            CMB_EventOperator_SecondEvent.SelectedIndex = -1
                                            ShowControlUndefinedIcon(TXT_EventValue_SecondEvent, ArrowDirection.Right)
                                        Else
                                            If (j >= 0) Then CMB_EventOperator_SecondEvent.SelectedIndex = j
                                        End If

                                End Select

                                'Load Value Units
                                If Change_ComboBox_ListIndex(CMB_EventValueUnits_SecondEvent, .EventValueUnits(i)) Then
                                    TXT_EventValue_SecondEvent.Text = ToSTR(.EventValue(i))
                                End If

                                'Load Point Locations
                                j = CMB_EventFirstLocation_SecondEvent.AFTListGetIndex(.EventFirstLocation(i))
                                If (j >= 0) Then CMB_EventFirstLocation_SecondEvent.SelectedIndex = j
                                j = CMB_EventFirstObject_SecondEvent.AFTListGetIndex(.EventFirstObject(i))
                                If (j >= 0) Then CMB_EventFirstObject_SecondEvent.SelectedIndex = j
                                j = CMB_EventSecondLocation_SecondEvent.AFTListGetIndex(.EventSecondLocation(i))
                                If (j >= 0) Then CMB_EventSecondLocation_SecondEvent.SelectedIndex = j
                                j = CMB_EventSecondObject_SecondEvent.AFTListGetIndex(.EventSecondObject(i))
                                If (j >= 0) Then CMB_EventSecondObject_SecondEvent.SelectedIndex = j

                            End If
                        End If
                End Select

            Next i

            'Fill the Design Constraints
            If IsAutomatedSizingUsedAny() Then
                ' Constraints are listed and checked only when automated sizing is used somewhere;
                ' otherwise LST_Constraints is not filled here.
                JctConstraints.LoadConstraintList(LST_Constraints, FormJctObj.JctType)
                For i = 1 To .NumConstraints
                    ' Each stored constraint is matched to a list position, and constraints absent
                    ' from the list are skipped.
                    SelectedListIndex = Find_ListBox_ListIndex(LST_Constraints, .Constraint(i))
                    If SelectedListIndex >= 0 Then LST_Constraints.SetItemChecked(SelectedListIndex, True)
                Next i
                ' The select all, none and invert buttons are enabled only when the loaded list
                ' has at least one item.
                BTN_SelectConstraint_All.Enabled = LST_Constraints.AFTList.Count > 0
                BTN_SelectConstraint_None.Enabled = LST_Constraints.AFTList.Count > 0
                BTN_SelectConstraint_Invert.Enabled = LST_Constraints.AFTList.Count > 0
            End If

            'Fill the OptimizeFlag radio buttons
            ClearOptions(FRM_Sizing)
            ' OptimizeFlag 3 with automated sizing leaves the cleared group with no option
            ' checked, and without sizing it falls back to cost-report-only. Values other than 0,
            ' 2 and 3 also leave nothing checked.
            Select Case .OptimizeFlag
                Case Is = 0
                    OPT_IncludeCost_DoNotInclude.Checked = True
                Case Is = 2
                    OPT_IncludeCost_CostReportOnly.Checked = True
                Case Is = 3
                    If IsAutomatedSizingUsedAny() Then
                    'These buttons disabled
                    Else
                        'not sizing but cost was set for optimizing
                        OPT_IncludeCost_CostReportOnly.Checked = True
                    End If
            End Select

            ' Cost information is filled for the junction whether or not automated sizing is used.
            Call FillJctCostInfo(LST_CostsInfo, FormJctObj)

        End With 'FormJctObj.JThreeWayValve

        'Save the Design Alert Ids in case user cancels out
        With FormJctObj

            ' SaveDAIDs is sized to NumDesignAlerts and filled from index 1, matching the 1-based
            ' DesignAlertID, so slot 0 is unused; zero alerts gives a one-slot array with nothing
            ' copied.
            NumSaveDAIDs = .NumDesignAlerts
            ReDim SaveDAIDs(NumSaveDAIDs)
            For i = 1 To .NumDesignAlerts
                SaveDAIDs(i) = .DesignAlertID(i)
            Next i

            'DCPUI List
            ComponentData.DesignAlertMgr.FillDesignAlertCheckedList(LST_DesignAlerts, 23, True)
            ' Only alerts with DesignAlertVersion 2 or higher are checked in the list, and they
            ' are matched by item data rather than text; all IDs, whatever their version, were
            ' saved above.
            For i = 1 To .NumDesignAlerts
                If .DesignAlertVersion(i) >= 2 Then
                    SelectedListIndex = Find_ListBox_ItemData_ListIndex(LST_DesignAlerts, .DesignAlertID(i))
                    If SelectedListIndex >= 0 Then LST_DesignAlerts.SetItemChecked(SelectedListIndex, True)
                End If
            Next i
        End With

        ' Common junction data and the tab indicator checks run last, after every control above
        ' has been filled.
        Call LoadCommonJctData(Me)
        CheckTransientOnTab()
        CheckOptionalDataOnTab()
        CheckDesignAlertsOnTab()

    End Sub
#End Region

#Region "Subs to maintain which pipes are connected"

    '************************************************************************************
    'Procedure:  SetConnectedPipeLabels
    '************************************************************************************
    Private Sub SetConnectedPipeLabels()

        If EXE_Mode Then
            On Error Resume Next
        End If

        Dim P1pipeIndex As Integer, P2pipeIndex As Integer, P3pipeIndex As Integer
        Dim PipeNumber1Init As Integer, PipeNumber2Init As Integer, PipeNumber3Init As Integer
        ' SortedPipeNum1 to 3 receive the three absolute pipe numbers in ascending order: the
        ' smallest is found first and the other two are then compared. For example, with 5, 2 and
        ' 9 the first test fails because 5 is not below 2, the second passes and gives 2, and then
        ' 5 < 9 gives 5 and 9.
        Dim SortedPipeNum1 As Integer, SortedPipeNum2 As Integer, SortedPipeNum3 As Integer
        Dim SortedPipe1Sign As Integer, SortedPipe2Sign As Integer, SortedPipe3Sign As Integer

        With FormJctObj
            ' Pipe numbers are taken as absolute values, so any sign in PipeNumber plays no part
            ' in sorting or labels; the sign used in the combos comes from PipeIndexSigned
            ' instead.
            PipeNumber1Init = System.Math.Abs(.PipeNumber(1))
            PipeNumber2Init = System.Math.Abs(.PipeNumber(2))
            PipeNumber3Init = System.Math.Abs(.PipeNumber(3))

            P1pipeIndex = PipeIndexFromTag((System.Math.Abs(PipeNumber1Init)))
            P2pipeIndex = PipeIndexFromTag((System.Math.Abs(PipeNumber2Init)))
            P3pipeIndex = PipeIndexFromTag((System.Math.Abs(PipeNumber3Init)))
        End With

        'set the order of the pipes according to the pipe number
        If PipeNumber1Init < PipeNumber2Init And PipeNumber1Init < PipeNumber3Init Then
            SortedPipeNum1 = PipeNumber1Init
            If PipeNumber2Init < PipeNumber3Init Then
                SortedPipeNum2 = PipeNumber2Init
                SortedPipeNum3 = PipeNumber3Init
            Else
                SortedPipeNum3 = PipeNumber2Init
                SortedPipeNum2 = PipeNumber3Init
            End If
        ElseIf PipeNumber2Init < PipeNumber1Init And PipeNumber2Init < PipeNumber3Init Then
            SortedPipeNum1 = PipeNumber2Init
            If PipeNumber1Init < PipeNumber3Init Then
                SortedPipeNum2 = PipeNumber1Init
                SortedPipeNum3 = PipeNumber3Init
            Else
                SortedPipeNum3 = PipeNumber1Init
                SortedPipeNum2 = PipeNumber3Init
            End If
        Else
            SortedPipeNum1 = PipeNumber3Init
            If PipeNumber1Init < PipeNumber2Init Then
                SortedPipeNum2 = PipeNumber1Init
                SortedPipeNum3 = PipeNumber2Init
            Else
                SortedPipeNum3 = PipeNumber1Init
                SortedPipeNum2 = PipeNumber2Init
            End If
        End If

        ' Each pipe's sign is read from PipeIndexSigned at the position where that pipe number is
        ' connected, and it is multiplied into the combo item data; for example, pipe 5 with a
        ' negative signed index is listed as "P5" with data -5.
        With FormJctObj
            'get the sign for when we call BindStart/End
            SortedPipe1Sign = Math.Sign(.PipeIndexSigned(.PipeConnectedAt(SortedPipeNum1)))
            SortedPipe2Sign = Math.Sign(.PipeIndexSigned(.PipeConnectedAt(SortedPipeNum2)))
            SortedPipe3Sign = Math.Sign(.PipeIndexSigned(.PipeConnectedAt(SortedPipeNum3)))
        End With

        'fill the combos
        With CMB_Pipes_Combined
            ' The list is rebuilt between BindStart and BindEnd in sorted order, and the combined
            ' combo then selects the junction's first pipe by its label, so the selection follows
            ' the pipe rather than its sorted position.
            .BindStart()
            .AFTListAdd("P" & SortedPipeNum1, SortedPipe1Sign * SortedPipeNum1)
            .AFTListAdd("P" & SortedPipeNum2, SortedPipe2Sign * SortedPipeNum2)
            .AFTListAdd("P" & SortedPipeNum3, SortedPipe3Sign * SortedPipeNum3)
            .BindEnd()
            .SelectedIndex = Find_ComboBox_ListIndex(CMB_Pipes_Combined, "P" & PipeNumber1Init)
        End With

        With CMB_Pipes_Split1
            .BindStart()
            .AFTListAdd("P" & SortedPipeNum1, SortedPipe1Sign * SortedPipeNum1)
            .AFTListAdd("P" & SortedPipeNum2, SortedPipe2Sign * SortedPipeNum2)
            .AFTListAdd("P" & SortedPipeNum3, SortedPipe3Sign * SortedPipeNum3)
            .BindEnd()
            ' All three combos hold the same items in the same order, so the index found in
            ' CMB_Pipes_Combined for the second pipe is also the right index here; Split2 does the
            ' same for the third pipe.
            .SelectedIndex = Find_ComboBox_ListIndex(CMB_Pipes_Combined, "P" & PipeNumber2Init)
        End With

        With CMB_Pipes_Split2
            .BindStart()
            .AFTListAdd("P" & SortedPipeNum1, SortedPipe1Sign * SortedPipeNum1)
            .AFTListAdd("P" & SortedPipeNum2, SortedPipe2Sign * SortedPipeNum2)
            .AFTListAdd("P" & SortedPipeNum3, SortedPipe3Sign * SortedPipeNum3)
            .BindEnd()
            .SelectedIndex = Find_ComboBox_ListIndex(CMB_Pipes_Combined, "P" & PipeNumber3Init)
        End With

    End Sub
#End Region

#Region " Subs to perform specific functions "
    Private Sub LST_Constraints_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles LST_Constraints.SelectedIndexChanged
        ' The two numbers passed with the selected-constraint count depend on which cost option is
        ' checked; if none of the three is checked, no check runs.
        If OPT_IncludeCost_DoNotInclude.Checked Then
            CheckOptimizationOnTab(TAB_Sizing, -1, 0, LST_Constraints.SelectedItems.Count)
        ElseIf OPT_IncludeCost_CostReportOnly.Checked Then
            CheckOptimizationOnTab(TAB_Sizing, 0, 1, LST_Constraints.SelectedItems.Count)
        ElseIf OPT_IncludeCost_All.Checked Then
            CheckOptimizationOnTab(TAB_Sizing, 1, 2, LST_Constraints.SelectedItems.Count)
        End If
    End Sub

    '************************************************************************************
    'Procedure:  UpdateStatusList
    '************************************************************************************
    Private Sub UpdateStatusList()

        If EXE_Mode Then
            On Error Resume Next
        End If

        ' The form-data transfer is called with False before ShowSpecWindowStatus lists into
        ' LST_Undefined, so the listing is built only after the transfer has run.
        Transfer_ThreeWayValve_Data(False)
        FormJctObj.ShowSpecWindowStatus(LST_Undefined)

    End Sub

    '************************************************************************************
    'Procedure:  New_JctLoad
    '************************************************************************************
    Private Sub New_JctLoad()
        Dim TempIndex As Integer
        Dim ParentIndex As Integer
        BTN_Cancel.Enabled = True

        'Flag
        LoadFlag = True

        'Setup Flag
        If CurrentJctIndex = 0 Then
            'Setup Global Edit to disable the jct number and not copy from da global jct object
            Call SetGlblEdt()
            ' With CurrentJctIndex 0 the form works from JctObj(0). Custom junction review copies
            ' it with mode 1, other usages take only its icon index and rotation, and global edit
            ' then copies it with mode 1 as well.
            If FormUsage = specwinUsageEnum.specwinUsageCustomJctReview Then
                'Copy everything but pipe connectivity from Jct Object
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
        Else
            TempIndex = JctObj(CurrentJctIndex).SetConnectedPipes(True)

            'Fill the form with the Jct Data
            FormJctObj.CopyMeFrom(JctObj(CurrentJctIndex), 1)
            TXT_JctNumber.Text = ToSTR(FormJctObj.Number)
            ' JctIndex is assigned after CopyMeFrom, so the copy cannot overwrite it.
            FormJctObj.JctIndex = CurrentJctIndex

            FormJctObj.SpecificJunctionType.ParentJctIndex = -CurrentJctIndex 'Check for first valid part inside  (only used on Muitl-Pump Sta)
        End If

        'Load the units for all the edit boxes the first time
        Load_Units()

        ' The custom list is loaded before Load_ThreeWayValveData runs, and that routine calls
        ' SetCustomCombo when the junction has a custom name.
        LoadCustomData(CMB_CustomList, 27)

        LoadJctsIntoCombo(CMB_SameAs, 27, False, FormJctObj.Number, False, False, True, False)

        ' When the scenario manager returns a parent index above 0, a "Parent Junction Data" entry
        ' carrying that index is inserted at the top of Same As, and the selection is cleared so
        ' the new item is not picked by default.
        ParentIndex = ComponentData.ScenarioMgr.FindParentArrayIndex(1, JctObj(CurrentJctIndex).Number)
        If ParentIndex > 0 Then
            CMB_SameAs.AFTListInsert(0, "Parent Junction Data", ParentIndex)
            CMB_SameAs.SelectedIndex = -1
        End If

        Call Load_ThreeWayValveData()

        'Config the form for the use
        If FormUsage = specwinUsageEnum.specwinUsageDataReview _
        Or FormUsage = specwinUsageEnum.specwinUsageCustomJctReview Then
            ' Data review and custom junction review are set up read-only. Other usages become
            ' read-only only when the active scenario's ReadOnlyScenarioFlag is positive, and
            ' otherwise the no-jump usage just disables the jump button.
            Call SetupReadOnly()
        Else
            If ComponentData.ScenarioMgr.ActiveScenario.ReadOnlyScenarioFlag > 0 Then
                Call SetupReadOnly()
            ElseIf FormUsage = specwinUsageEnum.specwinUsageNormalNoJump Then
                BTN_Jump.Enabled = False
            End If
        End If

        'Set the passing guy and pass it. Then refresh everything
        HighlightOn = CheckHighlight()
        ' HighlightOn is set first, then one F2 key press is sent through the key handler;
        ' LoadFlag is still True here, so ToggleHighlightTwice would do nothing at this point.
        ThreeWayForm_KeyDown(Me, New KeyEventArgs(Keys.F2))
        ' CheckPctOpenEffect also runs while LoadFlag is True. The flag is cleared only after it,
        ' and an empty elevation box is then filled by SetLastElevationData.
        Call CheckPctOpenEffect()

        'Set Flag
        LoadFlag = False
        'default
        If String.IsNullOrEmpty(TXT_Elevation.Text) Then Call SetLastElevationData(CMB_ElevationUnits, TXT_Elevation)
        System.Windows.Forms.Cursor.Current = Cursors.Default
    Exit Sub
        RESUME_Error:
        System.Diagnostics.Debugger.Break()
        Resume Next
    End Sub

    Private Sub SetGlblEdt()
        'disable the junction entry for global edit
        TXT_JctNumber.Text = ""
        TXT_JctNumber.Enabled = False
        LBL_JctNumber.Enabled = False
        BTN_Jump.Enabled = False
    End Sub

    '************************************************************************************
    '    ToggleHighlightTwice
    'Purpose:
    'This subroutine activates and de-activates highlight twices.
    '************************************************************************************
    Private Sub ToggleHighlightTwice()
        ' Skipped while LoadFlag is set, so it does not run during New_JctLoad, which sends its
        ' own single F2; the two presses pass through the same key handler back to back.
        If Not LoadFlag Then
            ThreeWayForm_KeyDown(Me, New KeyEventArgs(Keys.F2))
            ThreeWayForm_KeyDown(Me, New KeyEventArgs(Keys.F2))
        End If
    End Sub

#End Region

End Class
