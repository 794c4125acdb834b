' Builds the text-only columns of the valve and tank summary tables by filling one string per row
' into a caller-supplied array. It also resolves heat-exchanger summary rows to either a live
' junction index or a value read from a transient output file. Each text routine first picks a row
' range from Index, then asks a per-table helper for the junction behind each row. A positive
' junction index means the current model's junction object is read directly; otherwise the text
' falls back to data stored for multi-scenario rows or to the not-available text. The state they
' share is module-level: the junction and pipe arrays, the multi-scenario output tables and the
' open transient files.
Option Explicit On
Option Strict On
Partial Module SolveMod

    ''' <summary>
    ''' Resolves one heat-exchanger summary row. On return, JctIndex &gt; 0 means the caller should
    ''' read the live junction, and JctIndex 0 means TransValue already holds the answer, either a
    ''' file value or the special text flag. JctIndex is set to -1 only for a text-only column whose
    ''' multi-scenario row belongs to another scenario. Index -1 selects multi-scenario rows from
    ''' MSHexSumOutput; any other Index reads the junction from RowHexIndex.
    ''' </summary>
    Private Sub GetHexSumJctIndexOrValueFromOutFile(ByRef Index As Int32, ByRef OutputRow As Int32, ByRef RowHexIndex() As Int32, ByRef OutType As Int32, ByRef TimeStep As Int32, ByRef GetDataFromTransientFile As Boolean, ByRef JctIndex As Int32, ByRef TransValue As Double)
        Dim TransFileIndex As Int32
        Dim outfileNum As Int32
        ' In multi-scenario mode the row also carries its transient file slot and its scenario's
        ' output file number. Otherwise TransFileIndex and outfileNum start at zero, which below
        ' selects the main transient file.
        If Index = -1 Then
            JctIndex = MSHexSumOutput.Data(OutputRow)
            TransFileIndex = MSHexSumOutput.ObjTypeIndex(OutputRow)
            outfileNum = MSOutputTransFileIndex(MSHexSumOutput.MSOutScenIndex(OutputRow))
        Else
            JctIndex = RowHexIndex(OutputRow)
        End If
        ' A zero or negative junction index means no junction backs this row, so the special text
        ' flag is returned instead.
        If JctIndex > 0 Then
            If GetDataFromTransientFile Then
                ' Only single-table rows look up a file here, because multi-scenario rows got
                ' their file number and slot above. The preference order is the current scenario's
                ' own output file if it is open, then the global TransOutFile if it is open, else
                ' -1.
                If Index >= 0 Then
                    outfileNum = GetCurrentScenarioTransOutFileIndex()
                    If outfileNum > 0 Then
                        If MSOutputTransFile(outfileNum).FileIsOpen Then
                            ' The slot inside the file is found by tag from the junction's Number,
                            ' not its array index.
                            TransFileIndex = GetTransFileIndexFromTag(outfileNum, TransObjTypeEnum.TransObjTypeHex, GlobalDeclarations.JctObj(JctIndex).Number)
                        Else
                            outfileNum = 0
                        End If
                    End If
                    If outfileNum = 0 Then
                        If GlobalDeclarations.TransOutFile.FileIsOpen Then
                            TransFileIndex = GetTransFileIndexFromTag(0, TransObjTypeEnum.TransObjTypeHex, GlobalDeclarations.JctObj(JctIndex).Number)
                        Else
                            outfileNum = -1
                        End If
                    End If
                End If
                ' outfileNum picks the source: 0 reads the global file, a positive value reads
                ' that scenario file, and a negative value yields the special text flag. Example:
                ' scenario file 2 is closed and the global file is open, so outfileNum becomes 0
                ' and the global file is read at TimeStep.
                If outfileNum = 0 Then
                    TransValue = GlobalDeclarations.TransOutFile.GetSingleValue(TransObjTypeEnum.TransObjTypeHex, TransFileIndex, OutType, , TimeStep)
                ElseIf outfileNum > 0 Then
                    TransValue = MSOutputTransFile(outfileNum).GetSingleValue(TransObjTypeEnum.TransObjTypeHex, TransFileIndex, OutType, , TimeStep)
                Else
                    TransValue = Common_Mod.GetSpecialOutputFlags(SpecialOutputFlagEnum.SpecialOutputFlagText)
                End If
                ' Clearing JctIndex tells the caller to use TransValue rather than the live
                ' junction.
                JctIndex = 0
            Else
                TransValue = 0.0#
                ' Without transient data, a multi-scenario row is mapped to the junction index in
                ' the currently loaded scenario.
                If Index = -1 Then
                    JctIndex = MSHexSumOutput.CurrentScenarioObjIndex(OutputRow)
                    ' For text-only columns, a row from a scenario other than the current one gets
                    ' -1 instead of the current-scenario index.
                    If HexSumOutputParams(OutType).TextOnlyOutput Then
                        If MSHexSumOutput.ScenIndex(OutputRow) <> ScenarioMgr.CurrentNumber Then
                            JctIndex = -1
                        End If
                    End If
                End If
            End If
        Else
            TransValue = Common_Mod.GetSpecialOutputFlags(SpecialOutputFlagEnum.SpecialOutputFlagText)
            JctIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Fills TempStrArray(j) with valve summary text: OutType 1 gives the valve kind, 11 the status
    ''' and 12 the name, and any other OutType gets the not-available text. localTimeStep overrides
    ''' the output form's step when it is 0 or more.
    ''' </summary>
    Friend Sub GetValveSumTextOnlyVars(ByRef NumDataObjs As Int32, ByRef RowValveIndex() As Int32, ByRef TempStrArray() As String, ByRef OutType As Int32, ByRef Index As Int32, Optional ByRef localTimeStep As Int32 = -1)
        Dim JStatus As Int32
        Dim JState As Int32
        Dim ValveIndex As Int32
        Dim TempStr As String
        Dim JType As Int32
        Dim SpecCond As Int32
        Dim JctIndex As Int32
        Dim PipeIndex As Int32
        Dim PipeFrict As Single
        Dim MinTimeStep As Int32
        Dim MaxTimeStep As Int32
        Dim GetDataFromTransientFile As Boolean
        Dim TimeStep As Int32
        Dim TransValue As Double
        Dim j As Int32
        ' Steady runs read no transient file and use step 0; transient runs take localTimeStep if
        ' given, otherwise the output form's current step.
        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
            GetDataFromTransientFile = False
            TimeStep = 0
        Else
            GetDataFromTransientFile = True
            If localTimeStep >= 0 Then
                TimeStep = localTimeStep
            Else : TimeStep = GlobalDeclarations.FORMOutput.CurrentStep
            End If
        End If
        ' MinTimeStep and MaxTimeStep bound the row loop. Index > 0 fills one row, -1 fills every
        ' multi-scenario valve row, and 0 or any other negative fills rows 1 to NumDataObjs.
        ' TempStrArray must reach the upper bound; element 0 is never written here.
        If Index > 0 Then
            MinTimeStep = Index
            MaxTimeStep = Index
        ElseIf Index = -1 Then
            MinTimeStep = 1
            MaxTimeStep = MSValveSumOutput.NumItems
        Else
            MinTimeStep = 1
            MaxTimeStep = NumDataObjs
        End If
        Select Case OutType
            Case 1
                For j = MinTimeStep To MaxTimeStep
                    ' The helper gets step 0 and False here, so the kind is never taken from a
                    ' transient file.
                    Call GetValveSumJctIndexOrValueFromOutFile(Index, j, RowValveIndex, OutType, 0, False, JctIndex, TransValue)
                    If JctIndex > 0 Then
                        JType = GlobalDeclarations.JctObj(JctIndex).JctType
                    Else
                        ' With no live junction, the type comes from the current-scenario junction
                        ' mapped to row j.
                        JType = GlobalDeclarations.JctObj(MSValveSumOutput.CurrentScenarioObjIndex(j)).JctType
                    End If
                    ' Junction types not listed below leave TempStrArray(j) as it was.
                    Select Case JType
                        Case 8
                            TempStrArray(j) = GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupVALVE_INFO, "REGULAR")
                        Case 21 'Relief Valve 
                            TempStrArray(j) = GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupVALVE_INFO, "RELIEF")
                        Case 10 'Checkvalve
                            TempStrArray(j) = GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupVALVE_INFO, "CHECK")
                        Case 9 'Control Valve
                            If JctIndex > 0 Then
                                ValveIndex = GlobalDeclarations.JctObj(JctIndex).JControlValve.ValveType
                            Else
                                ' Rows without a live junction read the stored control valve type
                                ' through GetSpecCondAndStatus with item 63 at TimeStep.
                                ValveIndex = CInt(GetSpecCondAndStatus(objtypesEnum.objtypeValveSummary, j, 63, TimeStep))
                            End If
                            ' Values other than 0 to 3 leave the entry unchanged.
                            Select Case ValveIndex
                                Case 0 'PRV 
                                    TempStrArray(j) = GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupVALVE_INFO, "PRV")
                                Case 1 'PSV
                                    TempStrArray(j) = GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupVALVE_INFO, "PSV")
                                Case 2 'FCV
                                    TempStrArray(j) = GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupVALVE_INFO, "FCV")
                                Case 3 'PDCV
                                    TempStrArray(j) = GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupVALVE_INFO, "PDCV")
                            End Select
                        Case 27 '3-Way Control Valve
                            TempStrArray(j) = GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupVALVE_INFO, "THREE-WAY")
                    End Select
                Next j
            Case 11
                For j = MinTimeStep To MaxTimeStep
                    ' Status is the only valve text that passes the time step and transient flag
                    ' to the helper.
                    Call GetValveSumJctIndexOrValueFromOutFile(Index, j, RowValveIndex, OutType, TimeStep, GetDataFromTransientFile, JctIndex, TransValue)
                    If JctIndex > 0 Then
                        JType = GlobalDeclarations.JctObj(JctIndex).JctType
                        SpecCond = GlobalDeclarations.JctObj(JctIndex).SpecialConditionSolver
                        JStatus = GlobalDeclarations.JctObj(JctIndex).ModelStatus
                        JState = CInt(GlobalDeclarations.JctObj(JctIndex).GetJctState)
                    Else
                        ' For rows without a live junction, the special condition, model status
                        ' and junction state are read from the stored valve summary data for row j
                        ' at TimeStep, using items 61, 59 and 62.
                        JType = GlobalDeclarations.JctObj(MSValveSumOutput.CurrentScenarioObjIndex(j)).JctType
                        SpecCond = CInt(GetSpecCondAndStatus(objtypesEnum.objtypeValveSummary, j, 61, TimeStep))
                        JStatus = CInt(GetSpecCondAndStatus(objtypesEnum.objtypeValveSummary, j, 59, TimeStep))
                        JState = CInt(GetSpecCondAndStatus(objtypesEnum.objtypeValveSummary, j, 62, TimeStep))
                    End If
                    ' Open is the default, and the two Select blocks below only overwrite it.
                    ' Types 8 and 21 appear only in the first block, so their result is final
                    ' there.
                    TempStr = GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Open")
                    'General Valve logic
                    Select Case JType
                        Case 8
                            If SpecCond = 1 Then
                                TempStr = GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Closed By User")
                            End If
                        Case 21
                            ' The checks run in priority order: a status of 7 or 8 wins over a
                            ' user special condition of 2, and anything else shows Closed.
                            If JStatus = 7 Then
                                TempStr = GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Cracked Open")
                            ElseIf JStatus = 8 Then
                                TempStr = GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "No Solution")
                            ElseIf SpecCond = 2 Then
                                TempStr = GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Opened By User")
                            Else : TempStr = GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Closed")
                            End If
                    End Select

                    'Specific Valve Logic
                    Select Case JType
                        ' Status 5 outranks the user conditions, and JState 1 is checked last, so
                        ' a user-set condition hides it.
                        Case 10 'CV
                            If JStatus = 5 Then
                                TempStr = GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Failed Closed")
                            ElseIf SpecCond = 1 Then
                                TempStr = GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Closed By User")
                            ElseIf SpecCond = 2 Then
                                TempStr = GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Opened By User")
                            ElseIf JState = 1 Then
                                TempStr = GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Failed Closed")
                            End If
                        Case 9 'CntV
                            ' Statuses are tested before special conditions, so a user condition
                            ' shows only when the status is none of 3, 4, 5, 6 or 11.
                            If JStatus = 5 Then
                                TempStr = GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Failed Closed")
                            ElseIf JStatus = 6 Then
                                TempStr = GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Failed Open")
                            ElseIf JStatus = 3 Then
                                ' Status 3 appends the closing object text as stored, while status
                                ' 4 passes it through FirstClsBy first. Rows without a live
                                ' junction name no object and use Another Object.
                                If JctIndex > 0 Then
                                    TempStr = GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Closed By") & " " & GlobalDeclarations.JctObj(JctIndex).JctClosedBy
                                Else
                                    TempStr = GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Closed By") & " " & GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Another Object")
                                End If
                            ElseIf JStatus = 4 Then
                                If JctIndex > 0 Then
                                    TempStr = GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Closed By") & " " & FirstClsBy(GlobalDeclarations.JctObj(JctIndex).JctClosedBy)
                                Else
                                    TempStr = GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Closed By") & " " & GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Another Object")
                                End If
                            ElseIf JStatus = 11 Then
                                ' The sign of the flow in the valve's first pipe picks the
                                ' message. A flow of 0 or more gives the plain text, and a flow of
                                ' -2.5 gives the reverse-flow text. Rows with no live junction use
                                ' 0, so they get the plain text.
                                If JctIndex > 0 Then
                                    PipeIndex = GlobalDeclarations.JctObj(JctIndex).PipeIndex(1)
                                    PipeFrict = CSng(GlobalDeclarations.PipeObj(PipeIndex).OutputFlowPipe)
                                Else
                                    PipeFrict = 0.0F
                                End If
                                If PipeFrict >= 0.0F Then
                                    TempStr = GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Failed - Had to add pressure")
                                Else
                                    TempStr = GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Failed - Reverse Flow/Had to add pressure") 'Control Valve Junction Status
                                End If
                            ElseIf SpecCond = 1 Then
                                TempStr = GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Closed By User")
                            ElseIf SpecCond = 2 OrElse SpecCond = 6 Then
                                TempStr = GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Opened By User")
                            End If
                        Case 27
                            If SpecCond = 1 Then
                                TempStr = GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Closed By User")
                            ElseIf SpecCond = 3 And RowValveIndex(j) > 0 Then
                                TempStr = GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Closed By User")
                            ElseIf SpecCond = 4 And RowValveIndex(j) < 0 Then
                                TempStr = GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Closed By User")
                            End If
                    End Select
                    ' Each row gets a string, defaulting to Open when no branch above applied.
                    TempStrArray(j) = TempStr
                Next j
            Case 12
                For j = MinTimeStep To MaxTimeStep
                    ' The name comes only from a live junction; every other row reads not
                    ' available.
                    Call GetValveSumJctIndexOrValueFromOutFile(Index, j, RowValveIndex, OutType, 0, False, JctIndex, TransValue)
                    If JctIndex > 0 Then
                        TempStrArray(j) = GlobalDeclarations.JctObj(JctIndex).Name
                    Else
                        TempStrArray(j) = Common_Mod.GetSpecialOutputTextNA()
                    End If
                Next j
            ' Unknown output types still fill the whole row range, so no row is left unset.
            Case Else
                For j = MinTimeStep To MaxTimeStep
                    TempStrArray(j) = Common_Mod.GetSpecialOutputTextNA()
                Next j
        End Select
    End Sub

    ''' <summary>
    ''' Tank counterpart with the same row range rules but no time step. OutType 2 gives the tank
    ''' type, 1 the name, 16 the thermodynamics model, and any other OutType the not-available text.
    ''' Every column calls the helper with step 0 and False.
    ''' </summary>
    Friend Sub GetTankSumTextOnlyVars(ByRef NumDataObjs As Int32, ByRef RowTankIndex() As Int32, ByRef TempStrArray() As String, ByRef OutType As Int32, ByRef Index As Int32)
        Dim JctIndex As Int32
        Dim StartIndex As Int32
        Dim EndIndex As Int32
        Dim j As Int32
        Dim TransValue As Double
        ' Index > 0 fills only that row, -1 fills every multi-scenario tank row, and anything else
        ' fills rows 1 to NumDataObjs.
        If Index > 0 Then
            StartIndex = Index
            EndIndex = Index
        ElseIf Index = -1 Then
            StartIndex = 1
            EndIndex = MSTankSumOutput.NumItems
        Else
            StartIndex = 1
            EndIndex = NumDataObjs
        End If
        Select Case OutType
            Case 2
                For j = StartIndex To EndIndex
                    Call GetTankSumJctIndexOrValueFromOutFile(Index, j, RowTankIndex, OutType, 0, False, JctIndex, TransValue)
                    If JctIndex > 0 Then
                        ' GetTankTypeText turns the tank type number into a key, which is then
                        ' translated from the tank info group.
                        TempStrArray(j) = LanguageObj.GetLangString(LangGroupEnum.langgroupTANK_INFO, Junction_Mod.GetTankTypeText(JctObj(JctIndex).JTank.TankType))
                    Else
                        TempStrArray(j) = GetSpecialOutputTextNA()
                    End If
                Next j
            Case 1 '--- junction ID
                For j = StartIndex To EndIndex
                    Call GetTankSumJctIndexOrValueFromOutFile(Index, j, RowTankIndex, OutType, 0, False, JctIndex, TransValue)
                    If JctIndex > 0 Then
                        TempStrArray(j) = JctObj(JctIndex).Name
                    Else
                        TempStrArray(j) = GetSpecialOutputTextNA()
                    End If
                Next j
            Case 16
                For j = StartIndex To EndIndex
                    Call GetTankSumJctIndexOrValueFromOutFile(Index, j, RowTankIndex, OutType, 0, False, JctIndex, TransValue)
                    If JctIndex > 0 Then
                        ' A FiniteTankThermodynamics value of 0 reads Adiabatic; any other value,
                        ' such as 1, reads Isothermal.
                        TempStrArray(j) = LanguageObj.GetLangString(LangGroupEnum.langgroupPIPE_SPECS, If(CInt(JctObj(JctIndex).JTank.FiniteTankThermodynamics) = 0, "Adiabatic", "Isothermal"))
                    Else
                        TempStrArray(j) = GetSpecialOutputTextNA()
                    End If
                Next j
            Case Else
                ' Unknown output types fill the whole range with the not-available text.
                For j = StartIndex To EndIndex
                    TempStrArray(j) = GetSpecialOutputTextNA()
                Next j
        End Select
    End Sub

End Module
