''' <summary>
''' A table of X values with one or more groups of Y values (points and groups are 1-based), with
''' the units of X and of each group: a fluid's property data, a tank's volume table or
''' transient data, and similar. Record (BuildDataSetData / ParseDataSetData): X units, number of
''' groups, the units of each group, number of points, then per point X and the Y of each group.
''' </summary>
Friend Class RawDataSet

    Private mvarX() As Single = {0}
    Private mvarY(,) As Single = New Single(0, 0) {}
    Private mvarYUnits() As String = {"None"}
    Private mvarNumDataPoints As Integer
    Private mvarNumYGroups As Integer

    ' The same table in solver units (SetupArraysInSolverUnits).
    Private mvarXSolver() As Single = {0}
    Private mvarYSolver(,) As Single = New Single(0, 0) {}
    Private mvarSolverArraysReady As Boolean

    Friend XUnits As String = "None"
    ''' <summary>Name of the data set where a library keeps it.</summary>
    Friend RefKey As String = ""
    ''' <summary>Type of the object the data set belongs to.</summary>
    Friend RefObjType As Integer
    ''' <summary>Column captions a grid shows the data under (first the point number column).</summary>
    Friend HeaderColumnNames As New List(Of String)
    Friend CurveType As GlobalDeclarations.curvefittypeEnums

    Friend Sub New()
        ResetNumYGroups(1)
    End Sub

    Friend ReadOnly Property NumDataPoints() As Integer
        Get
            Return mvarNumDataPoints
        End Get
    End Property

    Friend ReadOnly Property NumYGroups() As Integer
        Get
            Return mvarNumYGroups
        End Get
    End Property

    ''' <summary>Units of Y group Group ("None" for a group that does not exist).</summary>
    Friend Property YUnits(ByVal Group As Integer) As String
        Get
            If Group < 1 Or Group > mvarNumYGroups Then Return "None"
            Return mvarYUnits(Group)
        End Get
        Set(ByVal Value As String)
            If Group < 1 Then Exit Property
            If Group > mvarNumYGroups Then ResetNumYGroups(Group)
            mvarYUnits(Group) = Value
            mvarSolverArraysReady = False
        End Set
    End Property

    ''' <summary>X of point Index (0 outside 1 to NumDataPoints).</summary>
    Friend Property XValue(ByVal Index As Integer) As Single
        Get
            If Index < 1 Or Index > mvarNumDataPoints Then Return 0
            Return mvarX(Index)
        End Get
        Set(ByVal Value As Single)
            If Index < 1 Or Index > mvarNumDataPoints Then Exit Property
            mvarX(Index) = Value
            mvarSolverArraysReady = False
        End Set
    End Property

    ''' <summary>Y of point Index in group Group (0 outside the table).</summary>
    Friend Property YValue(ByVal Index As Integer, ByVal Group As Integer) As Single
        Get
            If Index < 1 Or Index > mvarNumDataPoints Or Group < 1 Or Group > mvarNumYGroups Then Return 0
            Return mvarY(Index, Group)
        End Get
        Set(ByVal Value As Single)
            If Index < 1 Or Index > mvarNumDataPoints Or Group < 1 Or Group > mvarNumYGroups Then Exit Property
            mvarY(Index, Group) = Value
            mvarSolverArraysReady = False
        End Set
    End Property

    ''' <summary>Removes every point; the groups and units stay.</summary>
    Friend Sub ClearAllXYData()
        mvarNumDataPoints = 0
        ReDim mvarX(0)
        ReDim mvarY(0, mvarNumYGroups)
        mvarSolverArraysReady = False
    End Sub

    ''' <summary>Sets the number of Y groups, keeping the points; a new group has Y 0 and units "None".</summary>
    Friend Sub ResetNumYGroups(ByVal NumGroups As Integer)
        If NumGroups < 1 Then NumGroups = 1
        Dim OldGroups As Integer = mvarNumYGroups
        Dim NewY(mvarNumDataPoints, NumGroups) As Single
        For i As Integer = 1 To mvarNumDataPoints
            For g As Integer = 1 To Math.Min(OldGroups, NumGroups)
                NewY(i, g) = mvarY(i, g)
            Next g
        Next i
        mvarY = NewY
        ReDim Preserve mvarYUnits(NumGroups)
        For g As Integer = OldGroups + 1 To NumGroups
            mvarYUnits(g) = "None"
        Next g
        mvarNumYGroups = NumGroups
        mvarSolverArraysReady = False
    End Sub

    ''' <summary>
    ''' Sets Y of group YGroup at X and returns the index of that point (0 if PointIndex names no
    ''' point). PointIndex: 0 appends a point at the end, -1 uses the last point (to fill the other
    ''' groups of a point just added), -2 puts a new point in X order, and 1 or more uses that
    ''' point. When appending or inserting, a point that already has this X is used instead unless
    ''' AllowDuplicateX is True. A group above NumYGroups is added.
    ''' </summary>
    Friend Function AddXYData(ByVal X As Single, ByVal Y As Single, Optional ByVal YGroup As Integer = 1,
                              Optional ByVal PointIndex As Integer = 0, Optional ByVal AllowDuplicateX As Boolean = False) As Integer
        Dim Index As Integer
        Dim i As Integer
        If YGroup < 1 Then Return 0
        If YGroup > mvarNumYGroups Then ResetNumYGroups(YGroup)

        Select Case PointIndex
            Case Is >= 1
                If PointIndex > mvarNumDataPoints Then Return 0
                Index = PointIndex
            Case -1
                If mvarNumDataPoints = 0 Then Return 0
                Index = mvarNumDataPoints
            Case 0, -2
                If Not AllowDuplicateX Then
                    For i = 1 To mvarNumDataPoints
                        If mvarX(i) = X Then Index = i : Exit For
                    Next i
                End If
                If Index = 0 Then
                    Index = mvarNumDataPoints + 1
                    If PointIndex = -2 Then
                        For i = 1 To mvarNumDataPoints
                            If mvarX(i) > X Then Index = i : Exit For
                        Next i
                    End If
                    InsertPoint(Index)
                End If
            Case Else
                Return 0
        End Select

        mvarX(Index) = X
        mvarY(Index, YGroup) = Y
        mvarSolverArraysReady = False
        Return Index
    End Function

    ' Opens an empty point at Index (1 to NumDataPoints + 1), moving later points up.
    Private Sub InsertPoint(ByVal Index As Integer)
        Dim n As Integer = mvarNumDataPoints + 1
        Dim NewX(n) As Single
        Dim NewY(n, mvarNumYGroups) As Single
        Dim i As Integer, j As Integer, g As Integer
        For i = 1 To n
            If i = Index Then Continue For
            j = If(i < Index, i, i - 1)
            NewX(i) = mvarX(j)
            For g = 1 To mvarNumYGroups
                NewY(i, g) = mvarY(j, g)
            Next g
        Next i
        mvarX = NewX
        mvarY = NewY
        mvarNumDataPoints = n
    End Sub

    ''' <summary>True when group Group has at least two points and not all its Y values are equal.</summary>
    Friend Function YDataVaries(ByVal Group As Integer) As Boolean
        If Group < 1 Or Group > mvarNumYGroups Or mvarNumDataPoints < 2 Then Return False
        For i As Integer = 2 To mvarNumDataPoints
            If mvarY(i, Group) <> mvarY(1, Group) Then Return True
        Next i
        Return False
    End Function

    ''' <summary>The largest X (0 with no points).</summary>
    Friend Function GetMaxXValue() As Single
        If mvarNumDataPoints = 0 Then Return 0
        Dim m As Single = mvarX(1)
        For i As Integer = 2 To mvarNumDataPoints
            If mvarX(i) > m Then m = mvarX(i)
        Next i
        Return m
    End Function

    ''' <summary>
    ''' Y of group YCol at X, linear between the points (X ascending). Outside the data the end
    ''' segment is extended when AllowExtrapolation is True, else the end value is returned; either
    ''' way OutsideData is set True. One point gives its Y, none gives 0. StartIndex (0 or a point)
    ''' is where the search for the segment starts.
    ''' </summary>
    Friend Function GetInterpolatedValue(ByVal X As Single, ByVal YCol As Integer, Optional ByVal AllowExtrapolation As Boolean = True,
                                         Optional ByRef OutsideData As Boolean = False, Optional ByVal StartIndex As Integer = 0) As Single
        Return CSng(Interpolate(mvarX, mvarY, X, YCol, AllowExtrapolation, StartIndex, OutsideData))
    End Function

    ''' <summary>
    ''' As GetInterpolatedValue, with X and the result in solver units (the table is set up in
    ''' solver units first if it is not). StartIndex returns the first point of the segment used,
    ''' a good start for the next call with a nearby X. ValveWithKData and the last argument are
    ''' taken from the valve and ambient-pressure callers and do not change the interpolation.
    ''' </summary>
    Friend Function GetInterpolatedValueSolverUnits(ByVal X As Single, Optional ByVal YCol As Integer = 1, Optional ByVal AllowExtrapolation As Boolean = True,
                                                    Optional ByRef StartIndex As Integer = 0, Optional ByRef OutsideData As Boolean = False,
                                                    Optional ByVal ValveWithKData As Boolean = False, Optional ByVal AmbientTable As Boolean = False) As Single
        If Not mvarSolverArraysReady Then SetupArraysInSolverUnits()
        Return CSng(Interpolate(mvarXSolver, mvarYSolver, X, YCol, AllowExtrapolation, StartIndex, OutsideData))
    End Function

    ''' <summary>
    ''' For a volume table (X a height, group YCol a volume), in solver units: the volume above X,
    ''' that is the volume at the largest X less the volume at X (0 when X is above the table).
    ''' </summary>
    Friend Function GetVolumeAboveTotal(ByVal X As Single, ByVal YCol As Integer) As Single
        If Not mvarSolverArraysReady Then SetupArraysInSolverUnits()
        If mvarNumDataPoints = 0 Then Return 0
        Dim Top As Integer = 1
        For i As Integer = 2 To mvarNumDataPoints
            If mvarXSolver(i) > mvarXSolver(Top) Then Top = i
        Next i
        Dim Above As Double = mvarYSolver(Top, YCol) - Interpolate(mvarXSolver, mvarYSolver, X, YCol, True, 0, False)
        If Above < 0 Then Above = 0
        Return CSng(Above)
    End Function

    Private Function Interpolate(ByVal Xs() As Single, ByVal Ys(,) As Single, ByVal X As Double, ByVal YCol As Integer,
                                 ByVal AllowExtrapolation As Boolean, ByRef StartIndex As Integer, ByRef OutsideData As Boolean) As Double
        Dim n As Integer = mvarNumDataPoints
        If YCol < 1 Or YCol > mvarNumYGroups Or n = 0 Then Return 0
        If n = 1 Then
            OutsideData = (X <> Xs(1))
            Return Ys(1, YCol)
        End If
        Dim k As Integer
        If X < Xs(1) Then
            OutsideData = True
            If Not AllowExtrapolation Then StartIndex = 1 : Return Ys(1, YCol)
            k = 1
        ElseIf X > Xs(n) Then
            OutsideData = True
            If Not AllowExtrapolation Then StartIndex = n - 1 : Return Ys(n, YCol)
            k = n - 1
        Else
            k = If(StartIndex >= 1 And StartIndex < n, StartIndex, 1)
            If X < Xs(k) Then k = 1
            Do While k < n - 1 AndAlso X > Xs(k + 1)
                k += 1
            Loop
        End If
        StartIndex = k
        Dim dx As Double = CDbl(Xs(k + 1)) - Xs(k)
        If dx = 0 Then Return Ys(k, YCol)
        Return Ys(k, YCol) + (Ys(k + 1, YCol) - CDbl(Ys(k, YCol))) * (X - Xs(k)) / dx
    End Function

    ''' <summary>
    ''' Makes the solver-unit copy of the table that the ...SolverUnits members read: psia, deg. R,
    ''' lbm/sec, and the solver (base) unit of every other family; a column in "None" or unknown
    ''' units is copied as it is. PAmbientPsia is the ambient pressure for gauge units (negative:
    ''' the system's), MolecularWeight that of the gas of a standard or normal volumetric flow
    ''' (negative: air). With DensityLbmFt3 positive a Y group in length units is a head of that
    ''' fluid and becomes psid. PressureIsDifference True takes pressure columns as differences.
    ''' </summary>
    Friend Sub SetupArraysInSolverUnits(Optional ByVal PAmbientPsia As Single = -1, Optional ByVal MolecularWeight As Single = -1,
                                        Optional ByVal DensityLbmFt3 As Single = -1, Optional ByVal PressureIsDifference As Boolean = False)
        Dim n As Integer = mvarNumDataPoints
        ReDim mvarXSolver(n)
        ReDim mvarYSolver(n, mvarNumYGroups)
        For i As Integer = 1 To n
            mvarXSolver(i) = ToSolverUnits(mvarX(i), XUnits, PAmbientPsia, MolecularWeight, -1, PressureIsDifference)
            For g As Integer = 1 To mvarNumYGroups
                mvarYSolver(i, g) = ToSolverUnits(mvarY(i, g), mvarYUnits(g), PAmbientPsia, MolecularWeight, DensityLbmFt3, PressureIsDifference)
            Next g
        Next i
        mvarSolverArraysReady = True
    End Sub

    Private Shared Function ToSolverUnits(ByVal Value As Single, ByVal Units As String, ByVal PAmbientPsia As Single, ByVal MolecularWeight As Single,
                                          ByVal DensityLbmFt3 As Single, ByVal PressureIsDifference As Boolean) As Single
        If String.IsNullOrEmpty(Units) OrElse Units = "None" Then Return Value
        For Family As Integer = 0 To UBound(Units_Mod.UnitFamily)
            If Units_Mod.IsUnitsInFamily(Family, Units) Then
                Select Case Family
                    Case 6, 12
                        If PressureIsDifference Then Return CSng(Value * Units_Mod.GetConversionFactor(Family, Units, "psia"))
                        Return CSng(Units_Mod.ConvertPressure(Value, Units, "", PAmbientPsia))
                    Case 7, 26
                        Return CSng(Units_Mod.ConvertTemperature(Value, Units, ""))
                    Case 5
                        Return CSng(Value * Units_Mod.Convert_To_lbm_s(Units, MolecularWeight))
                    Case 0, 10
                        If DensityLbmFt3 > 0 Then Return CSng(Value * Units_Mod.Convert_To_Feet(Units) * DensityLbmFt3 / 144)
                        Return CSng(Value * Units_Mod.Convert_To_Feet(Units))
                    Case Else
                        Return CSng(Value * Units_Mod.GetConversionFactor(Family, Units, Units_Mod.UnitFamily(Family).BaseUnit))
                End Select
            End If
        Next Family
        Return Value
    End Function

    ''' <summary>The record of the data set; Leading True starts it with its first field (no separator before it).</summary>
    Friend Function BuildDataSetData(Optional ByVal Leading As Boolean = True) As String
        Dim sb As New System.Text.StringBuilder
        sb.Append(XUnits)
        sb.Append("," & CDecimalWrite(ToSTR(mvarNumYGroups)))
        For g As Integer = 1 To mvarNumYGroups
            sb.Append("," & mvarYUnits(g))
        Next g
        sb.Append("," & CDecimalWrite(ToSTR(mvarNumDataPoints)))
        For i As Integer = 1 To mvarNumDataPoints
            sb.Append("," & CDecimalWrite(ToSTR(mvarX(i))))
            For g As Integer = 1 To mvarNumYGroups
                sb.Append("," & CDecimalWrite(ToSTR(mvarY(i, g))))
            Next g
        Next i
        If Leading Then Return sb.ToString
        Return "," & sb.ToString
    End Function

    ''' <summary>
    ''' Reads a record written by BuildDataSetData from IPos (comma separated) and leaves IPos after
    ''' its last field. The points read replace the ones held. Trim True trims the unit fields.
    ''' </summary>
    Friend Sub ParseDataSetData(ByVal DataString As String, ByRef IPos As Integer, Optional ByVal Trim As Boolean = True)
        Dim ErrFlag As Integer
        Dim NumGroups As Integer, NumPoints As Integer
        Dim Text As String = ""
        Const Sep As GlobalDeclarations.sepTypeEnum = GlobalDeclarations.sepTypeEnum.SepTypeComma
        GetStringData(DataString, IPos, Sep, Text, ErrFlag, Trim)
        If ErrFlag <> 0 Then Exit Sub
        XUnits = Text
        GetIntegerData(DataString, IPos, Sep, NumGroups, ErrFlag)
        ClearAllXYData()
        ResetNumYGroups(NumGroups)
        For g As Integer = 1 To mvarNumYGroups
            GetStringData(DataString, IPos, Sep, mvarYUnits(g), ErrFlag, Trim)
        Next g
        GetIntegerData(DataString, IPos, Sep, NumPoints, ErrFlag)
        If ErrFlag <> 0 Or NumPoints < 0 Then NumPoints = 0
        mvarNumDataPoints = NumPoints
        ReDim mvarX(NumPoints)
        ReDim mvarY(NumPoints, mvarNumYGroups)
        For i As Integer = 1 To NumPoints
            GetSingleData(DataString, IPos, Sep, mvarX(i), ErrFlag)
            For g As Integer = 1 To mvarNumYGroups
                GetSingleData(DataString, IPos, Sep, mvarY(i, g), ErrFlag)
            Next g
        Next i
        mvarSolverArraysReady = False
    End Sub

    ''' <summary>Makes this data set a copy of Other (points, groups, units, keys, captions and curve type).</summary>
    Friend Sub CopyMeFrom(ByVal Other As RawDataSet)
        If Other Is Nothing OrElse Other Is Me Then Exit Sub
        XUnits = Other.XUnits
        RefKey = Other.RefKey
        RefObjType = Other.RefObjType
        CurveType = Other.CurveType
        HeaderColumnNames = New List(Of String)(Other.HeaderColumnNames)
        mvarNumYGroups = Other.mvarNumYGroups
        mvarNumDataPoints = Other.mvarNumDataPoints
        mvarX = CType(Other.mvarX.Clone(), Single())
        mvarY = CType(Other.mvarY.Clone(), Single(,))
        mvarYUnits = CType(Other.mvarYUnits.Clone(), String())
        mvarSolverArraysReady = False
    End Sub

    ''' <summary>
    ''' The points as text, one line per point: point number (when WithPointNumbers), X, and Y of
    ''' group YCol, separated by SepType (tab or comma). A WithHeader line of captions
    ''' (HeaderColumnNames, else "Num", "X Data", "Y Data") comes first when asked for; LastLineEnd
    ''' True ends the last line with a line break too, and SolverUnits True lists the solver-unit
    ''' values. Lines are separated by vbCrLf.
    ''' </summary>
    Friend Function DataList(ByVal YCol As Integer, ByVal WithPointNumbers As Boolean, ByVal SepType As GlobalDeclarations.sepTypeEnum,
                             ByVal LastLineEnd As Boolean, ByVal WithHeader As Boolean, ByVal SolverUnits As Boolean) As String
        Dim Sep As String = If(SepType = GlobalDeclarations.sepTypeEnum.sepTypeTab, vbTab, If(SepType = GlobalDeclarations.sepTypeEnum.sepSpace, " ", ","))
        Dim Lines As New List(Of String)
        If SolverUnits And Not mvarSolverArraysReady Then SetupArraysInSolverUnits()
        If WithHeader Then
            Dim Caps As New List(Of String)
            If HeaderColumnNames.Count > 0 Then
                Caps.AddRange(HeaderColumnNames)
            Else
                If WithPointNumbers Then Caps.Add("Num")
                Caps.Add("X Data")
                Caps.Add("Y Data")
            End If
            Lines.Add(String.Join(Sep, Caps))
        End If
        For i As Integer = 1 To mvarNumDataPoints
            Dim x As Single = If(SolverUnits, mvarXSolver(i), mvarX(i))
            Dim y As Single = 0
            If YCol >= 1 And YCol <= mvarNumYGroups Then y = If(SolverUnits, mvarYSolver(i, YCol), mvarY(i, YCol))
            Dim Line As String = ToSTR(x) & Sep & ToSTR(y)
            If WithPointNumbers Then Line = ToSTR(i) & Sep & Line
            Lines.Add(Line)
        Next i
        Dim Result As String = String.Join(vbCrLf, Lines)
        If LastLineEnd And Lines.Count > 0 Then Result &= vbCrLf
        Return Result
    End Function

    ''' <summary>
    ''' Takes the data set's points from the rows of Grid from FirstRow on: X from column XCol and
    ''' Y group k (1 to NumYGroups) from column XCol + k. Rows whose X or a Y is not a number are
    ''' skipped. Mode 0 replaces the points held; any other Mode adds to them.
    ''' </summary>
    Friend Sub TransferDataFromGrid(ByVal Grid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByVal XCol As Integer, ByVal NumYGroups As Integer,
                                    ByVal FirstRow As Integer, ByVal Mode As Integer)
        If Mode = 0 Then ClearAllXYData()
        If NumYGroups < 1 Then NumYGroups = 1
        If NumYGroups > Me.NumYGroups Then ResetNumYGroups(NumYGroups)
        For R As Integer = Math.Max(FirstRow, 0) To Grid.Rows - 1
            Dim XText As String = Grid.TextMatrix(R, XCol).Trim
            If Not IsNumeric(XText) Then Continue For
            Dim AllNumbers As Boolean = True
            For k As Integer = 1 To NumYGroups
                If XCol + k >= Grid.Cols OrElse Not IsNumeric(Grid.TextMatrix(R, XCol + k).Trim) Then AllNumbers = False
            Next
            If Not AllNumbers Then Continue For
            Dim Index As Integer = AddXYData(CSng(XText), CSng(Grid.TextMatrix(R, XCol + 1).Trim), 1, 0, True)
            For k As Integer = 2 To NumYGroups
                AddXYData(CSng(XText), CSng(Grid.TextMatrix(R, XCol + k).Trim), k, Index)
            Next
        Next
    End Sub

    ''' <summary>The smallest X (0 with no points).</summary>
    Friend Function GetMinXValue() As Single
        If mvarNumDataPoints = 0 Then Return 0
        Dim m As Single = mvarX(1)
        For i As Integer = 2 To mvarNumDataPoints
            If mvarX(i) < m Then m = mvarX(i)
        Next i
        Return m
    End Function

    ''' <summary>
    ''' The X at the largest value: with Group 0 the largest X itself (a pump curve's run-out
    ''' flow), else the X of the point where group Group's Y is largest. 0 with no points.
    ''' </summary>
    Friend Function GetIndependentAtMaxValue(ByVal Group As Integer) As Single
        If mvarNumDataPoints = 0 Then Return 0
        If Group < 1 Or Group > mvarNumYGroups Then Return GetMaxXValue()
        Dim Best As Integer = 1
        For i As Integer = 2 To mvarNumDataPoints
            If mvarY(i, Group) > mvarY(Best, Group) Then Best = i
        Next i
        Return mvarX(Best)
    End Function

    ''' <summary>X of point Index in solver units (0 outside the table).</summary>
    Friend ReadOnly Property XValueSolverUnits(ByVal Index As Integer) As Single
        Get
            If Not mvarSolverArraysReady Then SetupArraysInSolverUnits()
            If Index < 1 Or Index > mvarNumDataPoints Then Return 0
            Return mvarXSolver(Index)
        End Get
    End Property

    ''' <summary>Y of point Index in group Group in solver units (0 outside the table).</summary>
    Friend ReadOnly Property YValueSolverUnits(ByVal Index As Integer, ByVal Group As Integer) As Single
        Get
            If Not mvarSolverArraysReady Then SetupArraysInSolverUnits()
            If Index < 1 Or Index > mvarNumDataPoints Or Group < 1 Or Group > mvarNumYGroups Then Return 0
            Return mvarYSolver(Index, Group)
        End Get
    End Property

    ''' <summary>The smallest X in solver units (a transient table's start time).</summary>
    Friend ReadOnly Property MinXSolver() As Single
        Get
            If Not mvarSolverArraysReady Then SetupArraysInSolverUnits()
            If mvarNumDataPoints = 0 Then Return 0
            Dim m As Single = mvarXSolver(1)
            For i As Integer = 2 To mvarNumDataPoints
                If mvarXSolver(i) < m Then m = mvarXSolver(i)
            Next i
            Return m
        End Get
    End Property

    ''' <summary>The largest X in solver units (a transient table's end time).</summary>
    Friend ReadOnly Property MaxXSolver() As Single
        Get
            If Not mvarSolverArraysReady Then SetupArraysInSolverUnits()
            If mvarNumDataPoints = 0 Then Return 0
            Dim m As Single = mvarXSolver(1)
            For i As Integer = 2 To mvarNumDataPoints
                If mvarXSolver(i) > m Then m = mvarXSolver(i)
            Next i
            Return m
        End Get
    End Property

    ''' <summary>
    ''' For a volume table in solver units (X a height, group YCol the volume below it): the
    ''' height at which the volume is that at StartX plus VolumeAdded, by linear interpolation of
    ''' X against the volume (ascending). Outside the table the end segment is extended when
    ''' AllowExtrapolation is True, else the end height is returned. StartIndex is where the
    ''' search starts (0 or a point) and returns the segment used.
    ''' </summary>
    Friend Function GetInterpolatedXValueFromVolume(ByVal StartX As Single, ByVal VolumeAdded As Single, ByVal YCol As Integer,
                                                    ByVal AllowExtrapolation As Boolean, ByRef StartIndex As Integer) As Single
        If Not mvarSolverArraysReady Then SetupArraysInSolverUnits()
        Dim n As Integer = mvarNumDataPoints
        If n = 0 Or YCol < 1 Or YCol > mvarNumYGroups Then Return StartX
        Dim Dummy As Boolean
        Dim V As Double = GetInterpolatedValueSolverUnits(StartX, YCol, True, 0, Dummy) + CDbl(VolumeAdded)
        If n = 1 Then Return mvarXSolver(1)
        Dim k As Integer
        If V < mvarYSolver(1, YCol) Then
            If Not AllowExtrapolation Then StartIndex = 1 : Return mvarXSolver(1)
            k = 1
        ElseIf V > mvarYSolver(n, YCol) Then
            If Not AllowExtrapolation Then StartIndex = n - 1 : Return mvarXSolver(n)
            k = n - 1
        Else
            k = If(StartIndex >= 1 And StartIndex < n, StartIndex, 1)
            If V < mvarYSolver(k, YCol) Then k = 1
            Do While k < n - 1 AndAlso V > mvarYSolver(k + 1, YCol)
                k += 1
            Loop
        End If
        StartIndex = k
        Dim dV As Double = CDbl(mvarYSolver(k + 1, YCol)) - mvarYSolver(k, YCol)
        If dV = 0 Then Return mvarXSolver(k)
        Return CSng(mvarXSolver(k) + (mvarXSolver(k + 1) - CDbl(mvarXSolver(k))) * (V - mvarYSolver(k, YCol)) / dV)
    End Function

    ''' <summary>
    ''' X (solver units) at which group YCol reaches Y (solver units), by linear interpolation
    ''' along the points in order: the first segment that spans Y. OK is False when no segment
    ''' spans Y; then the nearer end's X is returned, or with AllowExtrapolation the end segment
    ''' is extended. StartIndex is where the search starts (0 or a point).
    ''' </summary>
    Friend Function GetInterpolatedXValueFromY(ByVal Y As Single, ByVal YCol As Integer, ByVal AllowExtrapolation As Boolean,
                                               ByVal StartIndex As Integer, ByRef OK As Boolean) As Single
        If Not mvarSolverArraysReady Then SetupArraysInSolverUnits()
        Dim n As Integer = mvarNumDataPoints
        OK = False
        If n = 0 Or YCol < 1 Or YCol > mvarNumYGroups Then Return 0
        If n = 1 Then
            OK = (mvarYSolver(1, YCol) = Y)
            Return mvarXSolver(1)
        End If
        For k As Integer = Math.Max(1, StartIndex) To n - 1
            Dim Y1 As Double = mvarYSolver(k, YCol), Y2 As Double = mvarYSolver(k + 1, YCol)
            If (Y >= Math.Min(Y1, Y2)) And (Y <= Math.Max(Y1, Y2)) Then
                OK = True
                If Y2 = Y1 Then Return mvarXSolver(k)
                Return CSng(mvarXSolver(k) + (mvarXSolver(k + 1) - CDbl(mvarXSolver(k))) * (Y - Y1) / (Y2 - Y1))
            End If
        Next k
        Dim Low As Boolean = Math.Abs(Y - mvarYSolver(1, YCol)) <= Math.Abs(Y - mvarYSolver(n, YCol))
        If Not AllowExtrapolation Then Return If(Low, mvarXSolver(1), mvarXSolver(n))
        Dim a As Integer = If(Low, 1, n - 1)
        Dim Ya As Double = mvarYSolver(a, YCol), Yb As Double = mvarYSolver(a + 1, YCol)
        If Yb = Ya Then Return If(Low, mvarXSolver(1), mvarXSolver(n))
        Return CSng(mvarXSolver(a) + (mvarXSolver(a + 1) - CDbl(mvarXSolver(a))) * (Y - Ya) / (Yb - Ya))
    End Function

End Class
