''' <summary>The cost report of a run and sizing by cost, from a cost database file.</summary>
Public Class CostTests

    Private Shared ReadOnly Data As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "data"))
    Private Folder As String

    Sub New()
        StartBehindTheGate()
        SetUpOutput()
        FORMSolutionProgress = New SolutionProgress_Form
        FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady
        FORMMDI.gscAccess = gscAccessEnum.gscAccessUnavailable
        XTSEnabled = False
        Folder = IO.Path.Combine(IO.Path.GetTempPath(), "cost-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(Folder)
    End Sub

    ''' <summary>Copies a test model to the test's folder (the solver writes its results file beside it) and opens it.</summary>
    Private Sub OpenCopy(Name As String)
        ProjectPathName = IO.Path.Combine(Folder, Name)
        IO.File.Copy(IO.Path.Combine(Data, Name), ProjectPathName)
        Dim ErrorText As String = ""
        OpenNamedBuildFile(False, ErrorText)
        Assert.Equal("", ErrorText)
    End Sub

    ''' <summary>Writes a cost database with the records given (after the header Database > Create Cost Database writes) and connects it.</summary>
    Private Sub ConnectCostDatabase(ParamArray Records() As String)
        Dim FileName As String = IO.Path.Combine(Folder, "Costs.txt")
        IO.File.WriteAllLines(FileName, {"Cost Database,Test costs"}.Concat(Records))
        DatabaseObj = {Nothing, New Database_Cls With {.FileName = FileName}}
        NumDatabases = 1
    End Sub

    Private Shared Sub ResetCosts()
        CostSettings = New CostSettings_Cls
        DatabaseObj = {Nothing}
        NumDatabases = 0
    End Sub

    <Fact>
    Public Sub CostReport_PipeLengthTimesTheDatabaseCostsInTheOutputWindow()
        ' Three Tanks: Pipe 1 is 200 ft of Steel 6 at 30 + 12 $/ft: 6000 and 2400 $; Pipe 2 is
        ' 300 ft (91.44 m) of PVC 6 at 50 + 20 $/m: 4572 and 1828.8 $; Pipe 3 is not in the cost
        ' report. Total 14800.8 $. Flow volume 500 ft * 0.19635 ft2 = 98.17 ft3, inner surface
        ' 500 ft * pi * 0.5 ft = 785.4 ft2.
        OpenCopy("Three Tanks.fth")
        ConnectCostDatabase("PIPE,Steel,6,30,12,US Dollars,feet", "PIPE,PVC,6,50,20,US Dollars,meters")
        PipeObj(1).Material = "Steel" : PipeObj(1).Size = "6" : PipeObj(1).OptimizeFlag = 2
        PipeObj(2).Material = "PVC" : PipeObj(2).Size = "6" : PipeObj(2).OptimizeFlag = 2
        CostSettings.CostLevel = optlevelEnum.optlevelCostReportOnly
        Try
            Using Dialogs As New DialogWatcher
                RunSolver(runsolverEnum.runsolverNewRun)
                Assert.Empty(Dialogs.Shown)
            End Using
            Assert.Equal(0, CInt(SolverError))
            ViewResults(False, True, True, -1)
            Dim Grid As AFTGrid = FORMOutput.GRD_CostReport
            Dim Cell = Function(Row As Integer, Header As String) Grid.TextMatrix(Row, Enumerable.Range(1, Grid.Cols - 1).First(Function(c) Grid.TextMatrix(0, c) = Header))
            Assert.Equal(4, Grid.Rows)
            Assert.Equal({"P1", "P2", "Total"}, {Grid.TextMatrix(1, 0), Grid.TextMatrix(2, 0), Grid.TextMatrix(3, 0)})
            Assert.Equal({"6,000", "2,400"}, {Cell(1, "Material"), Cell(1, "Installation")})
            Assert.Equal({"4,572", "1,829"}, {Cell(2, "Material"), Cell(2, "Installation")})
            Assert.Equal("14,801", Cell(3, "Total Cost"))
            Assert.Equal({"98", "785"}, {Cell(3, "Flow Volume"), Cell(3, "Total Inner Surface Area")})
        Finally
            ResetCosts()
        End Try
    End Sub

    <Fact>
    Public Sub CostReport_APipeWithoutCostsStopsTheRun()
        OpenCopy("Three Tanks.fth")
        ConnectCostDatabase("PIPE,Steel,6,30,12,US Dollars,feet")
        PipeObj(1).Material = "Copper" : PipeObj(1).Size = "6" : PipeObj(1).OptimizeFlag = 2
        CostSettings.CostLevel = optlevelEnum.optlevelCostReportOnly
        Try
            Using Dialogs As New DialogWatcher
                RunSolver(runsolverEnum.runsolverNewRun)
                Assert.Contains(Dialogs.Shown, Function(Text) Text.Contains("Some pipe costs have not been specified."))
            End Using
            Assert.Equal(SolverErrorEnum.PIPE_COSTS_NOT_ALL_DEFINED, SolverError)
            Assert.Contains("No cost database has Copper size 6 (Pipe 1)", FORMSolutionProgress.LST_Message.Items.Cast(Of String))
        Finally
            ResetCosts()
        End Try
    End Sub

    <Fact>
    Public Sub Sizing_PicksTheCheapestPipeSizeUnderTheVelocityMaximum()
        ' Pipe 1 carries 1000 gal/min: 8 in 6.38, 4 in 25.53, 6 in 11.35, 5 in 16.34 ft/s. Under
        ' 15 ft/s the 6 and 8 in sizes remain; over 100 ft the 6 in costs 100 * (20 + 10) = 3000 $,
        ' the 8 in 100 * (25 + 10) = 3500 $, so the 6 in is chosen (the 8 in is the first size
        ' tried that meets the maximum).
        OpenCopy("Valve Line.fth")
        ConnectCostDatabase("PIPE,Steel,4,12,6,US Dollars,feet", "PIPE,Steel,5,15,8,US Dollars,feet",
                            "PIPE,Steel,6,20,10,US Dollars,feet", "PIPE,Steel,8,25,10,US Dollars,feet")
        ModesTests.SizePipe1(New PipeSizeRange_Cls With {.Name = "Steel range", .Material = "Steel"})
        OptimizationData.ObjectiveCategory = optobjCategoryEnum.optobjCatMonetary
        OptimizationData.ObjectiveCostType = {optobjCostTypeEnum.optobjCostTypeNone, optobjCostTypeEnum.optobjCostTypeMaterial, optobjCostTypeEnum.optobjCostTypeInstallation}
        OptimizationData.NumObjectiveCostTypes = 2
        Try
            Using Dialogs As New DialogWatcher
                RunSolver(runsolverEnum.runsolverNewRun)
                Assert.Empty(Dialogs.Shown)
            End Using
            Assert.Equal(0, CInt(SolverError))
            Assert.Equal(6.0F, PipeObj(1).Diameter, 4)
            Assert.Equal(3000.0, CalcInitalCostOnly(), 1)
            Assert.Equal(3000.0F, PipeObj(1).CostTypeAmount(0), 1)
        Finally
            ModesTests.EndSizing()
            ResetCosts()
        End Try
    End Sub

End Class
