''' <summary>
''' The main window: an MDI parent that carries the menu bar of FORMMenus, a toolbar, a status bar
''' and the workspace window.
''' </summary>
Partial Friend Class MDI_Form

    Private Sub MDI_Form_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Me.Text = AppNameVer

        If FORMMenus Is Nothing Then FORMMenus = New Menus_Form
        If FORMWorkspace Is Nothing Then FORMWorkspace = New Workspace_Form

        ' The menu bar is held by the (never shown) menu form and moved here. Added last, it docks
        ' above the toolbar.
        Me.MainMenuStrip = FORMMenus.MNU_Main
        Me.Controls.Add(FORMMenus.MNU_Main)

        ' The program starts with an empty model unless one was read before the window opened.
        If SystemData.NumberOfProjectFluids = 0 Then ClearModelData()

        FORMWorkspace.MdiParent = Me
        FORMWorkspace.WindowState = FormWindowState.Maximized
        FORMWorkspace.Show()
        FORMWorkspace.FillObjectList()
    End Sub

    ''' <summary>The kind of run the model is set up for.</summary>
    Friend AnalysisType As analysisTypeEnum = analysisTypeEnum.analysisTypeSteady
    ''' <summary>The slurry module in use; settling slurry needs the SSL module (SSLEnabled).</summary>
    Friend SlurryModulesAccess As slurrymodulesAccessEnum = slurrymodulesAccessEnum.slurrymodulesDisable

    ''' <summary>
    ''' Starts an empty model: no project file, no pipes or junctions, default system data, an
    ''' empty workspace, and no results (the output window and the windows built from it are
    ''' cleared and closed). The workspace is maximized again, as in MNU_FileOpen: showing one
    ''' of those windows over it had left it a small title bar.
    ''' </summary>
    Public Sub MNU_FileNew()
        ProjectName = "Untitled"
        ProjectPathName = ""
        ClearModelData()
        ClearOutputWindows(True, True, False, False, False)
        FORMWorkspace.DiagramWS.AFTClear()
        FORMWorkspace.FillObjectList()
        FORMWorkspace.WindowState = FormWindowState.Maximized
        Me.Text = AppNameVer
    End Sub

    ''' <summary>
    ''' Asks for a model file (CMDialogOpen, no name offered) and opens it, clearing the former model's results. A
    ''' file that cannot be read is reported and leaves an empty, untitled model.
    ''' </summary>
    Public Sub MNU_FileOpen()
        CMDialogOpen.FileName = ""
        If CMDialogOpen.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
        ProjectPathName = CMDialogOpen.FileName
        ClearOutputWindows(True, True, False, False, False)
        Cursor.Current = Cursors.WaitCursor
        If Not OpenNamedBuildFile() Then
            ProjectName = "Untitled"
            ProjectPathName = ""
        End If
        Cursor.Current = Cursors.Default
        FORMWorkspace.DiagramWS.AFTClear()
        FORMWorkspace.FillObjectList()
        FORMWorkspace.WindowState = FormWindowState.Maximized
        Me.Text = If(ProjectPathName.Length = 0, AppNameVer, AppNameVer & " - " & ProjectName)
    End Sub

    ''' <summary>Saves the model to its file; an untitled model is saved as a new file (MNU_FileSaveAs).</summary>
    Public Sub MNU_FileSave()
        If ProjectPathName.Length = 0 Then
            MNU_FileSaveAs()
        ElseIf SaveBuildFile(0, 0, False, False, True, Nothing) Then
            displayStatus("Saved " & ProjectPathName)
        End If
    End Sub

    ''' <summary>Asks for a file name (CMDialogSave) and saves the model there; the model then goes by that name.</summary>
    Public Sub MNU_FileSaveAs()
        CMDialogSave.FileName = If(ProjectPathName.Length = 0, "", ProjectName)
        If CMDialogSave.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
        If SaveBuildFile(0, 0, False, False, True, CMDialogSave.FileName) Then
            Me.Text = AppNameVer & " - " & ProjectName
            displayStatus("Saved " & ProjectPathName)
        End If
    End Sub

    ''' <summary>
    ''' Shows the text in the status bar at once, so it is seen while a long task keeps the
    ''' message loop busy.
    ''' </summary>
    Friend Sub displayStatus(ByVal StatusText As String)
        STS_Status.Text = StatusText
        STS_Main.Refresh()
    End Sub

    ''' <summary>
    ''' Done flags of the model checklist items, 1 to 3: 1 analysis type chosen, 2 fluid
    ''' properties defined (Fluid_Mod.IsFluidAllDefined), 3 all pipes and junctions defined
    ''' (ComponentData.AutoDefineAll). Index 0 is not used.
    ''' </summary>
    Friend ChecklistItemDone() As Boolean = {False, True, False, False}

    ''' <summary>Goal seek and control for the run (RunSolver forces Unavailable without the GSC module).</summary>
    Friend gscAccess As gscAccessEnum = gscAccessEnum.gscAccessUnavailable
    ''' <summary>Pump station (PFA) features.</summary>
    Friend pfaAccess As pfaAccessEnum = pfaAccessEnum.pfaAccessUnavailable
    ''' <summary>NFPA fire-protection mode (from GeneralPref.NFPAAccessMode).</summary>
    Friend NFPAMode As NFPAmodeEnum = NFPAmodeEnum.NFPAmodeNONE
    ''' <summary>Whether junction windows show the full cost data (0: they do not).</summary>
    Friend costcalcMode As costcalcmodeEnum
    ''' <summary>Automated sizing mode: 0 none, APSsizingMode (1) APS sizing, higher ANS sizing.</summary>
    Friend APS_ANS_SizingMode As Integer
    ''' <summary>The primary window in front (set when a window is switched to).</summary>
    Friend PrimaryWindowActive As PrimaryWindowEnum = PrimaryWindowEnum.WORKSPACE_WINDOW

    ''' <summary>True when the model has pipes and junctions to map and run.</summary>
    Friend ReadOnly Property ModelReady As Boolean
        Get
            Return MaxPipeIndex > 0 AndAlso MaxJctIndex > 0
        End Get
    End Property

    ''' <summary>Brings the window Frm to the front as a child of the main window; the workspace makes the workspace primary.</summary>
    Friend Sub SetActiveForm(ByVal Frm As System.Windows.Forms.Form)
        If Frm Is Nothing OrElse Frm.IsDisposed Then Exit Sub
        If Frm Is FORMWorkspace Then PrimaryWindowActive = PrimaryWindowEnum.WORKSPACE_WINDOW
        If Not Frm.Modal AndAlso Frm.MdiParent Is Nothing AndAlso Frm.TopLevel Then Frm.MdiParent = Me
        If Not Frm.Visible Then Frm.Show()
        Frm.Activate()
    End Sub

    ''' <summary>The content of window Frm has changed (new results): it is drawn again.</summary>
    Friend Sub ActiveContentChanged(ByVal Frm As System.Windows.Forms.Form)
        If Frm Is Nothing OrElse Frm.IsDisposed Then Exit Sub
        Frm.Refresh()
    End Sub

