#Region "Option Statements"

Option Explicit On
Option Strict On

#End Region

Imports DevExpress.Utils.Html
Imports System.Math
Imports System.Collections.Generic

Partial Module SolveMod
    Friend Sub SetCommonPumpStationStruct_DEAD(ByVal GroupIndex As Integer, ByRef PumpStationInfo As PumpStationClass, ByRef ErrorFlag As Integer)

        ' *******************************************************************************
        ' *                                                                             *
        ' *              Set Pump Station Structure for pump contained                  *
        ' *                    in the specified group, if possible                      *
        ' *                                                                             *
        ' *       ERROR FLAG = 0  Pump inlet jct and outlet jct determined              *
        ' *       ERROR FLAG = 1  Pump not in specified group                           *
        ' *       ERROR FLAG = 2  Specified group has subgroups                         *
        ' *       ERROR FLAG = 3  Multiple stations in group - inlet jct not single     *
        ' *       ERROR FLAG = 4  Multiple stations in group - outlet jct not single    *
        ' *                                                                             *
        ' *******************************************************************************

        Dim ConListIndex As Integer
        Dim ConIndex As Integer
        Dim JctIndex As Integer
        Dim FoundPumpStation As Boolean
        Dim FoundDHGroup As Boolean
        Dim ConListDownstreamJctNumber As Integer
        Dim ConListUpstreamJctNumber As Integer
        Dim TempPumpJcts As List(Of Integer) = New List(Of Integer)
        Dim PumpListIndex As List(Of Integer) = New List(Of Integer)
        Dim NumPumpsFound As List(Of Integer) = New List(Of Integer)
        Dim NumOutletsFound As List(Of Integer) = New List(Of Integer)
        Dim pi As Integer
        Dim pj As Integer

        Dim SourcePumpJctIndex As Integer = 0
        Dim DestPumpJctIndex As Integer = 0

        ErrorFlag = 0

        ' Check for good group
        ' --------------------

        If GroupIndex = 0 Then ErrorFlag = 4 : Exit Sub
        If WkspGroups(GroupIndex).NumSubGroups > 0 Then ErrorFlag = 2 : Exit Sub

        ' Get jcts in group
        ' -----------------

        With WkspGroups(GroupIndex)

            ' Set subscripts into data arrays
            Call .SetObjectIndices()

            ' Every jct in the group gets JctDoneStatus = 0. Jcts of type 17 are also gathered,
            ' both by array index and by their position in the group list.
            For JctIndex = 1 To .NumJcts
                ConIndex = .JctIndex(JctIndex)
                ' A zero entry in the group list has no jct behind it and is skipped.
                If ConIndex = 0 Then Continue For
                If JctObj(ConIndex).JctType = 17 Then
                    TempPumpJcts.Add(ConIndex)
                    PumpListIndex.Add(JctIndex)

                    JctObj(ConIndex).JctDoneStatus = 0
                Else
                    JctObj(ConIndex).JctDoneStatus = 0
                End If

            Next JctIndex

        End With

        With WkspGroups(GroupIndex)

            For ConListIndex = 1 To .NumPipes
                ConIndex = .PipeIndex(ConListIndex)
                If ConIndex = 0 Then Continue For

            Next ConListIndex

        End With

        ' With no type-17 jcts the two lists would be empty, and NumPumpsFound(0) below would
        ' fail, so the sub exits with flag 1 first.
        If TempPumpJcts.Count = 0 Then ErrorFlag = 1 : Exit Sub

        Dim InletCheck As Integer
        Dim OutletCheck As Integer

        ' Results are appended in TempPumpJcts order. A closed pump jct gives -2, which differs
        ' from any real inlet unless every pump is closed.
        For Each pump In TempPumpJcts
            ' field 1 -= inlet, field 2 -= outlet
            FindCommonEndpointJct(GroupIndex, pump, 1, InletCheck)
            NumPumpsFound.Add(InletCheck)
        Next

        ' All inlets must equal the first one. A single pump always passes. For example, inlets
        ' 12, 12, 15 stop with flag 3 at pi = 2.
        SourcePumpJctIndex = NumPumpsFound(0)
        For pi = 1 To NumPumpsFound.Count - 1
            If Not SourcePumpJctIndex = NumPumpsFound(pi) Then
                ErrorFlag = 3
                Exit Sub
            End If
        Next

        ' Outlets are only searched once all inlets agree.
        For Each pump In TempPumpJcts
            ' field 1 -= inlet, field 2 -= outlet
            FindCommonEndpointJct(GroupIndex, pump, 2, OutletCheck)
            NumOutletsFound.Add(OutletCheck)
        Next


        DestPumpJctIndex = NumOutletsFound(0)
        For pi = 1 To NumOutletsFound.Count - 1
            If Not DestPumpJctIndex = NumOutletsFound(pi) Then
                ErrorFlag = 4
                Exit Sub
            End If
        Next

        ' PumpStationInfo is only written when both checks pass. On any error flag it keeps its
        ' previous contents.
        With PumpStationInfo
            .GroupIndex = GroupIndex
            .InletJctIndex = SourcePumpJctIndex
            .OutletJctIndex = DestPumpJctIndex
        End With

    End Sub

    Friend Sub SetPumpStationClassObj(ByVal GroupIndex As Integer, ByVal PumpJctIndex As Integer, ByRef PumpStationInfo As PumpStationClass, ByRef ErrorFlag As Integer)


        ' *******************************************************************************
        ' *                                                                             *
        ' *   Set pump station structure whose pump is in a clicked group, if possible  *
        ' *                                                                             *
        ' *      ERROR FLAG = 0  Pump station definition filled in pumpstationinfo      *
        ' *      ERROR FLAG = 1  Pump not in specified group                            *
        ' *      ERROR FLAG = 2  Specified group has subgroups                          *
        ' *      ERROR FLAG = 4  Invalid arguments                                      *
        ' *                                                                             *
        ' *                                                                             *
        ' *******************************************************************************

        Dim InletJctIndex As Integer
        Dim OutletJctIndex As Integer

        ErrorFlag = 0

        ' Check passed info
        ' -----------------

        If GroupIndex = 0 Or PumpJctIndex = 0 Then ErrorFlag = 4 : Exit Sub
        If WkspGroups(GroupIndex).NumSubGroups > 0 Then ErrorFlag = 2 : Exit Sub

        ' ---------------------------------------
        ' Check that pump is contained in group |
        ' ---------------------------------------

        With WkspGroups(GroupIndex)
            Call .SetObjectIndices()
            ' Membership is tested by the jct's Number, not its array index.
            If Not .IsJctInGroup(JctObj(PumpJctIndex).Number) Then ErrorFlag = 1 : Exit Sub
        End With

        ' -----------------------------------
        ' Get Do Not Pump Inlet and Outlet  |
        ' -----------------------------------

        Call FindCommonEndpointJct(GroupIndex, PumpJctIndex, 1, InletJctIndex)
        ' Neither result is checked. A closed pump jct leaves -2 in both InletJctIndex and
        ' OutletJctIndex.
        Call FindCommonEndpointJct(GroupIndex, PumpJctIndex, 2, OutletJctIndex)

        ' --------------
        ' Define class |
        ' --------------

        With PumpStationInfo
            ' On flag 0 every field set here is overwritten, and NumFlowPoints is cleared to 0.
            .PumpJctIndex = PumpJctIndex
            .GroupIndex = GroupIndex
            .InletJctIndex = InletJctIndex
            .OutletJctIndex = OutletJctIndex
            .NumFlowPoints = 0
        End With

    End Sub

    ''' <summary>
    ''' Walks the pipe chain from StartJctIndex. MarchDirection 1 goes toward the inlet and 2 toward
    ''' the outlet. If the start jct is closed, the result is -2. Otherwise it is the first jct
    ''' found outside the group, or else the last jct reached on the chain.
    ''' </summary>
    Private Sub FindCommonEndpointJct(ByVal GroupIndex As Integer, ByVal StartJctIndex As Integer, ByVal MarchDirection As Integer, ByRef SourceJctIndex As Integer)

        ' *********************************************************************
        ' *                                                                   *
        ' *      Find first jct not on pipe chain (upstream or downstream)    *
        ' *                                                                   *
        ' ********************************************************************/
        Dim JctHistory As List(Of Integer) = New List(Of Integer)
        Dim LastJctIndex As Integer     ' Jct preceding current jct in chain
        Dim PipeIndex As Integer        ' Connected pipe in pipe chain, if found
        Dim NewJctIndex As Integer      ' Index of current pipe jct
        Dim NumGroupPipes As Integer    ' Num pipes connected to jct and in grp
        Dim PipeNumber As Integer       ' Num pipes connected to jct
        Dim ChainEnded As Boolean
        Dim NumPipes As Integer

        ' Return if startjct has QCLosed pipe attached
        If Not JctObj(StartJctIndex).JctClosedBy.Length = 0 Then SourceJctIndex = -2 : Exit Sub

        NewJctIndex = StartJctIndex
        ChainEnded = False
        Do While Not ChainEnded


            ' ---------------------------------------------------------------------------------
            ' Find different jct than found last time |
            '  Put new jct on jcthistory for keeping track of latest position
            ' If not already on list, then no infinite loop planned

            LastJctIndex = NewJctIndex

            ' Every visited jct is recorded here, so meeting a recorded jct again ends the walk
            ' instead of cycling.
            JctHistory.Add(NewJctIndex)

            ' ------------------------------------------------------------------------------------
            '  If Single Pipe (Tee only), set up pipe pointer end look for a way out via Tee
            ' If Multiple Pipe (Normal Jct), do pipe by pipe look for a way out
            If JctObj(NewJctIndex).MaxNumPipes = 2 AndAlso Not IsSubmergedPump(NewJctIndex) Then

                ' A two-pipe jct that is not a submerged pump has its pipes in fixed slots, so
                ' slot MarchDirection is tried first.
                PipeIndex = JctObj(NewJctIndex).PipeIndex(MarchDirection)
                If PipeIndex = 0 Then
                    ChainEnded = True 'OK for pump at group interconnect to another pump
                Else

                    If PipeObj(PipeIndex).PipeClosedBy.Length > 0 Or PipeObj(PipeIndex).OutputFlowPipe = 0 Then PipeIndex = 0 : GoTo NextP        '  pipe closed or dead end, look no further

                    ' The slot pipe is kept when its sign suits the direction: positive when
                    ' marching 1, negative when marching 2. Otherwise the pipe in the other slot
                    ' is taken.
                    If JctObj(NewJctIndex).PipeIndexSigned(MarchDirection) > 0 And MarchDirection = 1 Then GoTo NextP
                    If JctObj(NewJctIndex).PipeIndexSigned(MarchDirection) < 0 And MarchDirection = 2 Then GoTo NextP
                    If MarchDirection = 1 Then

                        PipeIndex = JctObj(NewJctIndex).PipeIndex(2)

                    Else

                        PipeIndex = JctObj(NewJctIndex).PipeIndex(1)

                    End If
                End If
NextP:          '  pipe closed or dead end, look no further
                ' The walk stops when no pipe was chosen or the chosen pipe lies outside the
                ' group.
                If PipeIndex = 0 Then
                    ChainEnded = True  'OK for pump at group interconnect to another pump
                ElseIf Not WkspGroups(GroupIndex).IsPipeInGroup(PipeObj(PipeIndex).Number) Then

                    ChainEnded = True

                End If

            Else
                NumPipes = JctObj(NewJctIndex).NumberOfPipes
                ' At other jcts the first pipe that is open, flowing, signed for this direction
                ' and in the group is taken, and Exit For keeps its index.
                For PipeNumber = 1 To NumPipes

                    PipeIndex = JctObj(NewJctIndex).PipeIndex(PipeNumber)
                    If PipeIndex = 0 Then     ' Pipe is orifice without connecting pipes
                        Continue For

                    End If

                    If PipeObj(PipeIndex).PipeClosedBy.Length > 0 Or PipeObj(PipeIndex).OutputFlowPipe = 0 Then
                        PipeIndex = 0
                        Continue For
                    End If
                    '            # Dont go along pump suction pipe

                    If JctObj(NewJctIndex).PipeIndexSigned(PipeNumber) > 0 And MarchDirection = 1 Then
                        If WkspGroups(GroupIndex).IsPipeInGroup(PipeObj(PipeIndex).Number) Then Exit For

                    ElseIf JctObj(NewJctIndex).PipeIndexSigned(PipeNumber) < 0 And MarchDirection = 2 Then
                        If WkspGroups(GroupIndex).IsPipeInGroup(PipeObj(PipeIndex).Number) Then Exit For

                    End If


                    ' This is reset on every rejected pipe, so a loop that finds nothing ends with
                    ' PipeIndex = 0 and the chain stops.
                    PipeIndex = 0
                Next PipeNumber

                If PipeIndex = 0 Then ChainEnded = True

            End If

            If Not ChainEnded Then
                ' JctIndexAtPipeEnd(MarchDirection) gives the jct at the far end of the pipe in
                ' the marching direction.
                NewJctIndex = PipeObj(PipeIndex).JctIndexAtPipeEnd(MarchDirection)

                If NewJctIndex = 0 Then  ' Pipe is orifice without connecting pipes

                    ChainEnded = True

                ElseIf JctHistory.Contains(NewJctIndex) Then '(Loop suspected)

                    ' On a revisit, LastJctIndex stays at the current jct, so the result is the
                    ' last new jct rather than the repeated one.
                    ChainEnded = True

                ElseIf Not WkspGroups(GroupIndex).IsJctInGroup(JctObj(NewJctIndex).Number) Then 'jct not in group

                    ' Only this exit returns a jct outside the group. Every other ending returns
                    ' the last jct inside it.
                    LastJctIndex = NewJctIndex
                    ChainEnded = True

                End If

            End If

        Loop

        SourceJctIndex = LastJctIndex

        Return

    End Sub


    ' ----------------------
    ' Unknow Height Jcts
    ' ---------------------


    Private Sub CheckUnknowHeightJcts()

        ' *******************************************************************************
        ' *                                                                             *
        ' *            Check that unknow height jcts satisfy data checks                *
        ' *                                                                             *
        ' *                                                                             *
        ' *    dbError number:  1 -  sourcejct is check valve / pump                    *
        ' *                    2 -  destjct is check valve / pump                       *
        ' *                    3 -  sourcejct is full pipe                              *
        ' *                    4 -  destjct is full pipe                                *
        ' *                    5 -  sourcejct is part of 1-1 linear chain               *
        ' *                    6 -  destjct is part of 1-1 linear chain                 *
        ' *                    7 -  group is command functional class                   *
        ' *                                                                             *
        ' *******************************************************************************

        Dim ErrorText As String = ""

    End Sub

End Module
