''' <summary>
''' Assigned pressures and valves given by other loss types in a steady run: opened as File >
''' Open does, run behind the demo gate, shown as the progress dialog does (ViewResults) and
''' checked against a hand calculation with the water, pipes and tanks of JunctionTypesTests.
''' </summary>
Public Class JunctionTypesPressureTests

    Sub New()
        StartBehindTheGate()
    End Sub

    Private Const PsiPerFt As Double = JunctionTypesTests.PsiPerFt

    <Fact>
    Public Sub AssignedPressure_FixesThePressureOfItsPipeEnd()
        MessageManager.Clear()
        JunctionTypesTests.Solve("Assigned Pressures With Tanks.fth")
        ViewResults(False, True, True, 0)
        ' Two lines of one 100 ft pipe. J1 at 0 ft holds 40 psia (stagnation: Stagnation 0;
        ' PressureType 1, a pressure) and feeds a tank at 50 ft; a tank at 100 ft feeds J4 at
        ' 0 ft holding 20 psia. Each pipe's friction takes the difference of the grades.
        Dim M1 As Double = JunctionTypesTests.Root(Function(M) 40 - 14.6959 - 50 * PsiPerFt - JunctionTypesTests.PipeLoss(100, M))
        Dim M2 As Double = JunctionTypesTests.Root(Function(M) 14.6959 + 100 * PsiPerFt - 20 - JunctionTypesTests.PipeLoss(100, M))
        JunctionTypesTests.Near(158.8, M1)
        JunctionTypesTests.Near(526.2, M2)
        JunctionTypesTests.Near(M1, PipeObj(1).OutputFlowPipe)
        JunctionTypesTests.Near(M2, PipeObj(2).OutputFlowPipe)
        JunctionTypesTests.Near(40, JctObj(1).OutputPressureStag)
        JunctionTypesTests.Near(20, PipeObj(2).OutputPressureStag(2))
        ' The flow in or out of an assigned pressure is no imbalance.
        Assert.DoesNotContain(MessageManager.GetArchiveLines(), Function(L) L.StartsWith(CInt(MessageMgr.messageTypeEnum.JctFlowImbalance) & vbTab))
    End Sub

    <Fact>
    Public Sub Valve_TakesTheLossOfItsKv()
        JunctionTypesTests.Solve("Kv Valve Between Tanks.fth")
        ViewResults(False, True, True, 0)
        ' The valve line of JunctionTypesTests with a valve of Kv 400 (loss type 7, m3/h per
        ' bar^0.5): 50 ft = friction of 200 ft + dP, dP = SG (Q/Kv)^2 bar with Q in m3/h.
        Dim ValveLoss As Func(Of Double, Double) = Function(M) 14.5038 * (M / JunctionTypesTests.Rho * 0.0283168 * 3600 / 400.0) ^ 2
        Dim Mdot As Double = JunctionTypesTests.Root(Function(M) 50 * PsiPerFt - 2 * JunctionTypesTests.PipeLoss(100, M) - ValveLoss(M))
        JunctionTypesTests.Near(202.9, Mdot)
        JunctionTypesTests.Near(Mdot, PipeObj(1).OutputFlowPipe)
        JunctionTypesTests.Near(ValveLoss(Mdot), PipeObj(1).OutputPressureStag(2) - PipeObj(2).OutputPressureStag(1))
    End Sub

    <Fact>
    Public Sub CheckValve_TakesTheLossOfItsLossCurve()
        JunctionTypesTests.Solve("Check Valve Curve Between Tanks.fth")
        ' The valve line with a check valve of loss type 5 (a curve of the loss against the flow,
        ' here a polynomial: CurveFitType 1): dP = 4E-6 Q^2 psid with Q in gal/min, as a Cv of 500.
        Dim ValveLoss As Func(Of Double, Double) = Function(M) 0.000004 * (M * JunctionTypesTests.GpmPerLbmS) ^ 2
        Dim Mdot As Double = JunctionTypesTests.Root(Function(M) 50 * PsiPerFt - 2 * JunctionTypesTests.PipeLoss(100, M) - ValveLoss(M))
        JunctionTypesTests.Near(Mdot, PipeObj(1).OutputFlowPipe)
        JunctionTypesTests.Near(ValveLoss(Mdot), PipeObj(1).OutputPressureStag(2) - PipeObj(2).OutputPressureStag(1))
    End Sub

End Class
