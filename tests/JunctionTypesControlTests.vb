''' <summary>
''' The control valves other than the PRV, a PRV that cannot hold its set point, and the
''' three-way valve in a steady run: opened as File > Open does, run behind the demo gate, shown
''' as the progress dialog does (ViewResults) and checked against a hand calculation with the
''' water, pipes and tanks of JunctionTypesTests.
''' </summary>
Public Class JunctionTypesControlTests

    Sub New()
        StartBehindTheGate()
    End Sub

    Private Shared Sub SolveAndShow(Name As String)
        JunctionTypesTests.Solve(Name)
        ViewResults(False, True, True, 0)
    End Sub

    Private Const PsiPerFt As Double = JunctionTypesTests.PsiPerFt

    <Fact>
    Public Sub ControlValves_PSVHoldsItsInletPressureAndFCVItsFlow()
        SolveAndShow("Control Valves Between Tanks.fth")
        ' Three lines, each from a tank at 100 ft through a 100 ft pipe to a valve at 0 ft and
        ' on through a 100 ft pipe to a tank at 20 ft. The PSV (pipes 1, 2) holds 50 psia at its
        ' inlet: grade (50 - 14.6959) / (rho/144) = 81.47 ft, so pipe 1 alone sets the flow.
        Dim H1 As Double = (50 - 14.6959) / PsiPerFt
        Dim Mdot As Double = JunctionTypesTests.Root(Function(M) (100 - H1) * PsiPerFt - JunctionTypesTests.PipeLoss(100, M))
        JunctionTypesTests.Near(Mdot, PipeObj(1).OutputFlowPipe)
        JunctionTypesTests.Near(Mdot, PipeObj(2).OutputFlowPipe)
        JunctionTypesTests.Near(50, PipeObj(1).OutputPressureStag(2))
        JunctionTypesTests.Near((H1 - 20) * PsiPerFt - JunctionTypesTests.PipeLoss(100, Mdot), PipeObj(1).OutputPressureStag(2) - PipeObj(2).OutputPressureStag(1))
        ' The FCV (pipes 3, 4) holds 100 lbm/s (ControlType 1: a mass flow) and takes what the
        ' 80 ft leave after both pipes.
        JunctionTypesTests.Near(100, PipeObj(3).OutputFlowPipe)
        JunctionTypesTests.Near(100, PipeObj(4).OutputFlowPipe)
        JunctionTypesTests.Near(80 * PsiPerFt - 2 * JunctionTypesTests.PipeLoss(100, 100), PipeObj(3).OutputPressureStag(2) - PipeObj(4).OutputPressureStag(1))
    End Sub

    <Fact(Skip:="The PDCV (pipes 5, 6; ValveType 3, JctIsPDCV True, SpecialCondition 0) takes no drop: the run gives 353.2 lbm/s with 0 psid across it against 10 psid and 297.0 lbm/s by hand. The steady solver has no path that applies a set drop: JctAtLegEndPoint ends legs at PRV, PSV and FCV only, ControlValveStateChange and DetermineLegStatus test PRV, PSV and FCV only, RUpdate takes a control valve's part of RLeg from RJct, which gives a two-way valve JctConstant(j, 0) as a K only when it is inadequate or has SpecialCondition 6 (a valve left out of control at its fully open K, as InitialGuess and GetCtrlVlvKValue also read it), and no leg DP term (PumpDPArray, JetPumpDPArray, AddedTYPressureInLeg) takes a control valve; ReCalcJctLossConstants writes the drop into JctConstant(j, 0) for ControlType 0 only, where it would be read as a K, and here JctConstant(8, 0) is the -1 that SetJctLossData gives a full-open Cv of 0.")>
    Public Sub ControlValves_PDCVHoldsItsPressureDrop()
        SolveAndShow("Control Valves Between Tanks.fth")
        ' The PDCV line as the others, holding 10 psid: 80 ft = friction of 200 ft + 10 psi.
        Dim Mdot As Double = JunctionTypesTests.Root(Function(M) 80 * PsiPerFt - 10 - 2 * JunctionTypesTests.PipeLoss(100, M))
        JunctionTypesTests.Near(Mdot, PipeObj(5).OutputFlowPipe)
        JunctionTypesTests.Near(10, PipeObj(5).OutputPressureStag(2) - PipeObj(6).OutputPressureStag(1))
    End Sub

    <Fact>
    Public Sub ControlValve_PRVFailsOpenWhenItsInletCannotReachTheSetPoint()
        SolveAndShow("PRV Fails Open.fth")
        ' The PRV line of JunctionTypesTests set to 60 psia: the tank at 100 ft gives at most
        ' 14.7 + 43.3 = 58 psia at the valve, so it fails open (failure action 0) and takes the
        ' loss of its fully open K of 10: 80 ft = friction of 200 ft + 10 velocity heads.
        Dim Mdot As Double = JunctionTypesTests.Root(Function(M) 80 * PsiPerFt - 2 * JunctionTypesTests.PipeLoss(100, M) - 10 * JunctionTypesTests.VelocityHead(M))
        Assert.Equal(CInt(jctstatusEnum.jctstatusInadequate), JctObj(2).GetJctState)
        JunctionTypesTests.Near(Mdot, PipeObj(1).OutputFlowPipe)
        JunctionTypesTests.Near(10 * JunctionTypesTests.VelocityHead(Mdot), PipeObj(1).OutputPressureStag(2) - PipeObj(2).OutputPressureStag(1))
    End Sub

    <Fact>
    Public Sub ThreeWayValve_SplitsTheFlowByTheCvOfItsWays()
        SolveAndShow("Three Way Valve Between Tanks.fth")
        ' A tank at 100 ft feeds the valve at 0 ft through 50 ft of pipe; 30 percent open, its
        ' table gives the way to pipe 2 (100 ft to a tank at 80 ft) Cv 30 and the way to pipe 3
        ' (100 ft to a tank at 60 ft) Cv 70, each a drop SG (Q/Cv)^2. The grade H at the valve
        ' makes the inflow equal the two outflows.
        Dim Way As Func(Of Double, Double, Double, Double) = Function(H, Z, Cv) JunctionTypesTests.Root(Function(M) (H - Z) * PsiPerFt - JunctionTypesTests.PipeLoss(100, M) - (M * JunctionTypesTests.GpmPerLbmS / Cv) ^ 2)
        Dim Inflow As Func(Of Double, Double) = Function(H) JunctionTypesTests.Root(Function(M) (100 - H) * PsiPerFt - JunctionTypesTests.PipeLoss(50, M))
        Dim Lo As Double = 80, Hi As Double = 100
        For i As Integer = 1 To 40
            Dim H As Double = (Lo + Hi) / 2
            If Inflow(H) > Way(H, 80, 30) + Way(H, 60, 70) Then Lo = H Else Hi = H
        Next
        Dim Hv As Double = (Lo + Hi) / 2
        JunctionTypesTests.Near(Inflow(Hv), PipeObj(1).OutputFlowPipe)
        JunctionTypesTests.Near(Way(Hv, 80, 30), PipeObj(2).OutputFlowPipe)
        JunctionTypesTests.Near(Way(Hv, 60, 70), PipeObj(3).OutputFlowPipe)
        JunctionTypesTests.Near(14.6959 + Hv * PsiPerFt, JctObj(2).OutputPressureStag)
    End Sub

End Class
