Imports J = CodeBase.Tests.JunctionTypesTests

''' <summary>
''' Heat exchanger, weir, branch with a boundary flow and volume balance in a steady run: one
''' small network each (tests/data), opened and run as JunctionTypesTests does, checked against a
''' hand calculation with its helpers (water at 62.4 lbm/ft3 and 1 cP, 6 in pipes).
''' </summary>
Public Class JunctionTypesOtherTests

    Sub New()
        StartBehindTheGate()
    End Sub

    <Fact>
    Public Sub HeatExchanger_TakesThePressureDropOfItsCurveFit()
        J.Solve("Heat Exchanger Between Tanks.fth")
        ' Tanks at 100 and 50 ft, a heat exchanger between two 100 ft pipes whose loss is a curve
        ' fit of pressure drop against flow (loss type 3): dP = 2e-5 Q^2 psid with Q in gal/min.
        Dim HxLoss As Func(Of Double, Double) = Function(M) 0.00002 * (M * J.GpmPerLbmS) ^ 2
        Dim Mdot As Double = J.Root(Function(M) 50 * J.PsiPerFt - 2 * J.PipeLoss(100, M) - HxLoss(M))
        J.Near(Mdot, PipeObj(1).OutputFlowPipe)
        J.Near(HxLoss(Mdot), PipeObj(1).OutputPressureStag(2) - PipeObj(2).OutputPressureStag(1))
    End Sub

    <Fact>
    Public Sub HeatExchanger_BalancedCounterFlowTakesItsEndDifferenceAsLmtd()
        J.Solve("Heat Exchanger Between Tanks.fth")
        ' Counter flow: the secondary enters at 560 deg. R and gives off 1000 Btu/s at C 50 Btu/s/R
        ' (out at 540) while the primary warms from 500 to 520, so both ends differ by 40 deg. R.
        Dim Hx As Integer = Enumerable.Range(1, MaxJctIndex).First(Function(j) JctObj(j).JctType = JctTypeEnum.heatx)
        With JctObj(Hx).JHeatExch
            .HexType = HexTypeEnum.CounterFlowTypeSec
            .SecondInletTempSolver = 560 : .HexCSecond = 50 : .HeatRateSolver = 1000
        End With
        For EndIndex As Integer = 1 To 2
            PipeObj(JctObj(Hx).PipeIndex(1)).OutputTemperatureStag(EndIndex) = 500
            PipeObj(JctObj(Hx).PipeIndex(2)).OutputTemperatureStag(EndIndex) = 520
        Next
        Dim Lmtd(1) As Double
        GetHexSumOutputVars(1, {0, Hx}, Lmtd, 17, "deg. R", 1, False)
        Assert.Equal(40.0, Lmtd(1), 3)
    End Sub

    <Fact>
    Public Sub TankSummary_AFiniteTanksGasMassIsNotAvailable()
        J.Solve("Two Tanks.fth")
        JctObj(1).JTank.TankType = TankTypeEnum.ClosedTank
        Dim GasMass() As Double = {0, 123}
        GetTankSumOutputVars(1, {0, 1}, GasMass, OutputUnknownParamEnum.OutputTankGasMass, "lbm", 1, False)
        Assert.Equal(CDbl(GetSpecialOutputFlags(3, False)), GasMass(1))
    End Sub

    <Fact>
    Public Sub Branch_TakesItsBoundaryFlowOutAndNoJunctionIsReportedUnbalanced()
        J.Solve("Branch With Outflow.fth")
        ' A tank at 100 ft (its pipe 60 ft below the surface) feeds a branch at 40 ft that gives
        ' off 300 gal/min; from there 100 ft to an assigned flow of 200 gal/min out, and 100 ft to
        ' a tank at 50 ft (its pipe at 40 ft): 50 ft = friction of pipes 1 and 2, pipe 2 carrying
        ' 500 gal/min less than pipe 1.
        Dim Taken As Double = 500 / J.GpmPerLbmS
        Dim Mdot As Double = J.Root(Function(M) 50 * J.PsiPerFt - J.PipeLoss(100, M) - J.PipeLoss(100, M - Taken))
        J.Near(Mdot, PipeObj(1).OutputFlowPipe)
        J.Near(Mdot - Taken, PipeObj(2).OutputFlowPipe)
        J.Near(200 / J.GpmPerLbmS, PipeObj(3).OutputFlowPipe)
        ' The flow balance of the output: the boundary flows are no imbalance.
        MessageManager.Clear()
        Using Dialogs As New DialogWatcher
            ViewResults(False, True, True, 0)
        End Using
        Assert.Empty(MessageManager.GetArchiveLines().Where(Function(L) L.StartsWith(CInt(MessageMgr.messageTypeEnum.JctFlowImbalance) & vbTab)))
    End Sub

    <Fact>
    Public Sub VolumeBalance_PassesTheFlowOnWhenTheDensityDoesNotChange()
        J.Solve("Volume Balance Between Tanks.fth")
        ' Tanks at 100 and 50 ft, a volume balance between two 100 ft pipes: its flow is
        ' -mdot (1 - rho out / rho in), 0 at one density, so 50 ft = friction of both pipes.
        Dim Mdot As Double = J.Root(Function(M) 50 * J.PsiPerFt - 2 * J.PipeLoss(100, M))
        J.Near(Mdot, PipeObj(1).OutputFlowPipe)
        J.Near(Mdot, PipeObj(2).OutputFlowPipe)
        Assert.Equal(0.0, JctObj(2).FlowJct, 6)
        J.Near(J.PipeLoss(100, Mdot), 14.6959 + 10 * J.PsiPerFt - PipeObj(1).OutputPressureStag(2))
    End Sub

    <Fact>
    Public Sub Weir_SetsItsBasinLevelByTheFrancisEquation()
        J.Solve("Weir From Tank.fth")
        ' A tank at 100 ft feeds through 200 ft of pipe a basin at 0 ft that spills over a
        ' rectangular sharp-crested weir (Francis, no end contractions, C 3.33, 0.25 ft wide)
        ' 40 ft above its bottom to the atmosphere: Q = C L H^1.5 in ft3/s and ft, so the basin
        ' stands at 40 + H, and 100 ft - (40 + H) = the pipe's friction.
        Dim Head As Func(Of Double, Double) = Function(M) (M / J.Rho / (3.33 * 0.25)) ^ (2 / 3.0)
        Dim Mdot As Double = J.Root(Function(M) (60 - Head(M)) * J.PsiPerFt - J.PipeLoss(200, M))
        J.Near(Mdot, PipeObj(1).OutputFlowPipe)
        J.Near(40 + Head(Mdot), JctObj(2).JWeir.LiquidUpElevationFt)
    End Sub

End Class
