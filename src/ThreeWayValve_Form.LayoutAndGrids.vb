' Builds and drives the three-way valve junction window: ArrangeForm sets up the layout once,
' hiding or reshaping tabs according to transient enablement, the sizing and cost mode, and
' ComplexityLevel. The percent-open grid is filled by AutofillGrid, edited through the context
' menu and arrow keys, and checked cell by cell in ValidateEdit, with RowOnFocus and ColOnFocus
' tracking the cell being edited. Junction data lives in FormJctObj, a temporary JunctionCommon
' that SetFormObj creates; the cost manager exchanges it through the shared JctObj(0) slot.
' LoadFlag is raised around programmatic loads. Pipe header labels open the connected pipe or show
' its data in a tooltip.
Option Compare Text
#Region "Imports"
Imports C1.Win.C1FlexGrid.Classic
#End Region

Partial Friend Class ThreeWayValve_Form
    Inherits System.Windows.Forms.Form
    Implements Junction_Mod.iCommonJunctionForm
    Implements Junction_Mod.iCommonJunctionTransientform

#Region "Failure Transient Controls"
    ''' <summary>
    ''' Each failure-transient interface member builds a new control on every Get and never adds it
    ''' to the form, so every call returns a separate empty instance and nothing done to it appears
    ''' in this window.
    ''' </summary>
    Public ReadOnly Property cTAB_FailureTransientData_ClosingTransient() As AFTTabPage Implements Junction_Mod.iCommonJunctionTransientform.cTAB_FailureTransientData_ClosingTransient
        Get
            Return New AFTTabPage
        End Get
    End Property

    Public ReadOnly Property cFRM_FailureTransientTab_ClosingTransient() As System.Windows.Forms.Panel Implements Junction_Mod.iCommonJunctionTransientform.cFRM_FailureTransientTab_ClosingTransient
        Get
            Return New System.Windows.Forms.Panel
        End Get
    End Property

    Public ReadOnly Property cGRD_FailureTransientData_ClosingTransient() As C1FlexGridClassic Implements Junction_Mod.iCommonJunctionTransientform.cGRD_FailureTransientData_ClosingTransient
        Get
            Return New C1FlexGridClassic
        End Get
    End Property

    Public ReadOnly Property cBTN_EditFailureTransGrid_ClosingTransient() As System.Windows.Forms.Button Implements Junction_Mod.iCommonJunctionTransientform.cBTN_EditFailureTransGrid_ClosingTransient
        Get
            Return New System.Windows.Forms.Button
        End Get
    End Property

    Public ReadOnly Property cBTN_ShowFailureGraph_ClosingTransient() As System.Windows.Forms.Button Implements Junction_Mod.iCommonJunctionTransientform.cBTN_ShowFailureGraph_ClosingTransient
        Get
            Return New System.Windows.Forms.Button
        End Get
    End Property

    Public ReadOnly Property cTAB_FailureTransientData_OpeningTransient() As AFTTabPage Implements Junction_Mod.iCommonJunctionTransientform.cTAB_FailureTransientData_OpeningTransient
        Get
            Return New AFTTabPage
        End Get
    End Property

    Public ReadOnly Property cFRM_FailureTransientTab_OpeningTransient() As System.Windows.Forms.Panel Implements Junction_Mod.iCommonJunctionTransientform.cFRM_FailureTransientTab_OpeningTransient
        Get
            Return New System.Windows.Forms.Panel
        End Get
    End Property

    Public ReadOnly Property cGRD_FailureTransientData_OpeningTransient() As C1FlexGridClassic Implements Junction_Mod.iCommonJunctionTransientform.cGRD_FailureTransientData_OpeningTransient
        Get
            Return New C1FlexGridClassic
        End Get
    End Property

    Public ReadOnly Property cBTN_EditFailureTransGrid_OpeningTransient() As System.Windows.Forms.Button Implements Junction_Mod.iCommonJunctionTransientform.cBTN_EditFailureTransGrid_OpeningTransient
        Get
            Return New System.Windows.Forms.Button
        End Get
    End Property

    Public ReadOnly Property cBTN_ShowFailureGraph_OpeningTransient() As System.Windows.Forms.Button Implements Junction_Mod.iCommonJunctionTransientform.cBTN_ShowFailureGraph_OpeningTransient
        Get
            Return New System.Windows.Forms.Button
        End Get
    End Property
#End Region

#Region "Form Stuff"
    ''' <summary>
    ''' Because the Try swallows every exception, a failure while disposing code-created controls
    ''' never stops or cancels the close.
    ''' </summary>
    Private Sub FrmClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Dispose of controls created in code
            DisposeControls(Me)
        Catch ex As Exception
            ' Skip error
        End Try
    End Sub

    ''' <summary>
    ''' One-time layout setup. Its order matters: combo filling is bracketed by LoadFlag, the same
    ''' flag LoadDataFromCustomObj raises around its programmatic loads.
    ''' </summary>
    Private Sub ArrangeForm()
        SetFormStyles(Me, 0)

        LoadFlag = True
        ' Percent Open Combo box
        CMB_PctOpen.BindStart()
        Dim CMB_PctOpen_Index As Integer
        FillComboNumbers(CMB_PctOpen, 0, 100, 10, "", True)
        LoadFlag = False

        ' The grid is cut to a single data row first, then its headers and rows are rebuilt for
        ' the model's maximum number of table data points.
        SetGridMaxRows(GRD_PctOpen, 1)
        LoadPctOpenGridHeaders(ComponentData.ParameterData.MaxDataPointsInTablesThisModel)

        EnableTextBox(TXT_Loss1, False, False, False)
        EnableTextBox(TXT_Loss2, False, False, False)

        TAB_Event.SelectedIndex = 0
        TAB_TransientData.SelectedIndex = 0
        TAB_Event_FirstEvent.Image = My.Resources.aft16_Flag_Blue
        TAB_Event_SecondEvent.Image = My.Resources.aft16_Flag_Green
        TAB_TransientData_FirstTransient.Image = My.Resources.aft16_Flag_Blue
        TAB_TransientData_SecondTransient.Image = My.Resources.aft16_Flag_Green

        ' With transients disabled, the whole transient tab is hidden. Otherwise the controls
        ' inside FRM_TransientData are enabled.
        If Not XTSEnabled Then TAB_Transient.TabVisible = False Else EnableControlsInContainer(Me, Me.FRM_TransientData, True, False, True)

        ' Sizing
        If Not IsAutomatedSizingUsedAny() Then
            If FORMMDI.costcalcMode = costcalcmodeEnum.costcalcFullCost Then
                TAB_Sizing.Text = "Cost"
                OPT_IncludeCost_DoNotInclude.Text = "Do Not Inclu&de Cost in &Report"
                OPT_IncludeCost_CostReportOnly.Text = "Include Cost in &Report"
                OPT_IncludeCost_All.Visible = False
                FRM_Sizing.Height -= 20
                FRM_Sizing.Text = "Cost Report"
            Else
                TAB_Sizing.TabVisible = False
            End If
            LST_Constraints.Visible = False
            LBL_Constraints.Visible = False
            BTN_SizingSummary.Visible = False
            BTN_Constraints.Visible = False
            BTN_SelectConstraint_All.Visible = False
            BTN_SelectConstraint_None.Visible = False
            BTN_SelectConstraint_Invert.Visible = False

            ' Move stuff up
            LBL_CostDBDesc.Top += 8
            LST_CostsInfo.Top += 8
            LST_CostsInfo.Height = 212
            ' Keeps the Set button 6 px under the resized list. For example, a list Top of 40 puts
            ' the button at 40 + 212 + 6 = 258.
            BTN_SetJctCost.Top = LST_CostsInfo.Top + LST_CostsInfo.Height + 6
        Else
            TAB_Sizing.TabVisible = False
        End If

        ' Adds a tab stop at 50 to the cost list, so tab-separated text in its entries lines up at
        ' that position.
        CMB_PctOpen_Index = SetTabStopsInAFTListBox(LST_CostsInfo, New Integer() {50})

        ' At complexity level 100 or above, design alerts, sizing, the temperature inputs and the
        ' design frame are hidden. The pressure controls move down 5 px, and the icon frame is
        ' placed 7 px below the pressure frame.
        If ComplexityLevel >= 100 Then
            TAB_DesignAlerts.TabVisible = False
            TAB_Sizing.TabVisible = False
            ' Density
            LBL_InitialTemperature.Visible = False
            TXT_InitialTemperature.Visible = False
            CMB_InitialTemperatureUnits.Visible = False
            TXT_InitialPressure.Top += 5
            CMB_InitialPressureUnits.Top += 5
            FRM_InitialPressure.Height = FRM_Display.Height
            FRM_Design.Visible = False
            FRM_Icon.Top = FRM_InitialPressure.Top + FRM_InitialPressure.Height + 7
        End If

        TAB_Specs.SelectedIndex = 0

        Exit Sub
        Stop
        Resume Next
    End Sub
#End Region

#Region "Form Level Stuff"

    ''' <summary>
    ''' Only the global-edit setter path hides the status tab. Setting a different usage afterwards
    ''' does not show it again.
    ''' </summary>
    Public Property FormUsage() As specwinUsageEnum
        Get
            FormUsage = mvarFormUsage
        End Get
        Set(ByVal Value As specwinUsageEnum)
            mvarFormUsage = Value
            If mvarFormUsage = specwinUsageEnum.specwinUsageGlobalEdit Then
                TAB_Status.TabVisible = False
            End If
        End Set
    End Property
#End Region

#Region "Pct Open Grid Methods"

  ''' <summary>
  ''' Fills column 1 of the percent-open grid with evenly spaced percentages from 0 to 100. The
  ''' Select below ensures the grid has room for the number of values each step produces: 101 for 1,
  ''' 51 for 2, 21 for 5, 11 for 10, 6 for 20 and 5 for 25. The grid is rebuilt only when it does
  ''' not already have more rows than that count. Any other step leaves the grid size as it is.
  ''' </summary>
  Private Sub AutofillGrid(ByRef IncrVal As Integer)
    Dim PctOpenWanted As Integer
    Dim RowLoop As Integer
    Dim DataExists As Boolean
    Dim Response As DialogResult
    Dim header As String

    ' In EXE_Mode, runtime errors in this routine are skipped, and execution continues with the
    ' next statement.
    If EXE_Mode Then On Error Resume Next

    With GRD_PctOpen

      'First we check to see if data is in Pct Open grid
      DataExists = False
      ' Only the percentage column counts as existing data. Values in the other columns never
      ' trigger the overwrite prompt.
      For RowLoop = 1 To .Rows - 1
        If Not String.IsNullOrEmpty(.TextMatrix(RowLoop, 1)) Then
          DataExists = True
          Exit For
        End If
      Next RowLoop

      'Check to see if the user wants to overwrite data
      If DataExists Then
        header = "Overwrite existing percentage data?"
        ' The default button is Button2 (No), so pressing Enter keeps the existing data.
        Response = ShowMessage(header,
                          MessageBoxButtons.YesNo,
                          MessageBoxIcon.Exclamation, Me,
                          HelpSource.HelpEnum.HelpLossModel,
                          MessageBoxDefaultButton.Button2, Nothing)

        If Response = System.Windows.Forms.DialogResult.No Then Exit Sub
      End If


      Select Case IncrVal
        Case 1
          If Not .Rows > 101 Then LoadPctOpenGridHeaders(101)
        Case 2
          If Not .Rows > 51 Then LoadPctOpenGridHeaders(51)
        Case 5
          If Not .Rows > 21 Then LoadPctOpenGridHeaders(21)
        Case 10
          If Not .Rows > 11 Then LoadPctOpenGridHeaders(11)
        Case 20
          If Not .Rows > 6 Then LoadPctOpenGridHeaders(6)
        Case 25
          If Not .Rows > 5 Then LoadPctOpenGridHeaders(5)
      End Select

      'Then we clear the grid
      .Select(1, 1, .Rows - 1, 1)
      .Clear(ClearWhereSettings.flexClearSelection, ClearWhatSettings.flexClearText)

      'Then we add data into the grid
      ' - add each percentage with a row in the grid
      PctOpenWanted = 0
      ' Row r receives (r-1)*IncrVal while the value stays at or below 100. For example, a step of
      ' 20 writes 0, 20, 40, 60, 80 and 100 into rows 1 to 6, leaving RowLoop at 7.
      RowLoop = 1
      While PctOpenWanted <= 100
        .TextMatrix(RowLoop, 1) = ToSTR(PctOpenWanted)
        RowLoop += 1
        PctOpenWanted += IncrVal
      End While

      'Ensure last row is 100
      If Not .TextMatrix(RowLoop - 1, 1) = "100" Then .TextMatrix(RowLoop - 1, 1) = "100"
      ' At 0 percent open, the first Cv column (2) and the Flow Area #1 column (3) are forced to
      ' zero.
      .TextMatrix(1, 2) = "0"
      .TextMatrix(1, 3) = "0"

      .TopRow = 1
      ' The selection starts at row 2, column 2, the first Cv cell that is not preset.
      .Select(2, 2)

    End With
  End Sub


    ''' <summary>
    ''' Handles a right click menu selection for multipliers
    ''' </summary>
    ''' <remarks>
    ''' (1) Paste
    ''' (2) Clear
    ''' (3) Import
    ''' (4) Copy
    ''' </remarks>
    Private Sub mEditGrid_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles mEditGrid.ItemClicked
        ' The target grid follows the selected tab: the percent-open grid on the loss model tab,
        ' or whichever transient grid is visible on the transient tab. On any other tab, Grd is
        ' never assigned. The wait cursor stays on until the chosen action returns.
        Dim Grd As C1FlexGridClassic
        Dim LoadIndex As Integer
        Dim Incremental As Boolean
        Dim ShowHeaders As Boolean

        Me.Cursor = Cursors.WaitCursor

        If TAB_Specs.SelectedTab Is TAB_LossModel Then
            Grd = GRD_PctOpen
        ElseIf TAB_Specs.SelectedTab Is TAB_Transient Then
            If GRD_TransientData_FirstTransient.Visible Then
                Grd = GRD_TransientData_FirstTransient
            Else : Grd = GRD_TransientData_SecondTransient
            End If
        End If

        mEditGrid.Hide()
        Dim name As String = e.ClickedItem.Name
        Select Case name
            Case mPaste.Name
                SpecWindowPasteMultipliers(Grd, False)
            Case mClear.Name
                ' After the full clear, headers are rebuilt for the current tab and the grid is
                ' resized. The percent-open grid is given its own current row count, so its size
                ' is kept.
                Grd.Clear()
                If TAB_Specs.SelectedTab Is TAB_LossModel Then
                    LoadPctOpenGridHeaders(Grd.Rows)
                ElseIf TAB_Specs.SelectedTab Is TAB_Transient Then
                    LoadTransientGridHeaders()
                End If
                SizeGridGeneric(Grd, 10, 0, False, False)
            Case mImport.Name
                SpecWindowImportMultipliers(Grd, 0, False)
            Case mCopy.Name
                SpecWindowCopyMultipliers(Grd, False, False)
            Case mAddTime.Name
                SpecWindowAddTimeOffset(Grd, Me)
            Case mChangeMaxDataPoints.Name
                ChangeMaxAllowedDataPoints(Grd, Me)
        End Select
        Me.Cursor = Cursors.Default
    End Sub
