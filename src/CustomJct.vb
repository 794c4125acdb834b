''' <summary>
''' A custom component of the model's component library (an item of ComponentData.CustomJctObj):
''' a junction's data saved under a name, to be given to junctions of its type. JctData is the
''' junction record (JunctionCommon.BuildData with CustomJctDataOnly); the raw data sets the
''' component names (pump curves, …) travel with it, 1-based. The library is kept in the model
''' file (CUSTOM records, BuildData).
''' </summary>
Partial Friend Class CustomJct

    ''' <summary>Junction type code of the component (17 pump, …).</summary>
    Friend JctType As Integer
    Friend CustomName As String = ""
    ''' <summary>Library the component came from (LoadUserEngDBCombo value); 0 not from a library.</summary>
    Friend DBSourceNum As Integer
    ''' <summary>The junction record of the component (JunctionCommon.BuildData(True)).</summary>
    Friend JctData As String = ""

    Private ReadOnly mvarRawData As New List(Of RawDataSet) From {Nothing}

    ''' <summary>Highest raw data slot in use (slots may be empty, IsThereRawData).</summary>
    Friend ReadOnly Property NumRawDataSets As Integer
        Get
            Return mvarRawData.Count - 1
        End Get
    End Property

    ''' <summary>True when slot Index (1 to NumRawDataSets) holds a data set.</summary>
    Friend Function IsThereRawData(ByVal Index As Integer) As Boolean
        Return Index >= 1 AndAlso Index < mvarRawData.Count AndAlso mvarRawData(Index) IsNot Nothing
    End Function

    ''' <summary>The data set of slot Index; Nothing for an empty slot.</summary>
    Friend Function GetRawData(ByVal Index As Integer) As RawDataSet
        If Not IsThereRawData(Index) Then Return Nothing
        Return mvarRawData(Index)
    End Function

    ''' <summary>Puts DataSet into slot Index (1-based), adding empty slots as needed.</summary>
    Friend Sub SetRawData(ByVal Index As Integer, ByVal DataSet As RawDataSet)
        If Index < 1 Then Exit Sub
        While mvarRawData.Count <= Index
            mvarRawData.Add(Nothing)
        End While
        mvarRawData(Index) = DataSet
    End Sub

    ''' <summary>The raw data set (pump curve table) of configuration Config.</summary>
    Default Friend ReadOnly Property Item(ByVal Config As Integer) As RawDataSet
        Get
            Return GetRawData(Config)
        End Get
    End Property

    ''' <summary>
    ''' The CUSTOM record of the model file: JctType, CustomName, DBSourceNum, NumRawDataSets, per
    ''' slot its RefKey ("" for an empty slot) and data set (RawDataSet.BuildDataSetData), then
    ''' JctData to the end of the record.
    ''' </summary>
    Friend Function BuildData() As String
        Dim SB As New System.Text.StringBuilder
        SB.Append(CDecimalWrite(ToSTR(JctType)))
        SB.Append("," & RemoveFluidComma(CustomName, "", True))
        SB.Append("," & CDecimalWrite(ToSTR(DBSourceNum)))
        SB.Append("," & CDecimalWrite(ToSTR(NumRawDataSets)))
        For k As Integer = 1 To NumRawDataSets
            Dim DataSet As RawDataSet = If(GetRawData(k), New RawDataSet)
            SB.Append("," & RemoveFluidComma(DataSet.RefKey, "", True) & "," & DataSet.BuildDataSetData(True))
        Next
        SB.Append("," & JctData)
        Return SB.ToString
    End Function

    ''' <summary>Reads the record BuildData writes; ErrFlag is not 0 when a field is missing or malformed.</summary>
    Friend Sub ParseData(ByVal DataString As String, ByRef ErrFlag As Integer)
        Dim IPos As Integer = 1, E As Integer, NumSets As Integer
        Dim Sep As GlobalDeclarations.sepTypeEnum = GlobalDeclarations.sepTypeEnum.SepTypeComma
        Dim Text As String = ""
        GetIntegerData(DataString, IPos, Sep, JctType, E) : ErrFlag = ErrFlag Or E
        GetStringData(DataString, IPos, Sep, Text, E) : ErrFlag = ErrFlag Or E
        CustomName = AddFluidComma(Text, True)
        GetIntegerData(DataString, IPos, Sep, DBSourceNum, E) : ErrFlag = ErrFlag Or E
        GetIntegerData(DataString, IPos, Sep, NumSets, E) : ErrFlag = ErrFlag Or E
        For k As Integer = 1 To NumSets
            GetStringData(DataString, IPos, Sep, Text, E) : ErrFlag = ErrFlag Or E
            Dim DataSet As New RawDataSet With {.RefKey = AddFluidComma(Text, True)}
            DataSet.ParseDataSetData(DataString, IPos)
            If DataSet.RefKey.Length > 0 Then SetRawData(k, DataSet)
        Next
        If IPos > DataString.Length Then ErrFlag = ErrFlag Or 1 Else JctData = DataString.Substring(IPos - 1)
    End Sub

    ''' <summary>
    ''' Makes the component's data ready to be given to a junction: its raw data sets become the
    ''' model's (SetRawData), so the junction record's names of them resolve. ErrFlag is 1 when the
    ''' component holds no junction record. LibraryName names the library it came from ("" the model's).
    ''' </summary>
    Friend Sub SetUpCustomData(Optional ByRef ErrFlag As Integer = 0, Optional ByVal LibraryName As String = "")
        ErrFlag = If(EmptyString(JctData), 1, 0)
        For k As Integer = 1 To NumRawDataSets
            If IsThereRawData(k) Then ComponentData.SetRawData(GetRawData(k), 1)
        Next
    End Sub

    ''' <summary>
    ''' Ends the use begun by SetUpCustomData. The component keeps its data in the library and the
    ''' model keeps the raw data sets the junction now names, so nothing is released.
    ''' </summary>
    Friend Sub UnloadCustomData()
    End Sub

End Class
