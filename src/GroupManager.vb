''' <summary>
''' The workspace groups (ComponentData.WkspGroups), 1 to NumGroups.
''' </summary>
Friend Class GroupManager

    Private mvarGroups As New List(Of Group_Cls)

    Friend ReadOnly Property NumGroups As Integer
        Get
            Return mvarGroups.Count
        End Get
    End Property

    ''' <summary>The group of index Index, 1 to NumGroups.</summary>
    Default Friend ReadOnly Property Item(ByVal Index As Integer) As Group_Cls
        Get
            Return mvarGroups(Index - 1)
        End Get
    End Property

    ''' <summary>Adds a general group with no fluid and returns its index.</summary>
    Friend Function AddGroup(ByVal GroupName As String) As Integer
        mvarGroups.Add(New Group_Cls With {.GroupName = GroupName})
        Return mvarGroups.Count
    End Function

    ''' <summary>Removes the group of index Index; the later groups move down one.</summary>
    Friend Sub RemoveGroup(ByVal Index As Integer)
        mvarGroups.RemoveAt(Index - 1)
    End Sub

    ''' <summary>Removes every group.</summary>
    Friend Sub Clear()
        mvarGroups.Clear()
    End Sub

    ''' <summary>Makes this manager an independent copy of another (FluidGroup_Form's backup and its restore).</summary>
    Friend Sub CopyMeFrom(ByVal OtherMgr As GroupManager)
        mvarGroups = New List(Of Group_Cls)
        For i As Integer = 1 To OtherMgr.NumGroups
            Dim NewGroup As New Group_Cls
            NewGroup.CopyMeFrom(OtherMgr.Item(i))
            mvarGroups.Add(NewGroup)
        Next
    End Sub

    ''' <summary>
    ''' Fills List with the names of the groups of type GroupType, in group order, each entry's
    ''' Value its group index; ExcludeGroupIndex (0: none) leaves that group out. None is selected.
    ''' </summary>
    Friend Sub FillGroupNameList(ByVal List As AFTListBox, Optional ByVal ExcludeGroupIndex As Integer = 0,
                                 Optional ByVal GroupType As Group_Cls.grouptypeEnum = Group_Cls.grouptypeEnum.grouptypeGeneral)
        List.BindStart()
        For i As Integer = 1 To NumGroups
            If i <> ExcludeGroupIndex AndAlso Item(i).GroupType = GroupType Then List.AFTListAdd(Item(i).GroupName, i)
        Next
        List.BindEnd()
    End Sub

    ''' <summary>The index of the group named GroupName (case ignored) and, when GroupType is given (not -1), of that Group_Cls.grouptypeEnum type; 0 when there is none.</summary>
    Friend Function GetGroupNameIndex(ByVal GroupName As String, Optional ByVal GroupType As Integer = -1) As Integer
        For i As Integer = 1 To NumGroups
            If GroupType >= 0 AndAlso Item(i).GroupType <> GroupType Then Continue For
            If String.Equals(Item(i).GroupName.Trim, GroupName.Trim, StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        Return 0
    End Function

    ''' <summary>SetObjectIndices of every group.</summary>
    Friend Sub SetObjectIndices()
        For i As Integer = 1 To NumGroups
            Item(i).SetObjectIndices()
        Next
    End Sub

End Class
