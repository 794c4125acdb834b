''' <summary>
''' The model's scenarios; scenario 1 is the base scenario and CurrentNumber the one loaded.
''' </summary>
Partial Friend Class ScenarioManager

    Friend Scenario() As Scenario
    Friend NumScenarios As Integer
    Friend CurrentNumber As Integer

    Sub New()
        ReDim Scenario(1)
        Scenario(1) = New Scenario With {.Name = "Base Scenario", .FullPath = "Base Scenario"}
        NumScenarios = 1
        CurrentNumber = 1
    End Sub

    ''' <summary>The scenario loaded now (Scenario(CurrentNumber)).</summary>
    Friend ReadOnly Property ActiveScenario As Scenario
        Get
            Return Scenario(CurrentNumber)
        End Get
    End Property

    ''' <summary>
    ''' Takes the raw-data block (a RawDataSet record) that starts at IPos in ScenarioString and
    ''' the one at ParentPos in ParentString, moving both positions past their blocks, and
    ''' compares the two as one field with CompareDataString (the same ActionType, DataType and
    ''' JctTypeDataSource as the fields around it). Returns the text CompareDataString gives for
    ''' it, to be appended to the scenario record being built.
    ''' </summary>
    Friend Function BuildRawDataScenarioData(ByVal ActionType As Integer, ByRef IPos As Integer, ByVal ScenarioString As String, ByRef ParentPos As Integer, ByVal ParentString As String, ByVal SepType As Integer, ByRef DataType As datasourceEnum, ByRef JctTypeDataSource As datasourceEnum, Optional ByVal ScenarioName As String = "") As String
        Dim ScenarioData As New RawDataSet
        Dim ParentData As New RawDataSet
        Dim Result As String = ""
        Dim ScenarioStart As Integer = IPos
        Dim ParentStart As Integer = ParentPos

        ScenarioData.ParseDataSetData(ScenarioString, IPos)
        ParentData.ParseDataSetData(ParentString, ParentPos)
        Dim ScenarioBlock As String = BlockText(ScenarioString, ScenarioStart, IPos)
        Dim ParentBlock As String = BlockText(ParentString, ParentStart, ParentPos)
        Dim ScenarioCount As Integer = If(ScenarioBlock.Length = 0, 1, 0)
        Dim ParentCount As Integer = If(ParentBlock.Length = 0, 1, 0)
        CompareDataString(ActionType, Result, ScenarioBlock, ParentBlock, DataType, JctTypeDataSource, ScenarioCount, ParentCount, 0)
        Return Result
    End Function

    ''' <summary>The text of a block from StartPos up to (not including) the separator before EndPos.</summary>
    Private Function BlockText(ByVal DataString As String, ByVal StartPos As Integer, ByVal EndPos As Integer) As String
        If DataString Is Nothing OrElse StartPos < 1 OrElse StartPos > DataString.Length Then Return ""
        Dim Last As Integer = Math.Min(EndPos - 2, DataString.Length)
        If Last < StartPos Then Return ""
        Return DataString.Substring(StartPos - 1, Last - StartPos + 1)
    End Function

#Region " Multi-scenario output "
    ''' <summary>Where the current scenario goes in a multi-scenario table: only at its place in the list, first, or first and at its place.</summary>
    Friend Enum outscenDispCurrentEnum
        outscenDispCurrentInList = 0
        outscenDispCurrentFirst = 1
        outscenDispCurrentBoth = 2
    End Enum

    ''' <summary>How a multi-scenario table names a scenario: its name or its full path.</summary>
    Friend Enum outscenNameEnum
        outscenNameShort = 0
        outscenNameFull = 1
    End Enum

    Friend MSOutputDispCurrent As outscenDispCurrentEnum = outscenDispCurrentEnum.outscenDispCurrentFirst
    Friend MSOutputNameFormat As outscenNameEnum = outscenNameEnum.outscenNameShort

    ''' <summary>The number of scenarios selected for multi-scenario output.</summary>
    Friend NumMSOutputScenarios As Integer
    ''' <summary>The selected scenarios (1 … NumMSOutputScenarios, ScenarioMgr indexes); slot 1 always exists.</summary>
    Friend MSOutputScenarioIndex() As Integer = New Integer(1) {}
    ''' <summary>Whether each selected scenario's results could be shown (set when the output is built).</summary>
    Friend MSOutputScenarioError() As MultiScenErrorEnum = New MultiScenErrorEnum(1) {}
    ''' <summary>The colour of each selected scenario in graphs.</summary>
    Friend MSOutputScenarioColor() As Color = New Color(1) {Color.Black, Color.Black}

    ''' <summary>The position of scenario ScenarioNumber in the multi-scenario selection; 0 when it is not selected.</summary>
    Friend Function GetMSOutputScenarioOrderNumber(ByVal ScenarioNumber As Integer) As Integer
        For i As Integer = 1 To NumMSOutputScenarios
            If MSOutputScenarioIndex(i) = ScenarioNumber Then Return i
        Next
        Return 0
    End Function
#End Region

#Region " Scenarios by name "
    ''' <summary>True while archived output is being read back into the model.</summary>
    Friend ProcessingUnarchive As Boolean

    ''' <summary>
    ''' The path of the current scenario down the scenario tree. Setting it to the path of
    ''' another scenario makes that one current (the model holds the data of one scenario).
    ''' </summary>
    Friend Property CurrentPathName As String
        Get
            Return ActiveScenario.FullPath
        End Get
        Set(ByVal Value As String)
            Dim Index As Integer = GetScenarioIndex(Value)
            If Index > 0 Then CurrentNumber = Index
        End Set
    End Property

    ''' <summary>The index of the scenario with this path (or, failing that, this name); 0 when there is none.</summary>
    Friend Function GetScenarioIndex(ByVal PathName As String) As Integer
        If PathName Is Nothing Then Return 0
        Dim Wanted As String = PathName.Trim
        For i As Integer = 1 To NumScenarios
            If String.Equals(Scenario(i).FullPath, Wanted, StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        For i As Integer = 1 To NumScenarios
            If String.Equals(Scenario(i).Name, Wanted, StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Makes the scenario with this path current (the model file holds one scenario's data, which
    ''' stays loaded). UpdateWorkspace lists the model in the workspace again; ShowResults shows
    ''' the scenario's saved results. Nothing changes when no scenario has this path.
    ''' </summary>
    Friend Sub LoadNewScenario(ByVal PathName As String, ByVal UpdateWorkspace As Boolean, ByVal ShowResults As Boolean)
        Dim Index As Integer = GetScenarioIndex(PathName)
        If Index = 0 Then Exit Sub
        CurrentNumber = Index
        If UpdateWorkspace AndAlso FORMWorkspace IsNot Nothing Then FORMWorkspace.FillObjectList()
        If ShowResults Then SolveMod.DisplayArchiveData()
    End Sub

    ''' <summary>Takes every scenario out of the batch run.</summary>
    Friend Sub ClearBatchFlag()
        For i As Integer = 1 To NumScenarios
            Scenario(i).IncludeInBatchFile = False
        Next
    End Sub
#End Region

#Region " Archive "
    ''' <summary>True when the current scenario has saved results: its archive and its results file (or the copy in the archive).</summary>
    Friend Function DoesCurrentHaveDataAvailable() As Boolean
        Return ActiveScenario.HasArchivedOutput()
    End Function

    ''' <summary>
    ''' Keeps the current scenario's run in its archive (saved with the model): the run summary
    ''' records of ArchiveGeneralInfo (1 run, 2 valve changes, 3 sizing, 7 transient end), the
    ''' results file's name and a copy of its lines. With Silent a missing results file is not reported.
    ''' </summary>
    Friend Sub ArchiveOutput(ByVal Silent As Boolean)
        Dim Scen As Scenario = ActiveScenario
        Dim SB As New System.Text.StringBuilder
        Dim Kept As List(Of String) = Scen.OutputArchive.Where(Function(l) l.StartsWith(Global.CodeBase.Scenario.ArchiveMessage)).ToList()

        Scen.OutputArchive.Clear()
        For Each DataType As Integer In New Integer() {1, 2, 3, 7}
            Dim DT As Integer = DataType
            SolveMod.ArchiveGeneralInfo(DT, SB)
            Scen.OutputArchive.Add(Global.CodeBase.Scenario.ArchiveGeneral & DataType & "," & SB.ToString())
        Next
        Scen.OutputArchive.Add(Global.CodeBase.Scenario.ArchiveFile & Scen.TransientOutputFileName)
        If CommonFiles.FileExists(Scen.TransientOutputFileNameFullPath) Then
            For Each Line As String In IO.File.ReadAllLines(Scen.TransientOutputFileNameFullPath)
                Scen.OutputArchive.Add(Global.CodeBase.Scenario.ArchiveResult & Line)
            Next
        ElseIf Not Silent Then
            CommonFiles.WriteLog(New IO.FileNotFoundException("The results file to archive is missing.", Scen.TransientOutputFileNameFullPath))
        End If
        If FORMMDI.gscAccess = gscAccessEnum.gscAccessUse Then Scen.ArchiveGSCData()
        Scen.OutputArchive.AddRange(Kept)
    End Sub

    ''' <summary>Keeps the run's messages (MessageManager) in the current scenario's archive.</summary>
    Friend Sub ArchiveMsgMgrOutput()
        Dim Scen As Scenario = ActiveScenario
        Scen.OutputArchive.RemoveAll(Function(l) l.StartsWith(Global.CodeBase.Scenario.ArchiveMessage))
        For Each Line As String In MessageManager.GetArchiveLines()
            Scen.OutputArchive.Add(Global.CodeBase.Scenario.ArchiveMessage & Line)
        Next
    End Sub

    ''' <summary>
    ''' Puts the current scenario's saved run back into the model: the run summary records, the
    ''' messages, and the final flows, pressures, temperatures and status of every pipe and
    ''' junction from its results file. StatusOnly (a second pass after the model status was set
    ''' up again) puts back the solution status alone. Level 1 is the final output point, the only
    ''' level kept. SolverError becomes UNARCHIVE_ERROR when the results cannot be read.
    ''' </summary>
    Friend Sub UnarchiveOutput(ByVal Level As Integer, ByVal StatusOnly As Boolean)
        Dim Scen As Scenario = ActiveScenario
        Dim WasProcessing As Boolean = ProcessingUnarchive
        ProcessingUnarchive = True
        Try
            If Not StatusOnly Then
                For Each Line As String In Scen.OutputArchive
                    If Not Line.StartsWith(Global.CodeBase.Scenario.ArchiveGeneral) Then Continue For
                    Dim Rest As String = Line.Substring(Global.CodeBase.Scenario.ArchiveGeneral.Length)
                    Dim Comma As Integer = Rest.IndexOf(","c)
                    Dim DataType As Integer
                    If Comma < 1 OrElse Not Integer.TryParse(Rest.Substring(0, Comma), DataType) Then Continue For
                    If Rest.Length = Comma + 1 Then Continue For
                    SolveMod.UnarchiveGeneralInfo(DataType, New System.Text.StringBuilder(Rest.Substring(Comma + 1)))
                Next
                MessageManager.loadMsgs(Scen.GetAllMsgMgrArchiveLines())
            End If

            Dim Results As New TransientOutputFile
            Results.OpenFile(True, CurrentNumber, True, False)
            If Not Results.LoadSolutionIntoModel(StatusOnly) Then SolveMod.SolverError = SolveMod.SolverErrorEnum.UNARCHIVE_ERROR
            Results.CloseFile(False)
        Finally
            ProcessingUnarchive = WasProcessing
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Renames junction tag OldTag to NewTag in the junction deltas the other scenarios keep. The
    ''' scenarios of this program share the model's one list (GlobalDeclarations.JctDeltas), which
    ''' Output_Mod.ChangeJctDeltas has already renamed, so no other list holds the tag.
    ''' </summary>
    Friend Sub ChangeJctDeltaTags(ByVal OldTag As Integer, ByVal NewTag As Integer)
    End Sub

    ''' <summary>
    ''' Index of the object of kind ObjKind (1 junction, else pipe) numbered Number in the active
    ''' scenario's parent, for comparing with the parent's data; 0 when the active scenario has
    ''' no parent. The model holds one scenario's objects at a time, so the index is that of the
    ''' object of the same number, whose data is the parent's while nothing has been changed.
    ''' </summary>
    Friend Function FindParentArrayIndex(ByVal ObjKind As Integer, ByVal Number As Integer) As Integer
        If ActiveScenario Is Nothing OrElse ActiveScenario.ParentIndex <= 0 Then Return 0
        If ObjKind = 1 Then Return JctIndexFromTag(Number)
        Return PipeIndexFromTag(Number)
    End Function

End Class
