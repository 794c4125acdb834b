''' <summary>One scenario: its name and its path down the scenario tree, names joined by "/".</summary>
Partial Friend Class Scenario
    Friend Name As String = ""
    Friend FullPath As String = ""
    ''' <summary>Index in ScenarioMgr.Scenario of the parent scenario; 0 for the base scenario.</summary>
    Friend ParentIndex As Integer

    ''' <summary>The sections of the system properties that a child scenario may take from its parent; 999 is all of them.</summary>
    Friend Enum SysPropSameAsParentSection
        Fluid = 1
        AllSections = 999
    End Enum

    ''' <summary>True for each section (SysPropSameAsParentSection) that follows the parent scenario.</summary>
    Friend SysPropsSameAsParent As New HashSet(Of SysPropSameAsParentSection)

    ''' <summary>
    ''' Makes a section of the system properties (or all of them, 999) follow the parent
    ''' scenario. The base scenario has no parent and is left as it is.
    ''' </summary>
    Friend Sub SetSysPropsSameAsParent_Fathom(ByVal Section As SysPropSameAsParentSection)
        If ParentIndex <= 0 Then Exit Sub
        If Section = SysPropSameAsParentSection.AllSections Then
            SysPropsSameAsParent.Add(SysPropSameAsParentSection.Fluid)
        Else
            SysPropsSameAsParent.Add(Section)
        End If
    End Sub

    ''' <summary>Prefix of the archive lines that keep one object's results: "OBJECT,type,level,tag,value,value,…".</summary>
    Friend Const ArchiveObject As String = "OBJECT,"
    ''' <summary>Prefix of the archive lines of the goal seek variables: "GSCVARIABLE,level,index,solver value,user value".</summary>
    Friend Const ArchiveGSCVariable As String = "GSCVARIABLE,"
    ''' <summary>Prefix of the archive lines of the goal seek goals: "GSCGOAL,level,index,achieved (solver),achieved (user),max/min object index".</summary>
    Friend Const ArchiveGSCGoal As String = "GSCGOAL,"

    ''' <summary>The kind of scenario: 0 an ordinary one, 1 a pulsation (PFA) scenario, in which only the pulse junction changes in time.</summary>
    Friend ScenarioTypeFlag As Integer

    ''' <summary>The number of pipes of the scenario (those of its results file, or of the model when it has none).</summary>
    Friend ReadOnly Property NumScenarioPipesTotal As Integer
        Get
            Return ObjectList(False).Count
        End Get
    End Property

    ''' <summary>The number of junctions of the scenario (those of its results file, or of the model when it has none).</summary>
    Friend ReadOnly Property NumScenarioJctsTotal As Integer
        Get
            Return ObjectList(True).Count
        End Get
    End Property

    ''' <summary>Field Field (1 the number, 2 the name) of pipe Index (from 0) of the scenario's pipes; "" when there is none.</summary>
    Friend Function GetPipeTagAndNameFromList(ByVal Index As Integer, ByVal Field As Integer) As String
        Return ListField(ObjectList(False), Index, Field)
    End Function

    ''' <summary>Field Field (1 the number, 2 the name, 3 the junction type code) of junction Index (from 0) of the scenario's junctions; "" when there is none.</summary>
    Friend Function GetJctTagAndNameFromList(ByVal Index As Integer, ByVal Field As Integer) As String
        Return ListField(ObjectList(True), Index, Field)
    End Function

    ''' <summary>
    ''' Finds the archived results of the object of type ObjType numbered Tag at output level
    ''' Level: Line returns its values (the text after the tag) and Err 0; Err 1 when the archive
    ''' has no such line.
    ''' </summary>
    Friend Sub GetArchiveLineForTag(ByVal ObjType As objtypesEnum, ByVal Level As Integer, ByVal Tag As Integer, ByRef Line As String, ByRef Err As Integer)
        Dim Head As String = ArchiveObject & CStr(CInt(ObjType)) & "," & CStr(Level) & "," & CStr(Tag) & ","
        Line = ""
        Err = 1
        For Each ArchiveLine As String In OutputArchive
            If ArchiveLine.StartsWith(Head, StringComparison.Ordinal) Then
                Line = ArchiveLine.Substring(Head.Length)
                Err = 0
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>Puts the goal seek variables' final values of output level Level back from the archive (GSCVARIABLE lines).</summary>
    Friend Sub UnarchiveGSCVariableData(ByVal Level As Integer)
        For Each Fields As String() In GSCLines(ArchiveGSCVariable, Level)
            Dim Index As Integer = CommonNumbers.CInteger(Fields(0), False)
            If Index < 1 Or Index > GSCManager.NumVariables Or Fields.Length < 3 Then Continue For
            With GSCManager.VariableObj(Index)
                .VariableValueSolver = CommonNumbers.CSingle(Fields(1), False, True)
                .VariableValueUser = CommonNumbers.CSingle(Fields(2), False, True)
            End With
        Next
    End Sub

    ''' <summary>Puts the goal seek goals' achieved values of output level Level back from the archive (GSCGOAL lines).</summary>
    Friend Sub UnarchiveGSCGoalData(ByVal Level As Integer)
        For Each Fields As String() In GSCLines(ArchiveGSCGoal, Level)
            Dim Index As Integer = CommonNumbers.CInteger(Fields(0), False)
            If Index < 1 Or Index > GSCManager.NumGoals Or Fields.Length < 4 Then Continue For
            With GSCManager.GoalObj(Index)
                .GoalActualSolver = CommonNumbers.CSingle(Fields(1), False, True)
                .GoalActualUser = CommonNumbers.CSingle(Fields(2), False, True)
                .MaxMinObjIndex = CommonNumbers.CInteger(Fields(3), False)
            End With
        Next
    End Sub

    ''' <summary>
    ''' Keeps the goal seek variables' and goals' final values in the archive at output level 1
    ''' (ScenarioManager.ArchiveOutput calls it after the run records).
    ''' </summary>
    Friend Sub ArchiveGSCData()
        OutputArchive.RemoveAll(Function(L) L.StartsWith(ArchiveGSCVariable, StringComparison.Ordinal) OrElse L.StartsWith(ArchiveGSCGoal, StringComparison.Ordinal))
        For I As Integer = 1 To GSCManager.NumVariables
            With GSCManager.VariableObj(I)
                OutputArchive.Add(ArchiveGSCVariable & "1," & CStr(I) & "," & CDecimalWrite(ToSTR(.VariableValueSolver)) & "," & CDecimalWrite(ToSTR(.VariableValueUser)))
            End With
        Next
        For I As Integer = 1 To GSCManager.NumGoals
            With GSCManager.GoalObj(I)
                OutputArchive.Add(ArchiveGSCGoal & "1," & CStr(I) & "," & CDecimalWrite(ToSTR(.GoalActualSolver)) & "," & CDecimalWrite(ToSTR(.GoalActualUser)) & "," & CStr(.MaxMinObjIndex))
            End With
        Next
    End Sub

    ' The fields (after the level) of the archive lines with this prefix and level.
    Private Function GSCLines(ByVal Prefix As String, ByVal Level As Integer) As List(Of String())
        Dim Result As New List(Of String())
        Dim Head As String = Prefix & CStr(Level) & ","
        For Each ArchiveLine As String In OutputArchive
            If ArchiveLine.StartsWith(Head, StringComparison.Ordinal) Then Result.Add(ArchiveLine.Substring(Head.Length).Split(","c))
        Next
        Return Result
    End Function

    ' The scenario's pipes (Junctions False) or junctions, each as its fields: number, name (and
    ' type code for a junction). The objects are those of the scenario's results file, named from
    ' the model; without a readable results file, the model's own.
    Private Function ObjectList(ByVal Junctions As Boolean) As List(Of String())
        Dim ScenarioIndex As Integer = Array.IndexOf(ScenarioMgr.Scenario, Me)
        Dim Stamp As String = CStr(Junctions) & "|" & CStr(MaxPipeIndex) & "|" & CStr(MaxJctIndex) & "|" & TransientOutputFileNameFullPath
        If DoesOutFileExist Then Stamp &= "|" & IO.File.GetLastWriteTimeUtc(TransientOutputFileNameFullPath).Ticks.ToString()
        Dim Cached As List(Of String()) = Nothing
        If mvarObjectLists.TryGetValue(Stamp, Cached) Then Return Cached

        Dim Result As New List(Of String())
        Dim Tags As New List(Of Integer)
        If ScenarioIndex > 0 AndAlso DoesOutFileExist Then
            Dim Results As New TransientOutputFile
            Results.OpenFile(True, ScenarioIndex, True, False)
            If Results.FileIsOpen Then
                Dim ObjType As TransObjTypeEnum = If(Junctions, TransObjTypeEnum.TransObjTypeJct, TransObjTypeEnum.TransObjTypePipe)
                For I As Integer = 1 To Results.NumObjects(ObjType)
                    Tags.Add(Results.ObjectTag(ObjType, I))
                Next
                Results.CloseFile(False)
            End If
        End If
        If Tags.Count = 0 Then
            For I As Integer = 1 To If(Junctions, MaxJctIndex, MaxPipeIndex)
                Tags.Add(If(Junctions, JctObj(I).Number, PipeObj(I).Number))
            Next
        End If
        For Each Tag As Integer In Tags
            Dim Name As String = ""
            Dim TypeCode As Integer = 0
            If Junctions Then
                For J As Integer = 1 To MaxJctIndex
                    If JctObj(J).Number = Tag Then Name = JctObj(J).Name : TypeCode = JctObj(J).JctType : Exit For
                Next
                Result.Add(New String() {CStr(Tag), Name, CStr(TypeCode)})
            Else
                For P As Integer = 1 To MaxPipeIndex
                    If PipeObj(P).Number = Tag Then Name = PipeObj(P).Name : Exit For
                Next
                Result.Add(New String() {CStr(Tag), Name})
            End If
        Next
        mvarObjectLists(Stamp) = Result
        Return Result
    End Function
    ' The lists ObjectList built last, by what they were built from (kind, model size, results file and its time).
    Private ReadOnly mvarObjectLists As New Dictionary(Of String, List(Of String()))

    ' Field Field (from 1) of entry Index (from 0) of List; "" when there is none.
    Private Shared Function ListField(ByVal List As List(Of String()), ByVal Index As Integer, ByVal Field As Integer) As String
        If Index < 0 Or Index >= List.Count Then Return ""
        If Field < 1 Or Field > List(Index).Length Then Return ""
        Return List(Index)(Field - 1)
    End Function

    Friend Const ArchiveGeneral As String = "GENERAL,"
    Friend Const ArchiveFile As String = "OUTFILE,"
    Friend Const ArchiveResult As String = "RESULT,"
    Friend Const ArchiveMessage As String = "MESSAGE,"

    ''' <summary>File name (with extension, no folder) of the scenario's results file; it lies beside the model.</summary>
    Friend TransientOutputFileName As String = ""
    ''' <summary>Name, without extension, of the scenario's printed output file.</summary>
    Friend ScenarioOutputFileName As String = ""
    ''' <summary>True when the scenario is one of those a batch run of selected scenarios runs.</summary>
    Friend IncludeInBatchFile As Boolean

    ''' <summary>
    ''' The scenario's saved run, one line each, in the order ArchiveOutput and
    ''' ArchiveMsgMgrOutput write them: "GENERAL,type,record", "OUTFILE,name", "RESULT,results
    ''' file line", "MESSAGE,message". The model file keeps these lines as they are.
    ''' </summary>
    Friend OutputArchive As New List(Of String)

    ''' <summary>The full path of the results file, beside the model; "" when the scenario has none.</summary>
    Friend ReadOnly Property TransientOutputFileNameFullPath As String
        Get
            Dim Name As String = TransientOutputFileName
            If String.IsNullOrEmpty(Name) Then Name = ArchivedFileName()
            If String.IsNullOrEmpty(Name) Then Return ""
            Return CommonFiles.BuildFilePath(Name, 7, 0)
        End Get
    End Property

    ''' <summary>True when the scenario's results file is there.</summary>
    Friend ReadOnly Property DoesOutFileExist As Boolean
        Get
            Return CommonFiles.FileExists(TransientOutputFileNameFullPath)
        End Get
    End Property

    ''' <summary>The archived messages (MessageMgr archive lines).</summary>
    Friend Function GetAllMsgMgrArchiveLines() As List(Of String)
        Return OutputArchive.Where(Function(l) l.StartsWith(ArchiveMessage)).Select(Function(l) l.Substring(ArchiveMessage.Length)).ToList()
    End Function

    ''' <summary>True when the scenario has an archived run whose results file is there or can be written back from the archive.</summary>
    Friend Function HasArchivedOutput() As Boolean
        If Not OutputArchive.Any(Function(l) l.StartsWith(ArchiveGeneral)) Then Return False
        If DoesOutFileExist Then Return True
        Return OutputArchive.Any(Function(l) l.StartsWith(ArchiveResult))
    End Function

    ''' <summary>Writes the results file again from the copy in the archive (a model saved with results, opened where its results file is missing).</summary>
    Friend Sub RestoreResultsFile()
        If String.IsNullOrEmpty(TransientOutputFileName) Then TransientOutputFileName = ArchivedFileName()
        Dim Lines As List(Of String) = OutputArchive.Where(Function(l) l.StartsWith(ArchiveResult)).Select(Function(l) l.Substring(ArchiveResult.Length)).ToList()
        If Lines.Count = 0 OrElse String.IsNullOrEmpty(TransientOutputFileName) Then Exit Sub
        Try
            IO.File.WriteAllLines(TransientOutputFileNameFullPath, Lines)
        Catch ex As Exception
            CommonFiles.WriteLog(ex)
        End Try
    End Sub

    Private Function ArchivedFileName() As String
        For Each Line As String In OutputArchive
            If Line.StartsWith(ArchiveFile) Then Return Line.Substring(ArchiveFile.Length)
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Stores the current run in this (the active) scenario: with KeepOutput its results go to the
    ''' scenario's archive (ScenarioMgr.ArchiveOutput, silently), then the model file is saved so
    ''' the scenario keeps them.
    ''' </summary>
    Friend Sub UpdateCurrentScenarioSettings(ByVal KeepOutput As Boolean)
        If KeepOutput AndAlso OutputData.IsThereOutput Then ScenarioMgr.ArchiveOutput(True)
        SaveBuildFile(0, 0, True, False, True, Nothing)
    End Sub

    ''' <summary>Greater than 0: the scenario may be looked at but not changed (spec windows open read-only).</summary>
    Friend ReadOnlyScenarioFlag As Integer

End Class
