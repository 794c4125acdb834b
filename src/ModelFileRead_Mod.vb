''' <summary>
''' Readers of separated records (model file records, archive strings): each call takes the next
''' field of DataString from the 1-based position IPos and moves IPos past the field and its
''' separator. ErrFlag is 0 when the field was read, 1 when the record has no field left (IPos
''' past its end) and 2 when a number field does not hold a number. On an error the value is left
''' as it was. The separator is the comma unless SepType is sepTypeTab or sepSpace (0 counts as
''' the comma). Also: headings and item counts of text files read with FileOpen, and the
''' field-by-field comparison of a scenario record with its parent record.
''' </summary>
Partial Friend Module ModelFileRead_Mod

    ''' <summary>
    ''' The next field as text. TrimText True removes the blanks around it (as in "Set 1= Name,3"
    ''' read from after the "=").
    ''' </summary>
    Friend Sub GetStringData(ByVal DataString As String, ByRef IPos As Integer, ByVal SepType As GlobalDeclarations.sepTypeEnum, ByRef OutValue As String, ByRef ErrFlag As Integer, Optional ByVal TrimText As Boolean = False)
        Dim Field As String = ""
        If Not ReadField(DataString, IPos, SepType, Field) Then
            ErrFlag = 1
            Return
        End If
        If TrimText Then Field = Field.Trim()
        OutValue = Field
        ErrFlag = 0
    End Sub

    ''' <summary>The next field as an Integer; a field with decimals is rounded as CInt rounds.</summary>
    Friend Sub GetIntegerData(ByVal DataString As String, ByRef IPos As Integer, ByVal SepType As GlobalDeclarations.sepTypeEnum, ByRef OutValue As Integer, ByRef ErrFlag As Integer)
        Dim Value As Double
        ErrFlag = ReadNumberField(DataString, IPos, SepType, Value)
        If ErrFlag <> 0 Then Return
        Value = Math.Round(Value)
        If Value < Integer.MinValue Or Value > Integer.MaxValue Then
            ErrFlag = 2
            Return
        End If
        OutValue = CInt(Value)
    End Sub

    ''' <summary>The next field as a Long; a field with decimals is rounded as CLng rounds.</summary>
    Friend Sub GetLongData(ByVal DataString As String, ByRef IPos As Integer, ByVal SepType As GlobalDeclarations.sepTypeEnum, ByRef OutValue As Long, ByRef ErrFlag As Integer)
        Dim Value As Double
        ErrFlag = ReadNumberField(DataString, IPos, SepType, Value)
        If ErrFlag <> 0 Then Return
        Value = Math.Round(Value)
        ' Long.MaxValue as a Double rounds up to 2^63, which is already out of range.
        If Value < Long.MinValue Or Value >= Long.MaxValue Then
            ErrFlag = 2
            Return
        End If
        OutValue = CLng(Value)
    End Sub

    ''' <summary>The next field as a Single.</summary>
    Friend Sub GetSingleData(ByVal DataString As String, ByRef IPos As Integer, ByVal SepType As GlobalDeclarations.sepTypeEnum, ByRef OutValue As Single, ByRef ErrFlag As Integer)
        Dim Value As Double
        ErrFlag = ReadNumberField(DataString, IPos, SepType, Value)
        If ErrFlag <> 0 Then Return
        If Math.Abs(Value) > Single.MaxValue Then
            ErrFlag = 2
            Return
        End If
        OutValue = CSng(Value)
    End Sub

    ''' <summary>The next field as a Boolean: "True"/"False" in any case, or a number (not 0 is True).</summary>
    Friend Sub GetBooleanData(ByVal DataString As String, ByRef IPos As Integer, ByVal SepType As GlobalDeclarations.sepTypeEnum, ByRef OutValue As Boolean, ByRef ErrFlag As Integer)
        Dim Field As String = ""
        Dim Value As Double
        If Not ReadField(DataString, IPos, SepType, Field) Then
            ErrFlag = 1
            Return
        End If
        Field = Field.Trim()
        If String.Equals(Field, "True", StringComparison.OrdinalIgnoreCase) Then
            OutValue = True
        ElseIf String.Equals(Field, "False", StringComparison.OrdinalIgnoreCase) Then
            OutValue = False
        ElseIf ParseNumber(Field, Value) Then
            OutValue = (Value <> 0)
        Else
            ErrFlag = 2
            Return
        End If
        ErrFlag = 0
    End Sub

    ''' <summary>
    ''' Takes the field that starts at IPos (1-based) up to the next separator or the end, and moves
    ''' IPos to the character after that separator. A record ending in a separator has one more,
    ''' empty, field; after the last field IPos is two past the end. Returns False, leaving IPos,
    ''' when IPos is past that.
    ''' </summary>
    Private Function ReadField(ByVal DataString As String, ByRef IPos As Integer, ByVal SepType As GlobalDeclarations.sepTypeEnum, ByRef Field As String) As Boolean
        If DataString Is Nothing Then DataString = ""
        If IPos < 1 Then IPos = 1
        If IPos > DataString.Length + 1 Then Return False

        Dim Start As Integer = IPos - 1
        Dim SepPos As Integer = DataString.IndexOf(SepCharacter(SepType), Start)
        If SepPos < 0 Then
            Field = DataString.Substring(Start)
            IPos = DataString.Length + 2
        Else
            Field = DataString.Substring(Start, SepPos - Start)
            IPos = SepPos + 2
        End If
        Return True
    End Function

    ''' <summary>
    ''' Reads the next field as a number: written with a '.' decimal (as CDecimalWrite writes it),
    ''' or else in the current culture. Returns the ErrFlag value.
    ''' </summary>
    Private Function ReadNumberField(ByVal DataString As String, ByRef IPos As Integer, ByVal SepType As GlobalDeclarations.sepTypeEnum, ByRef Value As Double) As Integer
        Dim Field As String = ""
        If Not ReadField(DataString, IPos, SepType, Field) Then Return 1
        If Not ParseNumber(Field, Value) Then Return 2
        Return 0
    End Function

    Private Function ParseNumber(ByVal Field As String, ByRef Value As Double) As Boolean
        Field = Field.Trim()
        If Field.Length = 0 Then Return False
        If Double.TryParse(Field, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Value) Then Return True
        Return Double.TryParse(Field, Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, Value)
    End Function

    Private Function SepCharacter(ByVal SepType As GlobalDeclarations.sepTypeEnum) As Char
        Select Case SepType
            Case GlobalDeclarations.sepTypeEnum.sepTypeTab
                Return ControlChars.Tab
            Case GlobalDeclarations.sepTypeEnum.sepSpace
                Return " "c
            Case Else
                Return ","c
        End Select
    End Function

    ''' <summary>The separator character of SepType: "," (also for 0), vbTab or " ".</summary>
    Friend Function GetSepTypeCharacter(ByVal SepType As GlobalDeclarations.sepTypeEnum) As String
        Return SepCharacter(SepType).ToString()
    End Function

    ''' <summary>
    ''' Reads lines of the open file FileNumber (opened for input with FileOpen) up to and including
    ''' the line Heading, compared without the blanks around it and whatever the case. FromStart
    ''' True searches from the top of the file, otherwise from the current line. ErrFlag is 0 when
    ''' the heading was found and 1 when the file ended first (ShowError True then tells the user).
    ''' </summary>
    Friend Sub FindHeading(ByVal FileNumber As Integer, ByVal Heading As String, ByRef ErrFlag As Integer, Optional ByVal FromStart As Boolean = False, Optional ByVal ShowError As Boolean = False)
        Heading = If(Heading, "").Trim()
        ErrFlag = 1
        Try
            If FromStart Then Seek(FileNumber, 1)
            Do While Not EOF(FileNumber)
                If String.Equals(LineInput(FileNumber).Trim(), Heading, StringComparison.OrdinalIgnoreCase) Then
                    ErrFlag = 0
                    Exit Do
                End If
            Loop
        Catch ex As Exception
            ErrFlag = 1
        End Try
        If ErrFlag <> 0 And ShowError Then
            MsgBox("The section " & Heading & " was not found in the file.", MsgBoxStyle.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' Reads the next line that is not blank from the open file FileNumber: it must start with
    ''' Label (any case), then a separator ("=", ",", ":", a tab or blanks) and a whole number, as in
    ''' "Number=12". NumItems gets the number and ErrFlag 0; ErrFlag is 1 when the file ends and 2
    ''' when the line is not Label and a number (NumItems is then 0; ShowError True tells the user).
    ''' </summary>
    Friend Sub ReadNumberOfItems(ByVal FileNumber As Integer, ByVal Label As String, ByRef NumItems As Integer, ByRef ErrFlag As Integer, Optional ByVal ShowError As Boolean = False)
        Dim FileLine As String = ""
        Dim Rest As String
        Dim Value As Double

        Label = If(Label, "").Trim()
        NumItems = 0
        ErrFlag = 1
        Try
            Do While Not EOF(FileNumber)
                FileLine = LineInput(FileNumber).Trim()
                If FileLine.Length > 0 Then
                    ErrFlag = 2
                    Exit Do
                End If
            Loop
        Catch ex As Exception
            ErrFlag = 1
        End Try

        If ErrFlag = 2 AndAlso FileLine.StartsWith(Label, StringComparison.OrdinalIgnoreCase) Then
            Rest = FileLine.Substring(Label.Length)
            If Rest.Length = 0 OrElse "=,:".IndexOf(Rest.Chars(0)) >= 0 OrElse Char.IsWhiteSpace(Rest.Chars(0)) Then
                Rest = Rest.TrimStart("="c, ","c, ":"c, " "c, ControlChars.Tab)
                If ParseNumber(Rest, Value) AndAlso Value >= 0 AndAlso Value <= Integer.MaxValue AndAlso Value = Math.Floor(Value) Then
                    NumItems = CInt(Value)
                    ErrFlag = 0
                End If
            End If
        End If

        If ErrFlag <> 0 And ShowError Then
            MsgBox("The number of items (" & Label & ") could not be read from the file.", MsgBoxStyle.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' Compares one field of a scenario record (ScenarioData) with the same field of its parent
    ''' record (ParentData) and appends the field to give to OutString, after a comma. ScenarioErr
    ''' and ParentErr are the ErrFlag values the fields were read with (0 read, else missing).
    ''' The fields are the same when both are missing, or both hold the same text (blanks around
    ''' it aside) or numbers that differ by at most the fraction Tolerance of the larger (0: equal
    ''' numbers, so "1" and "1.0" are the same).
    ''' ActionType 4 merges: the scenario's field when it has one that is not empty, else the
    ''' parent's. ActionTypes 1 to 3 keep only differences: "" when the fields are the same, else
    ''' the scenario's field. DataType tells which record the written field stands for
    ''' (datasourceScenario or datasourceParent), and JctTypeDataSource becomes datasourceScenario
    ''' whenever a field stands for the scenario (it is never set back).
    ''' </summary>
    Friend Sub CompareDataString(ByVal ActionType As Integer, ByRef OutString As String, ByVal ScenarioData As String, ByVal ParentData As String,
                                 ByRef DataType As GlobalDeclarations.datasourceEnum, ByRef JctTypeDataSource As GlobalDeclarations.datasourceEnum,
                                 ByVal ScenarioErr As Integer, ByVal ParentErr As Integer, Optional ByVal Tolerance As Double = 0)
        Dim HasScenario As Boolean = (ScenarioErr = 0)
        Dim HasParent As Boolean = (ParentErr = 0)
        Dim Value As String

        If Not HasScenario Then ScenarioData = ""
        If Not HasParent Then ParentData = ""
        ScenarioData = If(ScenarioData, "").Trim()
        ParentData = If(ParentData, "").Trim()

        If ActionType = 4 Then
            If HasScenario And ScenarioData.Length > 0 Then
                Value = ScenarioData
                DataType = GlobalDeclarations.datasourceEnum.datasourceScenario
            Else
                Value = ParentData
                DataType = GlobalDeclarations.datasourceEnum.datasourceParent
            End If
        ElseIf (HasScenario = HasParent) AndAlso (Not HasScenario OrElse SameFieldText(ScenarioData, ParentData, Tolerance)) Then
            Value = ""
            DataType = GlobalDeclarations.datasourceEnum.datasourceParent
        Else
            Value = ScenarioData
            DataType = If(HasScenario, GlobalDeclarations.datasourceEnum.datasourceScenario, GlobalDeclarations.datasourceEnum.datasourceParent)
        End If

        If DataType = GlobalDeclarations.datasourceEnum.datasourceScenario Then JctTypeDataSource = GlobalDeclarations.datasourceEnum.datasourceScenario
        OutString = If(OutString, "") & "," & Value
    End Sub

    ''' <summary>
    ''' Compares a block of items (the per-pipe fields of a junction: FieldsPerItem fields per
    ''' item) of a scenario record with the block in its parent record, field by field through
    ''' CompareDataString, and appends the result to OutString. The scenario block holds items
    ''' FirstItem to NumScenarioItems and starts at IPos; the parent block holds items FirstItem to
    ''' NumParentItems and starts at ParentPos; both positions end past their blocks. Where the
    ''' parent has fewer items, MissingValue stands for its fields; with CountFirst True each block
    ''' starts with its item count, which is compared like a field. FirstField (the number the
    ''' caller gives the first field) and ScenarioName name the data for the caller's origin
    ''' records and do not change the result.
    ''' </summary>
    Friend Sub CompareVariableDataString(ByVal ActionType As Integer, ByVal FirstItem As Integer, ByVal FirstField As Integer, ByVal FieldsPerItem As Integer,
                                         ByRef OutString As String, ByVal NumScenarioItems As Integer, ByRef IPos As Integer, ByVal ScenarioString As String,
                                         ByVal NumParentItems As Integer, ByRef ParentPos As Integer, ByVal ParentString As String,
                                         ByVal SepType As GlobalDeclarations.sepTypeEnum, ByRef JctTypeDataSource As GlobalDeclarations.datasourceEnum,
                                         Optional ByVal ScenarioName As String = "", Optional ByVal Tolerance As Double = 0,
                                         Optional ByVal CountFirst As Boolean = False, Optional ByVal MissingValue As Double = -999)
        Dim ScenarioField As String = "", ParentField As String = ""
        Dim ScenarioErr As Integer, ParentErr As Integer
        Dim DataType As GlobalDeclarations.datasourceEnum
        Dim Missing As String = CDecimalWrite(ToSTR(MissingValue))

        If CountFirst Then
            GetStringData(ScenarioString, IPos, SepType, ScenarioField, ScenarioErr, True)
            GetStringData(ParentString, ParentPos, SepType, ParentField, ParentErr, True)
            CompareDataString(ActionType, OutString, ScenarioField, ParentField, DataType, JctTypeDataSource, ScenarioErr, ParentErr, Tolerance)
        End If

        For Item As Integer = FirstItem To Math.Max(NumScenarioItems, NumParentItems)
            For Field As Integer = 1 To FieldsPerItem
                ScenarioField = ""
                ParentField = Missing
                ScenarioErr = 1
                ParentErr = 0
                If Item <= NumScenarioItems Then GetStringData(ScenarioString, IPos, SepType, ScenarioField, ScenarioErr, True)
                If Item <= NumParentItems Then GetStringData(ParentString, ParentPos, SepType, ParentField, ParentErr, True)
                ' Parent items past the scenario's are only passed over.
                If Item <= NumScenarioItems Then
                    CompareDataString(ActionType, OutString, ScenarioField, ParentField, DataType, JctTypeDataSource, ScenarioErr, ParentErr, Tolerance)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' True when two field texts are the same: equal text, or numbers that differ by at most the
    ''' fraction Tolerance of the larger.
    ''' </summary>
    Private Function SameFieldText(ByVal A As String, ByVal B As String, ByVal Tolerance As Double) As Boolean
        Dim NumberA As Double, NumberB As Double
        If String.Equals(A, B, StringComparison.Ordinal) Then Return True
        If ParseNumber(A, NumberA) AndAlso ParseNumber(B, NumberB) Then
            Return Math.Abs(NumberA - NumberB) <= Math.Abs(Tolerance) * Math.Max(Math.Abs(NumberA), Math.Abs(NumberB))
        End If
        Return False
    End Function

    ' The model file: comma-separated records, one a line, each starting with its kind:
    '   MODEL FILE,1     format version
    '   SYSTEM,…         ComponentData.SystemData
    '   SOLUTION,…       ComponentData.SolutionData
    '   FLUID,…          one project fluid, Fluid.BuildData's record, in ProjectFluid order
    '   GROUP,…          one workspace group
    '   PIPE,…           one pipe, Pipe_Cls.BuildData's record, in PipeObj order
    '   JUNCTION,…       one junction, JunctionCommon.BuildData's record with the type's own
    '                    record at its end, in JctObj order
    '   CUSTOM,…         one component of the model component library, CustomJct.BuildData's
    '                    record, in CustomJctObj order
    Private Const ModelFileHeader As String = "MODEL FILE"
    Private Const ModelFileVersion As Integer = 1

    ''' <summary>
    ''' Reads the model file ProjectPathName into the model: system and solution data, fluids,
    ''' groups, pipes (PipeObj, MaxPipeIndex) and junctions (JctObj, MaxJctIndex), then sets
    ''' ProjectName to the file's name, the pipes' junction indexes, the junctions' pipe indexes,
    ''' NumberOfComponentTypes and the per-type lists, and lists the model in the workspace.
    ''' Returns False when the file cannot be read or a record is malformed; ErrorText then says
    ''' which line, the message is shown when ReportErrors, and the model is left empty.
    ''' ARCHIVE records are the saved run of the scenario; outside a batch run it is shown again.
    ''' </summary>
    Friend Function OpenNamedBuildFile(Optional ByVal ReportErrors As Boolean = True, Optional ByRef ErrorText As String = "") As Boolean
        Dim Lines() As String
        Dim NumPipes As Integer
        Dim NumJcts As Integer
        Dim FileVersion As Integer
        Dim ErrFlag As Integer

        ErrorText = ""
        ClearModelData()
        SystemData.NumberOfProjectFluids = 0
        ReDim SystemData.ProjectFluid(0)

        Try
            Lines = System.IO.File.ReadAllLines(ProjectPathName)
        Catch ex As Exception
            Return ModelFileError("Cannot read the model file " & ProjectPathName & ": " & ex.Message, ReportErrors, ErrorText)
        End Try

        ' The first line names the format.
        Dim LineNum As Integer = FirstRecordLine(Lines, 0)
        If LineNum < 0 OrElse RecordKind(Lines(LineNum)) <> ModelFileHeader Then
            Return ModelFileError("The file " & ProjectPathName & " is not a model file.", ReportErrors, ErrorText)
        End If
        Dim IPos As Integer = Lines(LineNum).IndexOf(","c) + 2
        GetIntegerData(Lines(LineNum), IPos, GlobalDeclarations.sepTypeEnum.SepTypeComma, FileVersion, ErrFlag)
        If ErrFlag <> 0 Or FileVersion < 1 Or FileVersion > ModelFileVersion Then
            Return ModelFileError("The model file " & ProjectPathName & " has an unknown format version.", ReportErrors, ErrorText)
        End If

        For i As Integer = LineNum + 1 To Lines.Length - 1
            Select Case RecordKind(Lines(i))
                Case "PIPE" : NumPipes += 1
                Case "JUNCTION" : NumJcts += 1
            End Select
        Next
        ReDim PipeObj(NumPipes)
        ReDim JctObj(NumJcts)
        PipeObj(0) = New Pipe_Cls
        JctObj(0) = New JunctionCommon

        ' Junction records are read after all others: the type records read the system data and
        ' the junction's pipes.
        For Pass As Integer = 1 To 2
            For i As Integer = LineNum + 1 To Lines.Length - 1
                Dim Kind As String = RecordKind(Lines(i))
                If Kind.Length = 0 Then Continue For
                If (Pass = 2) <> (Kind = "JUNCTION") Then Continue For
                Dim Record As String = RecordData(Lines(i))
                ErrFlag = 0
                Select Case Kind
                    Case "SYSTEM"
                        ParseSystemRecord(Record, ErrFlag)
                    Case "SOLUTION"
                        ParseSolutionRecord(Record, ErrFlag)
                    Case "FLUID"
                        Dim NewFluid As New Fluid
                        NewFluid.ParseData(Record)
                        SystemData.NumberOfProjectFluids += 1
                        ReDim Preserve SystemData.ProjectFluid(SystemData.NumberOfProjectFluids)
                        SystemData.ProjectFluid(SystemData.NumberOfProjectFluids) = NewFluid
                    Case "GROUP"
                        Dim NewGroup As Group_Cls = WkspGroups.Item(WkspGroups.AddGroup(""))
                        ParseGroupRecord(Record, NewGroup, ErrFlag)
                    Case "PIPE"
                        MaxPipeIndex += 1
                        PipeObj(MaxPipeIndex) = New Pipe_Cls
                        PipeObj(MaxPipeIndex).ParseData(Record, ErrFlag)
                    Case "CUSTOM"
                        NumCustomJcts += 1
                        ReDim Preserve CustomJctObj(NumCustomJcts)
                        CustomJctObj(NumCustomJcts) = New CustomJct
                        CustomJctObj(NumCustomJcts).ParseData(Record, ErrFlag)
                    Case "ARCHIVE"
                        ScenarioMgr.ActiveScenario.OutputArchive.Add(Record)
                    Case "JUNCTION"
                        MaxJctIndex += 1
                        JctObj(MaxJctIndex) = New JunctionCommon
                        JctObj(MaxJctIndex).JctIndex = MaxJctIndex
                        JctObj(MaxJctIndex).ParseData(Record, ErrFlag)
                    Case AnalysisSetup.MiscDataRecordKind
                        AnalysisSetup.ParseMiscDataRecord(Record, ErrFlag)
                    Case DesignRequirementRecordKind
                        ParseDesignRequirementRecord(Record, ErrFlag)
                    Case Else
                        ErrFlag = 3
                End Select
                If ErrFlag <> 0 Then
                    Dim Message As String = "Line " & ToSTR(i + 1) & " of the model file " & ProjectPathName & " cannot be read: " & Lines(i)
                    ClearModelData()
                    Return ModelFileError(Message, ReportErrors, ErrorText)
                End If
            Next
        Next

        ' A model always has a project fluid.
        If SystemData.NumberOfProjectFluids = 0 Then
            SystemData.NumberOfProjectFluids = 1
            ReDim SystemData.ProjectFluid(1)
            SystemData.ProjectFluid(1) = New Fluid
        End If

        ProjectName = System.IO.Path.GetFileName(ProjectPathName)
        LinkModelIndexes()
        ' The workspace shows the model just read (also when the start opens the demo model).
        If FORMWorkspace IsNot Nothing Then FORMWorkspace.FillObjectList()
        ' A model saved with results shows them again (a batch run makes its own).
        If Not BatchMode AndAlso ScenarioMgr.DoesCurrentHaveDataAvailable() AndAlso SolveMod.SetupSolverForUnarchive() = "" Then SolveMod.DisplayArchiveData()
        Return True
    End Function

    ''' <summary>
    ''' Writes the model to a model file (the records OpenNamedBuildFile reads): to PathName when
    ''' given, else to ProjectPathName. A plain save (SaveCopy False) makes the written file the
    ''' project: ProjectPathName and ProjectName follow it. SaveType and ScenarioNumber are 0 in
    ''' every call: the current scenario is saved. KeepOutput writes the scenario's saved run
    ''' (its OutputArchive lines, as ARCHIVE records). Returns False when the file cannot be written; the message is shown unless
    ''' Silent.
    ''' </summary>
    Friend Function SaveBuildFile(ByVal SaveType As Integer, ByVal ScenarioNumber As Integer, ByVal Silent As Boolean, ByVal SaveCopy As Boolean, ByVal KeepOutput As Boolean, ByVal PathName As String) As Boolean
        Dim FilePath As String = If(String.IsNullOrEmpty(PathName), ProjectPathName, PathName)
        Dim Lines As New List(Of String)

        If String.IsNullOrEmpty(FilePath) Then Return False
        Lines.Add(ModelFileHeader & "," & ToSTR(ModelFileVersion))
        Lines.Add("SYSTEM," & BuildSystemRecord())
        Lines.Add("SOLUTION," & BuildSolutionRecord())
        For i As Integer = 1 To SystemData.NumberOfProjectFluids
            Lines.Add("FLUID," & SystemData.ProjectFluid(i).BuildData())
        Next
        For i As Integer = 1 To WkspGroups.NumGroups
            Lines.Add("GROUP," & BuildGroupRecord(WkspGroups.Item(i)))
        Next
        For i As Integer = 1 To MaxPipeIndex
            Lines.Add("PIPE," & PipeObj(i).BuildData())
        Next
        For i As Integer = 1 To MaxJctIndex
            Lines.Add("JUNCTION," & JctObj(i).BuildData())
        Next
        For i As Integer = 1 To NumCustomJcts
            If CustomJctObj(i) IsNot Nothing Then Lines.Add("CUSTOM," & CustomJctObj(i).BuildData())
        Next
        Lines.Add(AnalysisSetup.MiscDataRecordKind & "," & AnalysisSetup.BuildMiscDataRecord())
        Lines.AddRange(BuildDesignRequirementRecords())
        If KeepOutput Then
            For Each Line As String In ScenarioMgr.ActiveScenario.OutputArchive
                Lines.Add("ARCHIVE," & Line)
            Next
        End If

        Try
            System.IO.File.WriteAllLines(FilePath, Lines)
        Catch ex As Exception
            If Not Silent Then ShowMessage(ex, FORMMDI, "Cannot write the model file " & FilePath)
            Return False
        End Try

        If Not SaveCopy Then
            ProjectPathName = FilePath
            ProjectName = System.IO.Path.GetFileName(FilePath)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Empties the model: no pipes or junctions, default system and solution data with one
    ''' default project fluid, no groups, the base scenario only, no design requirement sets, an
    ''' empty component library, no NFPA group and no results. The project's name is kept.
    ''' </summary>
    Friend Sub ClearModelData()
        MaxPipeIndex = 0
        MaxJctIndex = 0
        PipeObj = New Pipe_Cls() {New Pipe_Cls}
        JctObj = New JunctionCommon() {New JunctionCommon}
        SystemData = New SystemDataStruct
        SystemData.NumberOfProjectFluids = 1
        ReDim SystemData.ProjectFluid(1)
        SystemData.ProjectFluid(1) = New Fluid
        SolutionData = New SolutionData_Cls
        WkspGroups = New GroupManager
        ScenarioMgr = New ScenarioManager
        ClearDesignRequirementSets()
        NumCustomJcts = 0
        CustomJctObj = New CustomJct() {Nothing}
        OutputData.NFPAGroupName = ""
        OutputData.IsThereOutput = False
        SetComponentTypeLists()
    End Sub

    ''' <summary>
    ''' Sets each pipe's junction indexes from its junction numbers and each junction's pipe
    ''' indexes from its pipe numbers, then the type counts and per-type lists.
    ''' </summary>
    Private Sub LinkModelIndexes()
        For i As Integer = 1 To MaxPipeIndex
            PipeObj(i).UpstreamJctIndex = JctIndexFromTag(PipeObj(i).UpstreamJctLabel)
            PipeObj(i).DownstreamJctIndex = JctIndexFromTag(PipeObj(i).DownstreamJctLabel)
        Next
        For j As Integer = 1 To MaxJctIndex
            With JctObj(j)
                For k As Integer = 1 To .NumberOfPipes
                    .PipeIndex(k) = PipeIndexFromTag(.PipeNumber(k))
                Next
            End With
        Next
        SetComponentTypeLists()
    End Sub

    ''' <summary>Shows (when ReportErrors) and returns the message as ErrorText; always returns False.</summary>
    Private Function ModelFileError(ByVal Message As String, ByVal ReportErrors As Boolean, ByRef ErrorText As String) As Boolean
        ErrorText = Message
        If ReportErrors Then ShowMessage(Message, MessageBoxButtons.OK, MessageBoxIcon.Error, FORMMDI)
        Return False
    End Function

    ''' <summary>The index of the first line from Start on that is not blank; -1 when there is none.</summary>
    Private Function FirstRecordLine(ByVal Lines() As String, ByVal Start As Integer) As Integer
        For i As Integer = Start To Lines.Length - 1
            If Lines(i).Trim.Length > 0 Then Return i
        Next
        Return -1
    End Function

    ''' <summary>The record's kind: its text up to the first comma, in capitals ("" for a blank line).</summary>
    Private Function RecordKind(ByVal Line As String) As String
        Dim Comma As Integer = Line.IndexOf(","c)
        Return If(Comma < 0, Line, Line.Substring(0, Comma)).Trim.ToUpperInvariant
    End Function

    ''' <summary>The record's fields: its text after the first comma.</summary>
    Private Function RecordData(ByVal Line As String) As String
        Dim Comma As Integer = Line.IndexOf(","c)
        Return If(Comma < 0, "", Line.Substring(Comma + 1))
    End Function

    ''' <summary>
    ''' SYSTEM record: VariableProperties, ConstantDensity, Density, DensityUnits, Viscosity,
    ''' ViscosityUnits, VaporPressure, VaporPressureUnits, Temperature, TemperatureUnits,
    ''' Pressure, PressureUnits, ChempakPhase, HeatXferAvailable.
    ''' </summary>
    Private Function BuildSystemRecord() As String
        Dim SB As New System.Text.StringBuilder
        With SystemData
            SB.Append(CDecimalWrite(ToSTR(.VariableProperties)))
            SB.Append("," & CDecimalWrite(ToSTR(.ConstantDensity)))
            SB.Append("," & CDecimalWrite(ToSTR(.Density)))
            SB.Append("," & .DensityUnits.Trim)
            SB.Append("," & CDecimalWrite(ToSTR(.Viscosity)))
            SB.Append("," & .ViscosityUnits.Trim)
            SB.Append("," & CDecimalWrite(ToSTR(.VaporPressure)))
            SB.Append("," & .VaporPressureUnits.Trim)
            SB.Append("," & CDecimalWrite(ToSTR(.Temperature)))
            SB.Append("," & .TemperatureUnits.Trim)
            SB.Append("," & CDecimalWrite(ToSTR(.Pressure)))
            SB.Append("," & .PressureUnits.Trim)
            SB.Append("," & CDecimalWrite(ToSTR(.ChempakPhase)))
            SB.Append("," & CBooleanWrite(.HeatXferAvailable))
        End With
        Return SB.ToString
    End Function

    Private Sub ParseSystemRecord(ByVal DataString As String, ByRef ErrFlag As Integer)
        Dim IPos As Integer = 1
        Dim Sep As GlobalDeclarations.sepTypeEnum = GlobalDeclarations.sepTypeEnum.SepTypeComma
        Dim E As Integer
        With SystemData
            GetIntegerData(DataString, IPos, Sep, .VariableProperties, E) : ErrFlag = ErrFlag Or E
            GetIntegerData(DataString, IPos, Sep, .ConstantDensity, E) : ErrFlag = ErrFlag Or E
            GetSingleData(DataString, IPos, Sep, .Density, E) : ErrFlag = ErrFlag Or E
            GetStringData(DataString, IPos, Sep, .DensityUnits, E, True) : ErrFlag = ErrFlag Or E
            GetSingleData(DataString, IPos, Sep, .Viscosity, E) : ErrFlag = ErrFlag Or E
            GetStringData(DataString, IPos, Sep, .ViscosityUnits, E, True) : ErrFlag = ErrFlag Or E
            GetSingleData(DataString, IPos, Sep, .VaporPressure, E) : ErrFlag = ErrFlag Or E
            GetStringData(DataString, IPos, Sep, .VaporPressureUnits, E, True) : ErrFlag = ErrFlag Or E
            GetSingleData(DataString, IPos, Sep, .Temperature, E) : ErrFlag = ErrFlag Or E
            GetStringData(DataString, IPos, Sep, .TemperatureUnits, E, True) : ErrFlag = ErrFlag Or E
            GetSingleData(DataString, IPos, Sep, .Pressure, E) : ErrFlag = ErrFlag Or E
            GetStringData(DataString, IPos, Sep, .PressureUnits, E, True) : ErrFlag = ErrFlag Or E
            GetIntegerData(DataString, IPos, Sep, .ChempakPhase, E) : ErrFlag = ErrFlag Or E
            GetBooleanData(DataString, IPos, Sep, .HeatXferAvailable, E) : ErrFlag = ErrFlag Or E
        End With
    End Sub

    ''' <summary>
    ''' SOLUTION record: FlowType, AbsFlow, AbsFlowType, FlowUnits, RelFlow, PressureType,
    ''' AbsPressure, AbsPressureType, PressureUnits, RelPressure, RelaxationType, FlowRelaxation,
    ''' PressureRelaxation, MaxIterations, MatrixMethod, FlowBalance, EnergyBalance, KeepHistory.
    ''' </summary>
    Private Function BuildSolutionRecord() As String
        Dim SB As New System.Text.StringBuilder
        With SolutionData
            SB.Append(CDecimalWrite(ToSTR(.FlowType)))
            SB.Append("," & CDecimalWrite(ToSTR(.AbsFlow)))
            SB.Append("," & CDecimalWrite(ToSTR(.AbsFlowType)))
            SB.Append("," & .FlowUnits.Trim)
            SB.Append("," & CDecimalWrite(ToSTR(.RelFlow)))
            SB.Append("," & CDecimalWrite(ToSTR(.PressureType)))
            SB.Append("," & CDecimalWrite(ToSTR(.AbsPressure)))
            SB.Append("," & CDecimalWrite(ToSTR(.AbsPressureType)))
            SB.Append("," & .PressureUnits.Trim)
            SB.Append("," & CDecimalWrite(ToSTR(.RelPressure)))
            SB.Append("," & CDecimalWrite(ToSTR(.RelaxationType)))
            SB.Append("," & CDecimalWrite(ToSTR(.FlowRelaxation)))
            SB.Append("," & CDecimalWrite(ToSTR(.PressureRelaxation)))
            SB.Append("," & CDecimalWrite(ToSTR(.MaxIterations)))
            SB.Append("," & CDecimalWrite(ToSTR(.MatrixMethod)))
            SB.Append("," & CBooleanWrite(.FlowBalance))
            SB.Append("," & CBooleanWrite(.EnergyBalance))
            SB.Append("," & CDecimalWrite(ToSTR(.KeepHistory)))
        End With
        Return SB.ToString
    End Function

    Private Sub ParseSolutionRecord(ByVal DataString As String, ByRef ErrFlag As Integer)
        Dim IPos As Integer = 1
        Dim Sep As GlobalDeclarations.sepTypeEnum = GlobalDeclarations.sepTypeEnum.SepTypeComma
        Dim E As Integer
        With SolutionData
            GetIntegerData(DataString, IPos, Sep, .FlowType, E) : ErrFlag = ErrFlag Or E
            GetSingleData(DataString, IPos, Sep, .AbsFlow, E) : ErrFlag = ErrFlag Or E
            GetIntegerData(DataString, IPos, Sep, .AbsFlowType, E) : ErrFlag = ErrFlag Or E
            GetStringData(DataString, IPos, Sep, .FlowUnits, E, True) : ErrFlag = ErrFlag Or E
            GetSingleData(DataString, IPos, Sep, .RelFlow, E) : ErrFlag = ErrFlag Or E
            GetIntegerData(DataString, IPos, Sep, .PressureType, E) : ErrFlag = ErrFlag Or E
            GetSingleData(DataString, IPos, Sep, .AbsPressure, E) : ErrFlag = ErrFlag Or E
            GetIntegerData(DataString, IPos, Sep, .AbsPressureType, E) : ErrFlag = ErrFlag Or E
            GetStringData(DataString, IPos, Sep, .PressureUnits, E, True) : ErrFlag = ErrFlag Or E
            GetSingleData(DataString, IPos, Sep, .RelPressure, E) : ErrFlag = ErrFlag Or E
            GetIntegerData(DataString, IPos, Sep, .RelaxationType, E) : ErrFlag = ErrFlag Or E
            GetSingleData(DataString, IPos, Sep, .FlowRelaxation, E) : ErrFlag = ErrFlag Or E
            GetSingleData(DataString, IPos, Sep, .PressureRelaxation, E) : ErrFlag = ErrFlag Or E
            GetIntegerData(DataString, IPos, Sep, .MaxIterations, E) : ErrFlag = ErrFlag Or E
            GetIntegerData(DataString, IPos, Sep, .MatrixMethod, E) : ErrFlag = ErrFlag Or E
            GetBooleanData(DataString, IPos, Sep, .FlowBalance, E) : ErrFlag = ErrFlag Or E
            GetBooleanData(DataString, IPos, Sep, .EnergyBalance, E) : ErrFlag = ErrFlag Or E
            GetIntegerData(DataString, IPos, Sep, .KeepHistory, E) : ErrFlag = ErrFlag Or E
        End With
    End Sub

    ''' <summary>
    ''' GROUP record: GroupName, GroupType, Apply, Fluidname, FluidType, Temperature,
    ''' TemperatureUnits, Pressure, PressureUnits, the number of member pipes and their numbers,
    ''' the number of member junctions and their numbers (a record without the members reads as
    ''' a group without members).
    ''' </summary>
    Private Function BuildGroupRecord(ByVal Group As Group_Cls) As String
        Dim SB As New System.Text.StringBuilder
        With Group
            SB.Append(RemoveFluidComma(.GroupName, "", True))
            SB.Append("," & CDecimalWrite(ToSTR(CInt(.GroupType))))
            SB.Append("," & CBooleanWrite(.Apply))
            SB.Append("," & RemoveFluidComma(.Fluidname, "", True))
            SB.Append("," & CDecimalWrite(ToSTR(.FluidType)))
            SB.Append("," & CDecimalWrite(ToSTR(.Temperature)))
            SB.Append("," & .TemperatureUnits.Trim)
            SB.Append("," & CDecimalWrite(ToSTR(.Pressure)))
            SB.Append("," & .PressureUnits.Trim)
            SB.Append("," & CDecimalWrite(ToSTR(.NumPipes)))
            For k As Integer = 1 To .NumPipes
                SB.Append("," & CDecimalWrite(ToSTR(.PipeTag(k))))
            Next
            SB.Append("," & CDecimalWrite(ToSTR(.NumJcts)))
            For k As Integer = 1 To .NumJcts
                SB.Append("," & CDecimalWrite(ToSTR(.JctTag(k))))
            Next
        End With
        Return SB.ToString
    End Function

    Private Sub ParseGroupRecord(ByVal DataString As String, ByVal Group As Group_Cls, ByRef ErrFlag As Integer)
        Dim IPos As Integer = 1
        Dim Sep As GlobalDeclarations.sepTypeEnum = GlobalDeclarations.sepTypeEnum.SepTypeComma
        Dim E As Integer
        Dim Text As String = ""
        Dim TypeCode As Integer
        With Group
            GetStringData(DataString, IPos, Sep, Text, E) : ErrFlag = ErrFlag Or E
            .GroupName = AddFluidComma(Text, True)
            GetIntegerData(DataString, IPos, Sep, TypeCode, E) : ErrFlag = ErrFlag Or E
            .GroupType = CType(TypeCode, Group_Cls.grouptypeEnum)
            GetBooleanData(DataString, IPos, Sep, .Apply, E) : ErrFlag = ErrFlag Or E
            GetStringData(DataString, IPos, Sep, Text, E) : ErrFlag = ErrFlag Or E
            .Fluidname = AddFluidComma(Text, True)
            GetIntegerData(DataString, IPos, Sep, .FluidType, E) : ErrFlag = ErrFlag Or E
            GetSingleData(DataString, IPos, Sep, .Temperature, E) : ErrFlag = ErrFlag Or E
            GetStringData(DataString, IPos, Sep, .TemperatureUnits, E, True) : ErrFlag = ErrFlag Or E
            GetSingleData(DataString, IPos, Sep, .Pressure, E) : ErrFlag = ErrFlag Or E
            GetStringData(DataString, IPos, Sep, .PressureUnits, E, True) : ErrFlag = ErrFlag Or E
            For Members As Integer = 1 To 2
                Dim Count As Integer = 0
                GetIntegerData(DataString, IPos, Sep, Count, E) : If E <> 1 Then ErrFlag = ErrFlag Or E
                For k As Integer = 1 To Count
                    Dim Tag As Integer
                    GetIntegerData(DataString, IPos, Sep, Tag, E) : ErrFlag = ErrFlag Or E
                    If Members = 1 Then .AddPipeTag(Tag) Else .AddJctTag(Tag)
                Next
            Next
        End With
    End Sub

    ''' <summary>
    ''' Reads the item count line "Label=N" (or "Label N", "Label,N") of the open file FileNumber, as
    ''' ReadNumberOfItems does: NumItems gets N; ErrFlag 0 when read, 1 at the end of the file, 2
    ''' when the line is not Label and a number.
    ''' </summary>
    Friend Sub NEWReadNumberOfItems(ByVal FileNumber As Integer, ByVal Label As String, ByRef NumItems As Integer, ByRef ErrFlag As Integer, Optional ByVal ShowError As Boolean = False)
        ReadNumberOfItems(FileNumber, Label, NumItems, ErrFlag, ShowError)
    End Sub

    ''' <summary>The next line of the open file FileNumber; "" at the end of the file or when it cannot be read.</summary>
    Friend Function NewLineInput(ByVal FileNumber As Integer) As String
        Try
            If EOF(FileNumber) Then Return ""
            Return LineInput(FileNumber)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Opens the model file named by ProjectName (a batch run's entry): it becomes the project.
    ''' A file that cannot be read leaves an empty model; in a batch run the reason goes to the
    ''' batch summary instead of a message box.
    ''' </summary>
    Friend Sub OldProject()
        Dim ErrorText As String = ""
        ProjectPathName = ProjectName
        If Not OpenNamedBuildFile(Not BatchMode, ErrorText) Then
            If BatchMode Then AddStringToBatchErrorArray("  - " & ErrorText)
            ProjectPathName = ""
        End If
        If FORMWorkspace IsNot Nothing AndAlso Not FORMWorkspace.IsDisposed Then FORMWorkspace.FillObjectList()
    End Sub

    ''' <summary>Empties the model (no pipes or junctions, default data); the project keeps its name until SetupNewProject.</summary>
    Friend Sub ClearModelObjects()
        ClearModelData()
    End Sub

    ''' <summary>Sets the object counts of the empty model to zero: no pipes, junctions or type lists, no selection.</summary>
    Friend Sub InitializeProjectObjects()
        MaxPipeIndex = 0
        MaxJctIndex = 0
        SetComponentTypeLists()
        SelectedObjs.Clear()
    End Sub

    ''' <summary>Makes the empty model a new, untitled project and lists it in the workspace.</summary>
    Friend Sub SetupNewProject()
        ProjectName = "Untitled"
        ProjectPathName = ""
        If FORMWorkspace IsNot Nothing AndAlso Not FORMWorkspace.IsDisposed Then FORMWorkspace.FillObjectList()
        If FORMMDI IsNot Nothing AndAlso Not FORMMDI.IsDisposed Then FORMMDI.Text = AppNameVer
    End Sub

    ''' <summary>
    ''' Saves the model to its file; an untitled model asks for a name first (SaveProjectAsDialog).
    ''' Saved is True when the model was written. Silent: no message when the file cannot be written.
    ''' </summary>
    Friend Sub SaveProjectDialog(ByRef Saved As Boolean, ByVal Silent As Boolean)
        If String.IsNullOrEmpty(ProjectPathName) Then
            Dim Cancelled As Boolean
            SaveProjectAsDialog(Cancelled, Silent)
            Saved = Not Cancelled
            Exit Sub
        End If
        Saved = SaveBuildFile(0, 0, Silent, False, True, Nothing)
        If Saved Then ModelSavedFlag = ModelSaveFlagEnum.modelSaved
    End Sub

    ''' <summary>
    ''' Asks for a file name (the main window's save dialog) and saves the model there; the model
    ''' then goes by that name. Cancelled is True when the user cancels or the file cannot be
    ''' written. Silent: no message when the file cannot be written.
    ''' </summary>
    Friend Sub SaveProjectAsDialog(ByRef Cancelled As Boolean, ByVal Silent As Boolean)
        Cancelled = True
        If FORMMDI Is Nothing OrElse FORMMDI.IsDisposed Then Exit Sub
        FORMMDI.CMDialogSave.FileName = If(String.IsNullOrEmpty(ProjectPathName), "", ProjectName)
        If FORMMDI.CMDialogSave.ShowDialog(FORMMDI) <> DialogResult.OK Then Exit Sub
        If Not SaveBuildFile(0, 0, Silent, False, True, FORMMDI.CMDialogSave.FileName) Then Exit Sub
        Cancelled = False
        ModelSavedFlag = ModelSaveFlagEnum.modelSaved
        FORMMDI.Text = AppNameVer & " - " & ProjectName
    End Sub

End Module
