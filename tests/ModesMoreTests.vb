''' <summary>More of the solver's add-on run modes: goal seek on a pipe variable, a non-Newtonian fluid.</summary>
Public Class ModesMoreTests

    Private Shared ReadOnly Examples As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "examples"))
    Private Const Gc As Double = 32.174
    Private Const D As Double = 0.5

    Sub New()
        StartBehindTheGate()
        SetUpOutput()
        FORMSolutionProgress = New SolutionProgress_Form
        FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady
        FORMMDI.gscAccess = gscAccessEnum.gscAccessUnavailable
        XTSEnabled = False
        GSCManager = New GSCMgr
    End Sub

    ''' <summary>Copies an example (levels 100 and 50 ft, one 100 ft pipe of 6 in) to a temporary folder and opens it.</summary>
    Private Shared Sub OpenTwoTanks()
        Dim Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "modes-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(Folder)
        ProjectPathName = IO.Path.Combine(Folder, "Two Tanks.fth")
        IO.File.Copy(IO.Path.Combine(Examples, "Two Tanks.fth"), ProjectPathName)
        Dim ErrorText As String = ""
        OpenNamedBuildFile(False, ErrorText)
        Assert.Equal("", ErrorText)
    End Sub

    <Fact>
    Public Sub GoalSeek_PipeLengthMovedUntilThePipeFlowMeetsTheGoal()
        OpenTwoTanks()
        GSCEnabled = True
        FORMMDI.gscAccess = gscAccessEnum.gscAccessUse
        GSCManager.AddVariable(New GSCVariable With {.Apply = True, .ObjectType = 0, .ObjectTag = 1,
            .ParameterType = 1, .LowerBound = 10, .UpperBound = 1000, .VariableUserUnits = "feet"})
        GSCManager.AddGoal(New GSCGoal With {.Apply = True, .ObjectType = 0, .Object1Tag = 1,
            .ParameterType = openOutputParameters.PipeMassFlow, .GoalValue = 300, .GoalValueUnits = "lbm/sec"})
        Try
            Using Dialogs As New DialogWatcher
                RunSolver(runsolverEnum.runsolverNewRun)
                Assert.Empty(Dialogs.Shown)
            End Using
            Assert.Equal(0, CInt(SolverError))
            Assert.True(Math.Abs(PipeObj(1).OutputFlowPipe - 300) <= 0.3, "flow " & CStr(PipeObj(1).OutputFlowPipe))

            ' By hand: the 50 ft level difference all goes to friction at 300 lbm/s (water,
            ' 62.4 lbm/ft3, 1 cP), so L = 50·2g·D/(f·V²) with f from
            ' 1/√f = 1.14 − 2·log10(ε/D + 9.35/(Re·√f)), ε = 0.0018 in.
            Dim V As Double = 300 / (62.4 * Math.PI * D * D / 4)
            Dim Re As Double = 62.4 * V * D * 1488.16
            Dim F As Double = 0.02
            For i As Integer = 1 To 50
                F = 1 / (1.14 - 2 * Math.Log10(0.0018 / 12 / D + 9.35 / (Re * Math.Sqrt(F)))) ^ 2
            Next
            Dim L As Double = 50 * 2 * Gc * D / (F * V * V)
            Assert.InRange(L, 150.0, 200.0)
            Assert.InRange(GSCManager.VariableObj(1).VariableValueUser, L * 0.998, L * 1.002)
            Assert.InRange(PipeObj(1).LengthTotalFeet, L * 0.998, L * 1.002)
            ' The length is the solver's: the pipe's input stays 100 ft.
            Assert.Equal(100.0F, PipeObj(1).Length)

            ' The output window's goal seek tables, read back from the results file: the length
            ' found and the flow achieved.
            ViewResults(False, True, True, -1)
            With FORMOutput.GRD_GSCVariables
                Assert.Equal({"Length", "feet"}, { .TextMatrix(1, 3), .TextMatrix(1, 5)})
                Assert.InRange(Double.Parse(.TextMatrix(1, 4), Globalization.CultureInfo.InvariantCulture), L * 0.998, L * 1.002)
            End With
            With FORMOutput.GRD_GSCGoals
                Dim Col As Integer = Enumerable.Range(0, .Cols).First(Function(c) .TextMatrix(0, c).StartsWith("Actual"))
                Assert.InRange(Double.Parse(.TextMatrix(1, Col), Globalization.CultureInfo.InvariantCulture), 299.7, 300.3)
            End With
        Finally
            GSCEnabled = False
        End Try
    End Sub

    <Fact>
    Public Sub NonNewtonian_BinghamPlasticLaminarFlowMeetsTheBuckinghamReinerEquation()
        OpenTwoTanks()
        ' A Bingham plastic: plastic viscosity 2 Pa-s, yield stress 50 Pa, density 62.4 lbm/ft3.
        SSLEnabled = True
        With ComponentData.SystemData.ViscosityData
            .adh = ViscosityIndexEnum.BINGHAM_PLASTIC
            .ViscosityMethod = ViscosityMethodEnum.vmBinghamPlastic
            .ViscosityModel = ViscosityMethodEnum.vmBinghamPlastic
            .ViscosityConstant(1) = 2 : .ViscosityConstantUnits(1) = "Pa-sec"
            .ViscosityConstant(2) = 50 : .ViscosityConstantUnits(2) = "Pascals"
        End With
        Try
            Using Dialogs As New DialogWatcher
                RunSolver(runsolverEnum.runsolverNewRun)
                Assert.Empty(Dialogs.Shown)
            End Using
            Assert.Equal(SolverErrorEnum.NO_ERRORS, SolverError)

            ' By hand: the 50 ft level difference all goes to friction, fD·(L/D)·V²/2g = 50 ft,
            ' fD = 4·fF with Buckingham-Reiner fF = 16/Re·(1 + He/6Re − He^4/(3·fF³·Re^7)),
            ' Re = D·V·ρ/µp, He = D²·ρ·τo/µp² (µp in lbm/ft-s, τo in lbm/ft-s²).
            Dim Mu As Double = 2 * 2.20462262 / 3.28083990
            Dim Tau As Double = 50 / 6894.75729 * 144 * Gc
            Dim He As Double = D * D * 62.4 * Tau / (Mu * Mu)
            Dim Lo As Double = 0.01, Hi As Double = 100, V As Double, Re As Double
            For i As Integer = 1 To 100
                V = (Lo + Hi) / 2
                Re = D * V * 62.4 / Mu
                Dim F As Double = 16 / Re * (1 + He / (6 * Re))
                For k As Integer = 1 To 200
                    F = 16 / Re * (1 + He / (6 * Re) - He ^ 4 / (3 * F ^ 3 * Re ^ 7))
                Next
                If 4 * F * (100 / D) * V * V / (2 * Gc) < 50 Then Lo = V Else Hi = V
            Next
            Assert.InRange(Re, 50.0, 2000.0)    ' laminar
            Dim Mdot As Double = 62.4 * Math.PI * D * D / 4 * V
            Assert.InRange(PipeObj(1).OutputFlowPipe, Mdot * 0.999, Mdot * 1.001)
        Finally
            SSLEnabled = False
            ComponentData.SystemData.ViscosityData.adh = 0
        End Try
    End Sub

End Class
