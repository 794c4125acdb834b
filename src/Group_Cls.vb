''' <summary>
''' One workspace group (an item of WkspGroups). A general group may carry its own fluid: the
''' fluid's name and type and the temperature and pressure its properties are taken at, used
''' for the group's pipes when Apply is True.
''' </summary>
Friend Class Group_Cls

    Friend Enum grouptypeEnum
        grouptypeGeneral = 0
    End Enum

    Friend GroupName As String = ""
    Friend GroupType As grouptypeEnum = grouptypeEnum.grouptypeGeneral
    ''' <summary>True: the group's fluid is used for its pipes (FluidGroup_Form's "Use As Fluid Group").</summary>
    Friend Apply As Boolean
    ''' <summary>The fluid; FluidType 0 means no fluid is set.</summary>
    Friend Fluidname As String = ""
    Friend FluidType As Integer
    Friend Temperature As Single
    Friend TemperatureUnits As String = "None"
    Friend Pressure As Single
    Friend PressureUnits As String = "None"

    ''' <summary>Takes the fluid, its temperature and its pressure from a pipe (the fluid dialog's work pipe).</summary>
    Friend Sub CopyFluidDataFrom(ByVal SourcePipe As Pipe_Cls)
        With SourcePipe
            Fluidname = .FluidName
            FluidType = .FluidType
            Temperature = .FluidTemperature
            TemperatureUnits = .FluidTemperatureUnits
            Pressure = .FluidPressure
            PressureUnits = .FluidPressureUnits
        End With
    End Sub

    ''' <summary>Copies every field of another group.</summary>
    Friend Sub CopyMeFrom(ByVal OtherGroup As Group_Cls)
        With OtherGroup
            GroupName = .GroupName
            GroupType = .GroupType
            Apply = .Apply
            Fluidname = .Fluidname
            FluidType = .FluidType
            Temperature = .Temperature
            TemperatureUnits = .TemperatureUnits
            Pressure = .Pressure
            PressureUnits = .PressureUnits
            mvarPipeTags = New List(Of Integer)(.mvarPipeTags)
            mvarPipeIndexes = New List(Of Integer)(.mvarPipeIndexes)
            mvarJctTags = New List(Of Integer)(.mvarJctTags)
            mvarJctIndexes = New List(Of Integer)(.mvarJctIndexes)
            SubGroups = New List(Of String)(.SubGroups)
        End With
    End Sub

    ''' <summary>
    ''' The group's pipes along one flow path for the NFPA report: PipeIndexList(1 To NumInList)
    ''' holds their indexes in PipeObj, from the pipe that no other pipe of the group feeds, each
    ''' next pipe starting at the junction where the one before ends. NumPipes is the number of
    ''' pipes in the group; NumInList is less when the pipes do not make one connected path.
    ''' </summary>
    Friend Sub BuildNFPAFlowPipeList(ByVal NumPipes As Integer, ByRef PipeIndexList() As Integer, ByRef NumInList As Integer)
        Dim Pipes As New List(Of Integer)
        Dim Current As Integer = 0

        SetObjectIndices()
        For k As Integer = 1 To Math.Min(NumPipes, Me.NumPipes())
            If PipeIndex(k) > 0 Then Pipes.Add(PipeIndex(k))
        Next
        ReDim PipeIndexList(Math.Max(NumPipes, 0))
        NumInList = 0

        ' The first pipe: its upstream junction is not the downstream junction of another pipe of the group.
        For Each p As Integer In Pipes
            Dim Fed As Boolean = False
            For Each q As Integer In Pipes
                If q <> p AndAlso PipeObj(q).DownstreamJctIndex = PipeObj(p).UpstreamJctIndex Then Fed = True : Exit For
            Next
            If Not Fed Then Current = p : Exit For
        Next

        Do While Current > 0
            Pipes.Remove(Current)
            NumInList += 1
            PipeIndexList(NumInList) = Current
            Dim NextPipe As Integer = 0
            For Each q As Integer In Pipes
                If PipeObj(q).UpstreamJctIndex = PipeObj(Current).DownstreamJctIndex Then NextPipe = q : Exit For
            Next
            Current = NextPipe
        Loop
    End Sub

    ''' <summary>Numbers (tags) of the group's pipes and junctions, 1-based; SetObjectIndices finds their indexes.</summary>
    Private mvarPipeTags As New List(Of Integer) From {0}
    Private mvarJctTags As New List(Of Integer) From {0}
    Private mvarPipeIndexes As New List(Of Integer) From {0}
    Private mvarJctIndexes As New List(Of Integer) From {0}
    ''' <summary>Names of the groups inside this one.</summary>
    Friend SubGroups As New List(Of String)

    Friend Sub AddPipeTag(ByVal Tag As Integer)
        If Not mvarPipeTags.Contains(Tag) Then mvarPipeTags.Add(Tag) : mvarPipeIndexes.Add(0)
    End Sub

    Friend Sub AddJctTag(ByVal Tag As Integer)
        If Not mvarJctTags.Contains(Tag) Then mvarJctTags.Add(Tag) : mvarJctIndexes.Add(0)
    End Sub

    Friend Function NumPipes() As Integer
        Return mvarPipeTags.Count - 1
    End Function

    Friend Function NumJcts() As Integer
        Return mvarJctTags.Count - 1
    End Function

    Friend ReadOnly Property NumSubGroups As Integer
        Get
            Return SubGroups.Count
        End Get
    End Property

    Friend ReadOnly Property PipeTag(ByVal Index As Integer) As Integer
        Get
            Return mvarPipeTags(Index)
        End Get
    End Property

    Friend ReadOnly Property JctTag(ByVal Index As Integer) As Integer
        Get
            Return mvarJctTags(Index)
        End Get
    End Property

    ''' <summary>Index in PipeObj of the group's pipe Index (0 when the pipe no longer exists).</summary>
    Friend ReadOnly Property PipeIndex(ByVal Index As Integer) As Integer
        Get
            Return mvarPipeIndexes(Index)
        End Get
    End Property

    Friend ReadOnly Property JctIndex(ByVal Index As Integer) As Integer
        Get
            Return mvarJctIndexes(Index)
        End Get
    End Property

    Friend Function IsPipeInGroup(ByVal Tag As Integer) As Boolean
        Return mvarPipeTags.IndexOf(Tag, 1) > 0
    End Function

    Friend Function IsJctInGroup(ByVal Tag As Integer) As Boolean
        Return mvarJctTags.IndexOf(Tag, 1) > 0
    End Function

    ''' <summary>Finds the index in PipeObj / JctObj of every pipe and junction of the group from its tag.</summary>
    Friend Sub SetObjectIndices()
        For k As Integer = 1 To NumPipes()
            mvarPipeIndexes(k) = 0
            For i As Integer = 1 To MaxPipeIndex
                If PipeObj(i).Number = mvarPipeTags(k) Then mvarPipeIndexes(k) = i : Exit For
            Next
        Next
        For k As Integer = 1 To NumJcts()
            mvarJctIndexes(k) = 0
            For j As Integer = 1 To MaxJctIndex
                If JctObj(j).Number = mvarJctTags(k) Then mvarJctIndexes(k) = j : Exit For
            Next
        Next
    End Sub

End Class
