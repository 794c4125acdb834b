' Builds the display text for one pipe input property, chosen by the InputType code, for one pipe,
' for every row of the multi-scenario pipe output table, or for every pipe up to MaxPipeIndex.
' Each row is first resolved to a PipeObj entry through GetPipeIndexOrValueFromOutFile. The text
' then comes from that pipe's fields or from the language tables, and in most branches a row that
' resolves to no pipe gets the shared not-available text. Sized results under a multi-scenario
' display come instead from GetPipeOptInputVars, whose rows are matched back through
' MSOptPipeOutput by pipe tag and scenario number.
Option Strict Off
Option Explicit On

Partial Module SolveMod

#Region "Pipe Get Input Values"
    ''' <summary>
    ''' TempStrArray is written only at positions AllButCurStart to AllButCurEnd, so the caller must
    ''' size it to at least that upper bound; other entries keep their old contents. TimeStep is
    ''' ByVal, so the overrides below stay local, and only the status case (115) uses it. An
    ''' InputType not handled below returns with the array unchanged.
    ''' </summary>
    Friend Sub GetPipeInputVars(ByRef TempStrArray() As String, ByRef InputType As Integer, ByRef Index As Integer, Optional ByRef DataType As Integer = 0,
                                       Optional ByVal TimeStep As Integer = -1)
        'This procedure is called by GetOutputDataForObject
        'It sets a string array to the input values for a pipe that are displayed in the ObjInputData form.

        '  INPUTS:
        ' TempStrArray() - String array that will store the input data
        ' InputType - Value used to determine which type of data to collect
        ' Index - Index of pipe to get input data for, -1 means collect for all pipes
        ' DataType - 1 = current values, 2 = solver values

        ' OUTPUTS:
        ' TempStrArray() - String array that now stores the input data for the specified pipe
        Dim AllButCurStart, AllButCurEnd, ActiveStart, ActiveEnd As Integer
        Dim TempText As String
        Dim I, IPtr, NumItemsToUse, NumStartRows As Integer
        Dim ScenNum As Integer
        Dim Status As Integer
        Dim UseCurScenOnly As Boolean              'whether to use current scenario out tag(pipenum) and not index
        ' Set together with TimeStep below; only the status case passes these to the row lookup,
        ' while every other case asks for time 0 with no selected time.
        Dim USESELECTEDTIME As Boolean = False
        Dim TSector As Double
        ' Filled by GetPipeIndexOrValueFromOutFile for each row; TSector comes back from the same
        ' call but is not read in this procedure.
        Dim WhichOneIsPipeNumber As Integer

        ' Steady runs have a single result, so time 0 is used. DataType 1 asks for current values
        ' and keeps the caller's TimeStep, which defaults to -1. Any other DataType follows the
        ' step currently chosen on the output form.
        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
            USESELECTEDTIME = False
            TimeStep = 0
        ElseIf DataType = 1 Then
            USESELECTEDTIME = False
        Else
            USESELECTEDTIME = True
            TimeStep = FORMOutput.CurrentStep
        End If
        ' Row range: Index 5 gives only row 5, Index -1 gives rows 1 to MSPipeOutput.NumItems, one
        ' per output row, and 0 or any other negative value gives 1 to MaxPipeIndex.
        If Index > 0 Then
            AllButCurStart = Index
            AllButCurEnd = Index
        ElseIf Index = -1 Then 'ALL PIPES
            AllButCurStart = 1
            AllButCurEnd = MSPipeOutput.NumItems
        Else
            AllButCurStart = 1
            AllButCurEnd = MaxPipeIndex
        End If

        Select Case InputType
            Case 89 'Flows
                ' Builds a scientific Format mask with Digits significant digits. For Digits 4 the
                ' loop adds three zeros, giving "0.000E+00", so a flow of 1234 shows as 1.234E+03.
                ' With Digits 1 the loop does not run and the mask is "0.E+00".
                TempText = "0."
                For I = 1 To ComponentData.OutputData.Digits - 1
                    TempText = TempText & "0"
                Next
                TempText = TempText & "E+00"
                For I = AllButCurStart To AllButCurEnd
                    GetPipeIndexOrValueFromOutFile(Index, I, InputType, 0, False, WhichOneIsPipeNumber, TSector)
                    If WhichOneIsPipeNumber > 0 Then
                        ' The flow is shown without sign, as its absolute value, after passing
                        ' through Re_Fathom with that pipe number.
                        TempStrArray(I) = Format$(Re_Fathom(WhichOneIsPipeNumber,
                                               Math.Abs(PipeObj(WhichOneIsPipeNumber).OutputFlowPipe), False), TempText)
                    Else
                        ' The shared not-available text marks rows that resolve to no pipe.
                        TempStrArray(I) = GetSpecialOutputTextNA()
                    End If
                Next I

            Case 105 'Roughness
                For I = AllButCurStart To AllButCurEnd
                    GetPipeIndexOrValueFromOutFile(Index, I, InputType, 0, False, WhichOneIsPipeNumber, TSector)
                    If WhichOneIsPipeNumber > 0 Then
                        ' The solver roughness type code picks the label. Codes 0 and 10 show the
                        ' value with its units, while 5 and 6 show only the text GetRoughText
                        ' gives for the type. A code not listed here leaves TempStrArray(I) as it
                        ' was.
                        Select Case PipeObj(WhichOneIsPipeNumber).RoughnessTypeSelect(diaChangeEnum.diaSolver)
                            Case 0, 10
                                TempText = PipeObj(WhichOneIsPipeNumber).RoughnessUnitsSelect(diaChangeEnum.diaSolver)
                                ' The units text is trimmed so that extra padding does not appear
                                ' after the single separating space.
                                TempStrArray(I) = ToSTR(PipeObj(WhichOneIsPipeNumber).RoughnessSelect(diaChangeEnum.diaSolver)) & " " & TempText.Trim
                            Case 1
                                TempStrArray(I) = "(Eps/D)= " & ToSTR(PipeObj(WhichOneIsPipeNumber).RoughnessSelect(diaChangeEnum.diaSolver))
                            Case 2
                                TempStrArray(I) = LanguageObj.GetLangString(LangGroupEnum.langgroupPIPE_SPECS, "Smooth")
                            Case 3
                                TempStrArray(I) = "CHW= " & ToSTR(PipeObj(WhichOneIsPipeNumber).RoughnessSelect(diaChangeEnum.diaSolver))
                            Case 4
                                TempStrArray(I) = LanguageObj.GetLangString(LangGroupEnum.langgroupPIPE_SPECS, "User f") & "= " & ToSTR(PipeObj(WhichOneIsPipeNumber).RoughnessSelect(diaChangeEnum.diaSolver))
                            Case 7 'Frictionless
                                TempStrArray(I) = LanguageObj.GetLangString(LangGroupEnum.langgroupPIPE_SPECS, "Frictionless")
                            Case 5
                                TempStrArray(I) = GetRoughText(PipeObj(WhichOneIsPipeNumber).RoughnessTypeSelect(diaChangeEnum.diaSolver))
                            Case 6
                                TempStrArray(I) = GetRoughText(PipeObj(WhichOneIsPipeNumber).RoughnessTypeSelect(diaChangeEnum.diaSolver))
                            Case 8 'Weymouth
                                TempStrArray(I) = "(Weymouth)= " & ToSTR(PipeObj(WhichOneIsPipeNumber).RoughnessSelect(diaChangeEnum.diaSolver))
                            Case 9 'Panhandle
                                TempStrArray(I) = "(Panhandle)= " & ToSTR(PipeObj(WhichOneIsPipeNumber).RoughnessSelect(diaChangeEnum.diaSolver))
                        End Select
                    Else
                        TempStrArray(I) = GetSpecialOutputTextNA()
                    End If
                Next I

            Case 108 'Heat Transfer
                For I = AllButCurStart To AllButCurEnd
                    GetPipeIndexOrValueFromOutFile(Index, I, InputType, 0, False, WhichOneIsPipeNumber, TSector)
                    If WhichOneIsPipeNumber > 0 Then
                        ' When XTSEnabled is set, every pipe is labelled Adiabatic whatever model
                        ' it holds. A model not listed below leaves the entry unchanged.
                        Dim useThisModel As HT = PipeObj(WhichOneIsPipeNumber).HeatTransferModel
                        If XTSEnabled Then useThisModel = HT.Adiabatic
                        Select Case useThisModel
                            Case HT.Isothermal
                                TempStrArray(I) = LanguageObj.GetLangString(LangGroupEnum.langgroupPIPE_SPECS, "Isothermal")
                            Case HT.Adiabatic
                                TempStrArray(I) = LanguageObj.GetLangString(LangGroupEnum.langgroupPIPE_SPECS, "Adiabatic")
                            Case HT.HeatFlux
                                TempStrArray(I) = LanguageObj.GetLangString(LangGroupEnum.langgroupPIPE_SPECS, "Constant Flux")
                            Case HT.FixedHeatRate
                                TempStrArray(I) = LanguageObj.GetLangString(LangGroupEnum.langgroupPIPE_SPECS, "Constant Rate")
                            Case HT.Convection
                                TempStrArray(I) = LanguageObj.GetLangString(LangGroupEnum.langgroupPIPE_SPECS, "Convection")
                            Case HT.Convection_HeatFlux
                                TempStrArray(I) = LanguageObj.GetLangString(LangGroupEnum.langgroupPIPE_SPECS, "Convection & Heat Flux")
                            Case HT.Convection_HeatTrace
                                TempStrArray(I) = LanguageObj.GetLangString(LangGroupEnum.langgroupPIPE_SPECS, "Convection With Heat Trace")
                            Case HT.BuriedPipe
                                TempStrArray(I) = LanguageObj.GetLangString(LangGroupEnum.langgroupPIPE_SPECS, "Buried Pipe")
                        End Select
                    Else
                        TempStrArray(I) = GetSpecialOutputTextNA()
                    End If
                Next I

            Case 109 'Fluid
                For I = AllButCurStart To AllButCurEnd
                    GetPipeIndexOrValueFromOutFile(Index, I, InputType, 0, False, WhichOneIsPipeNumber, TSector)
                    If WhichOneIsPipeNumber > 0 Then
                        ' VariableProperties 1 takes the name stored on the pipe. Otherwise the
                        ' name comes from the project fluid list through FluidIndex, and an index
                        ' of zero or less gives the literal, untranslated "Undefined".
                        If ComponentData.SystemData.VariableProperties = 1 Then 'that is, not common database
                            TempStrArray(I) = PipeObj(WhichOneIsPipeNumber).FluidName
                        Else
                            If PipeObj(WhichOneIsPipeNumber).FluidIndex > 0 Then
                                TempStrArray(I) = ComponentData.SystemData.ProjectFluid(PipeObj(WhichOneIsPipeNumber).FluidIndex).FluidName
                            Else
                                TempStrArray(I) = "Undefined"
                            End If
                        End If
                    Else
                        TempStrArray(I) = GetSpecialOutputTextNA()
                    End If
                Next I

            Case 110 'Upstr;Downstr Labels
                For I = AllButCurStart To AllButCurEnd
                    GetPipeIndexOrValueFromOutFile(Index, I, InputType, 0, False, WhichOneIsPipeNumber, TSector)
                    If WhichOneIsPipeNumber > 0 Then
                        ' Both junction labels are formatted as whole numbers, so labels 12 and 7
                        ' give "12, 7".
                        TempStrArray(I) = Format$(PipeObj(WhichOneIsPipeNumber).UpstreamJctLabel, "###0") & ", " & Format$(PipeObj(WhichOneIsPipeNumber).DownstreamJctLabel, "###0")
                    Else
                        TempStrArray(I) = GetSpecialOutputTextNA()
                    End If
                Next I

            Case 111 'Material Class; Type
                For I = AllButCurStart To AllButCurEnd
                    GetPipeIndexOrValueFromOutFile(Index, I, InputType, 0, False, WhichOneIsPipeNumber, TSector)
                    If WhichOneIsPipeNumber > 0 Then
                        ' Falls back to the geometry text when no material name is set.
                        If EmptyString(PipeObj(WhichOneIsPipeNumber).Material) Then
                            TempStrArray(I) = GeometryText(PipeObj(WhichOneIsPipeNumber).Geometry)
                        Else
                            TempStrArray(I) = PipeObj(WhichOneIsPipeNumber).Material
                        End If
                    Else
                        TempStrArray(I) = GetSpecialOutputTextNA()
                    End If
                Next I

            Case 112 'size
                ' With automated sizing in use, DataType 1 shows input sizes, and a
                ' single-scenario display or DataType 2 shows solver sizes. Any other DataType
                ' under a multi-scenario display reads sized rows through GetPipeOptInputVars.
                ' Without automated sizing the input size is shown.
                If IsAutomatedSizingUsedAny() Then
                    If DataType = 1 Then  'Need to get 'current values, current scenario - typically
                        For I = AllButCurStart To AllButCurEnd
                            GetPipeIndexOrValueFromOutFile(Index, I, InputType, 0, False, WhichOneIsPipeNumber, TSector)
                            If WhichOneIsPipeNumber > 0 Then
                                ' In this branch a row that resolves to no pipe keeps its old
                                ' entry rather than the not-available text.
                                TempStrArray(I) = PipeObj(WhichOneIsPipeNumber).Size
                            End If
                        Next I
                    ElseIf ComponentData.OutputData.MultiScenDisplay = 0 Or DataType = 2 Then  'Not doing a multi scenario display
                        'OR gettng INPUT DATA from tables for which we always get solver data
                        For I = AllButCurStart To AllButCurEnd
                            GetPipeIndexOrValueFromOutFile(Index, I, InputType, 0, False, WhichOneIsPipeNumber, TSector)
                            ' The solver size is shown only for pipes whose OptimizeFlag is 4 or
                            ' more; lower flags and unresolved rows get the not-available text.
                            If WhichOneIsPipeNumber > 0 AndAlso Not PipeObj(WhichOneIsPipeNumber).OptimizeFlag < 4 Then
                                TempStrArray(I) = PipeObj(WhichOneIsPipeNumber).SolverSize
                            Else
                                TempStrArray(I) = GetSpecialOutputTextNA()
                            End If
                        Next I
                    Else  'We ARE doing a multi scenario display - user selected 'material - type' sized report
                        ' An empty optimized table ends the whole procedure here, leaving
                        ' TempStrArray untouched for every row.
                        NumItemsToUse = MSOptPipeOutput.NumItems      'Updated from partial scens OR from call to GetOptTermValuesAll
                        If NumItemsToUse = 0 Then
                            Exit Sub
                        End If
                        ' Tags are copied into positions 1 to NumItemsToUse; position 0 of the
                        ' array is not filled.
                        Dim TempTags(NumItemsToUse) As Integer
                        For I = 1 To NumItemsToUse
                            TempTags(I) = MSOptPipeOutput(I)
                        Next
                        ' For a single pipe, its row in the optimized table is looked up once for
                        ' the current scenario and passed as ActiveStart. The IPtr and ScenNum set
                        ' here are also reused by the row loop, whose Index > 0 branch is empty.
                        ' All-row and all-pipe requests pass -1, and only the all-row request sets
                        ' UseCurScenOnly.
                        If Index > 0 Then
                            UseCurScenOnly = False
                            IPtr = PipeObj(Index).Number
                            ScenNum = ComponentData.ScenarioMgr.CurrentNumber
                            ActiveStart = MSOptPipeOutput.GetRowFromTag(IPtr, ScenNum)
                        ElseIf Index = -1 Then 'All pipes
                            UseCurScenOnly = True
                            ActiveStart = -1
                        Else
                            UseCurScenOnly = False
                            ActiveStart = -1
                        End If
                        Dim TempStrA(NumItemsToUse) As String
                        ' Code 2 asks GetPipeOptInputVars for sizes. TempStrA is indexed by row of
                        ' the optimized table, not by output row, so each entry must be mapped
                        ' back below.
                        GetPipeOptInputVars(NumItemsToUse, TempTags, TempStrA, 2, ActiveStart, UseCurScenOnly)
                        NumStartRows = AllButCurStart
                        For I = NumStartRows To AllButCurEnd
                            If Index > 0 Then
                            ElseIf Index = -1 Then
                                IPtr = MSPipeOutput.ObjTag(I)              'Need pipe pointer for this row
                                ScenNum = MSPipeOutput.ScenIndex(I)
                            Else
                                IPtr = PipeObj(I).Number
                                ScenNum = ComponentData.ScenarioMgr.CurrentNumber
                            End If
                            ' Finds the row in the optimized table for that pipe and scenario. For
                            ' example, if pipe tag 14 in scenario 3 is at optimized row 6,
                            ' TempStrA(6) is copied into TempStrArray(I). A result of zero or less
                            ' means the pair has no sized row.
                            ActiveEnd = MSOptPipeOutput.GetRowFromTag(IPtr, ScenNum)   'Need row for optimized table
                            If ActiveEnd > 0 Then
                                TempStrArray(I) = TempStrA(ActiveEnd)
                            Else
                                TempStrArray(I) = GetSpecialOutputTextNA()
                            End If
                        Next I
                    End If
                Else  'Not doing automated sizing - show input size
                    For I = AllButCurStart To AllButCurEnd
                        GetPipeIndexOrValueFromOutFile(Index, I, InputType, 0, False, WhichOneIsPipeNumber, TSector)
                        If WhichOneIsPipeNumber > 0 Then
                            TempStrArray(I) = PipeObj(WhichOneIsPipeNumber).Size
                        Else
                            TempStrArray(I) = GetSpecialOutputTextNA()
                        End If
                    Next I
                End If  'end of 'is it ao or not

            Case 113                  'Constrant Class & Type
                If IsAutomatedSizingUsedAny() Then
                    ' Same layout as the size case, but for the constraint material type. The
                    ' solver branch shows SolverMaterialType without an OptimizeFlag check, and
                    ' both direct branches leave unresolved rows with their old entry.
                    If DataType = 1 Then
                        For I = AllButCurStart To AllButCurEnd
                            GetPipeIndexOrValueFromOutFile(Index, I, InputType, 0, False, WhichOneIsPipeNumber, TSector)
                            If WhichOneIsPipeNumber > 0 Then
                                TempStrArray(I) = PipeObj(WhichOneIsPipeNumber).MaterialType
                            End If
                        Next I
                    ElseIf ComponentData.OutputData.MultiScenDisplay = 0 Or DataType = 2 Then  'Not doing a multi scenario display
                        'OR gettng INPUT DATA from tables for which we always get solver data
                        For I = AllButCurStart To AllButCurEnd
                            GetPipeIndexOrValueFromOutFile(Index, I, InputType, 0, False, WhichOneIsPipeNumber, TSector)
                            If WhichOneIsPipeNumber > 0 Then
                                TempStrArray(I) = PipeObj(WhichOneIsPipeNumber).SolverMaterialType
                            End If
                        Next I
                    Else  'We ARE doing a multi scenario display - user selected 'material - type' sized report
                        NumItemsToUse = MSOptPipeOutput.NumItems      'Updated from partial scens OR from call to GetOptTermValuesAll
                        If NumItemsToUse = 0 Then
                            Exit Sub
                        End If
                        Dim TempTags(NumItemsToUse) As Integer
                        For I = 1 To NumItemsToUse
                            TempTags(I) = MSOptPipeOutput(I)
                        Next
                        If Index > 0 Then
                            UseCurScenOnly = False
                            IPtr = PipeObj(Index).Number
                            ScenNum = ComponentData.ScenarioMgr.CurrentNumber
                            ActiveStart = MSOptPipeOutput.GetRowFromTag(IPtr, ScenNum)
                        ElseIf Index = -1 Then 'All pipes
                            UseCurScenOnly = True
                            ActiveStart = -1
                        Else
                            UseCurScenOnly = False
                            ActiveStart = -1
                        End If
                        Dim TempStrA(NumItemsToUse) As String
                        ' Code 3 requests material types; the row mapping below matches the size
                        ' case.
                        GetPipeOptInputVars(NumItemsToUse, TempTags, TempStrA, 3, ActiveStart, UseCurScenOnly)
                        NumStartRows = AllButCurStart
                        For I = NumStartRows To AllButCurEnd
                            If Index > 0 Then
                            ElseIf Index = -1 Then
                                IPtr = MSPipeOutput.ObjTag(I)              'Need pipe pointer for this row
                                ScenNum = MSPipeOutput.ScenIndex(I)
                            Else
                                IPtr = PipeObj(I).Number
                                ScenNum = ComponentData.ScenarioMgr.CurrentNumber
                            End If
                            ActiveEnd = MSOptPipeOutput.GetRowFromTag(IPtr, ScenNum)   'Need row for optimized table
                            If ActiveEnd > 0 Then
                                TempStrArray(I) = TempStrA(ActiveEnd)
                            Else
                                TempStrArray(I) = GetSpecialOutputTextNA()
                            End If
                        Next I
                    End If
                Else  'Not doing automated sizing - show input size
                    ' Without automated sizing the input MaterialType is shown, with not-available
                    ' text for unresolved rows.
                    For I = AllButCurStart To AllButCurEnd
                        GetPipeIndexOrValueFromOutFile(Index, I, InputType, 0, False, WhichOneIsPipeNumber, TSector)
                        If WhichOneIsPipeNumber > 0 Then
                            TempStrArray(I) = PipeObj(WhichOneIsPipeNumber).MaterialType
                        Else
                            TempStrArray(I) = GetSpecialOutputTextNA()
                        End If
                    Next I
                End If  'end of 'is it ao or not

            Case 114                      'Compound Pipe Name
                For I = AllButCurStart To AllButCurEnd
                    GetPipeIndexOrValueFromOutFile(Index, I, InputType, 0, False, WhichOneIsPipeNumber, TSector)
                    If WhichOneIsPipeNumber > 0 Then
                        TempStrArray(I) = PipeObj(WhichOneIsPipeNumber).Name
                    Else
                        TempStrArray(I) = GetSpecialOutputTextNA()
                    End If
                Next I

            Case 115 'JctStatus
                For I = AllButCurStart To AllButCurEnd
                    ' Only this case passes the chosen time step and selected-time flag to the
                    ' lookup, so the status follows the output step for transient runs.
                    GetPipeIndexOrValueFromOutFile(Index, I, InputType, TimeStep, USESELECTEDTIME, WhichOneIsPipeNumber, TSector)
                    If WhichOneIsPipeNumber > 0 Then
                        Status = PipeObj(WhichOneIsPipeNumber).ModelStatus
                    Else
                        ' A row with no pipe takes its status from GetSpecCondAndStatus for that
                        ' row and time step instead of showing the not-available text.
                        Status = GetSpecCondAndStatus(ComponentData.objtypesEnum.objtypePipe, I, 143, TimeStep)
                    End If
                    ' English keys are set first; they serve both as the English text and as
                    ' lookup keys for translation below. Any status not listed falls to the
                    ' Unavilable key.
                    Select Case Status
                        Case OBJECTSTATUS.statNORMAL '"N"
                            TempText = "Normal"
                        Case OBJECTSTATUS.statUSERCLOSED '"C"
                            TempText = "Closed By User"
                        Case OBJECTSTATUS.statCLOSEDVALVE, OBJECTSTATUS.statCLOSEDPUMP '"CV", "CP"
                            TempText = "Closed By"
                        Case OBJECTSTATUS.statFAILEDCLOSED '"X"
                            TempText = "Failed Closed"
                        Case OBJECTSTATUS.statFAILEDOPEN '"Y"
                            TempText = "Failed Open"
                        Case OBJECTSTATUS.statINDETERMINENT '"I"
                            TempText = "Indeterminent"
                        Case Else
                            TempText = "Unavilable"
                    End Select
                    ' With a non-zero output language the key is translated. Closed-by-valve and
                    ' closed-by-pump statuses instead build "Closed By" plus FirstClsBy of the
                    ' pipe's closing object, or plus "Another Object" when no pipe was resolved.
                    If LanguageObj.OutputLanguage > 0 Then
                        If Status = OBJECTSTATUS.statCLOSEDPUMP Or Status = OBJECTSTATUS.statCLOSEDVALVE Then
                            If WhichOneIsPipeNumber > 0 Then
                                TempText = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Closed By") & " " & FirstClsBy(PipeObj(WhichOneIsPipeNumber).PipeClosedBy)
                            Else
                                TempText = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Closed By") & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Another Object")
                            End If
                        Else
                            TempText = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, TempText)
                        End If
                    Else
                        ' English output keeps the key text and, for closed-by statuses, only
                        ' appends the closing object, giving "Closed By " followed by FirstClsBy's
                        ' result.
                        If Status = OBJECTSTATUS.statCLOSEDPUMP Or Status = OBJECTSTATUS.statCLOSEDVALVE Then
                            If WhichOneIsPipeNumber > 0 Then
                                TempText = TempText & " " & FirstClsBy(PipeObj(WhichOneIsPipeNumber).PipeClosedBy)
                            Else
                                TempText = TempText & " Another Object"
                            End If
                        End If
                    End If
                    TempStrArray(I) = TempText
                Next I

            Case 169  'Pipe Size, all termination
                ' Unlike cases 112 and 113, this does not check IsAutomatedSizingUsedAny. Outside
                ' a multi-scenario display, or for DataType 2, it shows the input Size and leaves
                ' unresolved rows unchanged.
                If ComponentData.OutputData.MultiScenDisplay = 0 Or DataType = 2 Then  'Not doing a multi scenario display
                    For I = AllButCurStart To AllButCurEnd
                        GetPipeIndexOrValueFromOutFile(Index, I, InputType, 0, False, WhichOneIsPipeNumber, TSector)
                        If WhichOneIsPipeNumber > 0 Then
                            TempStrArray(I) = PipeObj(WhichOneIsPipeNumber).Size
                        End If
                    Next I
                Else  'We ARE doing a multi scenario display - user selected 'material - type' sized report
                    NumItemsToUse = MSOptPipeOutput.NumItems      'Updated from partial scens OR from call to GetOptTermValuesAll
                    If NumItemsToUse = 0 Then
                        Exit Sub
                    End If
                    Dim TempTags(NumItemsToUse) As Integer
                    For I = 1 To NumItemsToUse
                        TempTags(I) = MSOptPipeOutput(I)
                    Next
                    If Index > 0 Then
                        UseCurScenOnly = False
                        IPtr = PipeObj(Index).Number
                        ScenNum = ComponentData.ScenarioMgr.CurrentNumber
                        ActiveStart = MSOptPipeOutput.GetRowFromTag(IPtr, ScenNum)
                    ElseIf Index = -1 Then 'All pipes
                        UseCurScenOnly = True
                        ActiveStart = -1
                    Else
                        UseCurScenOnly = False
                        ActiveStart = -1
                    End If
                    Dim TempStrA(NumItemsToUse) As String
                    ' Code 17 gives the size at every termination; each output row is then mapped
                    ' to its optimized row as in case 112.
                    GetPipeOptInputVars(NumItemsToUse, TempTags, TempStrA, 17, ActiveStart, UseCurScenOnly) 'pipesize every term
                    NumStartRows = AllButCurStart
                    For I = NumStartRows To AllButCurEnd
                        If Index > 0 Then
                        ElseIf Index = -1 Then
                            IPtr = MSPipeOutput.ObjTag(I)              'Need pipe pointer for this row
                            ScenNum = MSPipeOutput.ScenIndex(I)
                        Else
                            IPtr = PipeObj(I).Number
                            ScenNum = ComponentData.ScenarioMgr.CurrentNumber
                        End If
                        ActiveEnd = MSOptPipeOutput.GetRowFromTag(IPtr, ScenNum)   'Need row for optimized table
                        If ActiveEnd > 0 Then
                            TempStrArray(I) = TempStrA(ActiveEnd)
                        Else
                            TempStrArray(I) = GetSpecialOutputTextNA()
                        End If
                    Next I
                End If

            Case 170  'Pipe Constraint material type, all termination
                ' Same flow as case 169, but with the input MaterialType and code 18 for the
                ' multi-scenario lookup.
                If ComponentData.OutputData.MultiScenDisplay = 0 Or DataType = 2 Then  'Not doing a multi scenario display
                    For I = AllButCurStart To AllButCurEnd
                        GetPipeIndexOrValueFromOutFile(Index, I, InputType, 0, False, WhichOneIsPipeNumber, TSector)
                        If WhichOneIsPipeNumber > 0 Then
                            TempStrArray(I) = PipeObj(WhichOneIsPipeNumber).MaterialType
                        End If
                    Next I
                Else  'We ARE doing a multi scenario display - user selected 'material - type' sized report
                    NumItemsToUse = MSOptPipeOutput.NumItems      'Updated from partial scens OR from call to GetOptTermValuesAll
                    If NumItemsToUse = 0 Then
                        Exit Sub
                    End If
                    Dim TempTags(NumItemsToUse) As Integer
                    For I = 1 To NumItemsToUse
                        TempTags(I) = MSOptPipeOutput(I)
                    Next
                    If Index > 0 Then
                        UseCurScenOnly = False
                        IPtr = PipeObj(Index).Number
                        ScenNum = ComponentData.ScenarioMgr.CurrentNumber
                        ActiveStart = MSOptPipeOutput.GetRowFromTag(IPtr, ScenNum)
                    ElseIf Index = -1 Then 'All pipes
                        UseCurScenOnly = True
                        ActiveStart = -1
                    Else
                        UseCurScenOnly = False
                        ActiveStart = -1
                    End If
                    Dim TempStrA(NumItemsToUse) As String
                    GetPipeOptInputVars(NumItemsToUse, TempTags, TempStrA, 18, ActiveStart, UseCurScenOnly) 'pipematerialtype every term
                    NumStartRows = AllButCurStart
                    For I = NumStartRows To AllButCurEnd
                        If Index > 0 Then
                        ElseIf Index = -1 Then
                            IPtr = MSPipeOutput.ObjTag(I)              'Need pipe pointer for this row
                            ScenNum = MSPipeOutput.ScenIndex(I)
                        Else
                            IPtr = PipeObj(I).Number
                            ScenNum = ComponentData.ScenarioMgr.CurrentNumber
                        End If
                        ActiveEnd = MSOptPipeOutput.GetRowFromTag(IPtr, ScenNum)   'Need row for optimized table
                        If ActiveEnd > 0 Then
                            TempStrArray(I) = TempStrA(ActiveEnd)
                        Else
                            TempStrArray(I) = GetSpecialOutputTextNA()
                        End If
                    Next I
                End If

            Case 176 'Laminar Correction Applied Flag
                For I = AllButCurStart To AllButCurEnd
                    GetPipeIndexOrValueFromOutFile(Index, I, InputType, 0, False, WhichOneIsPipeNumber, TSector)
                    If WhichOneIsPipeNumber > 0 Then
                        ' Shows a translated Yes or No from the pipe's laminar or non-Newtonian
                        ' correction flag.
                        If PipeObj(WhichOneIsPipeNumber).LaminarOrNonNewtonianCorrectionWasApplied Then
                            TempStrArray(I) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Yes")
                        Else
                            TempStrArray(I) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "No")
                        End If
                    Else
                        TempStrArray(I) = GetSpecialOutputTextNA()
                    End If
                Next I

        End Select 'Input type

    End Sub 'GetPipeInputVars
#End Region

End Module
