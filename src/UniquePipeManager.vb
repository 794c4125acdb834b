''' <summary>
''' The distinct pipe kinds of the cost report and sizing (ComponentData.UniquePipeSet), 1 to
''' NumUniquePipes: pipes of the same material, size and type share one entry, which keeps the
''' cost items of that kind and the IDs of the additional losses (fittings) that go with it.
''' UniquePipeSet(i) and UniquePipeSet.Pipe(i) give entry i.
''' </summary>
Friend Class UniquePipeManager

    Private ReadOnly mvarPipes As New List(Of UniquePipe) From {New UniquePipe}

    Friend ReadOnly Property NumUniquePipes() As Integer
        Get
            Return mvarPipes.Count - 1
        End Get
    End Property

    ''' <summary>Entry Index (an empty entry outside 1 to NumUniquePipes).</summary>
    Default Friend ReadOnly Property Pipe(ByVal Index As Integer) As UniquePipe
        Get
            If Index < 1 Or Index >= mvarPipes.Count Then Return New UniquePipe
            Return mvarPipes(Index)
        End Get
    End Property

    ''' <summary>
    ''' The entry of Material, Size and MaterialType, added when new; returns its index. The
    ''' first pipe (PipeNumber, PipeIndex) of a kind is kept with it: a size range passes minus
    ''' its range number and pipe index 0.
    ''' </summary>
    Friend Function AddPipe(ByVal Material As String, ByVal Size As String, ByVal MaterialType As String,
                            ByVal PipeNumber As Integer, ByVal PipeIndex As Integer) As Integer
        For i As Integer = 1 To mvarPipes.Count - 1
            With mvarPipes(i)
                If String.Equals(.Material, Material, StringComparison.OrdinalIgnoreCase) And
                   String.Equals(.Size, Size, StringComparison.OrdinalIgnoreCase) And
                   String.Equals(.MaterialType, MaterialType, StringComparison.OrdinalIgnoreCase) Then Return i
            End With
        Next i
        Dim NewPipe As New UniquePipe
        NewPipe.Material = Material
        NewPipe.Size = Size
        NewPipe.MaterialType = MaterialType
        NewPipe.PipeNumber = PipeNumber
        NewPipe.PipeIndex = PipeIndex
        mvarPipes.Add(NewPipe)
        Return mvarPipes.Count - 1
    End Function

End Class

''' <summary>One pipe kind: material, size, type, its first pipe, its cost items (1-based), its costs per foot and additional loss IDs.</summary>
Friend Class UniquePipe
    Friend Material As String = ""
    Friend Size As String = ""
    Friend MaterialType As String = ""
    Friend PipeNumber As Integer
    Friend PipeIndex As Integer
    Friend CostItem(0) As CostItem_Cls
    Friend NumCostItems As Integer
    ''' <summary>Cost per foot of pipe by cost type (optobjCostTypeEnum), in US dollars, from the cost database of cost item 1.</summary>
    Friend UnitCost(10) As Single
    Friend AddLossIDs As New List(Of Long)

    Friend Sub New()
        CostItem(0) = New CostItem_Cls
    End Sub

    ''' <summary>Adds an additional loss ID unless the kind has it; returns 1 when added, 0 when it was there.</summary>
    Friend Function AddNewAddLossID(ByVal LossID As Long) As Integer
        If AddLossIDs.Contains(LossID) Then Return 0
        AddLossIDs.Add(LossID)
        Return 1
    End Function
End Class

''' <summary>A cost item: the cost database entry (description, file, index in the file) it comes from.</summary>
Friend Class CostItem_Cls
    Friend CostDBDesc As String = ""
    Friend CostFileName As String = ""
    Friend CostDBIndex As Integer
End Class
