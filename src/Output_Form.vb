''' <summary>
''' The output window (FORMOutput): three areas one above the other, each a tab control whose
''' pages the solver builds after a run: general (general text, warnings, design alerts,
''' standards and the summaries), pipes and junctions. The grids, lists and trees the pages show
''' are members here; a strip at the top steps through the time steps of a transient run.
''' </summary>
Partial Friend Class Output_Form
    Inherits Form

    ''' <summary>The summary grids (GRDLST_Summary) by table.</summary>
    Friend Enum SummaryGridEnum
        summarygridPump = 1
        summarygridPumpTrans = 2
        summarygridValve = 3
        summarygridValveTrans = 4
        summarygridHex = 5
        summarygridHexTrans = 6
        summarygridTank = 7
        grdSummaryTank = 7
        summarygridTankTrans = 8
        summarygridJctDeltas = 9
        summarygridSolutionBalance = 10
    End Enum

    ''' <summary>The summary grid kinds, as the summary builders name them (same numbers as SummaryGridEnum).</summary>
    Friend Enum SummaryTypeEnum
        SolutionBalance = 10
    End Enum

    ''' <summary>The transient summary grids, as the report builders name them (same numbers as SummaryGridEnum).</summary>
    Friend Enum rptGridTypeEnum
        rptOtherTransient = 2
    End Enum

    ''' <summary>A grid of the general area's summary pages (pumps, valves, heat exchangers, tanks, deltas, balance).</summary>
    Friend Class SummaryGrid
        Inherits AFTGrid
    End Class

    ' Grids of the pipe area.
    Friend WithEvents GRD_PipeOutput As New AFTGrid
    Friend WithEvents GRD_PipeInternal As New AFTGrid
    Friend WithEvents GRD_PipeComposition As New AFTGrid
    Friend WithEvents GRD_PipeConstraints As New AFTGrid
    Friend WithEvents GRD_PipeOptOutput As New AFTGrid
    Friend WithEvents GRD_PipeDBSource As New AFTGrid
    Friend WithEvents GRD_PipeHeatTransfer As New AFTGrid
    Friend WithEvents GRD_PipeSlurry As New AFTGrid
    Friend WithEvents GRD_PipeSlurryTransient As New AFTGrid
    Friend WithEvents GRD_TransientPipeOutput As New AFTGrid
    Friend WithEvents GRD_TransientPipeMaxMin As New AFTGrid
    Friend WithEvents GRD_ForceSummary As New AFTGrid
    ' Grids of the junction area.
    Friend WithEvents GRD_JunctionLoss As New AFTGrid
    Friend WithEvents GRD_JctComposition As New AFTGrid
    Friend WithEvents GRD_JunctionDBSource As New AFTGrid
    Friend WithEvents GRD_JunctionTransient As New AFTGrid
    ' Grids of the general area.
    Friend WithEvents GRD_CostReport As New AFTGrid
    Friend WithEvents GRD_GSCVariables As New AFTGrid
    Friend WithEvents GRD_GSCGoals As New AFTGrid

    ''' <summary>The junction grids: 0 all junctions, otherwise the junction type code (1-29).</summary>
    Friend GRDLST_JunctionOutput As New List(Of AFTGrid)
    ''' <summary>The design requirement grids of the junction area, by junction type code (0 all other junctions).</summary>
    Friend GRDLST_JunctionConstraints As New List(Of AFTGrid)
    ''' <summary>The summary grids, by SummaryGridEnum (element 0 unused).</summary>
    Friend GRDLST_Summary(10) As SummaryGrid

    ' Lists and trees of the general area.
    Friend LST_GeneralOutput As New ListBox
    Friend LST_SonicChoking As New ListBox
    Friend LST_PFA As New ListBox
    Friend LST_Standards As New ListBox
    Friend LST_EventMessagesByJct As New ListBox
    Friend LST_EventMessagesByTime As New ListBox
    Friend TREE_Warnings As New DevExpress.XtraTreeList.TreeList
    Friend TREE_DesignAlerts As New DevExpress.XtraTreeList.TreeList
    Friend TREE_EventsByJunction As New DevExpress.XtraTreeList.TreeList
    Friend TREE_EventsByTime As New DevExpress.XtraTreeList.TreeList

    ' The three areas (P1 general, P2 pipes, P3 junctions) with the splitters between them.
    Friend pnlTabs As New Panel
    Friend P1 As New Panel
    Friend P2 As New Panel
    Friend P3 As New Panel
    Friend s1 As New Splitter
    Friend s2 As New Splitter
    Friend TAB_GeneralOutput As New AFTTab
    Friend TAB_PipeOutput As New AFTTab
    Friend TAB_JunctionOutput As New AFTTab
    Friend LBL_Directions As New Label

    ' The time step strip of a transient run, and the time slider of the pipe transient table.
    Friend PIC_TimeStep As New Panel
    Friend LBL_TimeStep As New Label
    Friend WithEvents SLD_TimeStep As New TrackBar
    Friend WithEvents BTN_TimeStep_ToBeginning As New Button
    Friend WithEvents BTN_TimeStep_BackOne As New Button
    Friend WithEvents BTN_TimeStep_ForwardOne As New Button
    Friend WithEvents BTN_TimeStep_ToEnd As New Button
    Friend pnlPipeTimeSlider As New Panel
    Friend WithEvents SLD_TransientGrid As New TrackBar
    Friend WithEvents BTN_TransientGrid_ToBeginning As New Button
    Friend WithEvents BTN_TransientGrid_BackOne As New Button
    Friend WithEvents BTN_TransientGrid_ForwardOne As New Button
    Friend WithEvents BTN_TransientGrid_ToEnd As New Button
    ''' <summary>The window's tool strip: Output Control, Copy, Export and Print (Output_Mod).</summary>
    Friend TSP_Output As New ToolStrip
    ''' <summary>The zoom of the tables, in percent.</summary>
    Friend WithEvents tb_ZoomGlobalTrack As New TrackBar

    ''' <summary>The sections a printout or export of this window offers (SetupPrintFormatting).</summary>
    Friend PrintFormat As PrintFormatProps
    ''' <summary>The highest message level of the run (warninglevelEnum), for the Warnings tab icon.</summary>
    Friend WarningLevel As Integer
    ''' <summary>True while ViewResults fills the window; requests made meanwhile wait in ViewResultsQueue.</summary>
    Friend LoadingResults As Boolean
    ''' <summary>ViewResults calls (FromArchiveData, CallFromRun, SetupOutput, TimeStep) asked for while results were loading.</summary>
    Friend ViewResultsQueue As New Queue(Of Tuple(Of Boolean, Boolean, Boolean, Integer))
    ''' <summary>A goal seek and control warning was raised for the run.</summary>
    Friend GSCWarning As Boolean

    ' The Tag of each grid, which says what table it holds.
    Friend ReadOnly GridTagPipe As String = "Pipe"
    Friend ReadOnly GridTagPipeTransient As String = "PipeTransient"
    Friend ReadOnly GridTagPipeOptimization As String = "PipeOptimization"
    Friend ReadOnly GridTagPipeSlurryTransient As String = "PipeSlurryTransient"
    Friend ReadOnly GridTagPipeSlurry As String = "PipeSlurry"
    Friend ReadOnly GridTagPipeHeatTransfer As String = "PipeHeatTransfer"
    Friend ReadOnly GridTagJct As String = "Jct"
    Friend ReadOnly GridTagJctTransient As String = "JctTransient"
    ''' <summary>The Tag of the junction grid of each junction type code.</summary>
    Friend GridTag_Renamed(29) As Integer
    ''' <summary>The Tag of each summary grid and its page, by SummaryGridEnum.</summary>
    Friend GridTagSummary(10) As String

    ''' <summary>The Warnings page the icon is set on: the general area's page named "Warnings", or a spare page when there is none.</summary>
    Friend ReadOnly Property TAB_Warnings As AFTTabPage
        Get
            Dim Page As AFTTabPage = TAB_GeneralOutput.TabPageFromKey("Warnings")
            If Page Is Nothing Then
                If SpareWarningsPage Is Nothing Then SpareWarningsPage = New AFTTabPage
                Page = SpareWarningsPage
            End If
            Return Page
        End Get
    End Property
    Private SpareWarningsPage As AFTTabPage

    Private Const BaseFontSize As Single = 8.25F

    Friend Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        SuspendLayout()
        Name = "Output_Form"
        Text = "Output"
        ClientSize = New Size(900, 660)
        StartPosition = FormStartPosition.WindowsDefaultLocation

        For i As Integer = 0 To 29
            GRDLST_JunctionOutput.Add(NewGrid("GRDLST_JunctionOutput_" & CStr(i)))
            GRDLST_JunctionConstraints.Add(NewGrid("GRDLST_JunctionConstraints_" & CStr(i)))
            GridTag_Renamed(i) = i
        Next
        For i As Integer = 1 To 10
            GRDLST_Summary(i) = New SummaryGrid
            GRDLST_Summary(i).Name = "GRDLST_Summary_" & CStr(i)
            GRDLST_Summary(i).Dock = DockStyle.Fill
            GridTagSummary(i) = "Summary" & CStr(i)
        Next
        For Each Grid As AFTGrid In New AFTGrid() {GRD_PipeOutput, GRD_PipeInternal, GRD_PipeComposition, GRD_PipeConstraints,
                GRD_PipeOptOutput, GRD_PipeDBSource, GRD_PipeHeatTransfer, GRD_PipeSlurry, GRD_PipeSlurryTransient,
                GRD_TransientPipeOutput, GRD_TransientPipeMaxMin, GRD_ForceSummary, GRD_JunctionLoss, GRD_JctComposition,
                GRD_JunctionDBSource, GRD_JunctionTransient, GRD_CostReport, GRD_GSCVariables, GRD_GSCGoals}
            Grid.Dock = DockStyle.Fill
            Grid.Rows = 1
            Grid.Cols = 1
        Next
        For Each List As ListBox In New ListBox() {LST_GeneralOutput, LST_SonicChoking, LST_PFA, LST_Standards, LST_EventMessagesByJct, LST_EventMessagesByTime}
            List.Dock = DockStyle.Fill
            List.IntegralHeight = False
            List.HorizontalScrollbar = True
            List.SelectionMode = SelectionMode.MultiExtended
            List.Font = New Font("Courier New", BaseFontSize)
        Next
        For Each Tree As DevExpress.XtraTreeList.TreeList In New DevExpress.XtraTreeList.TreeList() {TREE_Warnings, TREE_DesignAlerts, TREE_EventsByJunction, TREE_EventsByTime}
            Tree.Dock = DockStyle.Fill
        Next

        ' Time step strip (shown for transient runs only).
        PIC_TimeStep.Dock = DockStyle.Top
        PIC_TimeStep.Height = 22
        PIC_TimeStep.Visible = False
        LayOutStrip(PIC_TimeStep, LBL_TimeStep, SLD_TimeStep, BTN_TimeStep_ToBeginning, BTN_TimeStep_BackOne, BTN_TimeStep_ForwardOne, BTN_TimeStep_ToEnd)

        ' Zoom of the tables.
        tb_ZoomGlobalTrack.Minimum = 50
        tb_ZoomGlobalTrack.Maximum = 200
        tb_ZoomGlobalTrack.TickFrequency = 25
        tb_ZoomGlobalTrack.SmallChange = 10
        tb_ZoomGlobalTrack.LargeChange = 25
        tb_ZoomGlobalTrack.Value = 100
        tb_ZoomGlobalTrack.AutoSize = False
        tb_ZoomGlobalTrack.Height = 22
        tb_ZoomGlobalTrack.Width = 120
        tb_ZoomGlobalTrack.Dock = DockStyle.Right

        ' The three areas.
        pnlTabs.Dock = DockStyle.Fill
        For Each Area As Panel In New Panel() {P1, P2, P3}
            Area.Height = 200
        Next
        P1.Dock = DockStyle.Top
        P2.Dock = DockStyle.Top
        P3.Dock = DockStyle.Fill
        s1.Dock = DockStyle.Top
        s2.Dock = DockStyle.Top
        s1.Height = 4
        s2.Height = 4
        TAB_GeneralOutput.Name = "TAB_GeneralOutput"
        TAB_PipeOutput.Name = "TAB_PipeOutput"
        TAB_JunctionOutput.Name = "TAB_JunctionOutput"
        TAB_GeneralOutput.Dock = DockStyle.Fill
        TAB_PipeOutput.Dock = DockStyle.Fill
        TAB_JunctionOutput.Dock = DockStyle.Fill
        P1.Controls.Add(TAB_GeneralOutput)
        P2.Controls.Add(TAB_PipeOutput)
        pnlPipeTimeSlider.Dock = DockStyle.Bottom
        pnlPipeTimeSlider.Height = 22
        pnlPipeTimeSlider.Visible = False
        LayOutStrip(pnlPipeTimeSlider, Nothing, SLD_TransientGrid, BTN_TransientGrid_ToBeginning, BTN_TransientGrid_BackOne, BTN_TransientGrid_ForwardOne, BTN_TransientGrid_ToEnd)
        P2.Controls.Add(pnlPipeTimeSlider)
        P3.Controls.Add(TAB_JunctionOutput)
        ' Docked controls are laid out from the last added, so P3 (fill) goes in first and P1 last.
        pnlTabs.Controls.Add(P3)
        pnlTabs.Controls.Add(s2)
        pnlTabs.Controls.Add(P2)
        pnlTabs.Controls.Add(s1)
        pnlTabs.Controls.Add(P1)

        LBL_Directions.Dock = DockStyle.Fill
        LBL_Directions.TextAlign = ContentAlignment.MiddleCenter
        LBL_Directions.Text = "No output is available. Run the model (Run Model on the Run menu) to see its results here."
        LBL_Directions.Visible = True

        Controls.Add(pnlTabs)
        Controls.Add(LBL_Directions)
        Controls.Add(PIC_TimeStep)
        TSP_Output.Items.Add("Output Control...", Nothing, Sub() ShowOutputControl())
        TSP_Output.Items.Add("Copy", Nothing, Sub() OutputEditCopy())
        TSP_Output.Items.Add("Export...", Nothing, Sub() ExportOutputDialog())
        TSP_Output.Items.Add("Print to PDF...", Nothing, Sub() PrintOutputDialog())
        Controls.Add(TSP_Output)
        LBL_Directions.BringToFront()
        ResumeLayout(False)
    End Sub

    Private Shared Function NewGrid(ByVal GridName As String) As AFTGrid
        Dim Grid As New AFTGrid
        Grid.Name = GridName
        Grid.Dock = DockStyle.Fill
        Grid.Rows = 1
        Grid.Cols = 1
        Return Grid
    End Function

    ''' <summary>Lays out a time strip: the four step buttons at the left, the label, then the slider filling the rest.</summary>
    Private Sub LayOutStrip(ByVal Strip As Panel, ByVal Caption As Label, ByVal Slider As TrackBar,
                            ByVal ToBeginning As Button, ByVal BackOne As Button, ByVal ForwardOne As Button, ByVal ToEnd As Button)
        Slider.AutoSize = False
        Slider.Dock = DockStyle.Fill
        Slider.TickStyle = TickStyle.None
        Slider.Minimum = 0
        Slider.Maximum = 0
        Strip.Controls.Add(Slider)
        If Caption IsNot Nothing Then
            Caption.Dock = DockStyle.Left
            Caption.Width = 180
            Caption.TextAlign = ContentAlignment.MiddleLeft
            Strip.Controls.Add(Caption)
        End If
        Dim Texts() As String = {"|<", "<", ">", ">|"}
        Dim Buttons() As Button = {ToEnd, ForwardOne, BackOne, ToBeginning}
        For i As Integer = 0 To 3
            Buttons(i).Text = Texts(3 - i)
            Buttons(i).Width = 28
            Buttons(i).Dock = DockStyle.Left
            Strip.Controls.Add(Buttons(i))
        Next
    End Sub

    ''' <summary>Shares the height among the areas shown (general, pipes, junctions) when the window is resized.</summary>
    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        Dim Shown As Integer = 0
        For Each Area As Panel In New Panel() {P1, P2, P3}
            If Area.Visible Then Shown += 1
        Next
        If Shown = 0 Then Exit Sub
        Dim Share As Integer = Math.Max(40, (pnlTabs.ClientSize.Height - s1.Height - s2.Height) \ Shown)
        P1.Height = Share
        P2.Height = Share
    End Sub

    '=== Time steps =============================================================================

    ''' <summary>The time step the tables show (the time strip's position).</summary>
    Friend ReadOnly Property CurrentStep As Integer
        Get
            Return SLD_TimeStep.Value
        End Get
    End Property

    ''' <summary>
    ''' The time of a time step (the start time plus TimeStep time steps) in the output time
    ''' units; with WithUnits the units follow the number.
    ''' </summary>
    Friend Function CurrentTimeText(ByVal TimeStep As Integer, ByVal WithUnits As Boolean) As String
        Dim Seconds As Double = TransientControl.StartTimeSeconds + TimeStep * TransientControl.TimeStepSeconds
        Dim Text As String = FormatStandard(Seconds * Convert_From_seconds(OutputData.TimeFormat), True)
        If WithUnits Then Text &= " " & GetCustomDisplayUnit(24, OutputData.TimeFormat)
        Return Text
    End Function

    ''' <summary>Sets the time strip to the time steps of the run (0 to the last) and puts it at TimeStep.</summary>
    Friend Sub SetupSlider(ByVal TimeStep As Integer)
        Dim LastStep As Integer = Math.Max(TransientControl.TotalTimeSteps, 0)
        SettingSlider = True
        SLD_TimeStep.Minimum = 0
        SLD_TimeStep.Maximum = LastStep
        SLD_TimeStep.Value = Math.Min(Math.Max(TimeStep, 0), LastStep)
        SettingSlider = False
        LBL_TimeStep.Text = "Time = " & CurrentTimeText(SLD_TimeStep.Value, True)
    End Sub
    Private SettingSlider As Boolean

    ''' <summary>Shows the tables at the time step the user moved the strip to (queued while results load).</summary>
    Private Sub SLD_TimeStep_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles SLD_TimeStep.ValueChanged
        If SettingSlider Then Exit Sub
        LBL_TimeStep.Text = "Time = " & CurrentTimeText(SLD_TimeStep.Value, True)
        If LoadingResults Then
            ViewResultsQueue.Enqueue(Tuple.Create(False, False, False, SLD_TimeStep.Value))
        Else
            ViewResults(False, False, False, SLD_TimeStep.Value)
        End If
    End Sub

    Private Sub BTN_TimeStep_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BTN_TimeStep_ToBeginning.Click, BTN_TimeStep_BackOne.Click, BTN_TimeStep_ForwardOne.Click, BTN_TimeStep_ToEnd.Click
        StepSlider(SLD_TimeStep, sender, BTN_TimeStep_ToBeginning, BTN_TimeStep_BackOne, BTN_TimeStep_ForwardOne)
    End Sub

    Private Sub BTN_TransientGrid_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BTN_TransientGrid_ToBeginning.Click, BTN_TransientGrid_BackOne.Click, BTN_TransientGrid_ForwardOne.Click, BTN_TransientGrid_ToEnd.Click
        StepSlider(SLD_TransientGrid, sender, BTN_TransientGrid_ToBeginning, BTN_TransientGrid_BackOne, BTN_TransientGrid_ForwardOne)
    End Sub

    ''' <summary>Moves a slider to its start, one back, one on or to its end, by the button pressed.</summary>
    Private Shared Sub StepSlider(ByVal Slider As TrackBar, ByVal Pressed As Object, ByVal ToBeginning As Button, ByVal BackOne As Button, ByVal ForwardOne As Button)
        If Pressed Is ToBeginning Then
            Slider.Value = Slider.Minimum
        ElseIf Pressed Is BackOne Then
            If Slider.Value > Slider.Minimum Then Slider.Value -= 1
        ElseIf Pressed Is ForwardOne Then
            If Slider.Value < Slider.Maximum Then Slider.Value += 1
        Else
            Slider.Value = Slider.Maximum
        End If
    End Sub

    '=== Zoom ===================================================================================

    ''' <summary>Sets the font of every table and list to the zoom (tb_ZoomGlobalTrack, in percent).</summary>
    Friend Sub tb_ZoomGlobalTrack_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tb_ZoomGlobalTrack.ValueChanged
        Dim Size As Single = BaseFontSize * tb_ZoomGlobalTrack.Value / 100.0F
        For Each Grid As AFTGrid In AllGrids()
            Grid.Font = New Font(Grid.Font.FontFamily, Size)
        Next
        For Each List As ListBox In New ListBox() {LST_GeneralOutput, LST_SonicChoking, LST_PFA, LST_Standards, LST_EventMessagesByJct, LST_EventMessagesByTime}
            List.Font = New Font(List.Font.FontFamily, Size)
        Next
    End Sub

    ''' <summary>Every grid of the window.</summary>
    Private Function AllGrids() As List(Of AFTGrid)
        Dim Grids As New List(Of AFTGrid) From {GRD_PipeOutput, GRD_PipeInternal, GRD_PipeComposition, GRD_PipeConstraints,
            GRD_PipeOptOutput, GRD_PipeDBSource, GRD_PipeHeatTransfer, GRD_PipeSlurry, GRD_PipeSlurryTransient,
            GRD_TransientPipeOutput, GRD_TransientPipeMaxMin, GRD_ForceSummary, GRD_JunctionLoss, GRD_JctComposition,
            GRD_JunctionDBSource, GRD_JunctionTransient, GRD_CostReport, GRD_GSCVariables, GRD_GSCGoals}
        Grids.AddRange(GRDLST_JunctionOutput)
        Grids.AddRange(GRDLST_JunctionConstraints)
        For i As Integer = 1 To GRDLST_Summary.GetUpperBound(0)
            Grids.Add(GRDLST_Summary(i))
        Next
        Return Grids
    End Function

    '=== Areas ==================================================================================

    ''' <summary>Shows the directions label (no output yet) in place of the tables, or hides it.</summary>
    Friend Sub ShowLabelDirections(ByVal Show As Boolean)
        LBL_Directions.Visible = Show
        pnlTabs.Visible = Not Show
        If Show Then LBL_Directions.BringToFront()
    End Sub

    ''' <summary>
    ''' Empties the tables of one area before the solver fills it again: 1 the general area's
    ''' lists and summaries, 2 the pipe grids and pages, 3 the junction grids.
    ''' </summary>
    Friend Sub ClearFormOutputCtrls(ByVal Area As Integer)
        ShowLabelDirections(False)
        Select Case Area
            Case 1
                LST_GeneralOutput.Items.Clear()
                LST_Standards.Items.Clear()
                For i As Integer = 1 To GRDLST_Summary.GetUpperBound(0)
                    EmptyGrid(GRDLST_Summary(i))
                Next
                EmptyGrid(GRD_CostReport)
            Case 2
                For Each Grid As AFTGrid In New AFTGrid() {GRD_PipeOutput, GRD_PipeInternal, GRD_PipeComposition, GRD_PipeConstraints,
                        GRD_PipeOptOutput, GRD_PipeDBSource, GRD_PipeHeatTransfer, GRD_PipeSlurry, GRD_PipeSlurryTransient,
                        GRD_TransientPipeOutput, GRD_TransientPipeMaxMin, GRD_ForceSummary}
                    EmptyGrid(Grid)
                Next
                ' The pipe display adds its pages again each time it sets the tables up.
                TAB_PipeOutput.TabPages.Clear()
            Case 3
                For Each Grid As AFTGrid In GRDLST_JunctionOutput
                    EmptyGrid(Grid)
                Next
                For Each Grid As AFTGrid In GRDLST_JunctionConstraints
                    EmptyGrid(Grid)
                Next
                EmptyGrid(GRD_JunctionLoss)
                EmptyGrid(GRD_JctComposition)
                EmptyGrid(GRD_JunctionDBSource)
                EmptyGrid(GRD_JunctionTransient)
        End Select
    End Sub

    Private Shared Sub EmptyGrid(ByVal Grid As AFTGrid)
        Grid.Clear()
        Grid.Rows = 1
    End Sub

    '=== Warnings and design alerts =============================================================

    ''' <summary>No warnings yet: the Warnings tab icon is cleared.</summary>
    Friend Sub ClearWarningLevel()
        WarningLevel = warninglevelEnum.warninglevelNone
    End Sub

    ''' <summary>Gives the warnings tree its one text column.</summary>
    Friend Sub SetUpWarningsTree()
        SetUpTextTree(TREE_Warnings, "Warnings")
    End Sub

    ''' <summary>Gives the design alerts tree its one text column.</summary>
    Friend Sub SetUpDesignAlertsTree()
        SetUpTextTree(TREE_DesignAlerts, "Design Alerts")
    End Sub

    ''' <summary>Gives an event message tree (by junction or by time) its one text column.</summary>
    Friend Sub SetUpEventMessageTree(ByVal Tree As DevExpress.XtraTreeList.TreeList)
        SetUpTextTree(Tree, "Event Messages")
    End Sub

    Private Shared Sub SetUpTextTree(ByVal Tree As DevExpress.XtraTreeList.TreeList, ByVal Caption As String)
        Tree.Columns.Clear()
        Tree.Columns.Add(New DevExpress.XtraTreeList.Columns.TreeListColumn With {.Caption = Caption})
    End Sub

    ''' <summary>
    ''' Lists the run's warnings (MessageManager) in the warnings tree, or "No Warnings", and
    ''' raises WarningLevel to the highest level among them.
    ''' </summary>
    Friend Sub loadWarningMessages()
        TREE_Warnings.ClearNodes()
        Dim Lines As List(Of String) = MessageManager.GetMessageLines(False)
        For Each Line As String In Lines
            TREE_Warnings.AppendNode(New Object() {Line}, Nothing)
        Next
        If Lines.Count = 0 Then TREE_Warnings.AppendNode(New Object() {LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "No Warnings")}, Nothing)
        For Level As Integer = warninglevelEnum.warninglevelError To warninglevelEnum.warninglevelInfo Step -1
            If MessageManager.NumMessagesOfLevel(CType(Level, warninglevelEnum)) > 0 Then
                If Level > WarningLevel Then WarningLevel = Level
                Exit For
            End If
        Next
        TREE_Warnings.ExpandAll()
    End Sub

    ''' <summary>Lists the run's design alerts in the design alerts tree, or a line saying there are none.</summary>
    Friend Sub loadDesingAlertMessages()
        TREE_DesignAlerts.ClearNodes()
        Dim Lines As List(Of String) = MessageManager.GetMessageLines(True)
        For Each Line As String In Lines
            TREE_DesignAlerts.AppendNode(New Object() {Line}, Nothing)
        Next
        If Lines.Count = 0 Then
            TREE_DesignAlerts.AppendNode(New Object() {LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "No Design Alerts Exist")}, Nothing)
        ElseIf WarningLevel = warninglevelEnum.warninglevelNone Then
            WarningLevel = warninglevelEnum.warninglevelDesignAlert
        End If
        TREE_DesignAlerts.ExpandAll()
    End Sub

    '=== Printing ===============================================================================

    ''' <summary>Builds (first time) and refreshes the print and export sections from the window's current tab pages.</summary>
    Friend Sub SetupPrintFormatting()
        If PrintFormat Is Nothing Then PrintFormat = New PrintFormatProps(Me)
        PrintFormat.Setup(TAB_GeneralOutput, TAB_PipeOutput, TAB_JunctionOutput, Nothing, False)
    End Sub

    '=== Start ==================================================================================

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        ShowLabelDirections(Not CBool(OutputData.IsThereOutput))
    End Sub

    Protected Overrides Sub OnResizeEnd(ByVal e As EventArgs)
        MyBase.OnResizeEnd(e)
        ArrangeFormOutput()
    End Sub

    ''' <summary>The output window is kept for the session: closing it only hides it.</summary>
    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Hide()
        End If
        MyBase.OnFormClosing(e)
    End Sub

End Class
