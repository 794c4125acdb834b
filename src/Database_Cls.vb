''' <summary>
''' One database file: its path and the headings of its sections. Section 1 holds the fluids, read
''' by Fluid.SetUpCustomData: a heading line, a "Number" line and one record per fluid. A cost
''' database file holds pipe costs instead (ReadCostData).
''' </summary>
Partial Friend Class Database_Cls

    ''' <summary>Full path of the database file.</summary>
    Friend FileName As String = ""

    ''' <summary>
    ''' The heading line of a section as it stands in the file ("[FLUIDS]" for section 1), or only
    ''' its name ("FLUIDS") when NameOnly is True. An unknown section gives "".
    ''' </summary>
    Friend Function GetDBSectionHeader(ByVal Section As Integer, ByVal NameOnly As Boolean) As String
        Dim Name As String
        Select Case Section
            Case 1
                Name = "FLUIDS"
            Case Else
                Return ""
        End Select
        If NameOnly Then Return Name
        Return "[" & Name & "]"
    End Function

    ''' <summary>Who made the database: cataUser for one the user made; 0 for the databases that come with the program.</summary>
    Friend DBCategory As Integer

    ''' <summary>The number of global cost multipliers the database has (globalmultEnum, from 1).</summary>
    Friend NumUserCostMultipliers As Integer

    Private mvarUserCostMultiplier() As Double = {1.0#}

    ''' <summary>Global cost multiplier Index (1 to NumUserCostMultipliers); 1 when not set.</summary>
    Friend Property UserCostMultiplier(ByVal Index As Integer) As Double
        Get
            If Index < 1 Or Index >= mvarUserCostMultiplier.Length Then Return 1.0#
            Return mvarUserCostMultiplier(Index)
        End Get
        Set(ByVal Value As Double)
            If Index < 1 Then Exit Property
            If Index >= mvarUserCostMultiplier.Length Then
                Dim OldLength As Integer = mvarUserCostMultiplier.Length
                ReDim Preserve mvarUserCostMultiplier(Index)
                For I As Integer = OldLength To Index
                    mvarUserCostMultiplier(I) = 1.0#
                Next
            End If
            mvarUserCostMultiplier(Index) = Value
            If Index > NumUserCostMultipliers Then NumUserCostMultipliers = Index
        End Set
    End Property

    ''' <summary>Per kind of scale table: checked when the tables use the next higher cost (discrete costs); a kind not listed is unchecked.</summary>
    Friend ReadOnly ScaleTableFlags As New Dictionary(Of scaletableEnum, CheckStateEnum)

    ''' <summary>Whether the scale tables of kind Table use the next higher cost (ScaleTableFlags).</summary>
    Friend Function GetScaleTableFlag(ByVal Table As scaletableEnum) As CheckStateEnum
        Dim Flag As CheckStateEnum = CheckStateEnum.checkstateUnchecked
        ScaleTableFlags.TryGetValue(Table, Flag)
        Return Flag
    End Function

    Private mvarDefaultFlags(40) As Integer

    ''' <summary>Per kind of data (Index): a positive value when this database is the default source of it.</summary>
    Default Friend Property DefaultFlag(ByVal Index As Integer) As Integer
        Get
            If Index < 0 Or Index > mvarDefaultFlags.GetUpperBound(0) Then Return 0
            Return mvarDefaultFlags(Index)
        End Get
        Set(ByVal Value As Integer)
            If Index >= 0 And Index <= mvarDefaultFlags.GetUpperBound(0) Then mvarDefaultFlags(Index) = Value
        End Set
    End Property

    ''' <summary>The description of a cost database (its header line "Cost Database,description"); "" for any other file.</summary>
    Friend CostDBDesc As String = ""

    ' Pipe costs of a cost database by "material|size": US dollars per foot, by cost type (optobjCostTypeEnum).
    Private ReadOnly mvarPipeCosts As New Dictionary(Of String, Single())(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Reads the file as a cost database: the header line "Cost Database,description" (as
    ''' Database > Create Cost Database writes it), then one record per pipe material and size,
    ''' "PIPE,material,size,material cost,installation cost,cost units,length units" (costs per
    ''' length unit). Returns False when the file cannot be read or a record is malformed; a
    ''' file of another kind reads as no cost database (CostDBDesc "").
    ''' </summary>
    Friend Function ReadCostData() As Boolean
        Dim Lines() As String
        CostDBDesc = ""
        mvarPipeCosts.Clear()
        Try
            Lines = System.IO.File.ReadAllLines(FileName)
        Catch ex As Exception
            Return False
        End Try
        If Lines.Length = 0 OrElse Not Lines(0).StartsWith("Cost Database,", StringComparison.OrdinalIgnoreCase) Then Return True
        CostDBDesc = Lines(0).Substring(14).Trim
        Dim Sep As GlobalDeclarations.sepTypeEnum = GlobalDeclarations.sepTypeEnum.SepTypeComma
        For i As Integer = 1 To Lines.Length - 1
            If Lines(i).Trim.Length = 0 Then Continue For
            Dim IPos As Integer = 1, E As Integer, Err As Integer
            Dim Kind As String = "", Material As String = "", Size As String = "", CostUnits As String = "", LengthUnits As String = ""
            Dim MaterialCost, InstallationCost As Single
            GetStringData(Lines(i), IPos, Sep, Kind, E, True) : Err = Err Or E
            GetStringData(Lines(i), IPos, Sep, Material, E, True) : Err = Err Or E
            GetStringData(Lines(i), IPos, Sep, Size, E, True) : Err = Err Or E
            GetSingleData(Lines(i), IPos, Sep, MaterialCost, E) : Err = Err Or E
            GetSingleData(Lines(i), IPos, Sep, InstallationCost, E) : Err = Err Or E
            GetStringData(Lines(i), IPos, Sep, CostUnits, E, True) : Err = Err Or E
            GetStringData(Lines(i), IPos, Sep, LengthUnits, E, True) : Err = Err Or E
            If Err <> 0 Or Not String.Equals(Kind, "PIPE", StringComparison.OrdinalIgnoreCase) Then Return False
            ' Cost units per length unit to US dollars per foot.
            Dim Factor As Double = 1 / (Convert_From_USDollars(CostUnits) * Convert_To_Feet(LengthUnits))
            Dim Costs(10) As Single
            Costs(optobjCostTypeEnum.optobjCostTypeMaterial) = CSng(MaterialCost * Factor)
            Costs(optobjCostTypeEnum.optobjCostTypeInstallation) = CSng(InstallationCost * Factor)
            mvarPipeCosts(Material & "|" & Size) = Costs
        Next
        Return True
    End Function

    ''' <summary>The pipe costs of Material and Size (US dollars per foot by cost type), or Nothing when the cost database has none.</summary>
    Friend Function GetPipeCosts(ByVal Material As String, ByVal Size As String) As Single()
        Dim Costs() As Single = Nothing
        mvarPipeCosts.TryGetValue(Material & "|" & Size, Costs)
        Return Costs
    End Function

End Class
