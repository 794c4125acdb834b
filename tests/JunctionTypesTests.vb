''' <summary>
''' The junction types other than tanks, pumps and assigned flows in a steady run: one small
''' network each (tests/data), opened as File > Open does and run behind the demo gate
''' (RunSolver), checked against a hand calculation. Water at 62.4 lbm/ft3 and 1 cP, 6 in pipes
''' of 0.0018 in roughness, tanks at 1 atm with their pipes 10 ft below the liquid surface.
''' </summary>
Public Class JunctionTypesTests

    Private Shared ReadOnly Data As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "data"))
    Friend Const Rho As Double = 62.4
    Private Const Mu As Double = 1.0 / 1488.16            ' 1 cP in lbm/(ft s)
    Private Const D As Double = 0.5
    Private Const Eps As Double = 0.0018 / 12.0
    Private Const Gc As Double = 32.174
    Friend Const PsiPerFt As Double = Rho / 144.0        ' g/gc = 1
    Friend Const GpmPerLbmS As Double = 60 * 7.48052 / Rho
    Private Shared ReadOnly Area As Double = Math.PI / 4 * D * D

    Sub New()
        StartBehindTheGate()
    End Sub

    ''' <summary>Copies a model of tests/data to a temp folder, opens it and runs the steady solver as the progress dialog does.</summary>
    Friend Shared Sub Solve(Name As String)
        Dim Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "junction-types-tests")
        IO.Directory.CreateDirectory(Folder)
        Dim Copy As String = IO.Path.Combine(Folder, Name)
        IO.File.Copy(IO.Path.Combine(Data, Name), Copy, True)
        Dim ErrorText As String = ""
        ProjectPathName = Copy
        OpenNamedBuildFile(False, ErrorText)
        Assert.Equal("", ErrorText)
        SetUpOutput()
        FORMSolutionProgress = New SolutionProgress_Form
        Using Dialogs As New DialogWatcher
            RunSolver(runsolverEnum.runsolverNewRun)
            Assert.True(Dialogs.Shown.Count = 0, String.Join("|", Dialogs.Shown))
        End Using
        Assert.Equal(SolverErrorEnum.NO_ERRORS, CType(SolverError, SolverErrorEnum))
    End Sub

    ' ---- the hand calculation: Darcy-Weisbach with Colebrook in the solver's form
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
    Friend Shared Function PipeLoss(L As Double, Mdot As Double) As Double
        Return Friction(Mdot) * L / D * VelocityHead(Mdot)
    End Function

    ''' <summary>rho V^2/(2 gc) in psi in a 6 in pipe at Mdot.</summary>
    Friend Shared Function VelocityHead(Mdot As Double) As Double
        Dim V As Double = Mdot / (Rho * Area)
        Return Rho * V * V / (2 * Gc) / 144.0
    End Function

    ''' <summary>The Mdot (0 to 5000 lbm/s) at which Excess(Mdot) changes from positive to negative, by bisection.</summary>
    Friend Shared Function Root(Excess As Func(Of Double, Double)) As Double
        Dim Lo As Double = 0, Hi As Double = 5000
        For i As Integer = 1 To 200
            Dim M As Double = (Lo + Hi) / 2
            If Excess(M) > 0 Then Lo = M Else Hi = M
        Next
        Return (Lo + Hi) / 2
    End Function

    Friend Shared Sub Near(Expected As Double, Actual As Double)
        Assert.InRange(Actual, Expected - 0.005 * Math.Abs(Expected), Expected + 0.005 * Math.Abs(Expected))
    End Sub

    <Fact>
    Public Sub Valve_TakesItsCvLossBetweenTwoTanks()
        Solve("Valve Between Tanks.fth")
        ' Tanks at 100 and 50 ft, a valve of Cv 500 (loss type 0) between two 100 ft pipes:
        ' 50 ft = friction + dP valve, dP = SG (Q/Cv)^2 psi with Q in gal/min.
        Dim ValveLoss As Func(Of Double, Double) = Function(M) (M * GpmPerLbmS / 500.0) ^ 2
        Dim Mdot As Double = Root(Function(M) 50 * PsiPerFt - 2 * PipeLoss(100, M) - ValveLoss(M))
        Near(210.1, Mdot)
        Near(Mdot, PipeObj(1).OutputFlowPipe)
        Near(Mdot, PipeObj(2).OutputFlowPipe)
        Near(ValveLoss(Mdot), PipeObj(1).OutputPressureStag(2) - PipeObj(2).OutputPressureStag(1))
    End Sub

    <Fact>
    Public Sub Orifice_TakesTheLossOfItsDischargeCoefficientAndArea()
        Solve("Orifice Between Tanks.fth")
        ' As the valve line, with an orifice of Cd 0.62 and 10 in2 in the 6 in (28.27 in2) line:
        ' mdot = Cd Ao sqrt(2 gc rho dP / (1 - (Ao/Ap)^2)), so dP = (mdot/(Cd Ao))^2 (1 - r^2) / (2 gc rho).
        Dim Ao As Double = 10 / 144.0, R As Double = Ao / Area
        Dim OrificeLoss As Func(Of Double, Double) = Function(M) (M / (0.62 * Ao)) ^ 2 * (1 - R * R) / (2 * Gc * Rho) / 144.0
        Dim Mdot As Double = Root(Function(M) 50 * PsiPerFt - 2 * PipeLoss(100, M) - OrificeLoss(M))
        Near(139.9, Mdot)
        Near(Mdot, PipeObj(1).OutputFlowPipe)
        Near(OrificeLoss(Mdot), PipeObj(1).OutputPressureStag(2) - PipeObj(2).OutputPressureStag(1))
    End Sub

    <Fact>
    Public Sub CheckValve_ClosesAgainstTheFlowBackFromItsTank()
        Solve("Check Valve At A Branch.fth")
        ' Tanks A, B, C at 100, 80 and 20 ft; A and C joined by 200 + 400 ft through a branch at
        ' 50 ft, B by 150 + 150 ft with a check valve (K 2) that opens towards B. B would flow into
        ' the branch, so the valve shuts and A feeds C alone: 80 ft over 600 ft of pipe.
        Dim Mdot As Double = Root(Function(M) 80 * PsiPerFt - PipeLoss(600, M))
        Dim H As Double = 100 - PipeLoss(200, Mdot) / PsiPerFt
        Near(Mdot, PipeObj(1).OutputFlowPipe)
        Near(Mdot, PipeObj(3).OutputFlowPipe)
        Assert.Equal(0.0, PipeObj(2).OutputFlowPipe, 3)
        Assert.Equal(0.0, PipeObj(4).OutputFlowPipe, 3)
        Near(14.6959 + (H - 50) * PsiPerFt, JctObj(4).OutputPressureStag)
    End Sub

    <Fact>
    Public Sub ControlValve_PRV_HoldsItsDownstreamPressure()
        Solve("PRV Between Tanks.fth")
        ' Tanks at 100 and 20 ft, a PRV at 0 ft between two 100 ft pipes holding 30 psia
        ' (a stagnation pressure: Stagnation 0, as Stagnation 1 adds the outlet dynamic pressure; ControlType 1: a pressure) at its outlet: grade there (30 - 14.6959) / (rho/144) = 35.32 ft,
        ' so pipe 2 alone sets the flow (35.32 - 20 ft over 100 ft), and the valve takes the rest.
        Dim H2 As Double = (30 - 14.6959) / PsiPerFt
        Dim Mdot As Double = Root(Function(M) (H2 - 20) * PsiPerFt - PipeLoss(100, M))
        Dim H1 As Double = 100 - PipeLoss(100, Mdot) / PsiPerFt
        Near(Mdot, PipeObj(1).OutputFlowPipe)
        Near(Mdot, PipeObj(2).OutputFlowPipe)
        Near(30, PipeObj(2).OutputPressureStag(1))
        Near((H1 - H2) * PsiPerFt, PipeObj(1).OutputPressureStag(2) - PipeObj(2).OutputPressureStag(1))
    End Sub

    <Fact>
    Public Sub Spray_DischargesToAtmosphereThroughItsCdA()
        Solve("Spray From Tank.fth")
        ' A tank at 100 ft feeds spray 1 (CdA 4 in2) at 0 ft through 100 ft of pipe, and on through
        ' 100 ft more spray 2 (CdA 2 in2) at 0 ft: both discharge to 1 atm (exit pressure type 1, a
        ' pressure), each taking dP = (mdot/CdA)^2 / (2 gc rho) from the stagnation pressure before it.
        ' Spray 1 has pipes on both sides, so its pressure is an unknown of the run.
        Dim Jet As Func(Of Double, Double, Double) = Function(M, CdA) (M / (CdA / 144.0)) ^ 2 / (2 * Gc * Rho) / 144.0
        Dim P2 As Func(Of Double, Double) = Function(M) 100 * PsiPerFt - PipeLoss(100, M)
        Dim Spray1 As Func(Of Double, Double) = Function(M) 4 / 144.0 * Math.Sqrt(2 * Gc * Rho * 144.0 * Math.Max(P2(M), 0))
        Dim M1 As Double = Root(Function(M) If(M < Spray1(M), 1, P2(M) - PipeLoss(100, M - Spray1(M)) - Jet(M - Spray1(M), 2)))
        Near(194.6, M1)
        Near(M1, PipeObj(1).OutputFlowPipe)
        Near(M1 - Spray1(M1), PipeObj(2).OutputFlowPipe)
        Near(14.6959 + P2(M1), JctObj(2).OutputPressureStag)
        Near(Jet(PipeObj(2).OutputFlowPipe, 2), PipeObj(2).OutputPressureStag(2) - 14.6959)
    End Sub

    <Fact>
    Public Sub ReliefValve_OpensAboveItsCrackPressureOnly()
        Solve("Relief Valves From Tank.fth")
        ' Tanks at 100 ft feed two relief valves at 0 ft through 100 ft pipes (ValveType 2, an exit
        ' to a back pressure of 1 atm; balanced, crack pressures in psia, Cv 500). Closed, each
        ' sees 1 atm + 100 ft = 58.03 psia: J2 (crack 40) opens and flows 100 ft = friction + Cv
        ' loss to 1 atm; J4 (crack 70) stays shut at 58.03 psia.
        Dim ValveLoss As Func(Of Double, Double) = Function(M) (M * GpmPerLbmS / 500.0) ^ 2
        Dim Mdot As Double = Root(Function(M) 100 * PsiPerFt - PipeLoss(100, M) - ValveLoss(M))
        Near(354.0, Mdot)
        Near(Mdot, PipeObj(1).OutputFlowPipe)
        Near(14.6959 + ValveLoss(Mdot), PipeObj(1).OutputPressureStag(2))
        Assert.Equal(0.0, PipeObj(2).OutputFlowPipe, 3)
        Near(14.6959 + 100 * PsiPerFt, PipeObj(2).OutputPressureStag(2))
    End Sub

    <Fact>
    Public Sub JetPump_AddsTheRiseOfItsSupplyPressureRatios()
        Solve("Jet Pump Between Tanks.fth")
        ' Tanks at 50 and 80 ft, a jet pump at 0 ft between two 100 ft pipes: supply 500 gal/min
        ' at 200 ft, pressure ratio 2 at no suction flow and 4 at the maximum suction-to-supply
        ' flow ratio of 4. The pump is a node at the suction pressure Pout; the supply joins
        ' there, so pipe 2 carries suction plus supply, and its inlet lies above Pout by
        ' (Ps - Pout) (1/2 + (Ms/Mm)/4 (1/4 - 1/2)).
        Dim Ps As Double = 200 * PsiPerFt, Mm As Double = 500 / GpmPerLbmS
        Dim Pout As Func(Of Double, Double) = Function(M) 14.6959 + 50 * PsiPerFt - PipeLoss(100, M)
        Dim Rise As Func(Of Double, Double) = Function(M) (Ps - Pout(M)) * (1 / 2.0 + M / Mm / 4 * (1 / 4.0 - 1 / 2.0))
        Dim Mdot As Double = Root(Function(M) Rise(M) - 30 * PsiPerFt - PipeLoss(100, M) - PipeLoss(100, M + Mm))
        Near(122.6, Mdot)
        Near(Mdot, PipeObj(1).OutputFlowPipe)
        Near(Mdot + Mm, PipeObj(2).OutputFlowPipe)
        Near(Pout(Mdot), JctObj(2).OutputPressureStag)
        Near(Rise(Mdot), PipeObj(2).OutputPressureStag(1) - PipeObj(1).OutputPressureStag(2))
    End Sub

End Class
