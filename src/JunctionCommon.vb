''' <summary>
''' One junction of the model (an item of JctObj): the data every junction type shares (number,
''' name, type code, elevation, connected pipes, special condition) and one object per junction
''' type (JTank, JJetPump), always created. The type code JctType says which of them is the
''' junction's own; SpecificJunctionType returns it. Each type object's ParentJctIndex is this
''' junction's index in JctObj (JctIndex), so its setters can write through to the junction.
''' The junction's solver, output and transient data that every junction type shares: leg
''' bookkeeping, state, initial guesses, results, events and the per-run set-up.
''' Internal units: psia, deg. R, lbm/s, feet.
''' </summary>
Partial Friend Class JunctionCommon

    ''' <summary>The junction's number (its tag), shown as "J" &amp; Number.</summary>
    Friend Number As Integer
    Friend Name As String = ""
    ''' <summary>Elevation as entered; JctElevation gives it in feet.</summary>
    Friend Elevation As Single
    Friend ElevationUnits As String = "feet"
    ''' <summary>Factor on the junction's loss or rise (1 = as computed).</summary>
    Friend DesignFactor As Single = 1.0F
    ''' <summary>The junction's special condition (SpecCondEnum); -1 where the type offers none.</summary>
    Friend SpecialCondition As Integer
    ''' <summary>Kept in step by the type objects' TransientSpecialCondition setters.</summary>
    Friend TransientSpecialCondition As Integer
    ''' <summary>Component type of the old loss library, read from version 0 tank records (-1 none).</summary>
    Friend KbaseComponentType As Integer = -1
    ''' <summary>True for a window's work copy, which is never part of the model.</summary>
    Friend ThisIsATempObj As Boolean
    ''' <summary>Messages of a failed Global Edit copy (AddStringToErrorArray).</summary>
    Friend ErrorStrings As New List(Of String)

    ' The type objects
    Friend JTank As Tank
    Friend JJetPump As JetPump

    Private mvarJctType As Integer
    Private mvarJctIndex As Integer
    Private mvarMaxNumPipes As Integer
    Private mvarNumberOfPipes As Integer
    Private mvarPipeNumber(0) As Integer
    Private mvarPipeIndex(0) As Integer

    Sub New()
        Dim TypeName As String = ""
        Dim MaxPipes As Integer
        Dim SpcCond As Integer
        JTank = New Tank
        JTank.InitializeJctType(TypeName, MaxPipes, SpcCond)
        JJetPump = New JetPump
        JJetPump.InitializeJctType(TypeName, MaxPipes, SpcCond)
        InitializeTypeObjects()
        mvarMaxNumPipes = 25
    End Sub

    ''' <summary>The junction type code (ComponentData.jcttypeEnum: 2 tank, 18 jet pump, …); set by InitializeJctType.</summary>
    Friend ReadOnly Property JctType As Integer
        Get
            Return mvarJctType
        End Get
    End Property

    ''' <summary>This junction's index in JctObj; setting it sets ParentJctIndex of every type object.</summary>
    Friend Property JctIndex As Integer
        Get
            Return mvarJctIndex
        End Get
        Set(ByVal Value As Integer)
            mvarJctIndex = Value
            JTank.ParentJctIndex = Value
            JJetPump.ParentJctIndex = Value
            SetOtherTypeParentIndex(Value)
        End Set
    End Property

    ''' <summary>The object of the junction's own type (JTank, JJetPump, …), or Nothing for a type without one.</summary>
    Friend ReadOnly Property SpecificJunctionType As Object
        Get
            Select Case mvarJctType
                Case 2
                    Return JTank
                Case 18
                    Return JJetPump
                Case Else
                    Return OtherSpecificJunctionType
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Makes this a junction of type code NewJctType with the type's defaults: the type object
    ''' is initialised (InitializeJctType of Tank, JetPump), and the junction takes the type's
    ''' pipe limit, its special condition and, when it has no name yet, the type's name.
    ''' </summary>
    Friend Sub InitializeJctType(ByVal NewJctType As Integer)
        Dim TypeName As String = JunctionTypeText(NewJctType)
        Dim MaxPipes As Integer = 25
        Dim SpcCond As Integer = 0

        mvarJctType = NewJctType
        Select Case NewJctType
            Case 2
                JTank.InitializeJctType(TypeName, MaxPipes, SpcCond)
            Case 18
                JJetPump.InitializeJctType(TypeName, MaxPipes, SpcCond)
            Case Else
                InitializeOtherJctType(NewJctType, TypeName, MaxPipes, SpcCond)
        End Select
        mvarMaxNumPipes = MaxPipes
        SpecialCondition = SpcCond
        If Name.Trim.Length = 0 Then Name = TypeName
        SetTypePipeCount()
    End Sub

    ''' <summary>How many pipes connect to the junction; the connection lists keep their first entries.</summary>
    Friend Property NumberOfPipes As Integer
        Get
            Return mvarNumberOfPipes
        End Get
        Set(ByVal Value As Integer)
            mvarNumberOfPipes = Math.Max(Value, 0)
            ReDim Preserve mvarPipeNumber(mvarNumberOfPipes)
            ReDim Preserve mvarPipeIndex(mvarNumberOfPipes)
            SetTypePipeCount()
        End Set
    End Property

    ''' <summary>Number (tag) of connected pipe Index (1 to NumberOfPipes): positive for a pipe flowing in, negative for one flowing out.</summary>
    Friend Property PipeNumber(ByVal Index As Integer) As Integer
        Get
            Return mvarPipeNumber(Index)
        End Get
        Set(ByVal Value As Integer)
            mvarPipeNumber(Index) = Value
        End Set
    End Property

    ''' <summary>Index in PipeObj of connected pipe Index (1 to NumberOfPipes); 0 (no connection) past NumberOfPipes, as the solver reads pipes 1 and 2 of every junction.</summary>
    Friend Property PipeIndex(ByVal Index As Integer) As Integer
        Get
            Return If(Index <= mvarNumberOfPipes, mvarPipeIndex(Index), 0)
        End Get
        Set(ByVal Value As Integer)
            mvarPipeIndex(Index) = Value
        End Set
    End Property

    ''' <summary>The elevation in feet at the inlet (1) or the outlet (2); both are the junction's elevation.</summary>
    Friend ReadOnly Property JctElevation(ByVal EndIndex As Integer) As Single
        Get
            Return Elevation * Convert_To_Feet(ElevationUnits)
        End Get
    End Property

    ''' <summary>
    ''' "J3 Supply Tank": the number, prefixed with "J" when WithPrefix, then Spaces blanks and
    ''' the name, in parentheses when NameInParens. With no name only the number is given.
    ''' </summary>
    Friend Function NumberAndName(Optional ByVal WithPrefix As Boolean = True, Optional ByVal Spaces As Integer = 1, Optional ByVal NameInParens As Boolean = False) As String
        Dim Text As String = If(WithPrefix, "J", "") & ToSTR(Number)
        If Name.Trim.Length = 0 Then Return Text
        Return Text & Space(Math.Max(Spaces, 0)) & If(NameInParens, "(" & Name.Trim & ")", Name.Trim)
    End Function

    ''' <summary>Adds a line to ErrorStrings.</summary>
    Friend Sub AddStringToErrorArray(ByVal Text As String)
        ErrorStrings.Add(Text)
    End Sub

    ''' <summary>
    ''' Adds the rows of the data every junction type shares to a Global Edit grid (after the
    ''' type's "Optional" header): Design Factor (row code 1) and, when AddSpecialConditionRow,
    ''' Special Condition (row code 2). Jct is the junction whose values are shown.
    ''' </summary>
    Friend Sub FillEditGridJctCommon(ByVal GEGrid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByVal Jct As JunctionCommon, ByVal AddSpecialConditionRow As Boolean)
        AddCheckBoxGridRow(GEGrid, "Design Factor", ToSTR(Jct.DesignFactor), 0, 1, "", False, "")
        If AddSpecialConditionRow Then
            AddCheckBoxGridRow(GEGrid, "Special Condition", If(Jct.SpecialCondition = SpecCondEnum.SPECIAL_CLOSED, "Closed", "None"), 0, 2, "", False, "")
        End If
    End Sub

    ''' <summary>
    ''' The junction record of the model file: Number, Name, JctType, Elevation, ElevationUnits,
    ''' DesignFactor, SpecialCondition, NumberOfPipes, the NumberOfPipes signed pipe numbers and
    ''' the type's record version, then the type's own record (BuildJctTypeData of Tank or
    ''' JetPump, which begins with a comma). OutputDependentOnly leaves out the name, which
    ''' changes no result; CustomJctDataOnly is handed on to the type's record.
    ''' </summary>
    Friend Function BuildData(Optional ByVal CustomJctDataOnly As Boolean = False, Optional ByVal OutputDependentOnly As Boolean = False) As String
        Dim SB As New System.Text.StringBuilder
        SB.Append(CDecimalWrite(ToSTR(Number)))
        If Not OutputDependentOnly Then SB.Append("," & RemoveFluidComma(Name, "", True))
        SB.Append("," & CDecimalWrite(ToSTR(mvarJctType)))
        SB.Append("," & CDecimalWrite(ToSTR(Elevation)))
        SB.Append("," & ElevationUnits.Trim)
        SB.Append("," & CDecimalWrite(ToSTR(DesignFactor)))
        SB.Append("," & CDecimalWrite(ToSTR(SpecialCondition)))
        SB.Append("," & CDecimalWrite(ToSTR(mvarNumberOfPipes)))
        For i As Integer = 1 To mvarNumberOfPipes
            SB.Append("," & CDecimalWrite(ToSTR(mvarPipeNumber(i))))
        Next
        SetTypePipeCount()
        Select Case mvarJctType
            Case 2
                SB.Append("," & CDecimalWrite(ToSTR(JTank.JctTypeVerNum)))
                SB.Append(JTank.BuildJctTypeData(CustomJctDataOnly))
            Case 18
                SB.Append("," & CDecimalWrite(ToSTR(JJetPump.JctTypeVerNum)))
                SB.Append(JJetPump.BuildJctTypeData(CustomJctDataOnly))
            Case Else
                SB.Append(BuildOtherJctTypeData(mvarJctType, CustomJctDataOnly))
        End Select
        SB.Append(BuildSolverData())
        If Not OutputDependentOnly Then SB.Append(BuildSpecWinData())
        Return SB.ToString
    End Function

    ''' <summary>
    ''' Reads the record BuildData writes (with the name). JctIndex must be set first, and the
    ''' junction must already stand in JctObj at that index, because the type's reader reads and
    ''' writes the junction there. ErrFlag is not 0 when a field is missing or malformed.
    ''' CustomOnly reads a record written with CustomJctDataOnly (a library component's JctData).
    ''' </summary>
    Friend Sub ParseData(ByVal DataString As String, ByRef ErrFlag As Integer, Optional ByVal CustomOnly As Boolean = False)
        Dim IPos As Integer = 1
        Dim Sep As Integer = GlobalDeclarations.sepTypeEnum.SepTypeComma
        Dim FieldErr As Integer
        Dim TempName As String = ""
        Dim NewJctType As Integer
        Dim NumPipes As Integer
        Dim DataVersion As Integer

        ErrFlag = 0
        GetIntegerData(DataString, IPos, Sep, Number, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetStringData(DataString, IPos, Sep, TempName, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetIntegerData(DataString, IPos, Sep, NewJctType, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        Name = AddFluidComma(TempName, True)
        InitializeJctType(NewJctType)
        GetSingleData(DataString, IPos, Sep, Elevation, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetStringData(DataString, IPos, Sep, ElevationUnits, FieldErr, True) : ErrFlag = ErrFlag Or FieldErr
        GetSingleData(DataString, IPos, Sep, DesignFactor, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetIntegerData(DataString, IPos, Sep, SpecialCondition, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetIntegerData(DataString, IPos, Sep, NumPipes, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        If NumPipes > mvarMaxNumPipes Then
            NumPipes = mvarMaxNumPipes
            ErrFlag = ErrFlag Or 2
        End If
        NumberOfPipes = NumPipes
        For i As Integer = 1 To NumPipes
            GetIntegerData(DataString, IPos, Sep, mvarPipeNumber(i), FieldErr) : ErrFlag = ErrFlag Or FieldErr
        Next
        GetIntegerData(DataString, IPos, Sep, DataVersion, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        If ErrFlag <> 0 Then Exit Sub

        ' The type's reader reports the state of its last field.
        Select Case mvarJctType
            Case 2
                JTank.ParseJctTypeData(DataString, IPos, Sep, CustomOnly, DataVersion, FieldErr)
                ErrFlag = FieldErr
            Case 18
                JJetPump.ParseJctTypeData(DataString, IPos, Sep, CustomOnly, DataVersion, FieldErr)
                ErrFlag = FieldErr
            Case Else
                ParseOtherJctTypeData(mvarJctType, DataString, IPos, Sep, CustomOnly, DataVersion, FieldErr)
                ErrFlag = FieldErr
        End Select
        If ErrFlag = 0 Then ParseSolverData(DataString, IPos, ErrFlag)
        If ErrFlag = 0 Then ParseSpecWinData(DataString, IPos, ErrFlag)
    End Sub

    ''' <summary>The type objects' per-pipe data follow the junction's pipe count.</summary>
    Private Sub SetTypePipeCount()
        JTank.NumJctTypePipes = mvarNumberOfPipes
        JJetPump.NumJctTypePipes = mvarNumberOfPipes
        SetOtherTypePipeCount(mvarNumberOfPipes)
    End Sub

    ''' <summary>
    ''' Name of the library component (CustomJctObj) the junction's data came from; "" or "None"
    ''' when the data is the junction's own.
    ''' </summary>
    Friend CustomName As String = ""

    ''' <summary>Size in pixels of the junction's workspace icon; 0 takes the workspace's size.</summary>
    Friend ImageSize As Integer

    ' Version of the alert data of each design alert set in DesignAlertSetID (same index); sets
    ' chosen in a spec window are version 2.
    Private ReadOnly mvarDesignAlertVersion As New List(Of Integer) From {0}

    ''' <summary>ID of the junction's design alert set Index (1 to NumDesignAlerts).</summary>
    Friend ReadOnly Property DesignAlertID(ByVal Index As Integer) As Integer
        Get
            Return DesignAlertSetID(Index)
        End Get
    End Property

    ''' <summary>ID of the junction's design alert set Index (1 to NumDesignAlerts), as DesignAlertID.</summary>
    Friend ReadOnly Property DesignAlert(ByVal Index As Integer) As Integer
        Get
            Return DesignAlertSetID(Index)
        End Get
    End Property

    ''' <summary>Version of the junction's design alert set Index (1 to NumDesignAlerts).</summary>
    Friend ReadOnly Property DesignAlertVersion(ByVal Index As Integer) As Integer
        Get
            If Index < 1 Or Index >= mvarDesignAlertVersion.Count Then Return 0
            Return mvarDesignAlertVersion(Index)
        End Get
    End Property

    ''' <summary>Removes all design alert sets from the junction.</summary>
    Friend Sub ClearAllDesignAlerts()
        DesignAlertSetID.RemoveRange(1, DesignAlertSetID.Count - 1)
        mvarDesignAlertVersion.Clear()
        mvarDesignAlertVersion.Add(0)
    End Sub

    ''' <summary>
    ''' Adds the design alert set with ID SetID (data version Version) to the junction, unless it
    ''' has it already (then only the version changes). ObjType is the kind of object the junction
    ''' is to the set (objtypeJct).
    ''' </summary>
    Friend Sub AddDesignAlert(ByVal SetID As Integer, ByVal Version As Integer, ByVal ObjType As objtypesEnum)
        SyncDesignAlertVersions()
        For k As Integer = 1 To DesignAlertSetID.Count - 1
            If DesignAlertSetID(k) = SetID Then
                mvarDesignAlertVersion(k) = Version
                Exit Sub
            End If
        Next
        DesignAlertSetID.Add(SetID)
        mvarDesignAlertVersion.Add(Version)
    End Sub

    ''' <summary>
    ''' Ticks (Used True) or unticks the design alert set DAIndex of DesignAlertMgr for this
    ''' junction: its ID is added (version 2) or removed.
    ''' </summary>
    Friend Sub UpdateDesignAlertUsage(ByVal DAIndex As Integer, ByVal Used As Boolean)
        If DAIndex < 1 Or DAIndex > DesignAlertMgr.NumDesignAlertSets Then Exit Sub
        Dim SetID As Integer = DesignAlertMgr.DesignAlertSet(DAIndex).SetID
        If Used Then
            AddDesignAlert(SetID, 2, objtypesEnum.objtypeJct)
            Exit Sub
        End If
        SyncDesignAlertVersions()
        For k As Integer = DesignAlertSetID.Count - 1 To 1 Step -1
            If DesignAlertSetID(k) = SetID Then
                DesignAlertSetID.RemoveAt(k)
                mvarDesignAlertVersion.RemoveAt(k)
            End If
        Next
    End Sub

    ''' <summary>Keeps one version per set ID (sets added to DesignAlertSetID directly are version 2).</summary>
    Private Sub SyncDesignAlertVersions()
        While mvarDesignAlertVersion.Count < DesignAlertSetID.Count
            mvarDesignAlertVersion.Add(2)
        End While
        While mvarDesignAlertVersion.Count > DesignAlertSetID.Count
            mvarDesignAlertVersion.RemoveAt(mvarDesignAlertVersion.Count - 1)
        End While
    End Sub

    ''' <summary>
    ''' With FromPipes True, sets the connected pipes from the model's pipes: each pipe with this
    ''' junction (by number) at its downstream end comes in with its number (flowing in), each
    ''' with it at its upstream end with minus its number (flowing out). With KeepOrder the pipes
    ''' already listed keep their places and new ones follow in model order; otherwise the list
    ''' is in model order. Returns the number of connected pipes.
    ''' </summary>
    Friend Function SetConnectedPipes(ByVal FromPipes As Boolean, Optional ByVal KeepOrder As Boolean = True) As Integer
        If Not FromPipes Then Return NumberOfPipes
        Dim Found As New List(Of Integer)
        Dim Indexes As New List(Of Integer)
        For i As Integer = 1 To MaxPipeIndex
            If PipeObj(i) Is Nothing Then Continue For
            If PipeObj(i).DownstreamJctLabel = Number Then
                Found.Add(PipeObj(i).Number) : Indexes.Add(i)
            ElseIf PipeObj(i).UpstreamJctLabel = Number Then
                Found.Add(-PipeObj(i).Number) : Indexes.Add(i)
            End If
        Next
        Dim Ordered As New List(Of Integer)
        If KeepOrder Then
            For k As Integer = 1 To NumberOfPipes
                For f As Integer = 0 To Found.Count - 1
                    If Math.Abs(Found(f)) = Math.Abs(PipeNumber(k)) And Not Ordered.Contains(f) Then Ordered.Add(f)
                Next
            Next
        End If
        For f As Integer = 0 To Found.Count - 1
            If Not Ordered.Contains(f) Then Ordered.Add(f)
        Next
        NumberOfPipes = Math.Min(Ordered.Count, MaxNumPipes)
        For k As Integer = 1 To NumberOfPipes
            PipeNumber(k) = Found(Ordered(k - 1))
            PipeIndex(k) = Indexes(Ordered(k - 1))
        Next
        Return NumberOfPipes
    End Function

    ''' <summary>
    ''' Gives the junction the data of library component Custom (its junction record), keeping the
    ''' junction's own number, name, elevation, pipes and index.
    ''' </summary>
    Friend Sub SetInternalToCustomJct(ByVal Custom As CustomJct)
        If Custom Is Nothing OrElse EmptyString(Custom.JctData) Then Exit Sub
        Dim KeepNumber As Integer = Number, KeepName As String = Name, KeepIndex As Integer = JctIndex
        Dim KeepElevation As Single = Elevation, KeepElevationUnits As String = ElevationUnits
        Dim KeepTemp As Boolean = ThisIsATempObj
        Dim NumPipes As Integer = NumberOfPipes
        Dim Pipes(NumPipes) As Integer, Indexes(NumPipes) As Integer
        For k As Integer = 1 To NumPipes
            Pipes(k) = PipeNumber(k) : Indexes(k) = PipeIndex(k)
        Next
        Dim ErrFlag As Integer
        ParseData(Custom.JctData, ErrFlag, True)
        Number = KeepNumber : Name = KeepName : JctIndex = KeepIndex
        Elevation = KeepElevation : ElevationUnits = KeepElevationUnits
        ThisIsATempObj = KeepTemp
        NumberOfPipes = NumPipes
        For k As Integer = 1 To NumPipes
            PipeNumber(k) = Pipes(k) : PipeIndex(k) = Indexes(k)
        Next
        CustomName = Custom.CustomName
    End Sub

    ''' <summary>
    ''' Lists in List the junction's items that are still undefined ("Pipe Connections =
    ''' Undefined", …), from the checks of its type; an empty list: all is defined.
    ''' </summary>
    Friend Sub ShowSpecWindowStatus(ByVal List As AFTListBox)
        List.BindStart()
        Select Case JctType
            Case 2
                Dim Line As Integer = -2
                Dim Text As String = ""
                JTank.GetPropertyDefinedString(Line, 0, False, Text)
                JTank.JctConnectionsOK(Me)
                JTank.JctPropertiesOK(Me, False)
                Line = 0
                Do
                    Text = ""
                    JTank.GetPropertyDefinedString(Line, 0, False, Text)
                    If Line <= 0 Or Text.Length = 0 Then Exit Do
                    List.AFTListAdd(Text, Line)
                Loop
            Case 18
                Dim Line As Integer = -2
                Dim Text As String = ""
                JJetPump.GetPropertyDefinedString(Line, 0, False, Text)
                JJetPump.JctConnectionsOK(Me)
                JJetPump.JctPropertiesOK(Me, False)
                Line = 0
                Do
                    Text = ""
                    JJetPump.GetPropertyDefinedString(Line, 0, False, Text)
                    If Line <= 0 Or Text.Length = 0 Then Exit Do
                    List.AFTListAdd(Text, Line)
                Loop
            Case Else
                If NumberOfPipes = 0 Or NumberOfPipes > MaxNumPipes Then List.AFTListAdd("Pipe Connections = Undefined", 1)
                If JctType = JctTypeEnum.jctTypeThreeWayValve Then
                    If NumberOfPipes <> 3 And NumberOfPipes > 0 Then List.AFTListAdd("Pipe Connections = Undefined", 1)
                    If JThreeWayValve.OpenPctInfo.NumDataPoints = 0 Then List.AFTListAdd("Cv vs. Percent Open = Undefined", 2)
                    If JThreeWayValve.PctOpen < 0 Or JThreeWayValve.PctOpen > 100 Then List.AFTListAdd("Percent Open = Undefined", 3)
                End If
        End Select
        List.BindEnd()
    End Sub

    ''' <summary>
    ''' The save state after a spec window's edit of this junction. OutputDependentOnEntry and
    ''' FullOnEntry are BuildData(False, True) and BuildData() as the window opened. A change of
    ''' the output-dependent data needs the output erased: with output shown (and clearing not
    ''' suppressed) the user is asked first, and No gives -999 (leave the window open). Other
    ''' changes make the model unsaved; no change keeps ModelSavedFlag.
    ''' </summary>
    Friend Function GetSaveStateAndCheckForClearOutput_JunctionPropertyChanges(ByVal OutputDependentOnEntry As String, ByVal FullOnEntry As String) As ModelSaveFlagEnum
        If BuildData(False, True) <> OutputDependentOnEntry Then
            If OutputData.IsThereOutput And Not SuppressClearOutput Then
                If ShowMessage("This change makes the current output invalid; the output will be cleared. Continue?",
                               MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Return CType(-999, ModelSaveFlagEnum)
            End If
            Return ModelSaveFlagEnum.modelNotSavedEraseOutputRequired
        End If
        If BuildData() <> FullOnEntry And ModelSavedFlag = ModelSaveFlagEnum.modelSaved Then Return ModelSaveFlagEnum.modelNotSaved
        Return ModelSavedFlag
    End Function

    ''' <summary>
    ''' The fields of this part in the junction record, after the solver inputs: CustomName,
    ''' ImageSize, the number of design alert sets, then each set's ID and version, the number of
    ''' cost items, then each item's description, cost database index and cost file.
    ''' </summary>
    Private Function BuildSpecWinData() As String
        SyncDesignAlertVersions()
        Dim SB As New System.Text.StringBuilder
        SB.Append("," & RemoveFluidComma(CustomName, "", True))
        SB.Append("," & CDecimalWrite(ToSTR(ImageSize)))
        SB.Append("," & CDecimalWrite(ToSTR(NumDesignAlerts)))
        For k As Integer = 1 To NumDesignAlerts
            SB.Append("," & CDecimalWrite(ToSTR(DesignAlertSetID(k))))
            SB.Append("," & CDecimalWrite(ToSTR(mvarDesignAlertVersion(k))))
        Next
        Dim Costs As New List(Of JctCostItem)
        For k As Integer = 1 To Math.Min(NumCostItems, CostItem.Count - 1)
            If CostItem(k) IsNot Nothing Then Costs.Add(CostItem(k))
        Next
        SB.Append("," & CDecimalWrite(ToSTR(Costs.Count)))
        For Each Item As JctCostItem In Costs
            SB.Append("," & RemoveFluidComma(Item.CostDBDesc, "", True))
            SB.Append("," & CDecimalWrite(ToSTR(Item.CostDBIndex)))
            SB.Append("," & RemoveFluidComma(Item.CostFileName, "", True))
        Next
        Return SB.ToString
    End Function

    ''' <summary>Reads what BuildSpecWinData writes from IPos on; a record that ends before them keeps the defaults.</summary>
    Private Sub ParseSpecWinData(ByVal DataString As String, ByRef IPos As Integer, ByRef ErrFlag As Integer)
        Dim Sep As GlobalDeclarations.sepTypeEnum = GlobalDeclarations.sepTypeEnum.SepTypeComma
        Dim FieldErr As Integer
        Dim Text As String = ""
        Dim N As Integer, SetID As Integer, Version As Integer
        ClearAllDesignAlerts()
        If IPos > DataString.Length Then Exit Sub
        GetStringData(DataString, IPos, Sep, Text, FieldErr, True) : ErrFlag = ErrFlag Or FieldErr
        CustomName = AddFluidComma(Text, True)
        GetIntegerData(DataString, IPos, Sep, ImageSize, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetIntegerData(DataString, IPos, Sep, N, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        For k As Integer = 1 To N
            GetIntegerData(DataString, IPos, Sep, SetID, FieldErr) : ErrFlag = ErrFlag Or FieldErr
            GetIntegerData(DataString, IPos, Sep, Version, FieldErr) : ErrFlag = ErrFlag Or FieldErr
            AddDesignAlert(SetID, Version, objtypesEnum.objtypeJct)
        Next
        CostItem.RemoveRange(1, CostItem.Count - 1)
        NumCostItems = 0
        If IPos > DataString.Length Then Exit Sub
        GetIntegerData(DataString, IPos, Sep, N, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        For k As Integer = 1 To N
            Dim Item As New JctCostItem
            GetStringData(DataString, IPos, Sep, Text, FieldErr, True) : ErrFlag = ErrFlag Or FieldErr
            Item.CostDBDesc = AddFluidComma(Text, True)
            GetIntegerData(DataString, IPos, Sep, Item.CostDBIndex, FieldErr) : ErrFlag = ErrFlag Or FieldErr
            GetStringData(DataString, IPos, Sep, Text, FieldErr, True) : ErrFlag = ErrFlag Or FieldErr
            Item.CostFileName = AddFluidComma(Text, True)
            CostItem.Add(Item)
        Next
        NumCostItems = CostItem.Count - 1
    End Sub

    ''' <summary>The ID of the junction's design alert set Index (1 to NumDesignAlerts): JctObj(j)(k).</summary>
    Default Friend ReadOnly Property DesignAlertSet(ByVal Index As Integer) As Integer
        Get
            Return DesignAlertSetID(Index)
        End Get
    End Property

    Friend JBranch As Branch
    Friend JFlowKnown As FlowKnown
    Friend JPresKnown As PresKnown
    Private mvarAreaChange As AreaChange
    Friend JElbow As Elbow
    Friend JTeeWye As TeeWye
    Friend JValve As Valve
    Friend JControlValve As ControlValve
    Friend JCheckValve As CheckValve
    Friend JOrifice As Orifice
    Friend JScreen As JunctionScreen
    Friend JVenturi As Venturi
    Friend JHeatExch As HeatExchanger
    Friend JSpray As Spray
    Friend JPump As Pump
    Friend JGenComp As GenComp
    Friend JReliefValve As ReliefValve
    Friend JControl As JunctionControl
    Friend JThreeWayValve As ThreeWayValve
    Friend JWeir As Weir

    ''' <summary>The loss factor K of an area change junction (type 5); DiaType as LossValue.</summary>
    Friend ReadOnly Property JAreaChange(Optional ByVal DiaType As diaChangeEnum = diaChangeEnum.diaInput) As Single
        Get
            Return mvarAreaChange.LossValue(DiaType)
        End Get
    End Property

    ''' <summary>Creates the type objects (called from New).</summary>
    Private Sub InitializeTypeObjects()
        JBranch = New Branch
        JFlowKnown = New FlowKnown
        JPresKnown = New PresKnown
        mvarAreaChange = New AreaChange
        JElbow = New Elbow
        JTeeWye = New TeeWye
        JValve = New Valve
        JControlValve = New ControlValve
        JCheckValve = New CheckValve
        JOrifice = New Orifice
        JScreen = New JunctionScreen
        JVenturi = New Venturi
        JHeatExch = New HeatExchanger
        JSpray = New Spray
        JPump = New Pump
        JGenComp = New GenComp
        JReliefValve = New ReliefValve
        JControl = New JunctionControl
        JThreeWayValve = New ThreeWayValve
        JWeir = New Weir
        For Each Obj As JunctionTypeBase In OtherTypeObjects()
            Dim TypeName As String = ""
            Dim MaxPipes As Integer
            Dim SpcCond As Integer
            Obj.InitializeJctType(TypeName, MaxPipes, SpcCond)
        Next
    End Sub

    ''' <summary>The type objects of this file, in one list.</summary>
    Private Function OtherTypeObjects() As JunctionTypeBase()
        Return New JunctionTypeBase() {JBranch, JFlowKnown, JPresKnown, mvarAreaChange, JElbow, JTeeWye, JValve, JControlValve, JCheckValve,
                                       JOrifice, JScreen, JVenturi, JHeatExch, JSpray, JPump, JGenComp, JReliefValve, JControl, JThreeWayValve, JWeir}
    End Function

    ''' <summary>The type object of type code Code among those of this file, or Nothing (tank, jet pump, codes without one).</summary>
    Friend Function OtherTypeObject(ByVal Code As Integer) As JunctionTypeBase
        Select Case Code
            Case 1 : Return JBranch
            Case 3 : Return JFlowKnown
            Case 4 : Return JPresKnown
            Case 5 : Return mvarAreaChange
            Case 6 : Return JElbow
            Case 7 : Return JTeeWye
            Case 8 : Return JValve
            Case 9 : Return JControlValve
            Case 10 : Return JCheckValve
            Case 12 : Return JOrifice
            Case 13 : Return JScreen
            Case 14 : Return JVenturi
            Case 15 : Return JHeatExch
            Case 16 : Return JSpray
            Case 17 : Return JPump
            Case 20 : Return JGenComp
            Case 21 : Return JReliefValve
            Case 22 : Return JControl
            Case 27 : Return JThreeWayValve
            Case 28 : Return JWeir
            Case Else : Return Nothing
        End Select
    End Function

    ''' <summary>Sets ParentJctIndex of the type objects of this file (JctIndex hands it on).</summary>
    Friend Sub SetOtherTypeParentIndex(ByVal Index As Integer)
        For Each Obj As JunctionTypeBase In OtherTypeObjects()
            Obj.ParentJctIndex = Index
        Next
    End Sub

    ''' <summary>The per-pipe data of the type objects of this file follow the junction's pipe count.</summary>
    Friend Sub SetOtherTypePipeCount(ByVal NumPipes As Integer)
        For Each Obj As JunctionTypeBase In OtherTypeObjects()
            Obj.NumJctTypePipes = NumPipes
        Next
    End Sub

    ''' <summary>
    ''' InitializeJctType of the type object of code Code (when this file has it): TypeName,
    ''' MaxPipes and SpcCond get the type's name, pipe limit and starting special condition.
    ''' </summary>
    Friend Sub InitializeOtherJctType(ByVal Code As Integer, ByRef TypeName As String, ByRef MaxPipes As Integer, ByRef SpcCond As Integer)
        Dim Obj As JunctionTypeBase = OtherTypeObject(Code)
        If Obj IsNot Nothing Then Obj.InitializeJctType(TypeName, MaxPipes, SpcCond)
    End Sub

    ''' <summary>The record of the type object of code Code, version first (",0" for a code without one).</summary>
    Friend Function BuildOtherJctTypeData(ByVal Code As Integer, ByVal CustomJctDataOnly As Boolean) As String
        Dim Obj As JunctionTypeBase = OtherTypeObject(Code)
        If Obj Is Nothing Then Return ",0"
        Return "," & CDecimalWrite(ToSTR(Obj.JctTypeVerNum)) & Obj.BuildJctTypeData(CustomJctDataOnly)
    End Function

    ''' <summary>Reads the record of the type object of code Code (after its version); ErrFlag is not 0 on a bad field.</summary>
    Friend Sub ParseOtherJctTypeData(ByVal Code As Integer, ByVal DataString As String, ByRef IPos As Integer, ByVal Sep As Integer, ByVal CustomOnly As Boolean, ByVal DataVersion As Integer, ByRef ErrFlag As Integer)
        Dim Obj As JunctionTypeBase = OtherTypeObject(Code)
        If Obj Is Nothing Then Exit Sub
        Obj.ParseJctTypeData(DataString, IPos, Sep, CustomOnly, DataVersion, ErrFlag)
    End Sub

    ''' <summary>The type object of the junction's own type among those of this file (SpecificJunctionType hands on to it).</summary>
    Friend ReadOnly Property OtherSpecificJunctionType As JunctionTypeBase
        Get
            Return OtherTypeObject(mvarJctType)
        End Get
    End Property

    ' The type set-up of the junction types of this file (JunctionCommon.SetupInitialSolverData calls it).
    Private Sub SetupInitialSolverDataOfType(ByRef SolverType As analysisTypeEnum)
        SetOtherTypeParentIndex(mvarJctIndex)
        SetOtherTypePipeCount(mvarNumberOfPipes)
        Dim Obj As JunctionTypeBase = OtherTypeObject(mvarJctType)
        If Obj IsNot Nothing Then Obj.SetupInitialSolverData(SolverType)
    End Sub

    ' Weirs and assigned pressures set the pressure at the junction.
    Private Sub IsReferencePressureOfType(ByRef Result As Boolean)
        Select Case mvarJctType
            Case 28
                Result = JWeir.IsReferencePressure
        End Select
    End Sub

    ''' <summary>
    ''' Relief valve kinds as SolveMod.ReliefValveType gives them: -1 not a relief valve, else
    ''' ReliefValve.ValveType (0 internal, 1 exit to atmosphere, 2 exit to a back pressure,
    ''' 3 a bursting disc, 4 a check valve).
    ''' </summary>
    Friend Enum ReliefValveEnum
        reliefValveNONE = -1
        reliefValveInternal = 0
        reliefValveExitAtmosphere = 1
        reliefValveExitBackPressure = 2
        reliefValveBurst = 3
        reliefValveCheck = 4
    End Enum

    ''' <summary>ReliefValve.ValveType codes (same codes as ReliefValveEnum).</summary>
    Friend Enum ReliefValveTypes
        Internal = 0
        ExitToAtmosphere = 1
        ExitToBackPressure = 2
        RuptureDisc = 3
        CheckValve = 4
    End Enum

    ''' <summary>The direct-fetch data of a junction of type 24 (flow taken straight from its volumes).</summary>
    Friend JDandLPt As New DandLPoint

    ''' <summary>Model states beyond jctstatusEnum that ModelStatus takes.</summary>
    Friend Enum jctModelStatus
        modstatusBypassUserES = 20
        modstatusOutOfServiceZeroFlow = 21
        modstatusOutOfServiceZeroFlowES = 22
        modstatusOutOfServiceMinKvsset = 23
    End Enum

    ''' <summary>ModelStatus of a junction solved the classic way (flowing, no special state).</summary>
    Friend Enum solutionStateEnum
        ClassicMode = 0
    End Enum

    ''' <summary>Special conditions (SpecialCondition) beyond SpecCondEnum.</summary>
    Friend Enum specialConditionEnum
        FixedFlowValve = 3
    End Enum

    ' ---------------------------------------------------------------- model inputs (model file)
    ''' <summary>Initial guess of the pressure: type 0 head (feet), 1 pressure; with its units.</summary>
    Friend InitialPressure As Single
    Friend InitialPressureType As Integer = 1
    Friend InitialPressureUnits As String = "None"
    Friend InitialTemperature As Single
    Friend InitialTemperatureUnits As String = "None"
    Friend InitialCost As Single
    Friend ShowInOutput As Boolean = True
    Friend ShowInModelData As Boolean = True
    Friend Selected As Boolean
    Friend RawDataFileName As String = ""
    Friend SecondElevationUsed As Integer
    ''' <summary>Area ratio applied to the loss of the junction (base area over pipe area).</summary>
    Friend Property BaseAreaRatio As Single = 1.0F
    Friend JctOptimizationLevel As Integer
    Friend OptLinking As Integer
    Friend SolverCustomName As String = ""
    Friend SoundPowerLevel As Single
    Friend NumCostItems As Integer
    Friend CostItem As New List(Of JctCostItem) From {Nothing}
    Friend CostTypeAmount(10) As Single
    Friend OriginalTotalCost As Single
    Friend SolverCost As Single
    Friend DesignAlertSetID As New List(Of Integer) From {0}
    Friend GSCDesignVariableDirty As Boolean
    Friend GSCDesignVariableElevation As Boolean
    ''' <summary>Set by the workspace labels check of the run (see RUpdate).</summary>
    Friend WSLabelDefaultLocation As Boolean = True
    Friend IconIndex As Integer
    Friend IconRotation As Integer

    ' Transient data
    Friend TransEventFlag As Integer
    Friend JctHasEvents As Boolean
    Friend AbsoluteTime As Integer
    Friend EventStartTime As Single
    Friend TimeLastEvent As Single
    Friend TransientExists As Boolean
    Friend TransientDataExists As Boolean
    Friend TransientDataExtrapolated As Boolean
    Friend PctDependentValues As Integer
    Friend StartIndex As Integer
    Friend SpecialConditionForTimeStep As Integer
    Friend TransientData0 As New RawDataSet
    Friend TransientData1 As New RawDataSet
    Friend TransientData2 As New RawDataSet
    Private mvarRepeatTransient(2) As Boolean
    Private mvarEvents As New List(Of JctEvent) From {Nothing}
    Private mvarTransientMessages As New List(Of String)

    ' ---------------------------------------------------------------- solver data
    Friend FluidIndex As Integer = 1
    Friend FluidGroup As Integer
    Friend FluidPipeIndex As Integer
    Friend rho As Double = 62.4
    Friend ModelStatus As Integer
    Friend SolutionStatus As Integer
    Friend SpecialConditionSolver As Integer
    Friend JctClosedBy As String = ""
    ''' <summary>Net flow leaving the junction's node (lbm/s), e.g. a spray's discharge.</summary>
    Friend FlowJct As Double
    Friend JctInWhichLeg As Integer
    Friend LegPositionIndex As Integer
    Friend JctEqnNumber As Integer
    Friend JctDoneStatus As Integer
    Friend NumClosedLegsAtJct As Integer
    Friend LaminarOrNonNewtonianCorrectionValue As Single = 1.0F
    Friend LaminarOrNonNewtonianCorrectionWasApplied As Boolean
    Friend SystemCurveIsFixedFlow As Boolean
    Friend SystemCurveMdot As Double
    Friend SystemCurvePipeIndexWithFlow As Integer
    Private mvarLegs As New List(Of Integer) From {0}
    Private mvarPipeAreaForLossSqFt As Double

    ' ---------------------------------------------------------------- outputs
    Friend OutputPressureStag As Double
    Friend OldOutputPressureStag As Double
    Friend OutputTemperatureStag As Double
    Friend OutputTemperatureStatic As Double
    Friend InputTemperatureStag As Double
    Friend OutputMassFlowAcc As Double
    Friend OutputVolFlowAcc As Double
    Friend OutputMassFlowThruAcc As Double
    Friend OutputVolFlowThruAcc As Double
    Friend OutputGridRow As Integer
    Friend OutputTransGridStartRow As Integer
    Friend OutputSumTransGridStartRow As Integer
    Private mvarTempP, mvarTempT, mvarTempFlow As Double

    ' ---------------------------------------------------------------- connections

    ''' <summary>The largest pipe count the junction type allows.</summary>
    Friend ReadOnly Property MaxNumPipes As Integer
        Get
            Return mvarMaxNumPipes
        End Get
    End Property

    ''' <summary>Index in PipeObj of connected pipe Index, positive for a pipe flowing in, negative for one flowing out; 0 past NumberOfPipes, as PipeIndex.</summary>
    Friend ReadOnly Property PipeIndexSigned(ByVal Index As Integer) As Integer
        Get
            If Index > mvarNumberOfPipes Then Return 0
            Return If(mvarPipeNumber(Index) < 0, -mvarPipeIndex(Index), mvarPipeIndex(Index))
        End Get
    End Property

    ''' <summary>The connection number (1 to NumberOfPipes) of the pipe numbered PipeNum; 0 when it is not connected.</summary>
    Friend ReadOnly Property PipeConnectedAt(ByVal PipeNum As Integer) As Integer
        Get
            For k As Integer = 1 To mvarNumberOfPipes
                If Math.Abs(mvarPipeNumber(k)) = Math.Abs(PipeNum) Then Return k
            Next
            Return 0
        End Get
    End Property

    ''' <summary>Elevation in feet where the pipe numbered PipeNum connects (a tank's connection elevation, else the junction's).</summary>
    Friend ReadOnly Property PipeElevationFeet(ByVal PipeNum As Integer) As Single
        Get
            Dim k As Integer = PipeConnectedAt(PipeNum)
            If mvarJctType = jcttypeTank And k > 0 Then Return JTank.PipeElevFt(k)
            Return JctElevation(1)
        End Get
    End Property

    ''' <summary>The first connected pipe that flows in (open only when OpenOnly); 0 when none.</summary>
    Friend Function GetUpstreamPipeIndex(Optional ByVal OpenOnly As Boolean = False) As Integer
        For k As Integer = 1 To mvarNumberOfPipes
            If mvarPipeNumber(k) > 0 AndAlso mvarPipeIndex(k) > 0 Then
                If Not OpenOnly OrElse PipeObj(mvarPipeIndex(k)).ModelStatus <> jctstatusEnum.jctstatusClosed Then Return mvarPipeIndex(k)
            End If
        Next
        Return 0
    End Function

    ''' <summary>The first open pipe flowing in; with ByFlow the pipe's solved flow direction decides.</summary>
    Friend Function GetFirstOpenUpstreamPipeIndex(ByVal ByFlow As Boolean) As Integer
        For k As Integer = 1 To mvarNumberOfPipes
            Dim P As Integer = mvarPipeIndex(k)
            If P <= 0 Then Continue For
            If PipeObj(P).ModelStatus = jctstatusEnum.jctstatusClosed Then Continue For
            Dim FlowsIn As Boolean = mvarPipeNumber(k) > 0
            If ByFlow AndAlso PipeObj(P).OutputFlowPipe < 0 Then FlowsIn = Not FlowsIn
            If FlowsIn Then Return P
        Next
        Return 0
    End Function

    ''' <summary>Flow area in ft2 the junction's loss is based on (set by UpdatePipeAreaForLoss).</summary>
    Friend ReadOnly Property PipeAreaForLossSqFt As Double
        Get
            Return mvarPipeAreaForLossSqFt
        End Get
    End Property

    ''' <summary>The loss is based on the smallest connected pipe's area.</summary>
    Friend Sub UpdatePipeAreaForLoss(ByVal DiaType As diaChangeEnum)
        Dim A As Double = 0
        For k As Integer = 1 To mvarNumberOfPipes
            If mvarPipeIndex(k) <= 0 Then Continue For
            Dim PA As Double = PipeObj(mvarPipeIndex(k)).Area(DiaType)
            If A = 0 Or PA < A Then A = PA
        Next
        mvarPipeAreaForLossSqFt = A
    End Sub

    ''' <summary>Ratio of the largest to the smallest input diameter of the connected pipes (1 with one pipe).</summary>
    Friend ReadOnly Property AllLegDiameterRatioMax As Single
        Get
            Dim DMax As Double = 0, DMin As Double = 0
            For k As Integer = 1 To mvarNumberOfPipes
                If mvarPipeIndex(k) <= 0 Then Continue For
                Dim D As Double = PipeObj(mvarPipeIndex(k)).IDFeet(diaChangeEnum.diaInput)
                If D > DMax Then DMax = D
                If DMin = 0 Or D < DMin Then DMin = D
            Next
            If DMin <= 0 Then Return 1.0F
            Return CSng(DMax / DMin)
        End Get
    End Property

    ''' <summary>Density ratio of the loss data's reference fluid to Density (1 without reference data).</summary>
    Friend ReadOnly Property RefDensityRatio(ByVal Density As Double) As Double
        Get
            Return 1.0#
        End Get
    End Property

    ' ---------------------------------------------------------------- legs

    ''' <summary>
    ''' Registers a solver leg: negative when this is the leg's first junction, positive when it
    ''' is its last. Leg 0 clears the list. With CheckDuplicates a leg already listed is not added again.
    ''' </summary>
    Friend Sub AddLegToJct(ByVal Leg As Integer, Optional ByVal CheckDuplicates As Boolean = True)
        If Leg = 0 Then
            mvarLegs = New List(Of Integer) From {0}
            NumClosedLegsAtJct = 0
            Exit Sub
        End If
        If CheckDuplicates AndAlso mvarLegs.IndexOf(Leg, 1) > 0 Then Exit Sub
        mvarLegs.Add(Leg)
    End Sub

    Friend ReadOnly Property NumLegsAtJct As Integer
        Get
            Return mvarLegs.Count - 1
        End Get
    End Property

    Friend ReadOnly Property NumOpenLegsAtJct As Integer
        Get
            Return NumLegsAtJct - NumClosedLegsAtJct
        End Get
    End Property

    ''' <summary>Index of leg k (1 to NumLegsAtJct) in SolverLegObj; 0 past the last leg (a junction inside a leg has none).</summary>
    Friend ReadOnly Property LegsAtJct(ByVal k As Integer) As Integer
        Get
            If k < 0 Or k >= mvarLegs.Count Then Return 0
            Return Math.Abs(mvarLegs(k))
        End Get
    End Property

    ''' <summary>Leg k signed: positive when the junction is the leg's last junction; 0 past the last leg.</summary>
    Friend ReadOnly Property LegsAtJctSigned(ByVal k As Integer) As Integer
        Get
            If k < 0 Or k >= mvarLegs.Count Then Return 0
            Return mvarLegs(k)
        End Get
    End Property

    ' ---------------------------------------------------------------- state

    Private mvarJctState As Integer

    ''' <summary>The junction's state in the solver (jctstatusEnum), apart from its ModelStatus; set at the run's start as ModelStatus is. A relief valve's is its own ValveState: closed, else open.</summary>
    Friend Function GetJctState() As Integer
        If mvarJctType = jcttypeReliefValve Then Return If(JReliefValve.ValveState = ReliefValve.CrackStateEnum.ValveClosed, jctstatusEnum.jctstatusClosed, jctstatusEnum.jctstatusOpen)
        Return mvarJctState
    End Function

    Friend Sub PutJctState(ByVal NewState As Integer)
        mvarJctState = NewState
    End Sub

    ''' <summary>True when the junction sets the pressure: a reference tank or an assigned pressure.</summary>
    Friend Function IsReferencePressure() As Boolean
        Select Case mvarJctType
            Case 2
                Return JTank.IsReferencePressure
            Case 4
                Return True
            Case Else
                Dim Result As Boolean = False
                IsReferencePressureOfType(Result)
                Return Result
        End Select
    End Function

    ''' <summary>The type objects of the other junction types answer IsReferencePressure here.</summary>
    Partial Private Sub IsReferencePressureOfType(ByRef Result As Boolean)
    End Sub

    ''' <summary>
    ''' Readies the junction for a run: its special condition and status, cleared legs and
    ''' results (transient messages when ClearMessagesFlag), the loss area; then the type object's own set-up.
    ''' </summary>
    Friend Sub SetupInitialSolverData(ByRef SolverType As analysisTypeEnum, Optional ByVal ClearMessagesFlag As Boolean = True)
        SpecialConditionSolver = SpecialCondition
        ModelStatus = If(SpecialCondition = SpecCondEnum.SPECIAL_CLOSED, jctstatusEnum.jctstatusClosed, jctstatusEnum.jctstatusFlowing)
        JctClosedBy = If(ModelStatus = jctstatusEnum.jctstatusClosed, "J" & ToSTR(Number), "")
        mvarJctState = ModelStatus
        SolutionStatus = 0
        FlowJct = 0
        JctInWhichLeg = 0
        LegPositionIndex = 0
        JctEqnNumber = 0
        JctDoneStatus = 0
        AddLegToJct(0)
        LaminarOrNonNewtonianCorrectionValue = 1.0F
        LaminarOrNonNewtonianCorrectionWasApplied = False
        TransientDataExtrapolated = False
        If ClearMessagesFlag Then ClearTransientMessages()
        UpdatePipeAreaForLoss(diaChangeEnum.diaSolverReduced)
        Select Case mvarJctType
            Case 2
                JTank.SetupInitialSolverData(SolverType)
            Case 18
                JJetPump.SetupInitialSolverData(SolverType)
            Case Else
                SetupInitialSolverDataOfType(SolverType)
        End Select
    End Sub

    ''' <summary>The set-up of the other junction types' objects (their partial file implements it).</summary>
    Partial Private Sub SetupInitialSolverDataOfType(ByRef SolverType As analysisTypeEnum)
    End Sub

    ''' <summary>Clears the results of a run.</summary>
    Friend Sub ClearOutput()
        OutputPressureStag = 0 : OutputTemperatureStag = 0 : OutputTemperatureStatic = 0
        FlowJct = 0
        OutputMassFlowAcc = 0 : OutputVolFlowAcc = 0 : OutputMassFlowThruAcc = 0 : OutputVolFlowThruAcc = 0
        SolutionStatus = 0
    End Sub

    Friend Sub SaveRecentOutputToTempVars()
        mvarTempP = OutputPressureStag : mvarTempT = OutputTemperatureStag : mvarTempFlow = FlowJct
    End Sub

    Friend Sub LoadRecentOutputFromTempVars()
        OutputPressureStag = mvarTempP : OutputTemperatureStag = mvarTempT : FlowJct = mvarTempFlow
    End Sub

    ''' <summary>
    ''' Copies another junction into this one: its model record (through BuildData and
    ''' ParseData), then its solver state. This junction keeps its index. CopyMode is kept for the callers.
    ''' </summary>
    Friend Sub CopyMeFrom(ByVal Other As JunctionCommon, Optional ByVal CopyMode As Integer = 0)
        Dim KeepIndex As Integer = mvarJctIndex
        Dim ErrFlag As Integer
        ParseData(Other.BuildData(), ErrFlag)
        JctIndex = KeepIndex
        NumberOfPipes = Other.NumberOfPipes
        For k As Integer = 1 To Other.NumberOfPipes
            mvarPipeNumber(k) = Other.PipeNumber(k)
            mvarPipeIndex(k) = Other.PipeIndex(k)
        Next
        InitialPressure = Other.InitialPressure : InitialPressureType = Other.InitialPressureType
        InitialPressureUnits = Other.InitialPressureUnits
        InitialTemperature = Other.InitialTemperature : InitialTemperatureUnits = Other.InitialTemperatureUnits
        ModelStatus = Other.ModelStatus : mvarJctState = Other.GetJctState : SpecialConditionSolver = Other.SpecialConditionSolver
        JctClosedBy = Other.JctClosedBy : FlowJct = Other.FlowJct
        OutputPressureStag = Other.OutputPressureStag : OutputTemperatureStag = Other.OutputTemperatureStag
        SystemCurveIsFixedFlow = Other.SystemCurveIsFixedFlow : SystemCurveMdot = Other.SystemCurveMdot
        SystemCurvePipeIndexWithFlow = Other.SystemCurvePipeIndexWithFlow
    End Sub

    ''' <summary>
    ''' The run-consistency factor of the template junction (AllJctTypeObj): StartSolver stores
    ''' InitialPressure, InitialTemperature/2 and InitialCost/3 once; with Mode -2 the factor is
    ''' (2·OutputTemperatureStag + 3·SolverCost) / (2·OutputPressureStag), 1 when the three agree
    ''' and 0 when nothing was stored. RUpdate scales leg resistances by it.
    ''' </summary>
    Friend Function CheckAndSetIconColors(ByVal Mode As Integer) As Single
        If Mode <> -2 Then Return 1.0F
        If OutputPressureStag = 0 Then Return 0.0F
        Return CSng((2.0# * OutputTemperatureStag + 3.0# * SolverCost) / (2.0# * OutputPressureStag))
    End Function

    ' ---------------------------------------------------------------- costs, alerts

    Friend Function GetCostForType(ByVal CostType As Integer) As Single
        If CostType >= 0 And CostType <= CostTypeAmount.GetUpperBound(0) Then Return CostTypeAmount(CostType)
        Return 0
    End Function

    Friend ReadOnly Property NumDesignAlerts As Integer
        Get
            Return DesignAlertSetID.Count - 1
        End Get
    End Property

    ''' <summary>Every alert of the junction's sets on output parameter ParamID; ObjType (the transient object kind) is kept for the callers.</summary>
    Friend Function GetAllXTSJunctionDesignAlertsMatchingGraphParam(ByVal ParamID As Integer, ByVal ObjType As ComponentData.objtypesEnum) As List(Of Tuple(Of String, MaxMinEnum, Single))
        Return DesignAlertsMatching(DesignAlertSetID, ParamID)
    End Function

    ''' <summary>True when goal seek uses a variable of type VarType on this junction.</summary>
    Friend Function IsGSCVariableTypeUsed(ByVal VarType As Integer) As Boolean
        Return GSCManager.IsJctaGSCVariableType(Number, VarType)
    End Function

    ' ---------------------------------------------------------------- transient

    ''' <summary>True: transient data table Index repeats.</summary>
    Friend Property RepeatTransient(ByVal Index As Integer) As Boolean
        Get
            Return mvarRepeatTransient(Index)
        End Get
        Set(ByVal Value As Boolean)
            mvarRepeatTransient(Index) = Value
        End Set
    End Property

    Friend Sub AddTransientMessage(ByVal Msg As String, ByVal TimeSeconds As Single)
        mvarTransientMessages.Add(ToSTR(TimeSeconds) & ": " & Msg)
    End Sub

    Friend Sub ClearTransientMessages()
        mvarTransientMessages.Clear()
    End Sub

    Friend ReadOnly Property NumTransientMessages As Integer
        Get
            Return mvarTransientMessages.Count
        End Get
    End Property

    ''' <summary>Readies the transient data: events reset and the data flags taken from the tables.</summary>
    Friend Sub SetupTransientData(ByVal ResetEvents As Boolean)
        If ResetEvents Then
            TimeLastEvent = 0
            EventStartTime = 0
            SpecialConditionForTimeStep = SpecialConditionSolver
        End If
        JctHasEvents = mvarEvents.Count > 1
    End Sub

    ''' <summary>At the end of a time step the step's special condition becomes the solver's.</summary>
    Friend Sub TransientUpdate()
        SpecialConditionSolver = SpecialConditionForTimeStep
    End Sub

    ''' <summary>Adds an event condition (object tags, parameter, location, operator, start time).</summary>
    Friend Sub AddEvent(ByVal NewEvent As JctEvent)
        mvarEvents.Add(NewEvent)
        JctHasEvents = True
    End Sub

    Friend ReadOnly Property EventFirstObject(ByVal Index As Integer) As Integer
        Get
            Return mvarEvents(Index).FirstObject
        End Get
    End Property

    Friend Property EventFirstObjectIndex(ByVal Index As Integer) As Integer
        Get
            Return mvarEvents(Index).FirstObjectIndex
        End Get
        Set(ByVal Value As Integer)
            mvarEvents(Index).FirstObjectIndex = Value
        End Set
    End Property

    Friend ReadOnly Property EventFirstLocation(ByVal Index As Integer) As Integer
        Get
            Return mvarEvents(Index).FirstLocation
        End Get
    End Property

    Friend ReadOnly Property EventSecondObject(ByVal Index As Integer) As Integer
        Get
            Return mvarEvents(Index).SecondObject
        End Get
    End Property

    Friend Property EventSecondObjectIndex(ByVal Index As Integer) As Integer
        Get
            Return mvarEvents(Index).SecondObjectIndex
        End Get
        Set(ByVal Value As Integer)
            mvarEvents(Index).SecondObjectIndex = Value
        End Set
    End Property

    Friend ReadOnly Property EventSecondLocation(ByVal Index As Integer) As Integer
        Get
            Return mvarEvents(Index).SecondLocation
        End Get
    End Property

    ''' <summary>The event's trigger value in solver units.</summary>
    Friend Property EventValueSolver(ByVal Index As Integer) As Single
        Get
            Return mvarEvents(Index).ValueSolver
        End Get
        Set(ByVal Value As Single)
            mvarEvents(Index).ValueSolver = Value
        End Set
    End Property

    Friend ReadOnly Property EventParameter(ByVal Index As Integer) As Integer
        Get
            Return mvarEvents(Index).Parameter
        End Get
    End Property

    Friend ReadOnly Property EventOperator(ByVal Index As Integer) As Integer
        Get
            Return mvarEvents(Index).EventOperator
        End Get
    End Property

    ' ---------------------------------------------------------------- model file

    ''' <summary>
    ''' The shared solver inputs of the junction record, after the type's record: InitialPressure,
    ''' InitialPressureType, InitialPressureUnits, InitialTemperature, InitialTemperatureUnits.
    ''' </summary>
    Private Function BuildSolverData() As String
        Dim SB As New System.Text.StringBuilder
        SB.Append("," & CDecimalWrite(ToSTR(InitialPressure)))
        SB.Append("," & CDecimalWrite(ToSTR(InitialPressureType)))
        SB.Append("," & InitialPressureUnits.Trim)
        SB.Append("," & CDecimalWrite(ToSTR(InitialTemperature)))
        SB.Append("," & InitialTemperatureUnits.Trim)
        Return SB.ToString
    End Function

    ''' <summary>Reads what BuildSolverData writes from IPos on; a record that ends before them keeps the defaults.</summary>
    Private Sub ParseSolverData(ByVal DataString As String, ByRef IPos As Integer, ByRef ErrFlag As Integer)
        Dim Sep As GlobalDeclarations.sepTypeEnum = GlobalDeclarations.sepTypeEnum.SepTypeComma
        Dim FieldErr As Integer
        If IPos > DataString.Length Then Exit Sub
        GetSingleData(DataString, IPos, Sep, InitialPressure, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetIntegerData(DataString, IPos, Sep, InitialPressureType, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetStringData(DataString, IPos, Sep, InitialPressureUnits, FieldErr, True) : ErrFlag = ErrFlag Or FieldErr
        GetSingleData(DataString, IPos, Sep, InitialTemperature, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetStringData(DataString, IPos, Sep, InitialTemperatureUnits, FieldErr, True) : ErrFlag = ErrFlag Or FieldErr
    End Sub

End Class

''' <summary>Direct-fetch data of a junction of type 24: the flow it takes (DandLFlow) is reset to DirectFetchVolumes before each solve.</summary>
Friend Class DandLPoint
    ''' <summary>The flow (lbm/s) the junction takes in the current solve.</summary>
    Friend DandLFlow As Single
    ''' <summary>The flow (lbm/s) fetched directly at the start of a solve.</summary>
    Friend DirectFetchVolumes As Single
End Class

''' <summary>One event condition of a junction's transient.</summary>
Friend Class JctEvent
    Friend FirstObject As Integer
    Friend FirstObjectIndex As Integer
    Friend FirstLocation As Integer
    Friend SecondObject As Integer
    Friend SecondObjectIndex As Integer
    Friend SecondLocation As Integer
    Friend ValueSolver As Single
    Friend Parameter As Integer
    Friend EventOperator As Integer
End Class

''' <summary>One cost database item of a junction.</summary>
Friend Class JctCostItem
    Friend CostDBDesc As String = ""
    Friend CostDBIndex As Integer
    Friend CostFileName As String = ""
End Class
