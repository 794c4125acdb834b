''' <summary>
''' One pipe of the model (an item of PipeObj): its number, name and end junctions, its length,
''' inner diameter and roughness, and the fluid it carries.
''' </summary>
Partial Friend Class Pipe_Cls

    ''' <summary>The pipe's number (its tag), shown as "P" &amp; Number.</summary>
    Friend Number As Integer
    Friend Name As String = ""
    ''' <summary>Numbers (tags) of the junctions at the inlet and the outlet; 0 when the end is not connected.</summary>
    Friend UpstreamJctLabel As Integer
    Friend DownstreamJctLabel As Integer
    ''' <summary>Indexes in JctObj of those junctions, set from the labels when the model is loaded.</summary>
    Friend UpstreamJctIndex As Integer
    Friend DownstreamJctIndex As Integer

    Friend Length As Single
    Friend LengthUnits As String = "feet"
    ''' <summary>Inner diameter as entered.</summary>
    Friend Diameter As Single
    Friend DiameterUnits As String = "inches"
    ''' <summary>Absolute roughness, in length units.</summary>
    Friend Roughness As Single
    Friend RoughnessUnits As String = "inches"

    ''' <summary>Index in SystemData.ProjectFluid of the pipe's fluid.</summary>
    Friend Property FluidIndex As Integer = 1
    ''' <summary>The fluid and the state its properties are taken at (fluid groups, the fluid dialog).</summary>
    Friend FluidName As String = ""
    Friend FluidType As Integer
    Friend FluidTemperature As Single
    Friend FluidTemperatureUnits As String = "None"
    Friend FluidPressure As Single
    Friend FluidPressureUnits As String = "None"

    ''' <summary>True for a window's work copy, which is never part of the model.</summary>
    Friend ThisIsATempObj As Boolean

    ''' <summary>The length in feet: the solver's while a goal-seek run sets one (SetSolverLengthFeet), else the input.</summary>
    Friend ReadOnly Property LengthTotalFeet As Single
        Get
            If mvarSolverLengthFeet > 0 Then Return CSng(mvarSolverLengthFeet)
            Return Length * Convert_To_Feet(LengthUnits)
        End Get
    End Property

    ''' <summary>
    ''' "P5 Supply Line": the number, prefixed with "P" when WithPrefix, then Spaces blanks and
    ''' the name, in parentheses when NameInParens. With no name only the number is given.
    ''' </summary>
    Friend Function NumberAndName(Optional ByVal WithPrefix As Boolean = True, Optional ByVal Spaces As Integer = 1, Optional ByVal NameInParens As Boolean = False) As String
        Dim Text As String = If(WithPrefix, "P", "") & ToSTR(Number)
        If Name.Trim.Length = 0 Then Return Text
        Return Text & Space(Math.Max(Spaces, 0)) & If(NameInParens, "(" & Name.Trim & ")", Name.Trim)
    End Function

    ''' <summary>
    ''' The pipe record of the model file: Number, Name, UpstreamJctLabel, DownstreamJctLabel,
    ''' Length, LengthUnits, Diameter, DiameterUnits, Roughness, RoughnessUnits, FluidIndex.
    ''' </summary>
    Friend Function BuildData() As String
        Dim SB As New System.Text.StringBuilder
        SB.Append(CDecimalWrite(ToSTR(Number)))
        SB.Append("," & RemoveFluidComma(Name, "", True))
        SB.Append("," & CDecimalWrite(ToSTR(UpstreamJctLabel)))
        SB.Append("," & CDecimalWrite(ToSTR(DownstreamJctLabel)))
        SB.Append("," & CDecimalWrite(ToSTR(Length)))
        SB.Append("," & LengthUnits.Trim)
        SB.Append("," & CDecimalWrite(ToSTR(Diameter)))
        SB.Append("," & DiameterUnits.Trim)
        SB.Append("," & CDecimalWrite(ToSTR(Roughness)))
        SB.Append("," & RoughnessUnits.Trim)
        SB.Append("," & CDecimalWrite(ToSTR(FluidIndex)))
        SB.Append(BuildSolverData())
        Return SB.ToString
    End Function

    ''' <summary>Reads the record BuildData writes; ErrFlag is not 0 when a field is missing or malformed.</summary>
    Friend Sub ParseData(ByVal DataString As String, ByRef ErrFlag As Integer)
        Dim IPos As Integer = 1
        Dim Sep As GlobalDeclarations.sepTypeEnum = GlobalDeclarations.sepTypeEnum.SepTypeComma
        Dim FieldErr As Integer
        Dim TempName As String = ""
        ErrFlag = 0
        GetIntegerData(DataString, IPos, Sep, Number, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetStringData(DataString, IPos, Sep, TempName, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        Name = AddFluidComma(TempName, True)
        GetIntegerData(DataString, IPos, Sep, UpstreamJctLabel, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetIntegerData(DataString, IPos, Sep, DownstreamJctLabel, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetSingleData(DataString, IPos, Sep, Length, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetStringData(DataString, IPos, Sep, LengthUnits, FieldErr, True) : ErrFlag = ErrFlag Or FieldErr
        GetSingleData(DataString, IPos, Sep, Diameter, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetStringData(DataString, IPos, Sep, DiameterUnits, FieldErr, True) : ErrFlag = ErrFlag Or FieldErr
        GetSingleData(DataString, IPos, Sep, Roughness, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetStringData(DataString, IPos, Sep, RoughnessUnits, FieldErr, True) : ErrFlag = ErrFlag Or FieldErr
        GetIntegerData(DataString, IPos, Sep, FluidIndex, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        ParseSolverData(DataString, IPos, ErrFlag)
    End Sub

    ''' <summary>The design requirement sets applied to the pipe, by set name, 1 to NumConstraints.</summary>
    Friend NumConstraints As Integer
    Friend ConstraintName() As String = {""}

    ''' <summary>
    ''' The pipe's orientation (pipeorientationEnum) from its length segments: horizontal, vertical
    ''' or angled when every segment is of that kind, mixed otherwise. A segment within 0.001
    ''' degrees of 0 is horizontal and within 0.001 degrees of 90 vertical.
    ''' </summary>
    Private Function GetOrientationFromSegments() As Integer
        Dim Result As Integer = -1
        Dim Theta, Beta, Cs As Single
        For Seg As Integer = 1 To Math.Max(NumLengthSegments, 1)
            Dim Kind As Integer
            If NumLengthSegments >= 1 Then GetPipeAngleValues(Seg, Theta, Beta, Cs) Else Theta = PipeAngle
            If Math.Abs(Theta) < 0.001F Then
                Kind = pipeorientationEnum.pipeorientationHorizontal
            ElseIf Math.Abs(Theta) > 89.999F Then
                Kind = pipeorientationEnum.pipeorientationVertical
            Else
                Kind = pipeorientationEnum.pipeorientationAngled
            End If
            If Result = -1 Then
                Result = Kind
            ElseIf Result <> Kind Then
                Return pipeorientationEnum.pipeorientationMixed
            End If
        Next Seg
        Return Result
    End Function

    ''' <summary>
    ''' Value of sizing output OutType (1 up, the pipe sizing table ids) from an archived line of
    ''' this pipe (the values after its tag, comma-separated, in id order); Err 0, or 1 when the
    ''' line has no such value.
    ''' </summary>
    Friend Sub GetOptArchiveOutputValue(ByVal ArchiveLine As String, ByVal OutType As Integer, ByRef Value As String, ByRef Err As Integer)
        Dim Fields() As String = If(ArchiveLine, "").Split(","c)
        Value = ""
        Err = 1
        If OutType < 1 Or OutType > Fields.Length Then Exit Sub
        Value = CDecimalRead(Fields(OutType - 1))
        Err = 0
    End Sub

End Class