#End Region

#Region "Cost Stuff"

    ''' <summary>
    ''' The cost manager edits the shared JctObj(0) slot. When an existing junction is open
    ''' (CurrentJctIndex &gt; 0), a fresh copy of FormJctObj is put there first. The result is
    ''' copied back, with the same 9 argument, and the cost list refilled, only when the dialog
    ''' returns OK.
    ''' </summary>
    Private Sub BTN_SetJctCost_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_SetJctCost.Click
        Dim Response As DialogResult
        Dim frmCostMgr As CostApplicationMgr_Form
        ' Copy current object to global so it can be used if needed
        If CurrentJctIndex > 0 Then
            ' Form is not a user interface form so set index to zero
            JctObj(0) = Nothing

            JctObj(0) = New JunctionCommon
            JctObj(0).InitializeJctType(FormJctObj.JctType)
            JctObj(0).CopyMeFrom(FormJctObj, 9)
        End If

        ' Display Cost Application Manager for Junctions
        frmCostMgr = New CostApplicationMgr_Form
        frmCostMgr.SetupForm(objtypesEnum.objtypeJct, 0)
        Response = frmCostMgr.ShowDialog(Me)
        frmCostMgr.Dispose()

        If Response = System.Windows.Forms.DialogResult.OK Then
            ' Use changed object
            FormJctObj.CopyMeFrom(JctObj(0), 9)
            ' Refill cost info
            Junction_Mod.FillJctCostInfo(LST_CostsInfo, FormJctObj)
        End If
    End Sub

