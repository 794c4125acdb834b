''' <summary>
''' The solver: steady runs of four small networks behind the demo gate (the model loaded, then
''' RunSolver), checked against hand calculations; the gate refusing a model of one's own; a
''' cancelled run; the results read back from the results file; the progress dialog.
''' Water at 62.4 lbm/ft3 and 1 cP, 6 in pipes with 0.0018 in roughness, tanks at 1 atm with
''' their pipes 10 ft below the liquid surface.
''' </summary>
Public Class SolverTests

    Private Shared ReadOnly Data As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "data"))
    Private Const Rho As Double = 62.4
    Private Const Mu As Double = 1.0 / 1488.16            ' 1 cP in lbm/(ft s)
    Private Const D As Double = 0.5
    Private Const Eps As Double = 0.0018 / 12.0
    Private Const Gc As Double = 32.174
    Private Const PsiPerFt As Double = Rho / 144.0        ' g/gc = 1
    Private Const PTank As Double = 14.6959 + 10 * PsiPerFt    ' at each tank's pipe
    Private Shared ReadOnly Area As Double = Math.PI / 4 * D * D

    Sub New()
        StartBehindTheGate()
        ErrorTrap = True                                  ' as StartSolver sets it: a trapped error shows a message box
    End Sub

    ''' <summary>Copies a model of tests/data to a temp folder and opens it as File > Open does.</summary>
    Private Shared Sub Open(Name As String, Optional CopyName As String = Nothing)
        Dim Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "solver-tests")
        IO.Directory.CreateDirectory(Folder)
        Dim Copy As String = IO.Path.Combine(Folder, If(CopyName, Name))
        IO.File.Copy(IO.Path.Combine(Data, Name), Copy, True)
        Dim ErrorText As String = ""
        ProjectPathName = Copy
        OpenNamedBuildFile(False, ErrorText)
        Assert.Equal("", ErrorText)
        SetUpOutput()
        FORMSolutionProgress = New SolutionProgress_Form
    End Sub

    ''' <summary>Opens the model and runs the steady solver on it, as the progress dialog does.</summary>
    Private Shared Sub Solve(Name As String)
        Open(Name)
        Using Dialogs As New DialogWatcher
            RunSolver(runsolverEnum.runsolverNewRun)
            Assert.True(Dialogs.Shown.Count = 0, String.Join("|", Dialogs.Shown))
        End Using
        Assert.Equal(SolverErrorEnum.NO_ERRORS, CType(SolverError, SolverErrorEnum))
    End Sub

    ' ---- the hand calculation: Darcy-Weisbach with the solver's Colebrook form
    ' 1/sqrt(f) = 1.14 - 2 log10(eps/D + 9.35/(Re sqrt(f))), Re = 4 mdot/(pi D mu).

    Private Shared Function Friction(Mdot As Double) As Double
        Dim Re As Double = 4 * Mdot / (Math.PI * D * Mu)
        Dim F As Double = 0.02
        For i As Integer = 1 To 50
            F = 1 / (1.14 - 2 * Math.Log10(Eps / D + 9.35 / (Re * Math.Sqrt(F)))) ^ 2
        Next
        Return F
    End Function

    ''' <summary>Friction loss in psi of a pipe of length L at mass flow Mdot (lbm/s).</summary>
    Private Shared Function PipeLoss(L As Double, Mdot As Double) As Double
        Dim V As Double = Mdot / (Rho * Area)
        Return Friction(Mdot) * L / D * Rho * V * V / (2 * Gc) / 144.0
    End Function

    ''' <summary>The flow (lbm/s) through a pipe of length L with friction loss Loss psi, by bisection.</summary>
    Private Shared Function FlowForLoss(L As Double, Loss As Double) As Double
        Dim Sign As Double = Math.Sign(Loss), Lo As Double = 0, Hi As Double = 5000
        For i As Integer = 1 To 200
            Dim M As Double = (Lo + Hi) / 2
            If PipeLoss(L, M) < Math.Abs(Loss) Then Lo = M Else Hi = M
        Next
        Return Sign * (Lo + Hi) / 2
    End Function

    Private Shared Sub Near(Expected As Double, Actual As Double)
        Assert.InRange(Actual, Expected - 0.005 * Math.Abs(Expected), Expected + 0.005 * Math.Abs(Expected))
    End Sub

    <Fact>
    Public Sub TwoTanksJoinedByOnePipe_FlowMakesTheFrictionLossEqualTheLevelDifference()
        Solve("Two Tanks.fth")
        ' Levels 100 and 50 ft, pipe 100 ft: the 50 ft (21.67 psi) all go to friction.
        Dim Mdot As Double = FlowForLoss(100, 50 * PsiPerFt)
        Near(395.7, Mdot)
        Near(Mdot, PipeObj(1).OutputFlowPipe)
        ' Both pipe ends lie 10 ft below their tank's surface.
        Near(PTank, PipeObj(1).OutputPressureStag(1))
        Near(PTank, PipeObj(1).OutputPressureStag(2))
    End Sub

    <Fact>
    Public Sub PumpBetweenTwoTanks_RunsWhereItsCurveMeetsTheSystemCurve()
        Solve("Pump Line.fth")
        ' Supply level 100 ft, upper level 150 ft, two 100 ft pipes; the pump (at 90 ft) has
        ' H = 150 - 0.00005 Q^2 (ft, gal/min). Pump head = 50 ft lift + friction.
        Dim GpmPerLbmS As Double = 60 * 7.48052 / Rho
        Dim Lo As Double = 0, Hi As Double = 1000, Mdot As Double
        For i As Integer = 1 To 200
            Mdot = (Lo + Hi) / 2
            Dim Q As Double = Mdot * GpmPerLbmS
            If (150 - 0.00005 * Q * Q) * PsiPerFt > 50 * PsiPerFt + 2 * PipeLoss(100, Mdot) Then Lo = Mdot Else Hi = Mdot
        Next
        Near(175.5, Mdot)
        Near(Mdot, PipeObj(1).OutputFlowPipe)
        Near(Mdot, PipeObj(2).OutputFlowPipe)
        Dim Suction As Double = PTank - PipeLoss(100, Mdot)
        Dim Discharge As Double = PTank + 50 * PsiPerFt + PipeLoss(100, Mdot)
        Near(Suction, PipeObj(1).OutputPressureStag(2))
        Near(Discharge, PipeObj(2).OutputPressureStag(1))
        Near(30.49, Discharge - Suction)
    End Sub

    <Fact>
    Public Sub PumpOfZeroEfficiency_AddsNoHeatToItsFlow()
        Solve("Pump Line.fth")
        With JctObj(2).JPump
            .ThermalPercentage = 100
            .ThermalEffType = 1
            .CurrentConfig = 0
            .NominalEfficiency = 0
            .NominalEfficiencyUnits = "Percent"
        End With
        With SystemData.ProjectFluid(JctObj(2).FluidIndex)
            .SpecificHeatUnits = "BTU/lbm-R"
            .SpecificHeatConstant(0) = 1
        End With
        Dim T2 As Double
        Solver3.CalcPumpTempRise(2, PipeObj(1).OutputFlowPipe, 530.0, T2, True)
        Assert.Equal(530.0, T2, 3)
    End Sub

    <Fact>
    Public Sub ThreeTanksAtABranch_FlowsBalanceAtTheBranchPressure()
        Solve("Three Tanks.fth")
        ' Tanks at 100, 80 and 20 ft, pipes of 200, 300 and 400 ft to a branch at 50 ft. The
        ' branch's hydraulic grade H makes Q1(100 - H) + Q2(80 - H) = Q3(H - 20).
        Dim Lo As Double = 20, Hi As Double = 100, H As Double
        For i As Integer = 1 To 200
            H = (Lo + Hi) / 2
            Dim Net As Double = FlowForLoss(200, (100 - H) * PsiPerFt) + FlowForLoss(300, (80 - H) * PsiPerFt) - FlowForLoss(400, (H - 20) * PsiPerFt)
            If Net > 0 Then Lo = H Else Hi = H
        Next
        Near(78.76, H)
        Near(FlowForLoss(200, (100 - H) * PsiPerFt), PipeObj(1).OutputFlowPipe)
        Near(FlowForLoss(300, (80 - H) * PsiPerFt), PipeObj(2).OutputFlowPipe)
        Near(FlowForLoss(400, (H - 20) * PsiPerFt), PipeObj(3).OutputFlowPipe)
        Near(14.6959 + (H - 50) * PsiPerFt, JctObj(4).OutputPressureStag)
    End Sub

    <Fact>
    Public Sub ValveLineToAnAssignedFlow_CarriesTheAssignedFlowThroughTheValve()
        Solve("Valve Line.fth")
        ' 1000 gal/min out at the end (139.03 lbm/s); the valve has Cv 500 (loss type 0): dP = (Q/Cv)^2 = 4 psi.
        Dim Mdot As Double = 1000 / (60 * 7.48052) * Rho
        Near(Mdot, PipeObj(1).OutputFlowPipe)
        Dim AfterValve As Double = PTank - PipeLoss(100, Mdot) - (1000 / 500.0) ^ 2
        Near(AfterValve - PipeLoss(100, Mdot), JctObj(3).OutputPressureStag)
    End Sub

    <Fact>
    Public Sub Results_ComeBackFromTheResultsFile()
        Solve("Three Tanks.fth")
        ' The run writes and closes the file; the output window opens it again before it reads.
        TransOutFile.OpenFile(True, -1, False, False)
        Try
            Dim Flows(MaxPipeIndex) As Double
            GetPipeOutputVars(Flows, openOutputParameters.PipeMassFlow, "", 0, False, False, -1, True)
            For i As Integer = 1 To MaxPipeIndex
                Assert.Equal(PipeObj(i).OutputFlowPipe, Flows(i), 3)
            Next
            Dim Pressures(MaxJctIndex) As Double
            GetJctOutputVars(Pressures, 3, "", 0, False, -1, True)      ' 3: stagnation pressure, inlet side
            For j As Integer = 1 To MaxJctIndex
                Assert.Equal(JctObj(j).OutputPressureStag, Pressures(j), 3)
            Next
        Finally
            TransOutFile.CloseFile(False)
        End Try
    End Sub

    <Fact>
    Public Sub HeatTransferWithAnUnspecifiedFluid_IsRefusedBeforeTheRun()
        Open("Two Tanks.fth")
        SystemData.VariableProperties = 2
        SystemData.ProjectFluid(1).FluidType = 0
        Using Dialogs As New DialogWatcher
            RunSolver(runsolverEnum.runsolverNewRun)
            Assert.Contains("Cannot use unspecified fluid", Dialogs.Shown.Single())
        End Using
        Assert.Equal(SolverErrorEnum.GENERAL_ERROR, CType(SolverError, SolverErrorEnum))
        Assert.Equal(0.0, PipeObj(1).OutputFlowPipe)
    End Sub

    <Fact>
    Public Sub StartSolver_RefusesAModelThatIsNotListed()
        Open("Two Tanks.fth", "My Own Model.fth")
        Using Dialogs As New DialogWatcher
            StartSolver()
            Assert.Contains("You may only run", Dialogs.Shown.Single())
        End Using
        Assert.Equal(SolverErrorEnum.DEMO_FILE_ERROR, CType(SolverError, SolverErrorEnum))
        Assert.Equal(0.0, PipeObj(1).OutputFlowPipe)
    End Sub

    <Fact>
    Public Sub CancelledRun_LeavesTheModelAsItWas()
        Open("Two Tanks.fth")
        Assert.True(SaveBuildFile(0, 0, True, True, True, ProjectPathName & ".before"))
        FORMSolutionProgress.Cancelled = True
        Using Dialogs As New DialogWatcher
            RunSolver(runsolverEnum.runsolverNewRun)
        End Using
        Assert.Equal(SolverErrorEnum.CANCEL_SOLVER, CType(SolverError, SolverErrorEnum))
        Assert.True(JctObj(1).JTank.IsReferencePressure)
        Assert.True(SaveBuildFile(0, 0, True, True, True, ProjectPathName & ".after"))
        Assert.Equal(IO.File.ReadAllText(ProjectPathName & ".before"), IO.File.ReadAllText(ProjectPathName & ".after"))
    End Sub

    <Fact>
    Public Sub ProgressDialog_RunsTheLoadedModelAndEndsWithItsResults()
        Open("Two Tanks.fth")
        Dim Dialog As SolutionProgress_Form = FORMSolutionProgress
        Using Dialogs As New DialogWatcher
            Dialog.Show()
            Dim Deadline As Date = Now.AddSeconds(30)
            Do Until Dialog.SolutionFormStatus = SolutionProgress_Form.solutionformEnum.solutionformDone Or Now > Deadline
                Application.DoEvents()
            Loop
            Assert.True(Dialogs.Shown.Count = 0, String.Join("|", Dialogs.Shown))
        End Using
        Assert.Equal(SolutionProgress_Form.solutionformEnum.solutionformDone, Dialog.SolutionFormStatus)
        Assert.Equal("&Close", Dialog.BTN_Cancel.Text)
        Assert.NotEmpty(Dialog.LST_Message.Items)
        Assert.NotEqual("", Dialog.TXT_Q_Iter.Text)
        Near(395.7, PipeObj(1).OutputFlowPipe)
        Dialog.Close()
    End Sub
End Class
