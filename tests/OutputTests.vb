''' <summary>The output window: results tables after a run, units and output control, copy, export and print.</summary>
Public Class OutputTests

    ''' <summary>
    ''' Resolves four folders up from the test binaries to the examples folder; models are only
    ''' copied from here, never opened in place.
    ''' </summary>
    Private Shared ReadOnly Examples As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "examples"))
    ''' <summary>
    ''' A temp folder shared by every test in the class; it holds the copied model, the export and
    ''' the PDF, and each is overwritten on the next run.
    ''' </summary>
    Private Shared ReadOnly Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "output-tests")

    ''' <summary>
    ''' xUnit makes a new instance for each test, so this reset of the gate and the column counts
    ''' runs before every test.
    ''' </summary>
    Sub New()
        StartBehindTheGate()
        ' Each test starts from the default columns.
        OutputData.NumPipeParamsUsed = 0
        OutputData.NumJctParamsUsed = 0
    End Sub

    ''' <summary>
    ''' Opens a copy of Two Tanks, sets up the output, runs the solver and shows the results as a
    ''' clean run does (the progress dialog's ViewResults, then StartSolver's ArrangeFormOutput).
    ''' </summary>
    Private Shared Sub RunTwoTanks()
        IO.Directory.CreateDirectory(Folder)
        Dim Model As String = IO.Path.Combine(Folder, "Two Tanks.fth")
        ' Overwrite is on so a copy left from an earlier run doesn't stop the test, and the run
        ' works on the copy rather than on the example.
        IO.File.Copy(IO.Path.Combine(Examples, "Two Tanks.fth"), Model, True)
        Dim ErrorText As String = ""
        ProjectPathName = Model
        ' OpenNamedBuildFile reports problems through ErrorText, so an empty text after the call
        ' means the model opened cleanly.
        OpenNamedBuildFile(False, ErrorText)
        Assert.Equal("", ErrorText)
        SetUpOutput()
        FORMSolutionProgress = New SolutionProgress_Form
        ' The order is the same as in the application: open, set up the output, run, then view and
        ' arrange the results. Skipping ViewResults would leave the tables unfilled.
        RunSolver(runsolverEnum.runsolverNewRun)
        Assert.Equal(SolverErrorEnum.NO_ERRORS, SolverError)
        ViewResults(False, True, True, -1)
        ArrangeFormOutput()
    End Sub

    ''' <summary>The grid column whose header starts with Header (line breaks as spaces); -1 when none.</summary>
    Private Shared Function Column(Grid As AFTGrid, Header As String) As Integer
        For c As Integer = 0 To Grid.Cols - 1
            ' Header cells can span lines, so both CRLF and LF become spaces before the prefix
            ' test. For example, "Vol. Flow Rate" + LF + "(gal/min)" reads "Vol. Flow Rate
            ' (gal/min)" and matches "Vol. Flow Rate". The first matching column wins.
            If Grid.TextMatrix(0, c).Replace(vbCrLf, " ").Replace(vbLf, " ").StartsWith(Header) Then Return c
        Next
        Return -1
    End Function

    ''' <summary>The units in a header's last line, "(units)".</summary>
    Private Shared Function HeaderUnits(Grid As AFTGrid, Col As Integer) As String
        Dim Text As String = Grid.TextMatrix(0, Col)
        ' For "Velocity" + LF + "(feet/sec)", the text after the last "(" is "feet/sec)", and
        ' TrimEnd drops the ")". With no "(" at all, LastIndexOf gives -1, so the whole header
        ' comes back.
        Return Text.Substring(Text.LastIndexOf("(") + 1).TrimEnd(")"c)
    End Function

    Private Shared Function Number(Text As String) As Double
        ' Commas are removed and the invariant culture is used, so "1,234.56" parses to 1234.56
        ' whatever the machine's culture.
        Return Double.Parse(Text.Replace(",", ""), Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Shared Sub AssertClose(Expected As Double, Actual As Double)
        ' The tolerance is 0.1 % of the expected value plus 0.0001 absolute, so an expected zero
        ' still has slack. For 500, anything from 499.4999 to 500.5001 passes.
        Assert.InRange(Actual, Expected - Math.Abs(Expected) * 0.001 - 0.0001, Expected + Math.Abs(Expected) * 0.001 + 0.0001)
    End Sub

    Private Shared Function PipeVolFlowCfs() As Double
        ' Mass flow divided by density gives the volume flow, in cubic feet per second. The tests
        ' multiply it by 448.8312 to get gal/min.
        Return PipeObj(1).OutputFlowPipe / PipeObj(1).rho
    End Function

    ''' <summary>
    ''' Each grid row becomes one tab-joined line, header row included. Index 0 is therefore the
    ''' header, and index 1 is the first data row.
    ''' </summary>
    Private Shared Function GridLines(Grid As AFTGrid) As List(Of String)
        Dim Lines As New List(Of String)
        For r As Integer = 0 To Grid.Rows - 1
            Dim Cells As New List(Of String)
            For c As Integer = 0 To Grid.Cols - 1
                Cells.Add(Grid.TextMatrix(r, c))
            Next
            Lines.Add(String.Join(vbTab, Cells))
        Next
        Return Lines
    End Function

    <Fact>
    Public Sub AfterARun_TheTablesHoldTheSolvedValuesInTheShownUnits()
        RunTwoTanks()
        Assert.True(CBool(OutputData.IsThereOutput))
        Assert.False(FORMOutput.LBL_Directions.Visible)
        Assert.Contains(FORMOutput.LST_GeneralOutput.Items.Cast(Of Object).Select(Function(o) CStr(o)), Function(L) L.EndsWith("Two Tanks.fth"))

        Dim Pipes As AFTGrid = FORMOutput.GRD_PipeOutput
        ' One header row plus the single pipe.
        Assert.Equal(2, Pipes.Rows)
        Assert.Equal("Connecting Pipe", Pipes.TextMatrix(1, Column(Pipes, "Name")))
        Dim Flow As Integer = Column(Pipes, "Vol. Flow Rate")
        Assert.Equal("gal/min", HeaderUnits(Pipes, Flow))
        AssertClose(PipeVolFlowCfs() * 448.8312, Number(Pipes.TextMatrix(1, Flow)))
        Dim Velocity As Integer = Column(Pipes, "Velocity")
        Assert.Equal("feet/sec", HeaderUnits(Pipes, Velocity))
        AssertClose(PipeVolFlowCfs() / PipeObj(1).Area(diaChangeEnum.diaSolverReduced), Number(Pipes.TextMatrix(1, Velocity)))

        Dim Jcts As AFTGrid = FORMOutput.GRDLST_JunctionOutput(0)
        ' One header row plus the two tanks, in the order the name check below relies on.
        Assert.Equal(3, Jcts.Rows)
        Assert.Equal("Lower Tank", Jcts.TextMatrix(2, Column(Jcts, "Name")))
        ' With one pipe in series, the mass flow through the first junction equals the pipe's
        ' solved mass flow.
        AssertClose(PipeObj(1).OutputFlowPipe, Number(Jcts.TextMatrix(1, Column(Jcts, "Mass Flow Rate Thru Jct"))))

        ' Reservoir summary: what flows out of the upper tank flows into the lower one.
        Dim Tanks As AFTGrid = FORMOutput.GRDLST_Summary(Output_Form.SummaryGridEnum.grdSummaryTank)
        Dim NetFlow As Integer = Column(Tanks, "Net Vol. Flow")
        AssertClose(-PipeVolFlowCfs() * 448.8312, Number(Tanks.TextMatrix(1, NetFlow)))
        AssertClose(PipeVolFlowCfs() * 448.8312, Number(Tanks.TextMatrix(2, NetFlow)))
        Assert.Equal("100.00", Tanks.TextMatrix(1, Column(Tanks, "Liq. Elevation")))
    End Sub

    ''' <summary>Output Control as the user works it: picks the table and a parameter, then its units or Show.</summary>
    Private Shared Sub WithOutputControl(Table As Integer, Parameter As String, Change As Action(Of OutputControl_Form))
        Using Dialog As New OutputControl_Form
            Dialog.CMB_Table.SelectedIndex = Table
            ' FindIndex gives -1 when no item has that name, which leaves no parameter selected,
            ' so the name must match the list exactly.
            Dialog.LST_Params.SelectedIndex = Dialog.LST_Params.AFTList.Cast(Of AFTListItem).ToList().FindIndex(Function(I) I.Name = Parameter)
            Change(Dialog)
            ' The dialog's choices are written to OutputData before it is disposed. The tables are
            ' rebuilt only afterwards, by RefreshOutputTables.
            Dialog.ApplyToOutputData()
        End Using
        RefreshOutputTables()
    End Sub

    <Fact>
    Public Sub OutputControl_AUnitChangeConvertsTheShownValues_AndAParameterSwitchedOffIsNotShown()
        RunTwoTanks()
        Dim Pipes As AFTGrid = FORMOutput.GRD_PipeOutput
        ' The tab page count is taken now so the test can show that a unit change neither adds nor
        ' removes pages.
        Dim PagesBefore As Integer = FORMOutput.TAB_PipeOutput.TabPages.Count + FORMOutput.TAB_GeneralOutput.TabPages.Count
        ' The cell text is kept before the change, because the refresh overwrites the cell.
        Dim GpmText As String = Pipes.TextMatrix(1, Column(Pipes, "Vol. Flow Rate"))

        WithOutputControl(0, "Volumetric Flow Rate", Sub(D) D.CMB_Units.SelectedItem = "ft3/sec")
        Dim Flow As Integer = Column(Pipes, "Vol. Flow Rate")
        Assert.Equal("ft3/sec", HeaderUnits(Pipes, Flow))
        AssertClose(Number(GpmText) / 448.8312, Number(Pipes.TextMatrix(1, Flow)))
        Assert.Equal(PagesBefore, FORMOutput.TAB_PipeOutput.TabPages.Count + FORMOutput.TAB_GeneralOutput.TabPages.Count)

        ' Gauge units take the ambient pressure (1 atm) off the solved absolute value.
        Dim PsiaText As String = Pipes.TextMatrix(1, Column(Pipes, "P Static In"))
        WithOutputControl(0, "Pressure Static Inlet", Sub(D) D.CMB_Units.SelectedItem = "psig")
        AssertClose(Number(PsiaText) - 14.696, Number(Pipes.TextMatrix(1, Column(Pipes, "P Static In"))))

        Assert.True(Column(Pipes, "Velocity") > 0)
        WithOutputControl(0, "Velocity", Sub(D) D.CHK_Show.Checked = False)
        Assert.Equal(-1, Column(Pipes, "Velocity"))
        ' Some slots of PipeOutputParams can be Nothing, hence the null check. A parameter that is
        ' switched off must report 0 from IsPipeOutputParameterUsed.
        Assert.Equal(0, IsPipeOutputParameterUsed(PipeOutputParams.First(Function(P) P IsNot Nothing AndAlso P.OutputCtrlName = "Velocity").ID))
        Assert.Equal("Connecting Pipe", Pipes.TextMatrix(1, Column(Pipes, "Name")))
    End Sub

    <Fact>
    Public Sub OutputControl_OK_LeavesTheGeneralListShownFillingItsPage()
        RunTwoTanks()
        ' The form is shown so the controls get a real layout and their screen bounds mean
        ' something.
        FORMOutput.Show()
        ' The General page is the one shown, before and after.
        FORMOutput.TAB_GeneralOutput.SelectedIndex = 0
        WithOutputControl(0, "Volumetric Flow Rate", Sub(D) D.CMB_Units.SelectedItem = "ft3/sec")
        Dim List As ListBox = FORMOutput.LST_GeneralOutput
        Dim Page As AFTTabPage = FORMOutput.TAB_GeneralOutput.TabPageFromKey("General")
        FORMOutput.TAB_GeneralOutput.SelectedTab = Page
        Assert.Same(Page, List.Parent)
        ' On screen the list lies where its page puts it (not left in a window no longer shown).
        Assert.True(Page.RectangleToScreen(List.Bounds).Contains(List.RectangleToScreen(List.ClientRectangle)))
        Assert.Equal(Page.ClientSize, List.Size)
        FORMOutput.Hide()
    End Sub

    <Fact>
    Public Sub NFPAReport_FillsItsPage()
        RunTwoTanks()
        ' AddGroup returns the new group's index, and pipe 1 is tagged into it so the NFPA report
        ' has a path to show.
        WkspGroups.Item(WkspGroups.AddGroup("Sprinkler Path")).AddPipeTag(1)
        OutputData.NFPAGroupName = "Sprinkler Path"
        FORMMDI.NFPAMode = NFPAmodeEnum.NFPAmodeQuickEasy
        ' Finally puts NFPAMode back, so a failed assert can't leave later tests in NFPA mode.
        Try
            ViewResults(False, True, True, -1)
            FORMOutput.Show()
            Dim Page As AFTTabPage = FORMOutput.TAB_GeneralOutput.TabPageFromKey("NFPA_Report")
            FORMOutput.TAB_GeneralOutput.SelectedTab = Page
            Assert.Same(Page, NFPASpreadSheetControl.Parent)
            Assert.Equal(Page.ClientSize, NFPASpreadSheetControl.Size)
        Finally
            FORMMDI.NFPAMode = NFPAmodeEnum.NFPAmodeNONE
            FORMOutput.Hide()
        End Try
    End Sub

    <Fact>
    Public Sub GeneralList_StaticPressureExtremesAreThePipeTablesStaticValues()
        RunTwoTanks()
        Dim Pipes As AFTGrid = FORMOutput.GRD_PipeOutput
        Dim Lines As List(Of String) = FORMOutput.LST_GeneralOutput.Items.Cast(Of Object).Select(Function(o) CStr(o)).ToList()
        ' This takes the fifth space-separated word of the one line starting with Start. Single
        ' fails if that line is missing or appears twice.
        Dim Shown As Func(Of String, String) = Function(Start) Lines.Single(Function(L) L.StartsWith(Start)).Split(" "c)(4)
        Assert.Equal(Pipes.TextMatrix(1, Column(Pipes, "P Static In")), Shown("Maximum Static Pressure"))
        Assert.Equal(Pipes.TextMatrix(1, Column(Pipes, "P Static Out")), Shown("Minimum Static Pressure"))
    End Sub

    <Fact>
    Public Sub Warnings_APipeAboveTheUserMaximumPressureLimitIsReportedWithoutHeatTransfer()
        RunTwoTanks()
        ' Constant fluid properties; the pipe's inlet, 10 ft below the upper tank's surface at
        ' 1 atm, is above 15 psia.
        SolutionData.MaxPressureLimit = 15
        SolutionData.MaxMinPressureLimitUnits = "psia"
        ' SetupTPLimits comes after the limit and its units are set, so the new 15 psia limit
        ' takes effect before the results are viewed again.
        SetupTPLimits()
        ' The archive is cleared so only the messages from the following ViewResults are checked.
        MessageManager.Clear()
        ViewResults(False, True, True, -1)
        ' Archive lines begin with the message type's number and a tab, so the prefix picks out
        ' the pressure-limit warning.
        Assert.Contains(MessageManager.GetArchiveLines(), Function(L) L.StartsWith(CInt(MessageMgr.messageTypeEnum.PipePresAtOrAboveUserMaxPres) & vbTab))
    End Sub

    <Fact>
    Public Sub CopyOfASelectionDraggedUpward_GivesTheTablesText()
        RunTwoTanks()
        FORMOutput.Show()
        Dim Jcts As AFTGrid = FORMOutput.GRDLST_JunctionOutput(0)
        FORMOutput.TAB_JunctionOutput.SelectedTab = FORMOutput.TAB_JunctionOutput.TabPageFromKey("All_Junction_Table")
        FORMOutput.ActiveControl = Jcts
        ' Dragged from the second junction's third column up and left to the first junction's name:
        ' every junction row is selected, so the headers (on one line each) come first.
        Jcts.Row = 2
        Jcts.Col = 3
        Jcts.RowSel = 1
        Jcts.ColSel = 1
        Clipboard.Clear()
        OutputEditCopy()
        Dim Expected As New Text.StringBuilder
        For r As Integer = 0 To 2
            Dim Cells As New List(Of String)
            For c As Integer = 1 To 3
                ' Header cells are flattened the same way Column flattens them; data cells are
                ' taken as shown.
                Cells.Add(If(r = 0, Jcts.TextMatrix(r, c).Replace(vbCrLf, " ").Replace(vbLf, " "), Jcts.TextMatrix(r, c)))
            Next
            ' Every row ends with vbNewLine, the last one included.
            Expected.Append(String.Join(vbTab, Cells) & vbNewLine)
        Next
        Assert.Equal(Expected.ToString(), Clipboard.GetText())
        FORMOutput.Hide()
    End Sub

    <Fact>
    Public Sub ExportAndPrint_WriteTheTablesText()
        RunTwoTanks()
        ' The output window is marked active so the export and print act on its tables.
        FORMMDI.PrimaryWindowActive = PrimaryWindowEnum.OUTPUT_WINDOW
        FORMOutput.Show()
        FORMOutput.SetupPrintFormatting()
        Dim Exported As String = IO.Path.Combine(Folder, "export.txt")
        ExportOutput(Exported, vbTab, "")
        Dim Lines() As String = IO.File.ReadAllLines(Exported)
        Dim Pipes As AFTGrid = FORMOutput.GRD_PipeOutput
        ' The export is expected to hold numbers without thousands separators, so commas are
        ' removed from the grid row before comparing.
        Dim PipeRow As String = GridLines(Pipes)(1).Replace(",", "")
        Assert.Contains(PipeRow, Lines)
        Assert.Contains(GridLines(FORMOutput.GRDLST_JunctionOutput(0))(2).Replace(",", ""), Lines)

        Dim Pdf As String = IO.Path.Combine(Folder, "print.pdf")
        SaveOutputPDFFile(Pdf)
        ' Code page 28591 (ISO-8859-1) maps each byte to one character, so the binary parts of the
        ' PDF read without decoding errors.
        Dim PdfText As String = IO.File.ReadAllText(Pdf, Text.Encoding.GetEncoding(28591))
        Assert.StartsWith("%PDF-1.4", PdfText)
        ' A PDF shows text as a string in parentheses followed by Tj. The row's tabs are expected
        ' to appear as two spaces each.
        Assert.Contains("(" & PipeRow.Replace(vbTab, "  ") & ") Tj", PdfText)
        FORMOutput.Hide()
    End Sub

End Class