#End Region

#Region "Pct Open Controls"

    ''' <summary>
    ''' The effect of the chosen percent-open value is rechecked when focus leaves the combo, not on
    ''' every change.
    ''' </summary>
    Private Sub CMB_PctOpen_Leave(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMB_PctOpen.Leave
        CheckPctOpenEffect()
    End Sub

    Private Sub CMB_FlowAreaUnits_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CMB_FlowAreaUnits.SelectedIndexChanged
        ' The unit chosen in the combo appears, in parentheses, on the second header line of both
        ' flow-area columns, 3 and 5.
        GRD_PctOpen.TextMatrix(0, 3) = "Flow Area #1" & vbCrLf & AddParen(CMB_FlowAreaUnits.Text, False)
        GRD_PctOpen.TextMatrix(0, 5) = "Flow Area #2" & vbCrLf & AddParen(CMB_FlowAreaUnits.Text, False)
    End Sub

    ''' <summary>
    ''' Clearing both trackers ends the edit, so the next BeforeEdit records its own cell again.
    ''' </summary>
    Private Sub GRD_PctOpen_AfterEdit(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1FlexGrid.RowColEventArgs) Handles GRD_PctOpen.AfterEdit
        RowOnFocus = 0
        ColOnFocus = 0
    End Sub

    ''' <summary>
    ''' Column 0 holds row labels, and edits there are cancelled. Elsewhere, the first cell edited
    ''' is recorded only while both trackers are zero, so it stays recorded until AfterEdit clears
    ''' them.
    ''' </summary>
    Private Sub GRD_PctOpen_BeforeEdit(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1FlexGrid.RowColEventArgs) Handles GRD_PctOpen.BeforeEdit
        If eventArgs.Col < 1 Then
            ColOnFocus = 0
            RowOnFocus = 0
            eventArgs.Cancel = True
        Else
            If ColOnFocus = 0 And RowOnFocus = 0 Then
                ColOnFocus = eventArgs.Col
                RowOnFocus = eventArgs.Row
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ctrl+V moves focus to the edit button before pasting, so the paste acts on the whole grid.
    ''' Right and Left move one column within columns 1 to the last, and Return moves one row down.
    ''' At each edge, the cell is reselected and editing finishes instead of moving.
    ''' </summary>
    Private Sub GRD_PctOpen_KeyDownEdit(ByVal eventSender As System.Object, ByVal e As C1.Win.C1FlexGrid.KeyEditEventArgs) Handles GRD_PctOpen.KeyDownEdit
        ' Ctrl+V pastes into the grid
        If e.Modifiers = Keys.Control And e.KeyCode = Keys.V Then
            BTN_EditPctOpenGrid.Focus()
            SpecWindowPasteMultipliers(GRD_PctOpen, False)
        End If

        With GRD_PctOpen
            If e.KeyCode = Keys.Right Then
                If e.Col < .Cols - 1 Then
                    .Select(e.Row, .Col + 1)
                Else
                    .Select(e.Row, e.Col)
                    .FinishEditing()
                End If
            ElseIf e.KeyCode = Keys.Left Then
                If e.Col > 1 Then
                    .Select(e.Row, .Col - 1)
                Else
                    .Select(e.Row, e.Col)
                    .FinishEditing()
                End If
            ElseIf e.KeyCode = Keys.Return Then
                If e.Row < .Rows - 1 Then
                    .Select(e.Row + 1, .Col)
                Else
                    .Select(e.Row, e.Col)
                    .FinishEditing()
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' A blank cell is accepted as is. Non-numeric text is rejected through Double.TryParse, which
    ''' uses the current culture.
    ''' </summary>
    Private Sub GRD_PctOpen_ValidateEdit(ByVal eventSender As System.Object, ByVal eventArgs As C1.Win.C1FlexGrid.ValidateEditEventArgs) Handles GRD_PctOpen.ValidateEdit
        Dim InvalidEntry As Boolean
        Dim header As String

        With GRD_PctOpen
            If Not String.IsNullOrEmpty(.EditText) Then
                Dim TestValue As Double
                If Not Double.TryParse(.EditText, TestValue) Then
                    header = "Only real numbers are allowed. Please enter a new value."
                    ShowMessage(header,
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Exclamation, Me,
                                HelpSource.HelpEnum.HelpLossModel,
                                MessageBoxDefaultButton.Button1, Nothing)
                    eventArgs.Cancel = True
                    Exit Sub
                End If

                InvalidEntry = False
                ' The text is copied into TXT_CheckOpenPct so the text-box range checker can be
                ' used. Column 1 is checked against 0 to 100. Cv columns 2 and 4 and flow-area
                ' columns 3 and 5 get only a lower-bound error check at 0, with no upper limit.
                ' For example, 150 in column 1 fails and the edit is cancelled.
                TXT_CheckOpenPct.Text = .EditText
                Select Case eventArgs.Col
                    Case 1
                        CheckParameterMagnitude(TXT_CheckOpenPct, "Open Percentage", 0, magnitudeValueTypeEnum.magnitudeError, 100, magnitudeValueTypeEnum.magnitudeError, InvalidEntry, False)
                    Case 2, 4
                        CheckParameterMagnitude(TXT_CheckOpenPct, "Cv", 0, magnitudeValueTypeEnum.magnitudeError, 0, magnitudeValueTypeEnum.magnitudeNone, InvalidEntry, False)
                    Case 3, 5
                        CheckParameterMagnitude(TXT_CheckOpenPct, "Flow Area", 0, magnitudeValueTypeEnum.magnitudeError, 0, magnitudeValueTypeEnum.magnitudeNone, InvalidEntry, False)
                End Select

                If InvalidEntry Then
                    eventArgs.Cancel = True
                    Exit Sub
                End If
            End If

            eventArgs.Cancel = False
        End With
    End Sub

#End Region

#Region "Data Transfer"

    ''' <summary>
    ''' Any earlier FormJctObj is dropped and replaced with a fresh temporary junction initialised
    ''' as type 27. It must run before data is loaded into the object.
    ''' </summary>
    Private Sub SetFormObj()
        FormJctObj = Nothing
        FormJctObj = New JunctionCommon
        FormJctObj.ThisIsATempObj = True
        FormJctObj.InitializeJctType(27)
    End Sub

    ''' <summary>
    ''' Maps the cost option buttons onto OptimizeFlag: Do Not Include gives 0, Report Only gives 2,
    ''' and All gives 3. If none is checked, the flag keeps its previous value. This routine never
    ''' writes the value 1.
    ''' </summary>
    Private Sub TransferOptimizationData()
        If EXE_Mode Then On Error Resume Next

        With FormJctObj.JThreeWayValve
            If OPT_IncludeCost_DoNotInclude.Checked Then
                .OptimizeFlag = 0
            ElseIf OPT_IncludeCost_CostReportOnly.Checked Then
                .OptimizeFlag = 2
            ElseIf OPT_IncludeCost_All.Checked Then
                .OptimizeFlag = 3
            End If
        End With
    End Sub

    ''' <summary>
    ''' Read-only mode removes OK, relabels Cancel as Close, disables jumping and the Same As and
    ''' custom-list pickers, and puts the read-only label where OK was.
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
    ''' The custom object's data is set up, copied into FormJctObj along with its name, and then
    ''' unloaded. Optimization and transient data are transferred from the form's current controls
    ''' before Load_ThreeWayValveData refreshes them. So the option buttons' current cost choice,
    ''' not the custom object's, goes into FormJctObj.
    ''' </summary>
    Private Sub LoadDataFromCustomObj(ByRef CustomIndex As Integer)
        If EXE_Mode Then On Error Resume Next

        LoadFlag = True
        ComponentData.CustomJctObj(CustomIndex).SetUpCustomData(0, "")
        FormJctObj.SetInternalToCustomJct(ComponentData.CustomJctObj(CustomIndex))
        FormJctObj.CustomName = ComponentData.CustomJctObj(CustomIndex).CustomName
        TransferOptimizationData()
        TransferTransientData()
        ComponentData.CustomJctObj(CustomIndex).UnloadCustomData()
        Load_ThreeWayValveData()
        LoadFlag = False

        ' When HighlightOn is -1, the highlight is toggled twice after the reload.
        If HighlightOn = -1 Then
            ToggleHighlightTwice()
        End If
    End Sub

#End Region

#Region "Sizing Stuff"

    ''' <summary>
    ''' Shows the cost summary as a modal dialog owned by this form, and disposes it as soon as it
    ''' closes.
    ''' </summary>
    Private Sub BTN_SizingSummary_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_SizingSummary.Click
        Dim frmSummary As New CostSummary_Form
        frmSummary.ShowDialog(Me)
        frmSummary.Dispose()
    End Sub

#End Region

#Region "Transient Stuff"

    ''' <summary>
    ''' The tab icon reflects whether the first transient grid holds time-varying data. A one-group
    ''' data set is built from that grid, with X in the preferred time unit and Y unitless, and
    ''' YDataVaries decides the answer. Image 1 is shown only then, and -1 clears the icon. The None
    ''' option skips the check, and the second transient grid is never examined.
    ''' </summary>
    Private Sub CheckTransientOnTab()
        Dim TransientExists As Boolean
        Dim DataSet As RawDataSet

        With TAB_Transient
            If Not OPT_ApplyTransient_None.Checked Then
                DataSet = New RawDataSet
                With DataSet
                    .ResetNumYGroups(1)
                    .XUnits = ComponentData.ParameterData.PreferredUnits(24)
                    .YUnits(1) = "None"
                    .TransferDataFromGrid(GRD_TransientData_FirstTransient, 1, 1, 1, 0)
                    TransientExists = .YDataVaries(1)
                End With
                DataSet = Nothing
            Else
                TransientExists = False
            End If

            .Text = Trim(TAB_Transient.Text)
            If TransientExists Then
                .ImageIndex = 1
            Else
                .ImageIndex = -1
            End If
        End With
    End Sub

    Private Sub LoadTransientGridHeaders()
        Dim RowLoop As Integer
        Dim GridLoop As Integer = 0
        Dim Grd As C1FlexGridClassic = Nothing

        ' Runs twice, for the first and then the second transient grid. Each grid is cut to one
        ' data row and three columns (point number, time in the preferred unit, open percentage),
        ' and its row labels are numbered from 1.
        Do
            Select Case GridLoop
                Case 0
                    Grd = GRD_TransientData_FirstTransient
                Case 1
                    Grd = GRD_TransientData_SecondTransient
            End Select

            SetGridMaxRows(Grd, 1)
            With Grd
                .Cols = 3
                .TextMatrix(0, 0) = "Data" & vbCrLf & "Point"
                .TextMatrix(0, 1) = "Time" & vbCrLf & "(" & GetCustomDisplayUnit(24, ComponentData.ParameterData.PreferredUnits(24)) & ")"
                .TextMatrix(0, 2) = "Open Pct."
                For RowLoop = 1 To .Rows - 1
                    .TextMatrix(RowLoop, 0) = ToSTR(RowLoop)
                Next RowLoop
                .FixedAlignment(0) = AlignmentSettings.flexAlignCenterBottom
                .FixedAlignment(1) = AlignmentSettings.flexAlignCenterBottom
                .FixedAlignment(2) = AlignmentSettings.flexAlignCenterBottom
                .ColAlignment(0) = AlignmentSettings.flexAlignCenterBottom
                .ColAlignment(1) = AlignmentSettings.flexAlignRightBottom
                .ColAlignment(2) = AlignmentSettings.flexAlignRightBottom

                ' Every header load, including one from the grid Clear menu item, switches a
                ' Relative choice to Absolute and disables the Relative option.
                If OPT_AbsoluteTransient_Relative.Checked Then OPT_AbsoluteTransient_Absolute.Checked = True
                OPT_AbsoluteTransient_Relative.Enabled = False
            End With

            GridLoop += 1
        Loop While GridLoop <= 1
    End Sub

#End Region

#Region "Pipe Headers"

    Private Sub LBL_CombinedPipeHeader_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles LBL_CombinedPipeHeader.DoubleClick
        Dim PipeNum As Integer
        ' The pipe number is parsed from the combo text with RightX and CInteger. Zero means no
        ' pipe is selected, so nothing happens. Otherwise the jump index is set and the Jump
        ' button's click handler is called directly.
        PipeNum = CInteger(RightX(CMB_Pipes_Combined.Text, 1), False)
        If PipeNum = 0 Then Exit Sub
        JumpToPipeIndex = PipeIndexFromTag(PipeNum)
        BTN_Jump_Click(BTN_Jump, New System.EventArgs())
    End Sub

    Private Sub LBL_CombinedPipeHeader_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles LBL_CombinedPipeHeader.MouseDown
        If EXE_Mode Then On Error Resume Next

        Dim PipeNum As Integer
        PipeNum = CInteger(RightX(CMB_Pipes_Combined.Text, 1), False)
        ' Holding the right button shows the connected pipe's data in the shared tooltip. MouseUp
        ' hides it again.
        If PipeNum > 0 And eventArgs.Button = MouseButtons.Right Then
            globalToolTipShow(objtypesEnum.objtypePipe, PipeNum, LBL_CombinedPipeHeader, PopUpConstants.popupSelectData, False)
        End If
    End Sub

    Private Sub LBL_CombinedPipeHeader_MouseUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles LBL_CombinedPipeHeader.MouseUp
        If eventArgs.Button = MouseButtons.Right Then globalToolTip.Hide()
    End Sub

    Private Sub LBL_SplitPipe1Header_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles LBL_SplitPipe1Header.DoubleClick
        Dim PipeNum As Integer
        ' Same pattern as the combined-pipe label, using the first split pipe's combo.
        PipeNum = CInteger(RightX(CMB_Pipes_Split1.Text, 1), False)
        If PipeNum = 0 Then Exit Sub
        JumpToPipeIndex = PipeIndexFromTag(PipeNum)
        BTN_Jump_Click(BTN_Jump, New System.EventArgs())
    End Sub

    Private Sub LBL_SplitPipe1Header_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles LBL_SplitPipe1Header.MouseDown
        If EXE_Mode Then On Error Resume Next

        Dim PipeNum As Integer
        ' A right press shows the first split pipe's data, but only when a pipe number greater
        ' than zero was parsed.
        PipeNum = CInteger(RightX(CMB_Pipes_Split1.Text, 1), False)
        If PipeNum > 0 And eventArgs.Button = MouseButtons.Right Then
            globalToolTipShow(objtypesEnum.objtypePipe, PipeNum, LBL_SplitPipe1Header, PopUpConstants.popupSelectData, False)
        End If
    End Sub

    Private Sub LBL_SplitPipe1Header_MouseUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles LBL_SplitPipe1Header.MouseUp
        If eventArgs.Button = MouseButtons.Right Then globalToolTip.Hide()
    End Sub

    Private Sub LBL_SplitPipe2Header_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles LBL_SplitPipe2Header.DoubleClick
        Dim PipeNum As Integer
        ' Same pattern, using the second split pipe's combo.
        PipeNum = CInteger(RightX(CMB_Pipes_Split2.Text, 1), False)
        If PipeNum = 0 Then Exit Sub
        JumpToPipeIndex = PipeIndexFromTag(PipeNum)
        BTN_Jump_Click(BTN_Jump, New System.EventArgs())
    End Sub

    Private Sub LBL_SplitPipe2Header_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles LBL_SplitPipe2Header.MouseDown
        If EXE_Mode Then On Error Resume Next

        Dim PipeNum As Integer
        ' A right press shows the second split pipe's data. The matching MouseUp below hides it.
        PipeNum = CInteger(RightX(CMB_Pipes_Split2.Text, 1), False)
        If PipeNum > 0 And eventArgs.Button = MouseButtons.Right Then
            globalToolTipShow(objtypesEnum.objtypePipe, PipeNum, LBL_SplitPipe2Header, PopUpConstants.popupSelectData, False)
        End If
    End Sub

    Private Sub LBL_SplitPipe2Header_MouseUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles LBL_SplitPipe2Header.MouseUp
        If eventArgs.Button = MouseButtons.Right Then globalToolTip.Hide()
    End Sub

#End Region

End Class
