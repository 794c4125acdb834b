''' <summary>
''' The design alert sets of the model (ComponentData.DesignAlertMgr), 1 to NumDesignAlertSets.
''' A pipe or junction lists the IDs of the sets it uses; after a run each parameter of a set is
''' compared with the results and the hits go to the message manager. A model without sets has
''' no alerts, and the run passes through these members without effect.
''' </summary>
Partial Friend Class DesignAlertManager

    Friend DesignAlertSet(0) As DesignAlertSet_Cls
    Private mvarNumSets As Integer
    ' The alert hits since ClearAllDAHitStatus (message kind, its values, object number), for
    ' AddDAHitsToMessageManager.
    Private ReadOnly mvarHitTypes As New List(Of MessageMgr.messageTypeEnum)
    Private ReadOnly mvarHitArgs As New List(Of List(Of String))
    Private ReadOnly mvarHitObjects As New List(Of Integer)

    Friend Sub New()
        DesignAlertSet(0) = New DesignAlertSet_Cls
    End Sub

    Friend ReadOnly Property NumDesignAlertSets() As Integer
        Get
            Return mvarNumSets
        End Get
    End Property

    ''' <summary>Index of the set with ID SetID; 0 (an empty set) when there is none.</summary>
    Friend Function GetDAIndexFromSetID(ByVal SetID As Integer) As Integer
        For i As Integer = 1 To mvarNumSets
            If DesignAlertSet(i).SetID = SetID Then Return i
        Next i
        Return 0
    End Function

    ''' <summary>
    ''' The calculated outputs an alert parameter is checked against, for objects of type
    ''' ObjType. Index 0 returns their number in NumOrOutput; index k (1 to that number) returns
    ''' output k: its output parameter ID in OutputParamID, the object class of the output
    ''' (0: the object itself) in ObjClass and the results file entry kind in TransType. An
    ''' alert parameter is the output parameter of the same ID, so there is one output, of the
    ''' object itself. MaxMin is left as the alert set it.
    ''' </summary>
    Friend Sub GetCalcOutputParamIDFromAlertParam(ByVal ObjType As Integer, ByVal Parameter As Integer, ByVal Index As Integer, ByRef MaxMin As MaxMinEnum,
                                                  ByRef NumOrOutput As Integer, ByRef OutputParamID As Integer, ByRef ObjClass As Integer, ByRef TransType As Integer)
        If Index = 0 Then
            NumOrOutput = 1
            Exit Sub
        End If
        NumOrOutput = Index
        OutputParamID = Parameter
        ObjClass = 0
        TransType = 0
    End Sub

    ''' <summary>
    ''' Drops from the pipes and junctions the IDs of sets that no longer exist, and from the
    ''' sets their parameters that are empty, before a run.
    ''' </summary>
    Friend Sub ReMapAllObjectsAndSets()
        For i As Integer = 1 To mvarNumSets
            DesignAlertSet(i).RemoveEmptyParams()
        Next i
    End Sub

    ''' <summary>
    ''' Forgets the alert hits of the last run: the list, and with ClearSetFlags True also each
    ''' alert's Hit flag (False before a run keeps the flags the input windows show until the
    ''' new results come).
    ''' </summary>
    Friend Sub ClearAllDAHitStatus(ByVal ClearSetFlags As Boolean)
        mvarHitTypes.Clear()
        mvarHitArgs.Clear()
        mvarHitObjects.Clear()
        If Not ClearSetFlags Then Exit Sub
        For i As Integer = 1 To mvarNumSets
            For k As Integer = 1 To DesignAlertSet(i).NumDesignAlertParams
                DesignAlertSet(i).DesignAlertParam(k).Hit = False
            Next k
        Next i
    End Sub

    ''' <summary>Records an alert hit: the design alert message kind, its values and the pipe or junction number.</summary>
    Friend Sub AddDAHit(ByVal MsgType As MessageMgr.messageTypeEnum, ByVal Args As List(Of String), ByVal ObjNumber As Integer)
        mvarHitTypes.Add(MsgType)
        mvarHitArgs.Add(Args)
        mvarHitObjects.Add(ObjNumber)
    End Sub

    ''' <summary>Puts the hits of the run into the message manager as design alert messages.</summary>
    Friend Sub AddDAHitsToMessageManager()
        For i As Integer = 0 To mvarHitTypes.Count - 1
            MessageManager.addMessage(mvarHitTypes(i), mvarHitArgs(i), mvarHitObjects(i))
        Next i
    End Sub

    ''' <summary>
    ''' Fills List with the design alert sets a junction may use (every set that is not for
    ''' pipes), each shown by name and standing for its SetID, all unticked. ObjType and
    ''' JunctionsOnly are kept for the callers; the sets are listed in the model's order.
    ''' </summary>
    Friend Sub FillDesignAlertCheckedList(ByVal List As AFTCheckedListBox, Optional ByVal ObjType As Integer = 0, Optional ByVal JunctionsOnly As Boolean = False)
        List.BindStart()
        List.AFTList.Clear()
        For i As Integer = 1 To mvarNumSets
            If DesignAlertSet(i).DASetObjType = objtypesEnum.objtypePipe Then Continue For
            List.AFTListAdd(DesignAlertSet(i).Name, DesignAlertSet(i).SetID)
        Next i
        List.BindEnd()
    End Sub

End Class

''' <summary>A design alert set: its ID and name, the object type it applies to, and its parameters (1-based).</summary>
Friend Class DesignAlertSet_Cls
    Friend SetID As Integer
    Friend Name As String = ""
    Friend DASetObjType As Integer
    Friend DesignAlertParam(0) As DesignAlert
    Friend NumDesignAlertParams As Integer

    Friend Sub New()
        DesignAlertParam(0) = New DesignAlert
    End Sub

    ''' <summary>Drops the parameters that name no output parameter.</summary>
    Friend Sub RemoveEmptyParams()
        Dim Kept As New List(Of DesignAlert) From {DesignAlertParam(0)}
        For k As Integer = 1 To NumDesignAlertParams
            If DesignAlertParam(k).Parameter > 0 Then Kept.Add(DesignAlertParam(k))
        Next k
        DesignAlertParam = Kept.ToArray()
        NumDesignAlertParams = Kept.Count - 1
    End Sub
End Class

''' <summary>One alert: the output parameter, whether the alert is on its maximum or minimum, the limit Value and its Units.</summary>
Friend Class DesignAlert
    Friend Parameter As Integer
    Friend MinMax As MaxMinEnum
    Friend Value As Single
    Friend Units As String = ""
    ''' <summary>The alert was hit in the last run.</summary>
    Friend Hit As Boolean
End Class
