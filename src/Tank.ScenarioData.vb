' Builds and compares the tank's scenario data string and manages its per-pipe values and
' model-diagram parameter list. BuildJctTypeScenarioData walks a scenario string and a parent
' string in step, field by field, and hands each pair to shared comparison helpers, which build up
' the result that the function returns. Class initialization sets the version number that this
' builder falls back to when no scenario version is given. ReorderPipeValues keeps the per-pipe
' loss arrays aligned with the parent junction's pipe order, and SetMDDefaults and
' ConvertI4MDParam produce and remap the integer codes in the model-diagram parameter list.
Partial Friend Class Tank

#Region " Data Variables "

#Region " Parent Junction Type Data Declarations "
    ''' <summary>
    ''' Each of these arrays has upper bound 1, so indices 0 and 1 are valid. The Event fields are
    ''' parallel arrays that share the same index.
    ''' </summary>
    Private mvarTransientData(1) As RawDataSet
    Private mvarRepeatTransient(1) As Integer
    Private mvarEventParameter(1) As Integer
    Private mvarEventOperator(1) As Integer
    Private mvarEventValue(1) As Single
    Private mvarEventValueUnits(1) As String
    Private mvarEventFirstLocation(1) As Integer
    Private mvarEventFirstObject(1) As Integer
    Private mvarEventFirstObjectIndex(1) As Integer
    Private mvarEventSecondLocation(1) As Integer
    Private mvarEventSecondObject(1) As Integer
    Private mvarEventSecondObjectIndex(1) As Integer
    ''' <summary>
    ''' Upper bound 34 gives indices 0 to 34. mvarDataOriginDisplay is declared with the same size.
    ''' </summary>
    Private mvarDataOrigin(34) As String
    Private mvarDataOriginDisplay(34) As String
#End Region
#End Region

#Region " Scenario Data Methods "

#Region " BuildJctTypeScenarioData "
    ''' <summary>
    ''' ActionType chooses what the build does, as listed in the comments below. IPos and ParentPos
    ''' are separate cursors into ScenarioString and ParentString. Fields are read in a fixed
    ''' sequence, so reordering or removing any block changes which stored field each later
    ''' parameter picks up.
    ''' </summary>
    Function BuildJctTypeScenarioData(ByRef ActionType As Integer, ByRef IPos As Integer, ByRef ScenarioString As String, ByRef NumScenarioPipes As Integer, ByRef ParentPos As Integer, ByRef ParentString As String, ByRef NumParentPipes As Integer, ByRef SepType As Integer, ByRef JctTypeDataSource As datasourceEnum, Optional ByRef ScenarioName As String = "", Optional ByRef ScenarioAppNum As Integer = -1, Optional ByRef ScenarioDataVer As Integer = 0, Optional ByRef ParentAppNum As Integer = 0, Optional ByRef ParentDataVer As Integer = 0) As String
        If EXE_Mode Then
            ' In EXE mode, a runtime error anywhere below is skipped and execution continues at
            ' the next statement, so a partly built string can still be returned.
            On Error Resume Next
        End If
        Const MName As String = "BuildJctTypeScenarioData"

        'Used to build variable string to store data, read/write files, or add component back to diagram
        'Used to hold batch variable type stored data and element type string of data for info window or property worksheet
        'Or compare one or two of these to see if they are the same
        'const  'type  'ActionType 1-variable type  'ActionType 2-param element type  'ActionType 3 - restore to Alt1 or Alt 2  'ActionType 4 - build from one version to desired version without deleting
        Dim ModelData As String, ParentData As String
        Dim ModelElement As String, ParentElement As String
        Dim DataType As datasourceEnum
        Dim StartPoint As Integer, TotalLen As Integer, VarCount As Integer, ParentVarCount As Integer
        Dim M As Integer, NumBytes As Integer

        ' The result starts empty, and the helpers called below build it up as each field is
        ' processed.
        BuildJctTypeScenarioData = ""
        ' When the caller leaves ScenarioAppNum out, it keeps its default of -1, and both version
        ' numbers are replaced with the class's current version, which the constructor sets to 8.
        If ScenarioAppNum < 0 Then            'could be 0 for reading old file
            ScenarioDataVer = JctTypeVerNum   'Latest Real version number is 8
            ParentDataVer = JctTypeVerNum
        End If

        'First do general
        If ActionType <> 3 Then
            StartPoint = 201
            ' A negative scenario pipe count whose size equals the parent count means the parent's
            ' pipes are used. For example, -3 with 3 parent pipes gives NumBytes = 3, while -3
            ' with 4 parent pipes passes -3 through unchanged.
            If NumScenarioPipes < 0 And Math.Abs(NumScenarioPipes) = NumParentPipes Then
                'Use remaining parents pipes read in from file
                NumBytes = NumParentPipes
            Else
                NumBytes = NumScenarioPipes
            End If
            ' The legacy layout, app 6 with data version 0, passes 2 as the fourth argument
            ' instead of 5. The rest of the call is the same.
            If ScenarioAppNum = 6 And ScenarioDataVer = 0 Then      'v6 file with v0 default data added
                CompareVariableDataString(ActionType, 1, StartPoint, 2, BuildJctTypeScenarioData, NumBytes, IPos, ScenarioString, NumParentPipes, ParentPos, ParentString, SepType, JctTypeDataSource, ScenarioName, 0, False, -999)
            Else
                CompareVariableDataString(ActionType, 1, StartPoint, 5, BuildJctTypeScenarioData, NumBytes, IPos, ScenarioString, NumParentPipes, ParentPos, ParentString, SepType, JctTypeDataSource, ScenarioName, 0, False, -999)
            End If
        End If

        ' The legacy layout reads only parameters 2 to 8, which is seven fields, and then ends.
        ' Everything in the Else branch is for current-version data.
        If ScenarioAppNum = 6 And ScenarioDataVer = 0 Then      'v6 file with v0 default data added
            For M = 2 To 8           'Number of parameters in component data section
                ' IPos and ParentPos are passed ByRef to each reader, so the scenario cursor and
                ' the parent cursor are carried separately through every loop below.
                GetStringData(ScenarioString, IPos, SepType, ModelData, VarCount, True)
                GetStringData(ParentString, ParentPos, SepType, ParentData, ParentVarCount, True)
                ' DataType comes back from the comparison and is checked right after, to decide
                ' whether to record this slot as coming from the scenario.
                CompareDataString(ActionType, BuildJctTypeScenarioData, ModelData, ParentData, DataType, JctTypeDataSource, VarCount, ParentVarCount, 0)
                ' Slots are recorded only for action 4, the build-to-version action, and only when
                ' the compared value came from the scenario rather than the parent.
                If ActionType = 4 And DataType = datasourceEnum.datasourceScenario Then
                    SetDataOrigin(M, ScenarioName)
                End If
            Next
        Else
            For M = 2 To 12           'Number of parameters in component data section
                GetStringData(ScenarioString, IPos, SepType, ModelData, VarCount, True)
                GetStringData(ParentString, ParentPos, SepType, ParentData, ParentVarCount, True)
                CompareDataString(ActionType, BuildJctTypeScenarioData, ModelData, ParentData, DataType, JctTypeDataSource, VarCount, ParentVarCount, 0)
                If ActionType = 4 And DataType = datasourceEnum.datasourceScenario Then
                    SetDataOrigin(M, ScenarioName)
                End If
            Next

            ' Parameters 13 and 14 are skipped on restore. Because fields are read in sequence,
            ' the restore path then goes straight on to parameter 15.
            If ActionType <> 3 Then
                For M = 13 To 14           'Number of parameters in component data section
                    GetStringData(ScenarioString, IPos, SepType, ModelData, VarCount, True)
                    GetStringData(ParentString, ParentPos, SepType, ParentData, ParentVarCount, True)
                    CompareDataString(ActionType, BuildJctTypeScenarioData, ModelData, ParentData, DataType, JctTypeDataSource, VarCount, ParentVarCount, 0)
                    If ActionType = 4 And DataType = datasourceEnum.datasourceScenario Then
                        SetDataOrigin(M, ScenarioName)
                    End If
                Next
            End If

            For M = 15 To 28           'Number of parameters in component data section
                GetStringData(ScenarioString, IPos, SepType, ModelData, VarCount, True)
                GetStringData(ParentString, ParentPos, SepType, ParentData, ParentVarCount, True)
                CompareDataString(ActionType, BuildJctTypeScenarioData, ModelData, ParentData, DataType, JctTypeDataSource, VarCount, ParentVarCount, 0)
                If ActionType = 4 And DataType = datasourceEnum.datasourceScenario Then
                    SetDataOrigin(M, ScenarioName)
                End If
            Next
            'new version 8 data
            StartPoint = 53
            ' This raw-data block is handled by the scenario manager instead of the field loop. It
            ' runs for every action, including restore, and its output is appended to the result.
            ModelData = ScenarioMgr.BuildRawDataScenarioData(ActionType, IPos, ScenarioString, ParentPos, ParentString, SepType, DataType, JctTypeDataSource, ScenarioName)
            BuildJctTypeScenarioData &= ModelData
            If ActionType = 4 And DataType = datasourceEnum.datasourceScenario Then
                SetDataOrigin(StartPoint, ScenarioName)
            End If

            ' Parameters 30 to 51 are read only when the action is not a restore.
            If ActionType <> 3 Then
                For M = 30 To 51           'Number of parameters in component data section
                    GetStringData(ScenarioString, IPos, SepType, ModelData, VarCount, True)
                    GetStringData(ParentString, ParentPos, SepType, ParentData, ParentVarCount, True)
                    CompareDataString(ActionType, BuildJctTypeScenarioData, ModelData, ParentData, DataType, JctTypeDataSource, VarCount, ParentVarCount, 0)
                    If ActionType = 4 And DataType = datasourceEnum.datasourceScenario Then
                        SetDataOrigin(M, ScenarioName)
                    End If
                Next
            End If

            If ActionType <> 3 Then
                StartPoint = 52
                ' Second raw-data block, read after parameter 51 and skipped on restore.
                ModelData = ScenarioMgr.BuildRawDataScenarioData(ActionType, IPos, ScenarioString, ParentPos, ParentString, SepType, DataType, JctTypeDataSource, ScenarioName)
                BuildJctTypeScenarioData &= ModelData
                If ActionType = 4 And DataType = datasourceEnum.datasourceScenario Then
                    SetDataOrigin(StartPoint, ScenarioName)
                End If
            End If

            'Put here in sequence when change numbering for pressure max setpoints
            If ActionType <> 3 Then
                StartPoint = 53
                ' Third raw-data block. Its position in the sequence comes before parameters 54 to
                ' 65.
                ModelData = ScenarioMgr.BuildRawDataScenarioData(ActionType, IPos, ScenarioString, ParentPos, ParentString, SepType, DataType, JctTypeDataSource, ScenarioName)
                BuildJctTypeScenarioData &= ModelData
                If ActionType = 4 And DataType = datasourceEnum.datasourceScenario Then
                    SetDataOrigin(StartPoint, ScenarioName)
                End If
            End If

            If ActionType <> 3 Then
                For M = 54 To 57           'Number of parameters in component data section
                    GetStringData(ScenarioString, IPos, SepType, ModelData, VarCount, True)
                    GetStringData(ParentString, ParentPos, SepType, ParentData, ParentVarCount, True)
                    CompareDataString(ActionType, BuildJctTypeScenarioData, ModelData, ParentData, DataType, JctTypeDataSource, VarCount, ParentVarCount, 0)
                    If ActionType = 4 And DataType = datasourceEnum.datasourceScenario Then
                        SetDataOrigin(M, ScenarioName)
                    End If
                Next
            End If

            If ActionType <> 3 Then
                ' Last block of plain parameters, 58 to 65, also skipped on restore.
                For M = 58 To 65           'Number of parameters in component data section
                    GetStringData(ScenarioString, IPos, SepType, ModelData, VarCount, True)
                    GetStringData(ParentString, ParentPos, SepType, ParentData, ParentVarCount, True)
                    CompareDataString(ActionType, BuildJctTypeScenarioData, ModelData, ParentData, DataType, JctTypeDataSource, VarCount, ParentVarCount, 0)
                    If ActionType = 4 And DataType = datasourceEnum.datasourceScenario Then
                        SetDataOrigin(M, ScenarioName)
                    End If
                Next
            End If
        End If

    End Function
#End Region

    ''' <summary>
    ''' Called by BuildJctTypeScenarioData with the parameter number, or the raw-data block number,
    ''' of each field that was taken from the named scenario.
    ''' </summary>
    Public Sub SetDataOrigin(ByRef SlotNumber As Integer, ByRef ScenarioName As String)
        If EXE_Mode Then
            ' In EXE mode, runtime errors in this routine are ignored and execution continues at
            ' the next statement.
            On Error Resume Next
        End If
        Const MName As String = "SetDataOrigin"

        'Use below after redimmed data origin array
        'If this code changed also must change placement in Special Cases window and build junk Scenario File
        Exit Sub

        Select Case SlotNumber
            Case 1
                mvarDataOrigin(8) = ScenarioName
            Case 2, 3
                mvarDataOrigin(2) = ScenarioName
            Case 4, 5
                mvarDataOrigin(3) = ScenarioName
            Case 6, 7
                mvarDataOrigin(4) = ScenarioName
            Case 8, 9
                mvarDataOrigin(5) = ScenarioName
            Case 10
                mvarDataOrigin(6) = ScenarioName
            Case 11
                mvarDataOrigin(7) = ScenarioName
            Case 12
                mvarDataOrigin(11) = ScenarioName
            Case 13
                mvarDataOrigin(12) = ScenarioName
            Case 14
                mvarDataOrigin(13) = ScenarioName
            Case 16
                mvarDataOrigin(14) = ScenarioName
            Case 17 To 19
                mvarDataOrigin(15) = ScenarioName
            Case 20
                mvarDataOrigin(16) = ScenarioName
            Case 21, 22
                mvarDataOrigin(17) = ScenarioName
            Case 23, 24
                mvarDataOrigin(18) = ScenarioName
            Case 25, 26, 27, 29
                mvarDataOrigin(19) = ScenarioName
            Case 28
                mvarDataOrigin(20) = ScenarioName
            Case 30
                mvarDataOrigin(21) = ScenarioName
            Case 31
                mvarDataOrigin(24) = ScenarioName
            Case 32
                mvarDataOrigin(25) = ScenarioName
            Case 33, 34
                mvarDataOrigin(26) = ScenarioName
            Case 35
                mvarDataOrigin(27) = ScenarioName
            Case 36 To 43
                mvarDataOrigin(28) = ScenarioName
            Case 44 To 51
                mvarDataOrigin(29) = ScenarioName
            Case 52
                mvarDataOrigin(22) = ScenarioName
            Case 53
                mvarDataOrigin(23) = ScenarioName
            Case 54, 55
                mvarDataOrigin(30) = ScenarioName
            Case 56, 57
                mvarDataOrigin(31) = ScenarioName
        End Select
    End Sub

#End Region

    '====================================================================================================================================
    Public Sub SetMDDefaults(ByRef CommonArray() As Integer, ByRef NumBefore As Integer, ByRef NumAfter As Integer)
        If EXE_Mode Then
            On Error Resume Next
        End If
        Const MName As String = "SetMDDefaults"

        'Junction 5 has 24 params
        'Junction 4 has 22 params  'J14 new tank: NumBefore =0, NumNew = 11, NumAfter = 0 /tank
        'Junction 8 has 14 params  'J16 new centrifugal pump: NumBefore =0, NumNew = 10, NumAfter = 13 /pump

        Dim NumNew As Integer
        Dim M As Integer

        NumNew = 11
        ' For example, NumBefore = 2 and NumAfter = 3 give 16 parameters. Slots 1 and 2 come from
        ' CommonArray(1) and CommonArray(2), slots 3 to 13 get the tank codes, and slots 14 to 16
        ' come from CommonArray(3) to CommonArray(5).
        mvarNumMDParameters = NumBefore + NumNew + NumAfter
        ' ReDim discards the old contents. The list is 1-based, so index 0 is allocated but not
        ' filled.
        ReDim mvarMDParameters(mvarNumMDParameters)

        ' If NumBefore is 0, this loop does not run, and the tank codes start at slot 1.
        For M = 1 To NumBefore
            mvarMDParameters(M) = CommonArray(M)
        Next M

        'Fill New and After entries with Fathom v4 defaults
        'Sequence of elements on model diagram
        'MD Tank
        mvarMDParameters(NumBefore + 1) = 115
        mvarMDParameters(NumBefore + 2) = 103
        mvarMDParameters(NumBefore + 3) = 106
        mvarMDParameters(NumBefore + 4) = 107
        mvarMDParameters(NumBefore + 5) = 108
        mvarMDParameters(NumBefore + 6) = 111
        mvarMDParameters(NumBefore + 7) = 109
        mvarMDParameters(NumBefore + 8) = 122
        mvarMDParameters(NumBefore + 9) = 125
        mvarMDParameters(NumBefore + 10) = 128
        mvarMDParameters(NumBefore + 11) = 129

        ' The After entries are taken from CommonArray directly after the Before entries, but they
        ' are written after the 11 new slots, so they shift up by 11.
        For M = 1 To NumAfter
            mvarMDParameters((NumBefore + NumNew) + M) = CommonArray(NumBefore + M)
        Next M
    End Sub
    '====================================================================================================================================

    '====================================================================================================================================
    Public Function ConvertI4MDParam(ByVal OldI4Param As Integer) As Integer
        Select Case OldI4Param
            Case 112
                Return 122
            Case 113
                Return 123
            Case 114
                Return 124
            Case 115
                Return 125
            Case 116
                Return 126
            Case 117
                Return 127
            Case 118
                Return 128
            Case 119
                Return 129
            Case Else
                Return OldI4Param
        End Select
    End Function
    '====================================================================================================================================

#Region "Class Events "
    '====================================================================================================================================
    Private Sub Class_Initialize_Renamed()
        ' These values set the tank's defaults. JctTypeVerNum = 8 is the version that
        ' BuildJctTypeScenarioData uses when no scenario version is passed in.
        JctTypeName = JunctionTypeText(ComponentData.ComponentTypeENUM.compTypeTANK)
        mvarMaxNumPipes = 25
        mvarNumMDParameters = 0
        JctTypeVerNum = 8  'version 8 Tank v11
    End Sub
    ''' <summary>
    ''' Runs the initialization routine so that every new Tank starts with these defaults.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    '====================================================================================================================================
    Private Sub Class_Terminate_Renamed()
        ' Clears the reference to the model-diagram store.
        mvarMDStore = Nothing
    End Sub
    '====================================================================================================================================
    Public Sub ReorderPipeValues(ByRef OrigPipeTags() As Integer, ByVal NumOldPipes As Integer)
        If EXE_Mode Then
            On Error Resume Next
        End If
        Const MName As String = "ReorderPipeValues"

        'For junctions that have arrays of pipe values, reorder array to correspond to new pipe sorting by the PipeNumber
        'For velocity dependent K factors, reorder the data lists
        'NumOldPipes is the number of pipes before the adjacent link change
        'NumOldPipes should = NumberOfPipes from JctObj if adjacent link array has already been reordered or is changed due to addition or deletion of pipes
        Dim TmpK_In() As Single, TmpK_Out() As Single, TmpLossType() As Single, TmpR_D() As Single, TmpPipeDepthElev() As Single
        Dim J As Integer, K As Integer

        'Reorder this component's pipe array to correspond to pipe number order
        If ParentJctIndex <= 0 Then Exit Sub
        If NumOldPipes <> JctObj(ParentJctIndex).NumberOfPipes Then Exit Sub

        ReDim TmpK_In(NumOldPipes)  'elements are single precision
        ReDim TmpK_Out(NumOldPipes)
        ReDim TmpLossType(NumOldPipes)
        ReDim TmpR_D(NumOldPipes)
        ReDim TmpPipeDepthElev(NumOldPipes)

        ' The values are copied into temporary arrays first, so that writing to one slot cannot
        ' overwrite values that a later J still needs to read.
        For J = 1 To NumOldPipes
            TmpK_In(J) = mvarK_In(J)
            TmpK_Out(J) = mvarK_Out(J)
            TmpLossType(J) = mvarLossType(J)
            TmpR_D(J) = mvarR_D(J)
            TmpPipeDepthElev(J) = mvarPipeDepthElev(J)
        Next J

        ' Example: OrigPipeTags = {7, 3} and the parent's PipeNumber = {3, 7}. For J = 1, tag 7 is
        ' found at K = 2, so slot 1's values move to slot 2. For J = 2, tag 3 is found at K = 1.
        For J = 1 To NumOldPipes
            For K = 1 To NumOldPipes
                If JctObj(ParentJctIndex).PipeNumber(K) = OrigPipeTags(J) Then
                    Exit For
                End If
            Next K
            ' If no match is found, the For loop leaves K at NumOldPipes + 1 and that pipe is
            ' skipped. When K equals J, the slot already holds the right values, so nothing is
            ' copied.
            If (K <> J) And (K <= NumOldPipes) Then
                mvarK_In(K) = TmpK_In(J)
                mvarK_Out(K) = TmpK_Out(J)
                mvarLossType(K) = TmpLossType(J)
                mvarR_D(K) = TmpR_D(J)
                mvarPipeDepthElev(K) = TmpPipeDepthElev(J)
            End If
        Next J
    End Sub
    ''' <summary>
    ''' The dictionary is created empty on first access, so this getter never returns Nothing.
    ''' </summary>
    Public ReadOnly Property SpecialConditionOptions As Dictionary(Of SpecCondEnum, String)
        Get
            If mvarSpecialConditionOptions Is Nothing Then
                mvarSpecialConditionOptions = New Dictionary(Of SpecCondEnum, String)
            End If

            Return mvarSpecialConditionOptions
        End Get
    End Property