#Region " Recovery file "
    ' Every RecoveryMinutes the open model is saved as a copy (the model keeps its own file) in the
    ' temporary folder, so that work can be recovered after a failure. The solver stops the timer
    ' while it runs.
    Private Const RecoveryMinutes As Integer = 10
    Private WithEvents TIM_Recovery As New System.Windows.Forms.Timer

    Friend Sub StartRecoveryFileTimer()
        TIM_Recovery.Interval = RecoveryMinutes * 60000
        TIM_Recovery.Enabled = True
    End Sub

    Friend Sub StopRecoveryFileTimer()
        TIM_Recovery.Enabled = False
    End Sub

    Private Sub TIM_Recovery_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TIM_Recovery.Tick
        If Not ModelReady Then Exit Sub
        Dim Name As String = If(String.IsNullOrEmpty(ProjectName), "Untitled", ProjectName)
        SaveBuildFile(0, 0, True, True, True, IO.Path.Combine(IO.Path.GetTempPath(), Name & ".recovery"))
    End Sub
#End Region

    ''' <summary>Shows in the status bar how many warnings and design alerts the run left.</summary>
    Friend Sub DisplayAlerts()
        Dim Warnings As Integer = MessageManager.NumMessagesOfLevel(warninglevelEnum.warninglevelWarning) +
            MessageManager.NumMessagesOfLevel(warninglevelEnum.warninglevelCritical) +
            MessageManager.NumMessagesOfLevel(warninglevelEnum.warninglevelError)
        Dim Alerts As Integer = MessageManager.NumDesignAlerts
        If Warnings = 0 And Alerts = 0 Then
            displayStatus("")
        Else
            displayStatus("Warnings: " & ToSTR(Warnings) & "   Design alerts: " & ToSTR(Alerts))
        End If
    End Sub

    ''' <summary>Options > Highlight: switches the highlighting of required input in the spec windows.</summary>
    Friend Sub MNU_OptionsHighlight(ByVal Toggle As Boolean)
        If Toggle Then ParameterData.Highlight = Not ParameterData.Highlight
    End Sub

    ''' <summary>View > Extended: whether the extended (solver detail) view is on.</summary>
    Friend ViewExtended As Boolean

    Friend Sub MNU_ViewExtended(ByVal TurnOn As Boolean)
        ViewExtended = TurnOn
    End Sub

    ''' <summary>The workspace's layers (colour maps of results).</summary>
    Friend WorkspaceLayers As New WorkspaceLayerSet

    ''' <summary>The saved graphs of the model, for batch export.</summary>
    Friend GraphList As New GraphListSet

    ''' <summary>
    ''' The workspace layers. The workspace of this program is a plain object list without layers,
    ''' so no colour-map layer is ever current (0) and there is no legend or warning mark to update.
    ''' </summary>
    Friend Class WorkspaceLayerSet
        Friend CurrentColorMapLayerID As Integer

        ''' <summary>Keeps the animation layer visible when its colour map is current.</summary>
        Friend Sub AnimLayerVisibleCheck()
        End Sub

        ''' <summary>Updates the warning mark of the current colour map.</summary>
        Friend Sub UpdateColorMapWarningIcon()
        End Sub
    End Class

    ''' <summary>
    ''' The saved graphs of the model. The model file of this program holds no saved graph list,
    ''' so batch runs have no graphs to export and no multi-scenario graph (empty name).
    ''' </summary>
    Friend Class GraphListSet
        Friend BatchMultiScenarioGraphName As String = ""

        ''' <summary>Exports the saved graphs of a batch entry to the folder PathName under ProjectName.</summary>
        Friend Sub BatchExport(ByVal PathName As String, ByVal ProjectName As String)
        End Sub

        ''' <summary>Makes the multi-scenario graph named BatchMultiScenarioGraphName after a batch run.</summary>
        Friend Sub BatchMultiScenario()
        End Sub
    End Class

End Class
