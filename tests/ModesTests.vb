''' <summary>The solver's add-on run modes: transient, goal seek and control, automated sizing, slurry.</summary>
Public Class ModesTests

    Private Shared ReadOnly Examples As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "examples"))

    Sub New()
        StartBehindTheGate()
        SetUpOutput()
        FORMSolutionProgress = New SolutionProgress_Form
        FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady
        FORMMDI.gscAccess = gscAccessEnum.gscAccessUnavailable
        XTSEnabled = False
        GSCManager = New GSCMgr
    End Sub

    ''' <summary>Copies an example to a temporary folder (the solver writes its results file beside the model) and opens it.</summary>
    Private Shared Sub OpenCopy(Name As String)
        Dim Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "modes-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(Folder)
        ProjectPathName = IO.Path.Combine(Folder, Name)
        IO.File.Copy(IO.Path.Combine(Examples, Name), ProjectPathName)
        Dim ErrorText As String = ""
        OpenNamedBuildFile(False, ErrorText)
        Assert.Equal("", ErrorText)
    End Sub

    ''' <summary>Makes the upper tank of Two Tanks a finite open tank: 1000 ft2, bottom at 90 ft, 20 ft high, liquid surface at 100 ft.</summary>
    Private Shared Sub MakeUpperTankFinite()
        With JctObj(1).JTank
            .TankType = TankTypeEnum.AtmosTank
            .KnownParametersInitially = 0
            .LiquidSurfaceType = 0
            .TankElevationBottom = 90 : .TankElevationBottomUnits = "feet"
            .TankHeight = 20 : .TankHeightUnits = "feet"
            .TankArea = 1000 : .TankAreaUnits = "feet2"
        End With
    End Sub

    ''' <summary>The number in row Row of the grid column whose header (lines joined by spaces) holds Header.</summary>
    Private Shared Function CellValue(Grid As AFTGrid, Row As Integer, Header As String) As Double
        Dim Col As Integer = Enumerable.Range(0, Grid.Cols).First(Function(c) Grid.TextMatrix(0, c).Replace(vbCrLf, " ").Replace(vbLf, " ").Contains(Header))
        Return Double.Parse(Grid.TextMatrix(Row, Col), Globalization.CultureInfo.InvariantCulture)
    End Function

    <Fact>
    Public Sub Transient_TankDrainsByTheFlowWrittenAtEachStep()
        OpenCopy("Two Tanks.fth")
        XTSEnabled = True
        ChooseAnalysisType(True)
        ComponentData.TransientControl.SetTimes(0, 5, 1, "seconds")
        ComponentData.TransientControl.DifferenceMethod = 1
        MakeUpperTankFinite()
        Using Dialogs As New DialogWatcher
            RunSolver(runsolverEnum.runsolverNewRun)
            Assert.Empty(Dialogs.Shown)
        End Using
        Assert.Equal(0, CInt(SolverError))

        ' Every step is read back from the results file: mass flow (pipe output 4, lbm/s) and the
        ' tank's liquid surface elevation (tank output 4, ft). Mass balance over a step of 1 s:
        ' drop = Q / (rho * A) with rho 62.4 lbm/ft3 and A 1000 ft2.
        Dim F As New TransientOutputFile
        F.OpenFile(False, ScenarioMgr.CurrentNumber, False, False)
        Assert.Equal(100.0, F.GetSingleValue(TransObjTypeEnum.TransObjTypeTank, 1, 4, , 0), 3)
        Dim Level As Double = 100
        For s As Integer = 1 To 5
            Dim Q As Double = F.GetSingleValue(TransObjTypeEnum.TransObjTypePipe, 1, 4, , s)
            Dim Drop As Double = F.GetSingleValue(TransObjTypeEnum.TransObjTypeTank, 1, 4, , s - 1) - F.GetSingleValue(TransObjTypeEnum.TransObjTypeTank, 1, 4, , s)
            Assert.True(Q > 0)
            Assert.Equal(Q * 1.0 / (62.4 * 1000), Drop, 4)
            Level -= Q * 1.0 / (62.4 * 1000)
        Next
        ' As the level falls the head and so the flow fall.
        Dim Q5 As Double = F.GetSingleValue(TransObjTypeEnum.TransObjTypePipe, 1, 4, , 5)
        Assert.True(Q5 < F.GetSingleValue(TransObjTypeEnum.TransObjTypePipe, 1, 4, , 1))
        F.CloseFile(False)

        ' The output window as the progress dialog shows it (step 0): the transient pipe table
        ' holds every step; the last step picked on the time strip shows that step's level in
        ' the tank summary and its flow in the pipe table (gal/min = lbm/s / 62.4 * 448.831).
        ViewResults(False, True, True, 0)
        Assert.Equal(7, FORMOutput.GRD_TransientPipeOutput.Rows)
        Assert.Equal(5, FORMOutput.SLD_TimeStep.Maximum)
        FORMOutput.SLD_TimeStep.Value = 5
        Assert.Equal("Time = 5 seconds", FORMOutput.LBL_TimeStep.Text)
        Assert.Equal(Level, CellValue(FORMOutput.GRDLST_Summary(Output_Form.SummaryGridEnum.summarygridTank), 1, "Liq. Elevation"), 3)
        Assert.Equal(Q5 / 62.4 * 448.831, CellValue(FORMOutput.GRD_PipeOutput, 1, "Vol. Flow"), 1)
    End Sub

    <Fact>
    Public Sub Transient_TheTanksAccumulatedFlowsAreWrittenAtEachStep()
        OpenCopy("Two Tanks.fth")
        XTSEnabled = True
        ChooseAnalysisType(True)
        ComponentData.TransientControl.SetTimes(0, 5, 1, "seconds")
        MakeUpperTankFinite()
        RunSolver(runsolverEnum.runsolverNewRun)
        ' The tank summary's accumulated volume and mass (tank outputs 11 and 12) are those of
        ' the tank junction (junction outputs 56 and 55).
        Dim F As New TransientOutputFile
        F.OpenFile(False, ScenarioMgr.CurrentNumber, False, False)
        Assert.True(F.GetSingleValue(TransObjTypeEnum.TransObjTypeJct, 1, 56, , 5) < 0)
        Assert.Equal(F.GetSingleValue(TransObjTypeEnum.TransObjTypeJct, 1, 56, , 5), F.GetSingleValue(TransObjTypeEnum.TransObjTypeTank, 1, 11, , 5), 4)
        Assert.Equal(F.GetSingleValue(TransObjTypeEnum.TransObjTypeJct, 1, 55, , 5), F.GetSingleValue(TransObjTypeEnum.TransObjTypeTank, 1, 12, , 5), 4)
        F.CloseFile(False)
    End Sub

    <Fact>
    Public Sub TransientGraph_PipeHistoryPlotsTheFlowWrittenAtEachStep()
        OpenCopy("Two Tanks.fth")
        XTSEnabled = True
        ChooseAnalysisType(True)
        ComponentData.TransientControl.SetTimes(0, 5, 1, "seconds")
        MakeUpperTankFinite()
        RunSolver(runsolverEnum.runsolverNewRun)
        ' In the graph window as the user picks it: the mass flow (lbm/sec) history of pipe 1.
        FORMGraph.GraphType = GraphTypeEnum.TransientPipe
        FORMGraph.FillChoices()
        FORMGraph.CMB_Parameter.SelectedIndex = FORMGraph.CMB_Parameter.Items.IndexOf("Mass Flow Rate")
        FORMGraph.SelectObjects(1)
        Using Dialogs As New DialogWatcher
            FORMGraph.Generate()
            Assert.Empty(Dialogs.Shown)
        End Using
        Dim F As New TransientOutputFile
        F.OpenFile(False, ScenarioMgr.CurrentNumber, False, False)
        For Each Station As AFTGraphFunctions.AFTSeries In FORMGraph.LastGraphData(0).Series      ' inlet and outlet
            Assert.Equal({0.0F, 1, 2, 3, 4, 5}, Station.XData)
            Assert.Equal(Enumerable.Range(0, 6).Select(Function(s) CSng(F.GetSingleValue(TransObjTypeEnum.TransObjTypePipe, 1, 4, , s))), Station.YData)
        Next
        Assert.Equal(2, FORMGraph.LastGraphData(0).Series.Count)
        F.CloseFile(False)
    End Sub

    <Fact>
    Public Sub Transient_WithoutTheModuleTheRunStaysSteady()
        OpenCopy("Two Tanks.fth")
        XTSEnabled = False
        Using Dialogs As New DialogWatcher
            ChooseAnalysisType(True)
            Assert.Contains("not enabled", Dialogs.Shown.Single())
        End Using
        FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS   ' as left by an earlier run
        ComponentData.TransientControl.SetTimes(0, 5, 1, "seconds")
        MakeUpperTankFinite()
        RunSolver(runsolverEnum.runsolverNewRun)
        Assert.Equal(analysisTypeEnum.analysisTypeSteady, FORMMDI.AnalysisType)
        Assert.Equal(100.0, JctObj(1).JTank.LiquidElevationFt(LiqLevelEnum.LiqLevelInitial), 3)
    End Sub

    <Fact>
    Public Sub GoalSeek_TankLevelMovedUntilThePipeFlowMeetsTheGoal()
        OpenCopy("Two Tanks.fth")
        ' The flow of a plain run at the given level (100 ft) sets the goal: two thirds of it.
        RunSolver(runsolverEnum.runsolverNewRun)
        Assert.Equal(0, CInt(SolverError))
        Dim Goal As Single = CSng(PipeObj(1).OutputFlowPipe * 2 / 3)

        GSCEnabled = True
        FORMMDI.gscAccess = gscAccessEnum.gscAccessUse
        GSCManager.AddVariable(New GSCVariable With {.Apply = True, .ObjectType = JunctionTypeEnum.jTank, .ObjectTag = 1,
            .ParameterType = solveValueEnum.solveElevation, .LowerBound = 50, .UpperBound = 150, .VariableUserUnits = "feet"})
        GSCManager.AddGoal(New GSCGoal With {.Apply = True, .ObjectType = 0, .Object1Tag = 1,
            .ParameterType = openOutputParameters.PipeMassFlow, .GoalValue = Goal, .GoalValueUnits = "lbm/sec"})
        Using Dialogs As New DialogWatcher
            RunSolver(runsolverEnum.runsolverNewRun)
            Assert.Empty(Dialogs.Shown)
        End Using
        Assert.Equal(0, CInt(SolverError))

        ' The solved flow meets the goal within its tolerance (0.1 %), and the goal's achieved
        ' value is that flow.
        Dim Achieved As Double = PipeObj(1).OutputFlowPipe
        Assert.True(Math.Abs(Achieved - Goal) <= 0.001 * Goal, "achieved " & CStr(Achieved) & " goal " & CStr(Goal))
        Assert.Equal(Achieved, GSCManager.GoalObj(1).GoalActualUser, 2)
        Assert.True(GSCManager.GoalObj(1).CheckGoalResult(""))
        ' The level the search found lies between the lower tank (50 ft) and the given level,
        ' and is the level the solver used.
        Dim Level As Single = GSCManager.VariableObj(1).VariableValueUser
        Assert.InRange(Level, 50.0F, 100.0F)
        Assert.Equal(Level, CSng(JctObj(1).JTank.LiquidElevationFt(LiqLevelEnum.LiqLevelInitial)), 3)
        GSCEnabled = False
    End Sub

    <Fact>
    Public Sub Slurry_SettlingSolidsRaiseTheGradientByTheWilsonAddieCliftTerm()
        OpenCopy("Two Tanks.fth")
        ' Settling slurry: 10 % by volume of sand (2650 kg/m3, d50 0.5 mm, d85 1 mm) in water
        ' (1000 kg/m3, 0.001 Pa-s), w50 0.3 m/s, detailed method; the pipes carry the mixture,
        ' 1165 kg/m3.
        SSLEnabled = True
        FORMMDI.SlurryModulesAccess = slurrymodulesAccessEnum.slurrymodulesSettling
        With ComponentData.SystemData
            .ViscosityData.adh = ViscosityIndexEnum.WILSON_ADDIE_CLIFT
            .SlurryCalcMethod = slurrycalcEnum.slurrycalcDetailed
            .Density = 1165 : .DensityUnits = "kg/m3"
            With .ProjectFluid(1)
                .FluidSolid = New Solid With {.d50 = 0.5, .d85 = 1, .DiameterUnits = "mm", .VoVs = 1}
                .NumSolidsAdded = 1
                .SolidVolFraction = 0.1 : .SolidMassFraction = 0.2275
                .DensityPureFluid = 1000 : .DensitySolids = 2650 : .DensityMixture = 1165
                .ViscosityPureFluid = 0.001
                .w50 = 0.3
            End With
        End With
        Try
            Using Dialogs As New DialogWatcher
                SetUpOutput()
                RunSolver(runsolverEnum.runsolverNewRun)
                Assert.Empty(Dialogs.Shown)
            End Using
            Assert.Equal(SolverErrorEnum.NO_ERRORS, SolverError)

            With PipeObj(1)
                ' The mixture velocity in m/s from the solved mass flow.
                Dim V As Double = Math.Abs(.OutputFlowPipe) / (.rho * .Area(diaChangeEnum.diaSolverReduced)) / 3.28084
                Assert.True(V > 0)
                Assert.Equal(V, .SLROutput_Vm, 4)
                ' Relative densities over water, and the solids gradient of the correlation:
                ' V50 = w50·√(8/fw)·cosh(60·d50/D), M = 1/ln(d85/d50) = 1.4427,
                ' im = fw·V²/(2gD) + 0.22·(Sm − Sf)·(V50/V)^M with Sm − Sf = 0.1·1.65.
                Dim D As Double = .IDMeters(diaChangeEnum.diaSolverReduced)
                Dim fw As Double = .SLROutput_fw
                Dim V50 As Double = 0.3 * Math.Sqrt(8 / fw) * Math.Cosh(60 * 0.0005 / D)
                Dim M As Double = 1 / Math.Log(2)
                Dim iw As Double = fw * V ^ 2 / (19.62 * D)
                Dim im As Double = iw + 0.22 * 0.165 * (V50 / V) ^ M
                Assert.Equal(1.165, .SLROutput_Sm, 4)
                Assert.Equal(V50, .SLROutput_V50, 3)
                Assert.Equal(iw, .SLROutput_if, 5)
                Assert.Equal(im, .SLROutput_im, 5)
                ' The friction factor the solver used: the mixture Darcy factor of that gradient
                ' in carrier head, fm = im·(ρf/ρm)·2gD/V².
                Dim fm As Double = im * (1000.0 / 1165.0) * 19.62 * D / V ^ 2
                Assert.Equal(fm, .SLROutput_fm, 4)

                ' The velocity of least gradient (output table, ft/s): where d(im)/dV = 0 with fw
                ' held, fw·V²/(2gD) = (M/2)·0.22·(Sm − Sf)·(V50/V)^M, so the least gradient is
                ' (1 + M/2)·0.22·(Sm − Sf)·(V50/Vmin)^M.
                Dim Vmin(1) As Double
                GetSlurryOutputVars(1, {0, 1}, Vmin, SlurryOutputEnum.cSlurryVelocity_Sm_Min, "meters/sec", 0)
                Assert.InRange(Vmin(1), 0.5, V)
                Assert.Equal((1 + M / 2) * 0.22 * 0.165 * (.SLROutput_V50 / Vmin(1)) ^ M, .SLROutput_ImMin, 4)
            End With

            ' The output window's slurry table holds the pipe's results.
            ViewResults(False, True, True, -1)
            Assert.Equal(2, FORMOutput.GRD_PipeSlurry.Rows)
            Dim Grid As AFTGrid = FORMOutput.GRD_PipeSlurry
            Dim Col As Integer = Enumerable.Range(0, Grid.Cols).First(Function(c) Grid.TextMatrix(0, c).StartsWith("Velocity"))
            Assert.Equal(PipeObj(1).SLROutput_Vm * 3.28084, Double.Parse(Grid.TextMatrix(1, Col), Globalization.CultureInfo.InvariantCulture), 2)
        Finally
            SSLEnabled = False
            ComponentData.SystemData.ViscosityData.adh = 0
        End Try
    End Sub

    <Fact>
    Public Sub Slurry_FrictionLengthOfTheMixtureCountsTheFittings()
        OpenCopy("Two Tanks.fth")
        ' A mixture gradient jm of 0.02 ft/ft over the pipe and 50 ft of fittings' equivalent length.
        ComponentData.SystemData.ProjectFluid(PipeObj(1).FluidIndex).NumSolidsAdded = 1
        PipeObj(1).EquivLengthFeet = 50
        PipeObj(1).SLROutput_jm = 0.02
        Dim Loss(1) As Double
        GetSlurryOutputVars(1, {0, 1}, Loss, SlurryOutputEnum.cSlurryFrictLen_jm, "feet", 1)
        Assert.Equal(0.02 * (PipeObj(1).LengthTotalFeet + 50), Loss(1), 4)
    End Sub

    <Fact>
    Public Sub Sizing_PicksTheSmallestPipeSizeUnderTheVelocityMaximum()
        ' Valve Line carries an assigned 1000 gal/min (2.2280 ft3/s) through Pipe 1, so its
        ' velocity is Q / A whatever its size: 8 in 6.38, 4 in 25.53, 6 in 11.35, 5 in 16.34 ft/s.
        ' Under a 15 ft/s maximum the least flow volume (L*A) is the 6 in size.
        Dim Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "modes-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(Folder)
        ProjectPathName = IO.Path.Combine(Folder, "Valve Line.fth")
        IO.File.Copy(IO.Path.Combine(Examples, "..", "tests", "data", "Valve Line.fth"), ProjectPathName)
        Dim ErrorText As String = ""
        OpenNamedBuildFile(False, ErrorText)
        Assert.Equal("", ErrorText)

        SizePipe1(New PipeSizeRange_Cls With {.Name = "Steel"})
        PipeObj(1).Diameter = 3    ' the 3 in start is no size of the range and breaks the maximum (45.4 ft/s)
        OptimizationData.ObjectiveCategory = optobjCategoryEnum.optobjCatEngineering
        OptimizationData.ObjectiveCostType = {optobjCostTypeEnum.optobjCostTypeNone, optobjCostTypeEnum.optobjCostTypeFlowVolume}
        OptimizationData.NumObjectiveCostTypes = 1
        Try
            Using Dialogs As New DialogWatcher
                RunSolver(runsolverEnum.runsolverNewRun)
                Assert.Empty(Dialogs.Shown)
            End Using
            Assert.Equal(0, CInt(SolverError))
            ' One solve a size after the initial one and the final solve of the chosen size.
            Assert.Equal(5, GetFunctionCalls)
            Assert.Equal(6.0F, PipeObj(1).Diameter, 4)
            Assert.Equal("inches", PipeObj(1).DiameterUnits)
            Assert.Equal(2.228, PipeObj(1).OutputFlowPipe / PipeObj(1).rho, 2)

            ' The output window: the sizing table gives the 6 in size, the design requirement
            ' table the maximum met at Q / A = 2.2280 / (pi * 0.25^2) = 11.347 ft/s.
            ViewResults(False, True, True, -1)
            Assert.Equal(6.0, CellValue(FORMOutput.GRD_PipeOptOutput, 1, "Diameter"), 4)
            With FORMOutput.GRD_PipeConstraints
                Assert.Equal(2, .Rows)
                Assert.Equal({"1", "Velocity Maximum = 15 feet/sec", "OK"}, { .TextMatrix(1, 0), .TextMatrix(1, 2), .TextMatrix(1, 4)})
            End With
            Assert.Equal(11.347, CellValue(FORMOutput.GRD_PipeConstraints, 1, "Actual"), 3)
        Finally
            EndSizing()
        End Try
    End Sub

    ''' <summary>Sizes Pipe 1 over the 4, 5, 6 and 8 in sizes of Range under a 15 ft/s velocity maximum, by the discrete search (APSEnabled).</summary>
    Friend Shared Sub SizePipe1(Range As PipeSizeRange_Cls)
        Range.DiscreteSizeList = {New DiscreteSize, New DiscreteSize With {.MSize = "8", .TrueDiameter = 8 / 12.0F},
            New DiscreteSize With {.MSize = "4", .TrueDiameter = 4 / 12.0F}, New DiscreteSize With {.MSize = "6", .TrueDiameter = 6 / 12.0F},
            New DiscreteSize With {.MSize = "5", .TrueDiameter = 5 / 12.0F}}
        Range.NumDiscreteSizes = 4
        PipeSizeRange = {Nothing, Range}
        NumberOfProjectPipeSizeRanges = 1
        Dim SetIndex As Integer = PipeConstraints.CreateConstraintSet("Velocity limit")
        PipeConstraints.ConstraintSet(SetIndex).AddConstraintParam(DesignRequirementMgr.pipeconstEnums.CNPIPE_MAX_VEL_OVERALL, "Velocity Maximum", 15, "feet/sec")
        With PipeObj(1)
            .OptimizeFlag = 2
            .PipeSizeRangeName = Range.Name
            .NumConstraints = 1
            .ConstraintName = {"", "Velocity limit"}
        End With
        APSEnabled = True
        OptimizationData.OptimizeLevel = OptimizationLevelEnum.OptimizationLevelSpreadsheet
        OptimizationData.Method = OptimizationMethodEnum.OptimizationMethodModernPenalty
    End Sub

    ''' <summary>Puts the sizing settings back as they were before SizePipe1.</summary>
    Friend Shared Sub EndSizing()
        APSEnabled = False
        OptimizationData = New OptimizationData_Cls
        PipeConstraints.ClearAllSets()
        NumberOfProjectPipeSizeRanges = 0
        OptimizationUse = OptimizationUseEnum.OptimizationUseNone
    End Sub

End Class
