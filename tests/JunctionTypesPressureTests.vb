''' <summary>
''' Assigned pressures and valves given by other loss types in a steady run: opened as File >
''' Open does, run behind the demo gate, shown as the progress dialog does (ViewResults) and
''' checked against a hand calculation with the water, pipes and tanks of JunctionTypesTests.
''' </summary>
Public Class JunctionTypesPressureTests

    Sub New()
        EXE_Mode = False
        SetVersionInfo()
        If FORMMDI Is Nothing Then FORMMDI = New MDI_Form
        If FORMMenus Is Nothing Then FORMMenus = New Menus_Form
        If FORMWorkspace Is Nothing Then FORMWorkspace = New Workspace_Form
        SolverCancelFlag = False
        SolverError = SolverErrorEnum.NO_ERRORS
        ErrorTrap = False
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

End Class