#End Region

    ''' <summary>
    ''' The explicit values give each stage a fixed integer.
    ''' </summary>
    Public Enum FiniteTankGuessStage
        Guess = 0
        Guess_dP = 1
        Guess_dT = 2
    End Enum
    ''' <summary>
    ''' The explicit values give each thermodynamic option a fixed integer.
    ''' </summary>
    Friend Enum FiniteTankThermodynamicType
        Adiabatic = 0
        Isothermal = 1
        KnownHeatAndVolume = 2
    End Enum
    ''' <summary>
    ''' The item codes run in sequence from 101 to 137. Each member has an explicit value, so adding
    ''' a member does not renumber the others.
    ''' </summary>
    Private Enum jctTanklistItems
        jctTanklistSpecialCondition = 101
        jctTanklistDepth = 102
        jctTanklistSurfPres = 103
        jctTanklistDensity = 104
        jctTanklistTemperature = 105
        jctTanklistBalEnergy = 106
        jctTanklistBalConcentration = 107
        jctTanklistKFactors = 108
        jctTanklistPipeDepth = 109
        jctTanklistFluid = 110
        jctTanklistUsePipeElev = 111
        jctTanklistOptFlag = 112
        jctTanklistCostDBDesc = 113
        jctTanklistTankType = 114
        jctTanklistLiquidElevation = 115
        jctTanklistKnownParameters = 116
        jctTanklistTankElevationBottom = 117
        jctTanklistTankHeight = 118
        jctTanklistTankArea = 119
        jctTanklistPolytropicConstant = 120
        jctTanklistTransientModel = 121
        jctTanklistFirstTransientData = 122
        jctTanklistSecondTransientData = 123
        jctTanklistPctValues = 124
        jctTanklistTransientSpecialCondition = 125
        jctTanklistRepeatTransient = 126
        jctTanklistAbsoluteTime = 127
        jctTanklistFirstEvent = 128
        jctTanklistSecondEvent = 129
        jctTanklistPressureMax = 130
        jctTanklistPressureMin = 131
        jctTanklistVolume = 132
        jctTanklistThermodynamics = 133
        jctTanklistUpdateDensityWithTemperature = 134
        jctTanklistFiniteTankHeatUnits = 135
        jctTanklistKnownInitialConditions = 136
        jctTanklistUseHighAccuracyTransientMethod = 137
    End Enum

End Class
