Option Strict Off
Option Explicit On

Partial Module SolveMod
	
	
	''' <summary>
	''' The first slot whose file belongs to the current Scenario Manager scenario wins. Slots run
	''' from 1, so a return of 0 always means no match.
	''' </summary>
	Friend Function GetCurrentScenarioTransOutFileIndex() As Integer
        'this routine returns the index to the TransOutFile array object
        'only if the multiscenario array is active and the Scenario Manager
        'has been enabled; otherwise the routine returns 0
        Dim i As Integer

        GetCurrentScenarioTransOutFileIndex = 0
        For i = 1 To MSOutputNumScenarios
            If MSOutputTransFile(i).ScenarioIndexForFile = ComponentData.ScenarioMgr.CurrentNumber Then
                GetCurrentScenarioTransOutFileIndex = i
                Exit For
            End If
        Next i

    End Function
	
	
    ''' <summary>
    ''' Reads one value for one object of one scenario at a given time or step. Returns special flag
    ''' 6 when the file cannot be opened or the tag is not in it.
    ''' </summary>
    Friend Function GetSpecificDataFromTransFile(ByRef ScenarioIndex As Integer, ByRef ObjectType As GlobalDeclarations.TransObjTypeEnum, ByRef ObjTag As Integer, ByRef ParameterID As Integer, Optional ByRef Time As Single = 0.0#, Optional ByRef TimeStep As Integer = 0, Optional SuggestedIndex As Integer = 0) As Single

        'This function first checks for an open transient file (always for scenario zero,
        'or for a specific scenario, if multiple), and opens the file if not open.
        'Then, if file is open, the ObjectType and object tag (ObjTag) are converted to
        'an object index.  Then the routine returns the requested date from the
        'transient file, by calling the transient file GetSingleData method.
        Dim arcf As TransientOutputFile
        Dim ObjIndex As Integer
        Dim Err As Integer
        Dim S As Integer
        Dim ScIndex As Integer


        Err = 0
        ScIndex = 0
        ' A result of 0 after the loop means no stored file exists for this scenario.
        For S = 1 To MSOutputNumScenarios
            If MSOutputScenarioIndex(S) = ScenarioIndex Then
                ScIndex = S
                Exit For
            End If
        Next S
        If ScIndex > 0 Then
            arcf = MSOutputTransFile(ScIndex)
            ' A stored file that is closed is not reused; a temporary file is opened instead.
            If Not arcf.FileIsOpen Then ScIndex = 0
        End If
        If ScIndex = 0 Then
            ' This temporary file serves only this one read and is closed again below.
            arcf = New TransientOutputFile
            arcf.OpenFile(False, ScenarioIndex, True, False)
            If Not arcf.FileIsOpen Then Err = 1
        End If
        If Err = 0 Then
            ' SuggestedIndex is passed through as a hint for the tag lookup; a result of 0 or less
            ' means the tag is not in this file.
            ObjIndex = arcf.GetObjIndexFromTag(ObjectType, ObjTag, SuggestedIndex)
            If ObjIndex > 0 Then
                GetSpecificDataFromTransFile = arcf.GetSingleValue(ObjectType, ObjIndex, ParameterID, Time, TimeStep, "None", True, 0)
            Else
                GetSpecificDataFromTransFile = GetSpecialOutputFlags(6, False)
            End If
        Else
            GetSpecificDataFromTransFile = GetSpecialOutputFlags(6, False)
        End If

        'close the transient output file if it was opened for a general time report
        If Err = 0 And ScIndex = 0 Then
            arcf.CloseFile(False)
        End If
        arcf = Nothing
	End Function
	
    ''' <summary>
    ''' TransFileIndex 0 reads the control-run file, 1 to MSOutputNumScenarios a stored scenario
    ''' file. TimeStep -1 asks for the maximum or minimum over all steps, chosen by MinMaxFlag. Any
    ''' other index assigns nothing, so the function returns 0.
    ''' </summary>
    Friend Function GetValueFromTransFile(ByRef TransFileIndex As Integer, ByRef ObjectType As GlobalDeclarations.TransObjTypeEnum, ByRef ObjectIndexInFile As Integer, ByRef ParamType As Integer, ByRef TimeStep As Integer, Optional ByRef MinMaxFlag As GlobalDeclarations.MaxMinEnum = GlobalDeclarations.MaxMinEnum.MinFlag) As Single
        If TransFileIndex = 0 Then
            If TimeStep = -1 Then
                GetValueFromTransFile = TransOutFile.GetMaxMinValue(ObjectType, ObjectIndexInFile, ParamType, MinMaxFlag, True, 0, -1, -1, -1, "None", True)
            Else
                GetValueFromTransFile = TransOutFile.GetSingleValue(ObjectType, ObjectIndexInFile, ParamType, 0, TimeStep, "None", True, 0)
            End If
        ElseIf (TransFileIndex > 0) And (TransFileIndex <= MSOutputNumScenarios) Then
            If TimeStep = -1 Then
                GetValueFromTransFile = MSOutputTransFile(TransFileIndex).GetMaxMinValue(ObjectType, ObjectIndexInFile, ParamType, MinMaxFlag, True, 0, -1, -1, -1, "None", True)
            Else
                GetValueFromTransFile = MSOutputTransFile(TransFileIndex).GetSingleValue(ObjectType, ObjectIndexInFile, ParamType, 0, TimeStep, "None", True, 0)
            End If
        End If
	End Function
	
    ''' <summary>
    ''' Returns either a value or an index. PipeIndex 0 on return means TransValue holds the result,
    ''' above 0 means the caller reads the pipe object at that index, and -1 means nothing is
    ''' printed for this row. Index -1 selects a multi-scenario report row; any other Index treats
    ''' OutputRow as the local pipe index.
    ''' </summary>
    Private Sub GetPipeIndexOrValueFromOutFile(ByRef Index As Integer, ByRef OutputRow As Integer, ByRef OutType As Integer, ByRef TimeStep As Integer, ByRef GetDataFromTransientFile As Boolean, ByRef PipeIndex As Integer, ByRef TransValue As Double)
        'Note:  If getting data from  multiple scenario  file set, the routine will automatically
        '       check the Scenario Manager if active to get the transient value from the
        '       current scenario output file, if one exists; otherwise the routine
        '       will default to the Full Network scenario (#0).  If the Scenario
        '       Manager is disabled, the multiscenario file, if one exists, will be used
        '       for transient values.  Note that the multiscenario files do not take precedence
        '       over the current Scenario Manager transient file.

        Dim TransFileIndex As Integer


        'if not the control run or the mulitscenario option not enabled, return the regular or multiscenario index into the pipe array
        'if parameter outtype requires the transient file, and tranfileindex>0
        If Index = -1 Then
            PipeIndex = MSPipeOutput.ObjIndex(OutputRow) 'multiple model runs only
            'get index for the transient file array for the requested scenario
            TransFileIndex = MSOutputTransFileIndex(MSPipeOutput.MSOutScenIndex(OutputRow))
            ' The index is converted only when MultiScenDisplay is 0. The converted value is a
            ' position in that scenario's file, not in PipeObj, so it is only fit for the
            ' transient read below.
            If TransFileIndex > 0 And PipeIndex > 0 And GetDataFromTransientFile And (OutputData.MultiScenDisplay = 0) Then
                'for the One File by Element option, convert the local tag set in the object to its network tag
                With PipeObj(PipeIndex)
                    PipeIndex = GetTransFileIndexFromTag(TransFileIndex, GlobalDeclarations.TransObjTypeEnum.TransObjTypePipe, .Number, PipeIndex)
                End With
            End If
        Else 'converting data for the control run; output row is the local index from the Pipe Object array
            PipeIndex = OutputRow
        End If

        ' After the conversion above this may be a position in a transient file rather than in
        ' PipeObj.
        If PipeIndex > 0 Then 'if pipe is not -1, 0 and is a valid index
            If GetDataFromTransientFile Then
                ' For Index = -1 the file chosen from the row's scenario above is kept, and a zero
                ' there reads the control-run file. Any other negative Index leaves TransFileIndex
                ' at its initial 0, so the control-run file is read with the unconverted local
                ' index and without an open check.
                If Index >= 0 Then
                    'get index for the top-level, current-scenario transient output file
                    TransFileIndex = GetCurrentScenarioTransOutFileIndex()
                    If TransFileIndex > 0 Then 'use  the scenario transient output file, if scenario manager is in use
                        If MSOutputTransFile(TransFileIndex).FileIsOpen Then
                            'for the One File by Element option, convert the local tag set in the object to its network tag
                            With PipeObj(PipeIndex)
                                PipeIndex = GetTransFileIndexFromTag(TransFileIndex, GlobalDeclarations.TransObjTypeEnum.TransObjTypePipe, .Number, PipeIndex)
                            End With
                        Else
                            TransFileIndex = 0 'indicates the default file will be used
                        End If
                    End If
                    If TransFileIndex = 0 Then 'no scenario transient output file is open; use the control scenario
                        'the control run transient file is stored in the control scenario (0)
                        'object at the same index for the transxxx file obj array
                        If TransOutFile.FileIsOpen Then
                            'for the One File by Element option, convert the local tag set in the object to its network tag
                            With PipeObj(PipeIndex)
                                PipeIndex = GetTransFileIndexFromTag(0, GlobalDeclarations.TransObjTypeEnum.TransObjTypePipe, .Number, PipeIndex)
                            End With
                        Else
                            TransFileIndex = -1 'special value that indicates no file open; produces a zero as output
                        End If
                    End If
                End If
                If TransFileIndex = 0 Then
                    'index=2 Transient single value will be converted to the maximum
                    'value for Index = -2 calls from the MaxMin report
                    TransValue = TransOutFile.GetSingleValue(GlobalDeclarations.TransObjTypeEnum.TransObjTypePipe, PipeIndex, OutType, 0, TimeStep, "None", True, 0)
                ElseIf TransFileIndex > 0 Then
                    'index=2 Transient single value will be converted to the maximum
                    'value for Index = -2 calls from the MaxMin report
                    TransValue = MSOutputTransFile(TransFileIndex).GetSingleValue(GlobalDeclarations.TransObjTypeEnum.TransObjTypePipe, PipeIndex, OutType, 0, TimeStep, "None", True, 0)
                Else
                    TransValue = GetSpecialOutputFlags(3, False)
                End If
                PipeIndex = 0 'reset pipeindex so transient output not converted again by calling routine
            Else 'transient output not selected
                TransValue = 0
                If Index = -1 Then
                    ' The row's ObjIndex may point into another scenario's array, so it is
                    ' replaced by the row's index in the current scenario before the caller reads
                    ' the pipe object. Text-only outputs are taken from the current scenario only,
                    ' so rows of other scenarios get -1 and stay blank.
                    PipeIndex = MSPipeOutput.CurrentScenarioObjIndex(OutputRow) 'convert from output row to local object index
                    If PipeOutputParams(OutType).TextOnlyOutput Then 'for text-only output
                        'if not required scenario, don't output value
                        If MSPipeOutput.ScenIndex(OutputRow) <> ComponentData.ScenarioMgr.CurrentNumber Then
                            PipeIndex = -1
                        End If
                    End If
                End If
            End If
        Else 'no pipe data is available; return empty outputs
            TransValue = GetSpecialOutputFlags(3, False)
            PipeIndex = 0
        End If

    End Sub
	
    ''' <summary>
    ''' Mirrors GetPipeIndexOrValueFromOutFile step for step but reads the TransObjTypePipeHT object
    ''' type. Rows and the text-only check still use MSPipeOutput and PipeOutputParams, so a change
    ''' to either routine should be made in both.
    ''' </summary>
    Private Sub GetPipeHTIndexOrValueFromOutFile(ByRef Index As Integer, ByRef OutputRow As Integer, ByRef OutType As Integer, ByRef TimeStep As Integer, ByRef GetDataFromTransientFile As Boolean, ByRef PipeIndex As Integer, ByRef TransValue As Double)
        'Note:  If getting data from  multiple scenario  file set, the routine will automatically
        '       check the Scenario Manager if active to get the transient value from the
        '       current scenario output file, if one exists; otherwise the routine
        '       will default to the Full Network scenario (#0).  If the Scenario
        '       Manager is disabled, the multiscenario file, if one exists, will be used
        '       for transient values.  Note that the multiscenario files do not take precedence
        '       over the current Scenario Manager transient file.

        Dim TransFileIndex As Integer


        'if not the control run or the mulitscenario option not enabled, return the regular or multiscenario index into the pipe array
        'if parameter outtype requires the transient file, and tranfileindex>0
        If Index = -1 Then
            PipeIndex = MSPipeOutput.ObjIndex(OutputRow) 'multiple model runs only
            'get index for the transient file array for the requested scenario
            TransFileIndex = MSOutputTransFileIndex(MSPipeOutput.MSOutScenIndex(OutputRow))
            If TransFileIndex > 0 And PipeIndex > 0 And GetDataFromTransientFile And (OutputData.MultiScenDisplay = 0) Then
                'for the One File by Element option, convert the local tag set in the object to its network tag
                With PipeObj(PipeIndex)
                    PipeIndex = GetTransFileIndexFromTag(TransFileIndex, GlobalDeclarations.TransObjTypeEnum.TransObjTypePipeHT, .Number, PipeIndex)
                End With
            End If
        Else 'converting data for the control run; output row is the local index from the Pipe Object array
            PipeIndex = OutputRow
        End If

        If PipeIndex > 0 Then 'if pipe is not -1, 0 and is a valid index
            If GetDataFromTransientFile Then
                If Index >= 0 Then
                    'get index for the top-level, current-scenario transient output file
                    TransFileIndex = GetCurrentScenarioTransOutFileIndex()
                    If TransFileIndex > 0 Then 'use  the scenario transient output file, if scenario manager is in use
                        If MSOutputTransFile(TransFileIndex).FileIsOpen Then
                            'for the One File by Element option, convert the local tag set in the object to its network tag
                            With PipeObj(PipeIndex)
                                PipeIndex = GetTransFileIndexFromTag(TransFileIndex, GlobalDeclarations.TransObjTypeEnum.TransObjTypePipeHT, .Number, PipeIndex)
                            End With
                        Else
                            TransFileIndex = 0 'indicates the default file will be used
                        End If
                    End If
                    If TransFileIndex = 0 Then 'no scenario transient output file is open; use the control scenario
                        'the control run transient file is stored in the control scenario (0)
                        'object at the same index for the transxxx file obj array
                        If TransOutFile.FileIsOpen Then
                            'for the One File by Element option, convert the local tag set in the object to its network tag
                            With PipeObj(PipeIndex)
                                PipeIndex = GetTransFileIndexFromTag(0, GlobalDeclarations.TransObjTypeEnum.TransObjTypePipeHT, .Number, PipeIndex)
                            End With
                        Else
                            TransFileIndex = -1 'special value that indicates no file open; produces a zero as output
                        End If
                    End If
                End If
                If TransFileIndex = 0 Then
                    'index=2 Transient single value will be converted to the maximum
                    'value for Index = -2 calls from the MaxMin report
                    TransValue = TransOutFile.GetSingleValue(GlobalDeclarations.TransObjTypeEnum.TransObjTypePipeHT, PipeIndex, OutType, 0, TimeStep, "None", True, 0)
                ElseIf TransFileIndex > 0 Then
                    'index=2 Transient single value will be converted to the maximum
                    'value for Index = -2 calls from the MaxMin report
                    TransValue = MSOutputTransFile(TransFileIndex).GetSingleValue(GlobalDeclarations.TransObjTypeEnum.TransObjTypePipeHT, PipeIndex, OutType, 0, TimeStep, "None", True, 0)
                Else
                    TransValue = GetSpecialOutputFlags(3, False)
                End If
                PipeIndex = 0 'reset pipeindex so transient output not converted again by calling routine
            Else 'transient output not selected
                TransValue = 0
                If Index = -1 Then
                    PipeIndex = MSPipeOutput.CurrentScenarioObjIndex(OutputRow) 'convert from output row to local object index
                    If PipeOutputParams(OutType).TextOnlyOutput Then 'for text-only output
                        'if not required scenario, don't output value
                        If MSPipeOutput.ScenIndex(OutputRow) <> ComponentData.ScenarioMgr.CurrentNumber Then
                            PipeIndex = -1
                        End If
                    End If
                End If
            End If
        Else 'no pipe data is available; return empty outputs
            TransValue = GetSpecialOutputFlags(3, False)
            PipeIndex = 0
        End If


    End Sub
    ''' <summary>
    ''' Same return contract as the pipe routine, plus ArchiveStringValue for values held as text in
    ''' the scenario archive. Rows come from MSOptPipeOutput; for Index &gt;= 0 RowOptPipeIndex maps
    ''' the row to a PipeObj index.
    ''' </summary>
    Private Sub GetOptPipeIndexOrValueFromOutFile(ByRef Index As Integer, ByRef OutputRow As Integer, ByRef RowOptPipeIndex() As Integer, ByRef OutType As Integer, ByRef TimeStep As Integer, ByRef GetDataFromTransientFile As Boolean, ByRef UseArchiveStringData As Boolean, ByRef PipeIndex As Integer, ByRef TransValue As Double, ByRef ArchiveStringValue As String)
        'Note:  If getting data from  multiple scenario  file set, the routine will automatically
        '       check the Scenario Manager if active to get the transient value from the
        '       current scenario output file, if one exists; otherwise the routine
        '       will default to the Full Network scenario (#0).  If the Scenario
        '       Manager is disabled, the multiscenario file, if one exists, will be used
        '       for transient values.  Note that the multiscenario files do not take precedence
        '       over the current Scenario Manager transient file.

        Dim QationIndex As Integer
        Dim TransFileIndex As Integer
        Dim OptID As Integer
        Dim ScenarioNumber As Integer
        Dim ScenarioTag As String
        Dim Err As Integer
        Dim UseMultiScenStorage As Boolean


        ' Works on a copy because the override below would otherwise switch on the caller's ByRef
        ' flag.
        UseMultiScenStorage = UseArchiveStringData
        'if not the control run or the mulitscenario option not enabled, return the regular or multiscenario index into the Qation array
        'if parameter outtype requires the transient file, and tranfileindex>0
        If Index = -1 Then
            PipeIndex = MSOptPipeOutput.ObjIndex(OutputRow) 'multiple model runs only
            QationIndex = MSOptPipeOutput.ObjTypeIndex(OutputRow)
            'get index for the transient file array for the requested scenario
            TransFileIndex = MSOutputTransFileIndex(MSOptPipeOutput.MSOutScenIndex(OutputRow))
            ' Rows with an object-type index of 0 are never read from a transient file; only
            ' output types 17, 18 and 19 can be shown for them, and those come from the archive.
            Select Case QationIndex
                Case 0 'permanently open skinney model
                    Select Case OutType
                        Case 17, 18, 19
                            UseMultiScenStorage = True
                    End Select
            End Select

        Else 'converting data for the control run; output row is the index for the current scenario from the qation object array
            PipeIndex = RowOptPipeIndex(OutputRow)
        End If

        ' Any other output type for such a row is reported as not available, both as a flag and as
        ' text.
        If (Index = -1) And (QationIndex = 0) And Not UseMultiScenStorage Then
            TransValue = GetSpecialOutputFlags(3, False)
            PipeIndex = 0
            ArchiveStringValue = GetSpecialOutputTextNA()
        Else 'if data are from permanent objects under scenario manager (Index = -1) or selected on previous report
            If PipeIndex > 0 Then 'if qation is not -1, 0 and is a valid index
                If GetDataFromTransientFile And Not UseMultiScenStorage Then
                    If Index >= 0 Then
                        'get index for the top-level, current-scenario transient output file
                        TransFileIndex = GetCurrentScenarioTransOutFileIndex()
                        If TransFileIndex > 0 Then 'use  the scenario transient output file, if scenario manager is in use
                            If MSOutputTransFile(TransFileIndex).FileIsOpen Then
                                ' The lookup result goes into QationIndex, the object's position
                                ' in the file, while PipeIndex keeps the PipeObj index. With Index
                                ' = -1 no lookup is made and the row's object-type index is used
                                ' as the file position.
                                QationIndex = GetTransFileIndexFromTag(TransFileIndex, GlobalDeclarations.TransObjTypeEnum.TransObjTypeOptPipe, PipeObj(PipeIndex).Number, 0)
                            Else
                                TransFileIndex = 0 'indicates the default file will be used
                            End If
                        End If
                        If TransFileIndex = 0 Then 'no scenario transient output file is open; use the control scenario
                            'the control run transient file is stored in the control scenario (0)
                            'object at the same index for the transxxx file obj array
                            If TransOutFile.FileIsOpen Then
                                QationIndex = GetTransFileIndexFromTag(0, GlobalDeclarations.TransObjTypeEnum.TransObjTypeOptPipe, PipeObj(PipeIndex).Number, 0)
                            Else
                                TransFileIndex = -1 'special value that indicates no file open; produces a zero as output
                            End If
                        End If
                    End If
                    If TransFileIndex = 0 Then
                        TransValue = TransOutFile.GetSingleValue(GlobalDeclarations.TransObjTypeEnum.TransObjTypeOptPipe, QationIndex, OutType, 0, TimeStep, "None", True, 0)
                    ElseIf TransFileIndex > 0 Then
                        TransValue = MSOutputTransFile(TransFileIndex).GetSingleValue(GlobalDeclarations.TransObjTypeEnum.TransObjTypeOptPipe, QationIndex, OutType, 0, TimeStep, "None", True, 0)
                    Else
                        TransValue = GetSpecialOutputFlags(3, False)
                    End If
                    PipeIndex = 0 'reset qationindex so transient output not converted again by calling routine
                ElseIf UseMultiScenStorage Then 'get data directly from the Qation object (for multiscen storage)
                    TransValue = 0
                    OptID = PipeObj(PipeIndex).Number
                    If Index = -1 Then
                        ScenarioNumber = MSOptPipeOutput.ScenIndex(OutputRow)
                    Else 'convert the output file data for the control run
                        ScenarioNumber = ComponentData.ScenarioMgr.CurrentNumber 'the control run number is the current network or scenario
                    End If

                    ' The archive is searched by the pipe's tag in the scenario that produced the
                    ' row, or in the current scenario for the control run. Err is a local status
                    ' code, 0 on success.
                    ComponentData.ScenarioMgr.Scenario(ScenarioNumber).GetArchiveLineForTag(ComponentData.objtypesEnum.objtypePipeOptOutput, 1, OptID, ScenarioTag, Err)
                    If Err = 0 Then
                        PipeObj(PipeIndex).GetOptArchiveOutputValue(ScenarioTag, OutType, ArchiveStringValue, Err)
                        If Err = 0 Then
                            ' PipeIndex is cleared only when a value was found; otherwise it keeps
                            ' the PipeObj index.
                            PipeIndex = 0
                        End If
                        'convert stringvalue back to the transvalue
                        Select Case OutType
                            ' Output type 19 is numeric: the archived text is parsed into
                            ' TransValue and the text cleared so the row shows a number. Other
                            ' types are returned as text.
                            Case 19
                                TransValue = CommonNumbers.CSingle(ArchiveStringValue, False, False)
                                ArchiveStringValue = ""
                        End Select
                    Else
                        ' With no archive line the text is marked not available and PipeIndex is
                        ' left unchanged.
                        ArchiveStringValue = GetSpecialOutputTextNA()
                        'no transvalue is required for these output types
                    End If
                Else 'data are at the model stage (not a previous scenario output line)
                    TransValue = 0
                    If Index = -1 Then
                        PipeIndex = MSOptPipeOutput.CurrentScenarioObjIndex(OutputRow) 'convert from output row to local object index
                        If PipeOptOutputParams(OutType).TextOnlyOutput Then 'for text-only output
                            'if not required scenario, don't output value
                            If MSOptPipeOutput.ScenIndex(OutputRow) <> ComponentData.ScenarioMgr.CurrentNumber Then
                                PipeIndex = -1
                            End If
                        End If
                    End If
                End If
            Else 'no qation data is available (permanent objects use a zero index); return empty outputs
                TransValue = GetSpecialOutputFlags(3, False)
                PipeIndex = 0
                ArchiveStringValue = GetSpecialOutputTextNA()
            End If


        End If
    End Sub
	
End Module
