''' <summary>The flow balance check of a run's output (DispGenFlowBal): the junctions whose net flow is an imbalance are reported.</summary>
Public Class FlowBalanceTests

    Private Shared ReadOnly Data As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "data"))

    Sub New()
        StartBehindTheGate()
        SetUpOutput()
    End Sub

    ''' <summary>Opens a copy of a model of tests/data, runs it (behind the gate: RunSolver) and shows the results as a run does.</summary>
    Private Shared Sub RunAndShow(Name As String)
        Dim Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "flowbalance-tests")
        IO.Directory.CreateDirectory(Folder)
        ProjectPathName = IO.Path.Combine(Folder, Name)
        IO.File.Copy(IO.Path.Combine(Data, Name), ProjectPathName, True)
        Dim ErrorText As String = ""
        Assert.True(OpenNamedBuildFile(False, ErrorText), ErrorText)
        FORMSolutionProgress = New SolutionProgress_Form
        MessageManager.Clear()
        Using Dialogs As New DialogWatcher
            RunSolver(runsolverEnum.runsolverNewRun)
            Assert.Equal(SolverErrorEnum.NO_ERRORS, SolverError)
            ViewResults(False, True, True, 0)
        End Using
    End Sub

    Private Shared Function ImbalanceWarnings() As List(Of String)
        Return MessageManager.GetArchiveLines().Where(Function(L) L.StartsWith(CInt(MessageMgr.messageTypeEnum.JctFlowImbalance) & vbTab)).ToList()
    End Function

    <Fact>
    Public Sub TwoTanks_AReservoirsNetFlowIsNoImbalance()
        RunAndShow("Two Tanks.fth")
        Assert.NotEqual(0.0, PipeObj(1).OutputFlowPipe)
        Assert.Empty(ImbalanceWarnings())
    End Sub

    <Fact>
    Public Sub ThreeTanks_AFlowThatDoesNotBalanceAtTheBranchIsReported()
        RunAndShow("Three Tanks.fth")
        Assert.Empty(ImbalanceWarnings())

        ' The results written again with one of the branch's pipes carrying 10% more.
        PipeObj(3).OutputFlowPipe *= 1.1
        TransOutFile.CreateAndOpenFile()
        TransOutFile.WriteCurrentOutput()
        TransOutFile.CloseFile(False)
        MessageManager.Clear()
        ViewResults(False, True, True, 0)
        Dim Warnings As List(Of String) = ImbalanceWarnings()
        Assert.Equal(1, Warnings.Count)
        Assert.Contains(vbTab & "J4 Branch" & vbTab, Warnings(0))
    End Sub

End Class
