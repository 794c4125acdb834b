''' <summary>
''' The graph set-up data (FORMGraphData): the scenarios a graph can take and the time range of a
''' scenario's results file, and the pump data of the pump graphs.
''' </summary>
Friend Class GraphData_Form
    Inherits System.Windows.Forms.Form

    ''' <summary>A pump of the pump vs system graph: its number and the flow at the end of its curve.</summary>
    Friend Class JctInfo
        Friend Number As Integer
        Friend FlowEndOfCurve As Single
    End Class

    ''' <summary>
    ''' Scenarios whose results can be graphed: the current one (the file of the current results).
    ''' For the transient graphs, also the results file's index of each pipe by its number.
    ''' </summary>
    Friend Sub SetupScenarios(ByVal AllScenarios As Boolean, ByVal Transient As Boolean)
        Dim Scenario As Integer = ComponentData.ScenarioMgr.CurrentNumber
        FORMGraph.ScenarioIDXsExisting.Clear()
        FORMGraph.ScenarioIDXsExisting.Add(Scenario)
        If Not Transient Then Exit Sub
        Dim WasOpen As Boolean = TransOutFile.FileIsOpen
        If Not WasOpen Then TransOutFile.OpenFile(False, Scenario, True, False)
        Dim FilePipes As New Dictionary(Of Integer, Integer)
        For i As Integer = 1 To TransOutFile.NumObjects(TransObjTypeEnum.TransObjTypePipe)
            FilePipes(TransOutFile.ObjectTag(TransObjTypeEnum.TransObjTypePipe, i)) = i
        Next
        FORMGraph.GraphGrTransObj.TransOutInfoPipes(Scenario) = FilePipes
        If Not WasOpen Then TransOutFile.CloseFile(False)
    End Sub

    ''' <summary>
    ''' The time range of a scenario's results: first to last output point, in Units (seconds), every
    ''' point. A steady run has one point, step 0 at time 0.
    ''' </summary>
    Friend Function GetTimeStepRangeForScenario(ByVal Scenario As Integer, ByVal Units As String, ByVal WholeRange As Boolean) As AFTGraphFunctions.AFTGraphInstruction_Standard.TimeRangeInfo
        Dim LastStep As Integer = Math.Max(0, ComponentData.TransientControl.TotalTimeSteps)
        Dim LastTime As Single = 0
        Dim WasOpen As Boolean = TransOutFile.FileIsOpen
        If Not WasOpen Then TransOutFile.OpenFile(False, Scenario, True, False)
        If TransOutFile.FileIsOpen Then
            Dim N As Integer = 0
            Dim Times() As Single = Nothing, Values() As Single = Nothing
            TransOutFile.GetRangeValues(TransObjTypeEnum.TransObjTypePipe, 1, 0, N, Values, 0, -1, -1, -1, "None", True, True, Times)
            If N > 0 Then
                LastStep = N - 1
                LastTime = Times(N)
            End If
            If Not WasOpen Then TransOutFile.CloseFile(False)
        End If
        Return New AFTGraphFunctions.AFTGraphInstruction_Standard.TimeRangeInfo(0, "0", LastStep, CStr(LastTime * Convert_From_seconds(Units)), 1)
    End Function
End Class
