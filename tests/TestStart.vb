''' <summary>
''' What every test class does first: the program set up as its start does, but with EXE_Mode
''' False, so that the test's own runs begin behind the demo gate; the main windows made once.
''' </summary>
Friend Module TestStart

    Friend Sub StartBehindTheGate()
        ' Under Mono, libgdiplus frees fonts and other drawing objects that the finalizer thread
        ' collects without a lock; let the last test's garbage go now, while nothing draws.
        GC.Collect()
        GC.WaitForPendingFinalizers()
        EXE_Mode = False
        SetVersionInfo()
        If FORMMDI Is Nothing Then FORMMDI = New MDI_Form
        If FORMMenus Is Nothing Then FORMMenus = New Menus_Form
        If FORMWorkspace Is Nothing Then FORMWorkspace = New Workspace_Form
        SolverCancelFlag = False
        SolverError = SolverErrorEnum.NO_ERRORS    ' as StartSolver clears it before a run
        ErrorTrap = False
    End Sub

End Module
