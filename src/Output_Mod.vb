' Supports the results display: it maps output parameter IDs to their display positions and units
' in the per-object-type tables, finds output file names that no scenario already uses, and snaps
' a time to a stored time step. It also clears, builds and refreshes the output window and the
' windows built from the results, remembers the tab pages shown, and runs export, print, the NFPA
' table and the time label. The display orders in ComponentData.OutputData, each with its count of
' used slots (NumXxxParamsUsed), are read by the lookup functions and filled by SetUpOutput.
' SetUpOutput should run first: it builds the parameter tables, fills any empty display orders,
' marks the shown parameters and creates FORMOutput. With Option Compare Text, every "=" and "<>"
' string comparison here ignores case, though List.Contains does not.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.IO

Partial Module Output_Mod

#Region "Public Functions for getting output order/unit information"

#Region "Public Functions related to warning or event array/values"
    ''' <summary>
    ''' Turns a warning level into its display label. Values outside the eight named levels, such as
    ''' a number cast straight to the enum, fall through to the Case Else text, so callers always
    ''' get a non-empty string.
    ''' </summary>
    Friend Function GetWarningLevelText(WarningLevel As warninglevelEnum) As String

        Select Case WarningLevel
            Case warninglevelEnum.warninglevelNone
                GetWarningLevelText = "None"
            Case warninglevelEnum.warninglevelInfo
                GetWarningLevelText = "Information"
            Case warninglevelEnum.warninglevelCaution
                GetWarningLevelText = "Caution"
            Case warninglevelEnum.warninglevelRecommendation
                GetWarningLevelText = "Recommendation"
            Case warninglevelEnum.warninglevelWarning
                GetWarningLevelText = "Warning"
            Case warninglevelEnum.warninglevelCritical
                GetWarningLevelText = "Critical"
            Case warninglevelEnum.warninglevelError
                GetWarningLevelText = "Error"
            Case warninglevelEnum.warninglevelDesignAlert
                GetWarningLevelText = "Design Alert"
            Case Else
                GetWarningLevelText = "Unknown Warning Level"
        End Select

    End Function
#End Region

    ''' <summary>
    ''' Clears the Selected flag on every parameter of one object type's output parameter table. The
    ''' tables are 1-based, so slot 0 is left alone, and each loop bound is the fixed size written
    ''' in the case. ObjType is passed ByRef but only read.
    ''' </summary>
    Friend Sub ClearOutParamSelected(ByRef ObjType As ComponentData.objtypesEnum)
        Dim Idx As Integer
        Select Case ObjType
            Case ComponentData.objtypesEnum.objtypePipe
                ' Pipe and pipe transient tables share the bound 196; the paired summary and
                ' transient tables below also share their bounds.
                For Idx = 1 To 196
                    ComponentData.PipeOutputParams(Idx).Selected = False
                Next Idx
            Case ComponentData.objtypesEnum.objtypePipeTransient
                For Idx = 1 To 196
                    ComponentData.PipeTransOutputParams(Idx).Selected = False
                Next Idx
            Case ComponentData.objtypesEnum.objtypePipeHTOutput
                For Idx = 1 To 30
                    ComponentData.PipeHTOutputParams(Idx).Selected = False
                Next Idx
            Case ComponentData.objtypesEnum.objtypePipeOptOutput
                For Idx = 1 To 19
                    ComponentData.PipeOptOutputParams(Idx).Selected = False
                Next Idx
            Case ComponentData.objtypesEnum.objtypeJct
                For Idx = 1 To 69
                    ComponentData.JctOutputParams(Idx).Selected = False
                Next Idx
            Case ComponentData.objtypesEnum.objtypeJctTransient
                For Idx = 1 To 69
                    ComponentData.JctTransOutputParams(Idx).Selected = False
                Next Idx
            Case ComponentData.objtypesEnum.objtypePumpSummary
                For Idx = 1 To 55
                    ComponentData.PumpSumOutputParams(Idx).Selected = False
                Next Idx
            Case ComponentData.objtypesEnum.objtypePumpTransient
                For Idx = 1 To 55
                    ComponentData.PumpTransSumOutputParams(Idx).Selected = False
                Next Idx
            Case ComponentData.objtypesEnum.objtypeValveSummary
                For Idx = 1 To 26
                    ComponentData.ValveSumOutputParams(Idx).Selected = False
                Next Idx
            Case ComponentData.objtypesEnum.objtypeValveTransient
                For Idx = 1 To 26
                    ComponentData.ValveTransSumOutputParams(Idx).Selected = False
                Next Idx
            Case ComponentData.objtypesEnum.objtypeHexSummary
                For Idx = 1 To 22
                    ComponentData.HexSumOutputParams(Idx).Selected = False
                Next Idx
            Case ComponentData.objtypesEnum.objtypeHexTransient
                For Idx = 1 To 22
                    ComponentData.HexTransSumOutputParams(Idx).Selected = False
                Next Idx
            Case ComponentData.objtypesEnum.objtypeTankSummary
                For Idx = 1 To 16
                    ComponentData.TankSumOutputParams(Idx).Selected = False
                Next Idx
            Case ComponentData.objtypesEnum.objtypeTankTransient
                For Idx = 1 To 16
                    ComponentData.TankTransSumOutputParams(Idx).Selected = False
                Next Idx
            Case ComponentData.objtypesEnum.objtypeSlurryOutput
                For Idx = 1 To 56
                    ComponentData.SlurryOutputParams(Idx).Selected = False
                Next Idx
            Case ComponentData.objtypesEnum.objtypeSlurryTransient
                For Idx = 1 To 56
                    ComponentData.SlurryTransOutputParams(Idx).Selected = False
                Next Idx
            Case ComponentData.objtypesEnum.objtypeForceSet
                For Idx = 1 To 16
                    ComponentData.ForceSumOutputParams(Idx).Selected = False
                Next Idx
            ' Cost report, pipe internal, annotation and any other type without a table here only
            ' write a log entry; no flag is changed.
            Case Else
                WriteLog()
        End Select

    End Sub
    ''' <summary>
    ''' Finds the 1-based display slot whose GridColumn equals CheckColumn, scanning slots 1 to
    ''' NumParamsUsed in order and returning the first match. It returns 0 when nothing matches or
    ''' when NumParamsUsed is 0 or less. Example: slots 1..3 with GridColumn 2, 5, 5 and CheckColumn
    ''' 5 give 2. It is the column-to-slot counterpart of GetOutputParameterOrder, which searches by
    ''' ParamID.
    ''' </summary>
    Friend Function GetDisplayIndexFromColumn(ByRef NumParamsUsed As Integer, ByRef LocalDisplay() As ComponentData.OutputDisplayStruct, ByRef CheckColumn As Integer) As Integer

        Dim DisplayIndex As Integer
        ' When EXE_Mode is set, a failing statement, such as reading a slot past the array's end,
        ' is skipped and the loop moves on, so the call returns 0 or an earlier match instead of
        ' raising.
        If EXE_Mode Then On Error Resume Next

        ' 0 means "not found"; slot 0 is never a real display position.
        GetDisplayIndexFromColumn = 0

        For DisplayIndex = 1 To NumParamsUsed
            If LocalDisplay(DisplayIndex).GridColumn = CheckColumn Then
                GetDisplayIndexFromColumn = DisplayIndex
                Exit For
            End If
        Next DisplayIndex


    End Function

    ''' <summary>
    ''' Converts a time in seconds into a whole time-step count from the run's start time. With
    ''' Frequency above 1 the count is snapped to a multiple of Frequency, the steps at which output
    ''' is kept according to the time label tip. GetActualSimulationTime skips the snapping. The
    ''' result is clamped to TotalTimeSteps and to 0 from below.
    ''' </summary>
    Friend Function GetNearestTimeStep(ByRef Time As Single, Optional ByRef GetActualSimulationTime As Boolean = False) As Integer

        Dim LeastDecimalTimeSteps As Integer, LeastWholeTimeSteps As Integer
        If ComponentData.TransientControl.TimeStepSeconds = 0 Then
            'In this condition, return a value of 0 for GetNearestTimeStep so that
            'calculations for later steady states don't encounter an Overflow exception
            GetNearestTimeStep = 0
        Else

            ' The Frequency 1 case and the actual-time request share one path: every step counts,
            ' so only the TotalTimeSteps cap applies.
            If ComponentData.TransientControl.Frequency = 1 Or GetActualSimulationTime = True Then
                LeastDecimalTimeSteps = NearLong((Time - ComponentData.TransientControl.StartTimeSeconds) / ComponentData.TransientControl.TimeStepSeconds, True)
                ' Example: StartTimeSeconds 1, TimeStepSeconds 0.5 and Time 5 give (5 - 1) / 0.5 =
                ' 8; with TotalTimeSteps 6 the result is capped to 6.
                If LeastDecimalTimeSteps > ComponentData.TransientControl.TotalTimeSteps Then LeastDecimalTimeSteps = ComponentData.TransientControl.TotalTimeSteps
            Else
                LeastDecimalTimeSteps = NearLong((Time - ComponentData.TransientControl.StartTimeSeconds) / ComponentData.TransientControl.TimeStepSeconds, True)
                ' Snaps to a multiple of Frequency. Example: 8 raw steps with Frequency 4 give 8 /
                ' 4 = 2 and then 2 * 4 = 8.
                LeastWholeTimeSteps = NearLong((LeastDecimalTimeSteps / ComponentData.TransientControl.Frequency), True) * ComponentData.TransientControl.Frequency
                LeastDecimalTimeSteps = LeastWholeTimeSteps
                ' Past the end, one Frequency interval is taken off instead of capping at
                ' TotalTimeSteps, so the result stays a multiple of Frequency. Continuing the
                ' example with TotalTimeSteps 6: 8 > 6, so the result is 8 - 4 = 4.
                If LeastDecimalTimeSteps > ComponentData.TransientControl.TotalTimeSteps Then LeastDecimalTimeSteps = LeastDecimalTimeSteps - ComponentData.TransientControl.Frequency
            End If

            'Temporary fix to keep from crashing with dates past 19Jan2038
            If LeastDecimalTimeSteps < 0 Then LeastDecimalTimeSteps = 0
            ' Negative counts, from a time before StartTimeSeconds, have been raised to 0 by the
            ' line above.
            GetNearestTimeStep = LeastDecimalTimeSteps
        End If

    End Function

    ''' <summary>
    ''' Picks the first transient output file name of the form base_F&lt;n&gt;.out, n from 1 to
    ''' 10000, that no scenario already holds as its TransientOutputFileName. Example: scenarios
    ''' holding base_F1.out and base_F2.out give base_F3.out. The base is what
    ''' FileNameWithoutExtension returns for an empty argument.
    ''' </summary>
    Friend Function GetAvailableTransientOutputFilename() As String
        Dim OutputFile As String, AvailableOutputFile As String
        Dim OutputFileName As String
        Dim ExistingScenarioOutputFiles As List(Of String)
        Dim ScenarioID As Integer
        Dim FileCounter As Integer
        Dim MaxFileCounter As Integer = 10000

        ' The same base name is used by GetAvailableOutputFilename and CreateDefaultOutfileName,
        ' so all generated names share one stem.
        OutputFile = FileNameWithoutExtension("")
        ExistingScenarioOutputFiles = New List(Of String)
        ' Both the stored names and each candidate pass through ToUpperAFT, because List.Contains
        ' compares by default string equality and ignores Option Compare Text.
        For ScenarioID = 1 To ComponentData.ScenarioMgr.NumScenarios
            ExistingScenarioOutputFiles.Add(ToUpperAFT(ComponentData.ScenarioMgr.Scenario(ScenarioID).TransientOutputFileName))
        Next

        ' The For loop leaves FileCounter at 10001 when every candidate is taken; an Exit For
        ' leaves it at the matching number.
        For FileCounter = 1 To MaxFileCounter

            AvailableOutputFile = OutputFile & "_F" & ToSTR(FileCounter) & ".out"
            If Not ExistingScenarioOutputFiles.Contains(ToUpperAFT(AvailableOutputFile)) Then
                OutputFileName = AvailableOutputFile
                Exit For
            End If
        Next FileCounter
        ' When all 10000 names are in use, OutputFileName was never assigned and the function
        ' returns Nothing after logging.
        If FileCounter > MaxFileCounter Then
            'This should never happen
            WriteLog()
        End If

        ' Callers such as GetAvailableSizingDebugFileName check for Nothing as well as for an
        ' empty string.
        GetAvailableTransientOutputFilename = OutputFileName
    End Function


    ''' <summary>
    ''' Returns a file name, with Extension added after a dot, for the active scenario's output. If
    ''' the scenario already has a transient output name that belongs to this project, its stem is
    ''' reused unless another scenario's ScenarioOutputFileName equals it. Otherwise the first
    ''' base_&lt;n&gt; that no scenario uses is returned. Example: with scenarios using base_1 and
    ''' base_2 and the extension "txt", the result is base_3.txt. Extension is ByRef but only read.
    ''' </summary>
    Friend Function GetAvailableOutputFilename(ByRef Extension As String) As String
        Dim OutputFile As String, AvailableOutputFile As String
        Dim OutputFileName As String
        Dim ScenarioFound As Boolean
        Dim ScenarioID As Integer
        Dim FileCounter As Integer = 0
        Dim MaxFileCounter As Integer = 10000


        ' An empty TransientOutputFileName goes straight to the numbered search below.
        If Not (EmptyString(ComponentData.ScenarioMgr.ActiveScenario.TransientOutputFileName)) Then
            'Don't try this for steady state simulations. When we switch from a simulation that creates an out
            'file to one that doesn't, we don't want to clear the file name 
            If Not (OutputFileNameDifferentFromInput(ComponentData.ScenarioMgr.ActiveScenario.TransientOutputFileName)) Then

                ' The stem keeps any underscore suffix; only the extension is taken off. Example:
                ' a stored name of base_2.out gives base_2.
                AvailableOutputFile = FileNameWithoutExtension(ComponentData.ScenarioMgr.ActiveScenario.TransientOutputFileName)
                ScenarioFound = False
                For ScenarioID = 1 To ComponentData.ScenarioMgr.NumScenarios
                    ' ScenarioOutputFileName is compared without an extension, and under Option
                    ' Compare Text the match ignores case, so "BASE_2" and "base_2" count as the
                    ' same.
                    If AvailableOutputFile = ComponentData.ScenarioMgr.Scenario(ScenarioID).ScenarioOutputFileName Then
                        ScenarioFound = True
                        Exit For
                    End If
                Next ScenarioID
                ' A stem that is already in use falls through to the numbered search instead of
                ' being returned.
                If Not (ScenarioFound) Then
                    OutputFileName = AvailableOutputFile & "." & Extension
                    GetAvailableOutputFilename = OutputFileName
                    Exit Function
                End If

            End If
        End If

        'If the transientoutputfilename is empty or we're creating filenames for sizing alternates, 
        'then create a default file name

        OutputFile = FileNameWithoutExtension("")
        ' The loop tests base_1 upward. Because the test runs after the counter is bumped and
        ' checked, candidates up to base_10001 are tried before the loop stops.
        Do
            FileCounter = FileCounter + 1
            ' No extension is added yet, since the scenario names it is compared with are stored
            ' without one.
            AvailableOutputFile = OutputFile & "_" & ToSTR(FileCounter)
            ScenarioFound = False
            For ScenarioID = 1 To ComponentData.ScenarioMgr.NumScenarios
                ' The first scenario with the same name ends the inner scan; one clash is enough
                ' to reject the candidate.
                If AvailableOutputFile = ComponentData.ScenarioMgr.Scenario(ScenarioID).ScenarioOutputFileName Then
                    ScenarioFound = True
                    Exit For
                End If
            Next ScenarioID
            If Not (ScenarioFound) Then
                OutputFileName = AvailableOutputFile & "." & Extension
                GetAvailableOutputFilename = OutputFileName
                Exit Function
            End If

        Loop Until FileCounter > MaxFileCounter
        ' Reaching here means every candidate was taken; the function value was never set, so
        ' Nothing is returned after the log entry.
        If FileCounter > MaxFileCounter Then
            'This should never happen
            WriteLog()
        End If


    End Function

    ''' <summary>
    ''' Builds the sizing debug file name only when automated sizing is used anywhere; otherwise the
    ''' function value is never assigned and the call returns Nothing. The name is a fixed prefix,
    ''' an underscore and the next free output name with a txt extension. Example: with base_3.txt
    ''' free the result is the prefix, "_" and base_3.txt. If no output name can be found, the bare
    ''' prefix file name is returned.
    ''' </summary>
    Friend Function GetAvailableSizingDebugFileName() As String
        Dim DebugFileName As String = ""
        Dim OutputFileName As String

        ' GetAvailableOutputFilename is called with "txt", so the returned output name already
        ' ends in .txt and the debug name needs no extension of its own.
        If IsAutomatedSizingUsedAny() Then

            Dim Ext As String = "txt"
            OutputFileName = GetAvailableOutputFilename(Ext)

            DebugFileName = ""
            ' Nothing comes back when every numbered candidate is taken; both that case and an
            ' empty result use the plain default name.
            If OutputFileName Is Nothing Then
                GetAvailableSizingDebugFileName = "siz_aft.txt"
            ElseIf OutputFileName.Length > 0 Then

                'The DebugFileName includes the output file name
                DebugFileName = DebugFileName & "siz_aft" & "_" & OutputFileName
                ' DebugFileName was set to "" just above, so the result is only the prefix joined
                ' to the output name.
                GetAvailableSizingDebugFileName = DebugFileName
            Else
                GetAvailableSizingDebugFileName = "siz_aft.txt"
            End If
        End If


    End Function

    ''' <summary>
    ''' Returns the display units a given output parameter is shown in for an object type.
    ''' GetOutputParameterOrder finds the parameter's slot in that type's display order, and the
    ''' units are read from that slot. Example: pipe parameter 7 sitting in slot 3 gives
    ''' DisplayOrderPipe(3).OutputDisplayUnits.
    ''' </summary>
    Friend Function GetOutputUnitsForType(ByRef ObjType As ComponentData.objtypesEnum, ByRef CheckParamID As Integer) As String

        Dim OrderIndex As Integer

        ' "None" is kept when the parameter is not in the display order (slot 0) or the type has
        ' no case below.
        GetOutputUnitsForType = "None"
        Select Case ObjType
            Case ComponentData.objtypesEnum.objtypePipe
                ' Each case passes its own type constant instead of ObjType, so the slot found
                ' always matches the array read in that case.
                OrderIndex = GetOutputParameterOrder(ComponentData.objtypesEnum.objtypePipe, CheckParamID)
                If OrderIndex > 0 Then
                    GetOutputUnitsForType = ComponentData.OutputData.DisplayOrderPipe(OrderIndex).OutputDisplayUnits
                End If

            Case ComponentData.objtypesEnum.objtypePipeTransient
                OrderIndex = GetOutputParameterOrder(ComponentData.objtypesEnum.objtypePipeTransient, CheckParamID)
                If OrderIndex > 0 Then
                    GetOutputUnitsForType = ComponentData.OutputData.DisplayOrderPipeTrans(OrderIndex).OutputDisplayUnits
                End If

            Case ComponentData.objtypesEnum.objtypeJct
                OrderIndex = GetOutputParameterOrder(ComponentData.objtypesEnum.objtypeJct, CheckParamID)
                If OrderIndex > 0 Then
                    GetOutputUnitsForType = ComponentData.OutputData.DisplayOrderJct(OrderIndex).OutputDisplayUnits
                End If

            Case ComponentData.objtypesEnum.objtypeJctTransient
                OrderIndex = GetOutputParameterOrder(ComponentData.objtypesEnum.objtypeJctTransient, CheckParamID)
                If OrderIndex > 0 Then
                    GetOutputUnitsForType = ComponentData.OutputData.DisplayOrderJctTrans(OrderIndex).OutputDisplayUnits
                End If

            Case ComponentData.objtypesEnum.objtypePumpSummary
                OrderIndex = GetOutputParameterOrder(ComponentData.objtypesEnum.objtypePumpSummary, CheckParamID)
                If OrderIndex > 0 Then
                    GetOutputUnitsForType = ComponentData.OutputData.DisplayOrderPumpSum(OrderIndex).OutputDisplayUnits
                End If

            Case ComponentData.objtypesEnum.objtypePumpTransient
                OrderIndex = GetOutputParameterOrder(ComponentData.objtypesEnum.objtypePumpTransient, CheckParamID)
                If OrderIndex > 0 Then
                    GetOutputUnitsForType = ComponentData.OutputData.DisplayOrderPumpTrans(OrderIndex).OutputDisplayUnits
                End If

            Case ComponentData.objtypesEnum.objtypeValveSummary
                OrderIndex = GetOutputParameterOrder(ComponentData.objtypesEnum.objtypeValveSummary, CheckParamID)
                If OrderIndex > 0 Then
                    GetOutputUnitsForType = ComponentData.OutputData.DisplayOrderValveSum(OrderIndex).OutputDisplayUnits
                End If

            Case ComponentData.objtypesEnum.objtypeValveTransient
                OrderIndex = GetOutputParameterOrder(ComponentData.objtypesEnum.objtypeValveTransient, CheckParamID)
                If OrderIndex > 0 Then
                    GetOutputUnitsForType = ComponentData.OutputData.DisplayOrderValveTrans(OrderIndex).OutputDisplayUnits
                End If

            Case ComponentData.objtypesEnum.objtypeHexSummary
                OrderIndex = GetOutputParameterOrder(ComponentData.objtypesEnum.objtypeHexSummary, CheckParamID)
                If OrderIndex > 0 Then
                    GetOutputUnitsForType = ComponentData.OutputData.DisplayOrderHexSum(OrderIndex).OutputDisplayUnits
                End If

            Case ComponentData.objtypesEnum.objtypeHexTransient
                OrderIndex = GetOutputParameterOrder(ComponentData.objtypesEnum.objtypeHexTransient, CheckParamID)
                If OrderIndex > 0 Then
                    GetOutputUnitsForType = ComponentData.OutputData.DisplayOrderHexTrans(OrderIndex).OutputDisplayUnits
                End If

            Case ComponentData.objtypesEnum.objtypeTankSummary
                OrderIndex = GetOutputParameterOrder(ComponentData.objtypesEnum.objtypeTankSummary, CheckParamID)
                If OrderIndex > 0 Then
                    GetOutputUnitsForType = ComponentData.OutputData.DisplayOrderTankSum(OrderIndex).OutputDisplayUnits
                End If

            Case ComponentData.objtypesEnum.objtypeTankTransient
                OrderIndex = GetOutputParameterOrder(ComponentData.objtypesEnum.objtypeTankTransient, CheckParamID)
                If OrderIndex > 0 Then
                    GetOutputUnitsForType = ComponentData.OutputData.DisplayOrderTankTrans(OrderIndex).OutputDisplayUnits
                End If

            Case ComponentData.objtypesEnum.objtypePipeOptOutput
                OrderIndex = GetOutputParameterOrder(ComponentData.objtypesEnum.objtypePipeOptOutput, CheckParamID)
                If OrderIndex > 0 Then
                    GetOutputUnitsForType = ComponentData.OutputData.DisplayOrderPipeOpt(OrderIndex).OutputDisplayUnits
                End If

            Case ComponentData.objtypesEnum.objtypePipeHTOutput
                OrderIndex = GetOutputParameterOrder(ComponentData.objtypesEnum.objtypePipeHTOutput, CheckParamID)
                If OrderIndex > 0 Then
                    GetOutputUnitsForType = ComponentData.OutputData.DisplayOrderPipeHT(OrderIndex).OutputDisplayUnits
                End If

            Case ComponentData.objtypesEnum.objtypeCostReport
                OrderIndex = GetOutputParameterOrder(ComponentData.objtypesEnum.objtypeCostReport, CheckParamID)
                If OrderIndex > 0 Then
                    GetOutputUnitsForType = ComponentData.OutputData.DisplayOrderCostReport(OrderIndex).OutputDisplayUnits
                End If

            Case ComponentData.objtypesEnum.objtypePipeInternal
                OrderIndex = GetOutputParameterOrder(ComponentData.objtypesEnum.objtypePipeInternal, CheckParamID)
                If OrderIndex > 0 Then
                    GetOutputUnitsForType = ComponentData.OutputData.DisplayOrderPipeInternal(OrderIndex).OutputDisplayUnits
                End If

            Case ComponentData.objtypesEnum.objtypeForceSet
                OrderIndex = GetOutputParameterOrder(ComponentData.objtypesEnum.objtypeForceSet, CheckParamID)
                If OrderIndex > 0 Then
                    GetOutputUnitsForType = ComponentData.OutputData.DisplayOrderForceSum(OrderIndex).OutputDisplayUnits
                End If

            Case ComponentData.objtypesEnum.objtypeSlurryOutput
                OrderIndex = GetOutputParameterOrder(ComponentData.objtypesEnum.objtypeSlurryOutput, CheckParamID)
                If OrderIndex > 0 Then GetOutputUnitsForType = ComponentData.OutputData.DisplayOrderSlurry(OrderIndex).OutputDisplayUnits

            Case ComponentData.objtypesEnum.objtypeSlurryTransient
                OrderIndex = GetOutputParameterOrder(ComponentData.objtypesEnum.objtypeSlurryTransient, CheckParamID)
                If OrderIndex > 0 Then GetOutputUnitsForType = ComponentData.OutputData.DisplayOrderSlurryTrans(OrderIndex).OutputDisplayUnits

            ' Types that GetOutputParameterOrder accepts but that have no units table here, such
            ' as annotation or summary tables, also take this path and are logged.
            Case Else
                WriteLog()
        End Select

    End Function

    ''' <summary>
    ''' Returns the 1-based display slot of CheckParamID in one object type's display order, or 0
    ''' when it is not shown. Each case scans slots 1 to that type's NumXxxParamsUsed and stops at
    ''' the first match, so a duplicated ID reports its first slot. GetOutputUnitsForType relies on
    ''' the slot to read units.
    ''' </summary>
    Friend Function GetOutputParameterOrder(ByRef ObjType As ComponentData.objtypesEnum, ByRef CheckParamID As Integer) As Integer


        Dim DisplayIndex As Integer
        ' In EXE_Mode a failing statement, such as a slot past the array's end, is skipped and the
        ' scan continues, so errors return 0 or an earlier match instead of raising.
        If EXE_Mode Then On Error Resume Next

        ' 0 is the "not shown" answer for unmatched IDs and for types with no case, since there is
        ' no Case Else.
        GetOutputParameterOrder = 0

        With ComponentData.OutputData
            Select Case ObjType
                Case ComponentData.objtypesEnum.objtypePipe
                    ' Only used slots are searched; entries above NumPipeParamsUsed are ignored
                    ' even when they still hold an ID.
                    For DisplayIndex = 1 To .NumPipeParamsUsed
                        If .DisplayOrderPipe(DisplayIndex).ParamID = CheckParamID Then
                            GetOutputParameterOrder = DisplayIndex
                            Exit For
                        End If
                    Next DisplayIndex


                Case ComponentData.objtypesEnum.objtypePipeTransient
                    For DisplayIndex = 1 To .NumPipeTransParamsUsed
                        If .DisplayOrderPipeTrans(DisplayIndex).ParamID = CheckParamID Then
                            GetOutputParameterOrder = DisplayIndex
                            Exit For
                        End If
                    Next DisplayIndex


                Case ComponentData.objtypesEnum.objtypeJct
                    For DisplayIndex = 1 To .NumJctParamsUsed
                        If .DisplayOrderJct(DisplayIndex).ParamID = CheckParamID Then
                            GetOutputParameterOrder = DisplayIndex
                            Exit For
                        End If
                    Next DisplayIndex


                Case ComponentData.objtypesEnum.objtypeJctTransient
                    For DisplayIndex = 1 To .NumJctTransParamsUsed
                        If .DisplayOrderJctTrans(DisplayIndex).ParamID = CheckParamID Then
                            GetOutputParameterOrder = DisplayIndex
                            Exit For
                        End If
                    Next DisplayIndex


                Case ComponentData.objtypesEnum.objtypePumpSummary
                    For DisplayIndex = 1 To .NumPumpSumParamsUsed
                        If .DisplayOrderPumpSum(DisplayIndex).ParamID = CheckParamID Then
                            GetOutputParameterOrder = DisplayIndex
                            Exit For
                        End If
                    Next DisplayIndex


                Case ComponentData.objtypesEnum.objtypePumpTransient
                    For DisplayIndex = 1 To .NumPumpTransSumParamsUsed
                        If .DisplayOrderPumpTrans(DisplayIndex).ParamID = CheckParamID Then
                            GetOutputParameterOrder = DisplayIndex
                            Exit For
                        End If
                    Next DisplayIndex


                Case ComponentData.objtypesEnum.objtypeValveSummary
                    For DisplayIndex = 1 To .NumValveSumParamsUsed
                        If .DisplayOrderValveSum(DisplayIndex).ParamID = CheckParamID Then
                            GetOutputParameterOrder = DisplayIndex
                            Exit For
                        End If
                    Next DisplayIndex


                Case ComponentData.objtypesEnum.objtypeValveTransient
                    For DisplayIndex = 1 To .NumValveTransSumParamsUsed
                        If .DisplayOrderValveTrans(DisplayIndex).ParamID = CheckParamID Then
                            GetOutputParameterOrder = DisplayIndex
                            Exit For
                        End If
                    Next DisplayIndex


                Case ComponentData.objtypesEnum.objtypeHexSummary
                    For DisplayIndex = 1 To .NumHexSumParamsUsed
                        If .DisplayOrderHexSum(DisplayIndex).ParamID = CheckParamID Then
                            GetOutputParameterOrder = DisplayIndex
                            Exit For
                        End If
                    Next DisplayIndex


                Case ComponentData.objtypesEnum.objtypeHexTransient
                    For DisplayIndex = 1 To .NumHexTransSumParamsUsed
                        If .DisplayOrderHexTrans(DisplayIndex).ParamID = CheckParamID Then
                            GetOutputParameterOrder = DisplayIndex
                            Exit For
                        End If
                    Next DisplayIndex


                Case ComponentData.objtypesEnum.objtypeTankSummary
                    For DisplayIndex = 1 To .NumTankSumParamsUsed
                        If .DisplayOrderTankSum(DisplayIndex).ParamID = CheckParamID Then
                            GetOutputParameterOrder = DisplayIndex
                            Exit For
                        End If
                    Next DisplayIndex


                Case ComponentData.objtypesEnum.objtypeTankTransient
                    For DisplayIndex = 1 To .NumTankTransSumParamsUsed
                        If .DisplayOrderTankTrans(DisplayIndex).ParamID = CheckParamID Then
                            GetOutputParameterOrder = DisplayIndex
                            Exit For
                        End If
                    Next DisplayIndex


                Case ComponentData.objtypesEnum.objtypePipeOptOutput
                    For DisplayIndex = 1 To .NumPipeOptParamsUsed
                        If .DisplayOrderPipeOpt(DisplayIndex).ParamID = CheckParamID Then
                            GetOutputParameterOrder = DisplayIndex
                            Exit For
                        End If
                    Next DisplayIndex


                Case ComponentData.objtypesEnum.objtypePipeHTOutput
                    For DisplayIndex = 1 To .NumPipeHTParamsUsed
                        If .DisplayOrderPipeHT(DisplayIndex).ParamID = CheckParamID Then
                            GetOutputParameterOrder = DisplayIndex
                            Exit For
                        End If
                    Next DisplayIndex


                Case ComponentData.objtypesEnum.objtypeCostReport
                    For DisplayIndex = 1 To .NumCostReportParamsUsed
                        If .DisplayOrderCostReport(DisplayIndex).ParamID = CheckParamID Then
                            GetOutputParameterOrder = DisplayIndex
                            Exit For
                        End If
                    Next DisplayIndex

                Case ComponentData.objtypesEnum.objtypeSlurryOutput
                    For DisplayIndex = 1 To .NumSlurryParamsUsed
                        If .DisplayOrderSlurry(DisplayIndex).ParamID = CheckParamID Then
                            GetOutputParameterOrder = DisplayIndex
                            Exit For
                        End If
                    Next
                Case ComponentData.objtypesEnum.objtypeSlurryTransient
                    For DisplayIndex = 1 To .NumSlurryTransParamsUsed
                        If .DisplayOrderSlurryTrans(DisplayIndex).ParamID = CheckParamID Then
                            GetOutputParameterOrder = DisplayIndex
                            Exit For
                        End If
                    Next


                Case ComponentData.objtypesEnum.objtypePipeInternal
                    For DisplayIndex = 1 To .NumPipeInternalParamsUsed
                        If .DisplayOrderPipeInternal(DisplayIndex).ParamID = CheckParamID Then
                            GetOutputParameterOrder = DisplayIndex
                            Exit For
                        End If
                    Next DisplayIndex

                Case ComponentData.objtypesEnum.objtypeForceSet
                    For DisplayIndex = 1 To .NumForceSumParamsUsed
                        If .DisplayOrderForceSum(DisplayIndex).ParamID = CheckParamID Then
                            GetOutputParameterOrder = DisplayIndex
                            Exit For
                        End If
                    Next DisplayIndex

                ' Annotation, summary tables and range sets have no display order, so the result
                ' stays 0 for them.
                Case ComponentData.objtypesEnum.objtypePipeJctAnnotation
                    'Do nothing

                Case ComponentData.objtypesEnum.objtypeSummaryTables


                Case ComponentData.objtypesEnum.objtypePipeRangeSet
                    'Do nothing
            End Select
        End With

    End Function
#End Region

    ''' <summary>
    ''' True when the output file name, without its extension and its last underscore suffix,
    ''' differs from the project's base name. Option Compare Text makes the comparison ignore case.
    ''' Example: project base "Model" and "model_3.out" give "model", which equals "Model", so the
    ''' result is False; "Other_1.out" gives True. GetAvailableOutputFilename uses it to decide
    ''' whether a scenario's stored transient name belongs to this project.
    ''' </summary>
    Friend Function OutputFileNameDifferentFromInput(ByRef LocalOutFileName As String) As Boolean

        Dim BaseFileName As String
        Dim BaseOutfileName As String
        BaseFileName = FileNameWithoutExtension("")
        ' WithoutStub True strips both the extension and the text from the last underscore on.
        BaseOutfileName = OutputFileNameWithoutExtension(LocalOutFileName, True)
        ' Under Option Compare Text this "<>" ignores case.
        If BaseFileName <> BaseOutfileName Then
            OutputFileNameDifferentFromInput = True
        Else
            OutputFileNameDifferentFromInput = False
        End If

    End Function


    ''' <summary>
    ''' Removes the extension, meaning the text from the last "." on, and with WithoutStub also the
    ''' text from the last "_" on. Example: "Run_Alt2.out" gives "Run_Alt2", or "Run" with
    ''' WithoutStub. An empty name returns "" and a name with no dot or underscore comes back
    ''' unchanged. FileName is ByRef but only read; the work is done on the copy in strx.
    ''' </summary>
    Friend Function OutputFileNameWithoutExtension(ByRef FileName As String, Optional ByRef WithoutStub As Boolean = False) As String
        Dim strx As String
        Dim LastDot As Integer
        Dim LastUnderscore As Integer
        Dim i As Integer

        strx = FileName

        ' -1 marks "no dot found", since 0 is a valid position for a leading dot.
        LastDot = -1
        For i = strx.Length - 1 To 0 Step -1
            If strx.Substring(i, 1) = "." Then
                LastDot = i
                Exit For
            End If
        Next i
        ' A leading dot, such as ".out", leaves an empty string.
        If LastDot >= 0 Then
            strx = strx.Substring(0, LastDot)
        End If
        ' The underscore search runs on the name with the extension already removed, so an
        ' underscore inside the extension is never reached.
        If WithoutStub = False Then
            OutputFileNameWithoutExtension = strx
        Else
            'This strips the alternate identifier from a filename
            'Example "Outputz_Alt1.ext" becomes "Outputz"
            LastUnderscore = -1
            ' Only the last underscore counts: "A_B_C" becomes "A_B".
            For i = strx.Length - 1 To 0 Step -1
                If strx.Substring(i, 1) = "_" Then
                    LastUnderscore = i
                    Exit For
                End If
            Next i
            If LastUnderscore >= 0 Then
                strx = strx.Substring(0, LastUnderscore)
            End If
            OutputFileNameWithoutExtension = strx
        End If
    End Function

#Region "Other Output-related functions"
    ''' <summary>
    ''' Builds a default output file name with the given extension, but only when OutputFilePathName
    ''' is empty or Err.Number is above 0; otherwise the function value is never set and Nothing is
    ''' returned. Outside batch mode it replaces the extension of ProjectPathName. In batch mode it
    ''' asks GetAvailableOutputFilename for the next free numbered name. EXT is ByRef but only read.
    ''' </summary>
    Friend Function CreateDefaultOutfileName(Optional ByRef EXT As String = "dat") As String


        'Provides the default .out, .eyb or .brk filename for the current .Prj file name
        'If called from the Output Parameters form, it assumes the .out file is being created
        'If called from the Bursting Parameters form, it assumes the .brk file is being created
        'If called from the Sizing parameters form, it assumes the .eyb file is beign created

        'Return Default if Error occurs or if we don't have an OutFileName or 
        'OutputFilePathName

        Dim ub As Integer

        ' Err.Number reflects the legacy error state left by an earlier failing statement; a
        ' positive value also takes the default path. Or, not OrElse, evaluates both tests.
        If String.IsNullOrEmpty(OutputFilePathName) Or Err.Number > 0 Then

            If Not BatchMode Then
                ub = ProjectPathName.Length
                ' ub counts down as a 1-based position until the character at ub is "." or ub
                ' reaches 1. Example: for "C:\m\Pump.prj" (length 13), ub stops at 10, where index
                ' 9 is the dot.
                Do Until (ProjectPathName.Substring(ub - 1, 1) = "." Or ub = 1)
                    ub -= 1
                Loop


                ' Keeps the characters before the dot and appends the new extension. Continuing
                ' the example: Substring(0, 9) is "C:\m\Pump", giving "C:\m\Pump.dat". With no
                ' dot, ub ends at 1 and the result is only "." and EXT.
                CreateDefaultOutfileName = ProjectPathName.Substring(0, ub - 1) & "." & EXT

            Else
                ' In batch mode the name must not clash with any scenario's output, so the
                ' numbered search is used instead of the project name.
                CreateDefaultOutfileName = GetAvailableOutputFilename(EXT)
            End If


        End If

    End Function

#End Region

    ''' <summary>
    ''' Clears the results from the output window before a run or after results became invalid:
    ''' empties its general, pipe and junction tables and hides it unless LeaveWindowOpen.
    ''' With AskUser (and results shown) the user is asked first; Cancel sets Cancelled and
    ''' clears nothing. ResetOutput also marks the model as having no results and clears the
    ''' warning level; ClearDependent also clears the windows built from the results (graphs,
    ''' visual report).
    ''' </summary>
    Friend Sub ClearOutputWindows(ByVal ResetOutput As Boolean, ByVal ClearDependent As Boolean, ByVal AskUser As Boolean,
                                  ByRef Cancelled As Boolean, ByVal LeaveWindowOpen As Boolean)
        ' The question is asked only when results exist and before anything is cleared, so Cancel
        ' leaves the window and OutputData untouched.
        If AskUser AndAlso OutputData.IsThereOutput Then
            If ShowMessage("The results of the last run will be cleared. Continue?", MessageBoxButtons.OKCancel,
                           MessageBoxIcon.Question) = DialogResult.Cancel Then
                Cancelled = True
                Exit Sub
            End If
        End If
        ' Reset here because Cancelled is ByRef and may hold True from a caller's earlier use.
        Cancelled = False
        If FORMOutput IsNot Nothing AndAlso Not FORMOutput.IsDisposed Then
            ' Areas 1 to 3 are the general, pipe and junction tables named in the summary.
            For Area As Integer = 1 To 3
                FORMOutput.ClearFormOutputCtrls(Area)
            Next
            If ResetOutput Then FORMOutput.ClearWarningLevel()
            If Not LeaveWindowOpen Then FORMOutput.Hide()
        End If
        ' IsThereOutput is cleared even when the output window was never created or has been
        ' closed.
        If ResetOutput Then OutputData.IsThereOutput = False
        ' Dependent windows are cleared after the output window so they are not left showing
        ' results the output window no longer has.
        If ClearDependent Then ClearOutputDependentWindows()
    End Sub

    ''' <summary>Clears and hides the windows built from the results: the graph window and the visual report.</summary>
    Friend Sub ClearOutputDependentWindows()
        ' A closed graph window is disposed, so it is skipped; ClearVR runs in any case and makes
        ' its own check.
        If FORMGraph IsNot Nothing AndAlso Not FORMGraph.IsDisposed Then
            FORMGraph.ClearGraph()
            FORMGraph.Hide()
        End If
        ' ClearVR sets the visual report back to step 0 as well as hiding it.
        ClearVR()
    End Sub

    ''' <summary>Clears the visual report: back to time step 0 and hidden.</summary>
    Friend Sub ClearVR()
        ' Nothing to clear when the visual report was never opened or has been closed.
        If FORMVisual Is Nothing OrElse FORMVisual.IsDisposed Then Exit Sub
        FORMVisual.CurrentStep = 0
        FORMVisual.Hide()
    End Sub

    ''' <summary>Redraws the visual report when it is shown (after a run when CallFromRun).</summary>
    Friend Sub RefreshVRGraphics(ByVal CallFromRun As Boolean)
        ' A hidden report is not redrawn; its step is reset only when it is next cleared or
        ' refreshed while shown.
        If FORMVisual Is Nothing OrElse FORMVisual.IsDisposed OrElse Not FORMVisual.Visible Then Exit Sub
        ' After a new run the report starts again at step 0, since the earlier step may not exist
        ' in the new results.
        If CallFromRun Then FORMVisual.CurrentStep = 0
        FORMVisual.Refresh()
    End Sub

    ''' <summary>
    ''' The menu state the main window shows (MenuState): 0 no model, 1 a model without results,
    ''' 3 results shown. ChangeMenus sets it and redraws the main menu.
    ''' </summary>
    Friend MenuState As Integer
    ''' <summary>
    ''' The new state is stored before the redraw so that menu items reading MenuState during the
    ''' refresh see it.
    ''' </summary>
    Friend Sub ChangeMenus(ByVal NewState As Integer)
        MenuState = NewState
        ' Without a main window or menu strip only the stored state changes.
        If FORMMDI IsNot Nothing AndAlso FORMMDI.MainMenuStrip IsNot Nothing Then FORMMDI.MainMenuStrip.Refresh()
    End Sub

    ''' <summary>
    ''' Shows the results on the workspace labels of the objects of ObjType (pipes, junctions or
    ''' both) for layer LayerIndex (-1 every layer): the workspace list is rebuilt from the
    ''' current results.
    ''' </summary>
    Friend Sub LayerApplySelectedTextParameters(ByVal ObjType As ComponentData.objtypesEnum, Optional ByVal LayerIndex As Integer = 0)
        ' The whole workspace list is rebuilt whatever ObjType and LayerIndex are passed.
        If FORMWorkspace Is Nothing OrElse FORMWorkspace.IsDisposed Then Exit Sub
        FORMWorkspace.FillObjectList()
    End Sub

    ''' <summary>
    ''' Sets up the output at the program's start (the lead calls it once the main window exists,
    ''' and again after ComplexityLevel, XTSEnabled, sizing use or the language changes): builds
    ''' the output parameter tables, gives each table whose display order is empty its default
    ''' columns (the AppDefault ranks, in the preferred units), marks the parameters shown
    ''' (SetOutputParamDisplayStatus) and makes the output window when there is none.
    ''' </summary>
    Friend Sub SetUpOutput()
        ' The parameter tables must exist first: SetDefaultDisplayOrder reads their AppDefault,
        ' DisplayStatus and unit fields.
        SetUpOutputParamObjects()
        With OutputData
            ' Seventeen tables get defaults here; each call leaves a display order that already
            ' has used slots, such as one loaded from a model file, as it is.
            SetDefaultDisplayOrder(PipeOutputParams, .DisplayOrderPipe, .NumPipeParamsUsed)
            SetDefaultDisplayOrder(JctOutputParams, .DisplayOrderJct, .NumJctParamsUsed)
            SetDefaultDisplayOrder(PipeTransOutputParams, .DisplayOrderPipeTrans, .NumPipeTransParamsUsed)
            SetDefaultDisplayOrder(JctTransOutputParams, .DisplayOrderJctTrans, .NumJctTransParamsUsed)
            SetDefaultDisplayOrder(PipeOptOutputParams, .DisplayOrderPipeOpt, .NumPipeOptParamsUsed)
            SetDefaultDisplayOrder(PumpSumOutputParams, .DisplayOrderPumpSum, .NumPumpSumParamsUsed)
            SetDefaultDisplayOrder(PumpTransSumOutputParams, .DisplayOrderPumpTrans, .NumPumpTransSumParamsUsed)
            SetDefaultDisplayOrder(ValveSumOutputParams, .DisplayOrderValveSum, .NumValveSumParamsUsed)
            SetDefaultDisplayOrder(ValveTransSumOutputParams, .DisplayOrderValveTrans, .NumValveTransSumParamsUsed)
            SetDefaultDisplayOrder(HexSumOutputParams, .DisplayOrderHexSum, .NumHexSumParamsUsed)
            SetDefaultDisplayOrder(HexTransSumOutputParams, .DisplayOrderHexTrans, .NumHexTransSumParamsUsed)
            SetDefaultDisplayOrder(TankSumOutputParams, .DisplayOrderTankSum, .NumTankSumParamsUsed)
            SetDefaultDisplayOrder(TankTransSumOutputParams, .DisplayOrderTankTrans, .NumTankTransSumParamsUsed)
            SetDefaultDisplayOrder(CostReportOutputParams, .DisplayOrderCostReport, .NumCostReportParamsUsed)
            SetDefaultDisplayOrder(PipeHTOutputParams, .DisplayOrderPipeHT, .NumPipeHTParamsUsed)
            SetDefaultDisplayOrder(SlurryOutputParams, .DisplayOrderSlurry, .NumSlurryParamsUsed)
            SetDefaultDisplayOrder(SlurryTransOutputParams, .DisplayOrderSlurryTrans, .NumSlurryTransParamsUsed)
        End With
        ' Run after the defaults so the DisplayStatus marks match the filled display orders.
        SetOutputParamDisplayStatusAll()
        ' The window is created last, after the tables and display orders it reads exist.
        CreateOutputWindow()
    End Sub

    ''' <summary>
    ''' Marks in every output parameter table which parameters the display orders show
    ''' (DisplayStatus 1 or 2). Run after the display orders are loaded (model file) or changed
    ''' (Output Control).
    ''' </summary>
    Friend Sub SetOutputParamDisplayStatusAll()
        With OutputData
            ' Each call passes the table's upper bound, so the whole 1-based table is covered
            ' whatever its size; the same seventeen tables as in SetUpOutput are handled.
            SetOutputParamDisplayStatus(PipeOutputParams, PipeOutputParams.GetUpperBound(0), .DisplayOrderPipe, .NumPipeParamsUsed)
            SetOutputParamDisplayStatus(JctOutputParams, JctOutputParams.GetUpperBound(0), .DisplayOrderJct, .NumJctParamsUsed)
            SetOutputParamDisplayStatus(PipeTransOutputParams, PipeTransOutputParams.GetUpperBound(0), .DisplayOrderPipeTrans, .NumPipeTransParamsUsed)
            SetOutputParamDisplayStatus(JctTransOutputParams, JctTransOutputParams.GetUpperBound(0), .DisplayOrderJctTrans, .NumJctTransParamsUsed)
            SetOutputParamDisplayStatus(PipeOptOutputParams, PipeOptOutputParams.GetUpperBound(0), .DisplayOrderPipeOpt, .NumPipeOptParamsUsed)
            SetOutputParamDisplayStatus(PumpSumOutputParams, PumpSumOutputParams.GetUpperBound(0), .DisplayOrderPumpSum, .NumPumpSumParamsUsed)
            SetOutputParamDisplayStatus(PumpTransSumOutputParams, PumpTransSumOutputParams.GetUpperBound(0), .DisplayOrderPumpTrans, .NumPumpTransSumParamsUsed)
            SetOutputParamDisplayStatus(ValveSumOutputParams, ValveSumOutputParams.GetUpperBound(0), .DisplayOrderValveSum, .NumValveSumParamsUsed)
            SetOutputParamDisplayStatus(ValveTransSumOutputParams, ValveTransSumOutputParams.GetUpperBound(0), .DisplayOrderValveTrans, .NumValveTransSumParamsUsed)
            SetOutputParamDisplayStatus(HexSumOutputParams, HexSumOutputParams.GetUpperBound(0), .DisplayOrderHexSum, .NumHexSumParamsUsed)
            SetOutputParamDisplayStatus(HexTransSumOutputParams, HexTransSumOutputParams.GetUpperBound(0), .DisplayOrderHexTrans, .NumHexTransSumParamsUsed)
            SetOutputParamDisplayStatus(TankSumOutputParams, TankSumOutputParams.GetUpperBound(0), .DisplayOrderTankSum, .NumTankSumParamsUsed)
            SetOutputParamDisplayStatus(TankTransSumOutputParams, TankTransSumOutputParams.GetUpperBound(0), .DisplayOrderTankTrans, .NumTankTransSumParamsUsed)
            SetOutputParamDisplayStatus(CostReportOutputParams, CostReportOutputParams.GetUpperBound(0), .DisplayOrderCostReport, .NumCostReportParamsUsed)
            SetOutputParamDisplayStatus(PipeHTOutputParams, PipeHTOutputParams.GetUpperBound(0), .DisplayOrderPipeHT, .NumPipeHTParamsUsed)
            SetOutputParamDisplayStatus(SlurryOutputParams, SlurryOutputParams.GetUpperBound(0), .DisplayOrderSlurry, .NumSlurryParamsUsed)
            SetOutputParamDisplayStatus(SlurryTransOutputParams, SlurryTransOutputParams.GetUpperBound(0), .DisplayOrderSlurryTrans, .NumSlurryTransParamsUsed)
        End With
    End Sub

    ''' <summary>
    ''' When a table shows nothing yet (NumUsed 0), shows its default columns: the parameters with
    ''' an AppDefault rank and a DisplayStatus of 0 or more, in rank order, in the preferred units
    ''' of their unit type ("" for text and unitless values).
    ''' </summary>
    Private Sub SetDefaultDisplayOrder(ByVal Params() As OutputParameter, ByRef Display() As OutputDisplayStruct, ByRef NumUsed As Integer)
        ' A table that already has used slots keeps its order, so repeated SetUpOutput calls never
        ' overwrite the user's or the model file's choices.
        If NumUsed > 0 OrElse Params Is Nothing Then Exit Sub
        Dim Ranked As New List(Of OutputParameter)
        For Index As Integer = 1 To Params.GetUpperBound(0)
            ' Slot 0 and empty entries are skipped; an AppDefault of 0 or less means "not a
            ' default column", and a negative DisplayStatus excludes the parameter.
            If Params(Index) IsNot Nothing AndAlso Params(Index).AppDefault > 0 AndAlso Params(Index).DisplayStatus >= 0 Then Ranked.Add(Params(Index))
        Next
        ' Ties in AppDefault are broken by ID. Example: ID 5 rank 2, ID 9 rank 1 and ID 3 rank 1
        ' give the order 3, 9, 5.
        Ranked = Ranked.OrderBy(Function(P) P.AppDefault).ThenBy(Function(P) P.ID).ToList()
        ' ReDim makes Count + 1 slots so the display order stays 1-based, with slot 0 unused;
        ' Display is ByRef because ReDim replaces the array.
        ReDim Display(Ranked.Count)
        For Index As Integer = 1 To Ranked.Count
            Display(Index).ParamID = Ranked(Index - 1).ID
            Display(Index).GridColumn = Index
            ' A negative UnitType has no preferred units entry to index, so those parameters get
            ' "" like unitless ones.
            If Ranked(Index - 1).UsesUnits AndAlso Ranked(Index - 1).UnitType >= 0 Then
                Display(Index).OutputDisplayUnits = ParameterData.PreferredUnits(Ranked(Index - 1).UnitType)
            Else
                Display(Index).OutputDisplayUnits = ""
            End If
        Next
        ' With no ranked parameters NumUsed stays 0, leaving one empty slot, and a later
        ' SetUpOutput call tries again.
        NumUsed = Ranked.Count
    End Sub

    ''' <summary>Makes the output window (FORMOutput) when there is none; it starts hidden, showing its directions.</summary>
    Friend Sub CreateOutputWindow()
        ' A closed form is disposed and cannot be shown again, so a new one is made in its place.
        If FORMOutput Is Nothing OrElse FORMOutput.IsDisposed Then FORMOutput = New Output_Form
    End Sub

    ''' <summary>The output parameter table of a Visual Report group (an empty table for an unknown group).</summary>
    Friend Function GetOutputParamGroupFromGroupNumber(ByVal Group As OutputParamGroupEnum) As OutputParameter()
        ' The table array itself is returned, not a copy, so changes made through the result
        ' change the shared table.
        Select Case Group
            Case OutputParamGroupEnum.opgPipe : Return PipeOutputParams
            Case OutputParamGroupEnum.opgJct : Return JctOutputParams
            Case OutputParamGroupEnum.opgPumpSum : Return PumpSumOutputParams
            Case OutputParamGroupEnum.opgValveSum : Return ValveSumOutputParams
            Case OutputParamGroupEnum.opgHexSum : Return HexSumOutputParams
            Case OutputParamGroupEnum.opgTankSum : Return TankSumOutputParams
            Case OutputParamGroupEnum.opgSlurry : Return SlurryOutputParams
            Case OutputParamGroupEnum.opgPipeHT : Return PipeHTOutputParams
            ' An empty array has an upper bound of -1, so callers can loop over it without a
            ' Nothing check.
            Case Else : Return New OutputParameter() {}
        End Select
    End Function

    ''' <summary>View > Output: makes the output window when there is none, lays out its tables and shows it in the main window.</summary>
    Friend Sub ShowOutputWindow()
        ' Makes sure FORMOutput exists before any of its properties are read below.
        CreateOutputWindow()
        ' The window is attached to the main window only while it is hidden and not yet attached.
        If FORMMDI IsNot Nothing AndAlso FORMOutput.MdiParent Is Nothing AndAlso Not FORMOutput.Visible Then FORMOutput.MdiParent = FORMMDI
        ' Tables are laid out before Show so the window appears already arranged.
        ArrangeFormOutput()
        FORMOutput.Show()
        FORMOutput.BringToFront()
    End Sub

    '=== Output control, export and print (the output window's tool strip) =====================

    ''' <summary>
    ''' Output Control: lets the user pick the pipe and junction table parameters and units
    ''' (OutputControl_Form); on OK the display orders are written back and the tables rebuilt.
    ''' </summary>
    Friend Sub ShowOutputControl()
        ' Using disposes the dialog when the block ends; Cancel leaves OutputData unchanged and
        ' skips the refresh.
        Using Dialog As New OutputControl_Form
            If Dialog.ShowDialog(FORMOutput) <> DialogResult.OK Then Exit Sub
            ' The choices are copied into OutputData while the dialog still exists, before Using
            ' disposes it.
            Dialog.ApplyToOutputData()
        End Using
        ' The tables are rebuilt after the dialog has closed, so the rebuild uses the new display
        ' orders.
        RefreshOutputTables()
    End Sub

    ''' <summary>Builds the output window's tables again from the results in hand (after the parameters or units changed).</summary>
    Friend Sub RefreshOutputTables()
        ' Without results there is nothing to rebuild; the new display orders take effect on the
        ' next run.
        If Not CBool(OutputData.IsThereOutput) Then Exit Sub
        ' Clears the tables only: results stay marked as present, dependent windows are kept, the
        ' user is not asked and the window stays open.
        ClearOutputWindows(False, False, False, False, True)
        ' Steady runs pass -1 as the step; transient runs pass the step the window is showing, so
        ' the view stays on the same time.
        ViewResults(False, False, True, If(FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady, -1, FORMOutput.CurrentStep))
        ArrangeFormOutput()
    End Sub

    ''' <summary>Export: asks for a file and writes the output window's tables there (ExportOutput): tab-separated text, or comma-separated with quoted text for .csv.</summary>
    Friend Sub ExportOutputDialog()
        ' The suggested name is the project base name with .txt, matching the first filter.
        Using Dialog As New SaveFileDialog With {.Filter = "Text (tab-separated) (*.txt)|*.txt|Comma-separated (*.csv)|*.csv", .FileName = FileNameWithoutExtension("") & ".txt"}
            If Dialog.ShowDialog(FORMOutput) <> DialogResult.OK Then Exit Sub
            ' The extension the user types decides the format, not the filter chosen; Chr(34) is
            ' the double quote used around text in CSV.
            If Dialog.FileName.EndsWith(".csv", StringComparison.OrdinalIgnoreCase) Then
                ExportOutput(Dialog.FileName, ",", Chr(34))
            Else
                ExportOutput(Dialog.FileName, vbTab, "")
            End If
        End Using
    End Sub

    ''' <summary>Print: the sections PrintFormatProps marks, printed to a PDF file the user names (the report Printer_Mod lays out, landscape).</summary>
    Friend Sub PrintOutputDialog()
        ' Formatting is set up before the dialog, so it has run even when the user cancels.
        FORMOutput.SetupPrintFormatting()
        Using Dialog As New SaveFileDialog With {.Filter = "PDF (*.pdf)|*.pdf", .FileName = FileNameWithoutExtension("") & ".pdf"}
            If Dialog.ShowDialog(FORMOutput) <> DialogResult.OK Then Exit Sub
            ' Both settings are made before SaveOutputPDFFile, which produces the file.
            Print_Form.PrimaryWindow = 3
            SetBasicPrinterProperties(1)
            SaveOutputPDFFile(Dialog.FileName)
        End Using
    End Sub

    '=== Tab and grid helpers ===================================================================

    ''' <summary>Sets a list's tab stops (in dialog units, as the list's custom tab offsets); returns the number set.</summary>
    Friend Function SetTabStopsInListBox(ByVal List As ListBox, ByVal Tabs() As Integer) As Integer
        ' Custom offsets take effect only with UseTabStops and UseCustomTabOffsets both True.
        List.UseTabStops = True
        List.UseCustomTabOffsets = True
        ' Clearing first means a repeated call replaces the tab stops instead of adding to them.
        List.CustomTabOffsets.Clear()
        For Each TabStop As Integer In Tabs
            List.CustomTabOffsets.Add(TabStop)
        Next
        ' An empty Tabs array leaves no custom stops and returns 0.
        Return Tabs.Length
    End Function

    ' The page each area of the output window showed last (by page Name), so a rebuilt area shows it again.
    Private LastGeneralTab As String = ""
    Private LastPipeTab As String = ""
    Private LastJctTab As String = ""

    ''' <summary>Selects again, in the output window's general area, the page shown before the area was rebuilt.</summary>
    Friend Sub SetGeneralToTab(ByVal WindowType As WindowTypeEnum)
        If WindowType = WindowTypeEnum.windowOutput AndAlso FORMOutput IsNot Nothing Then ReselectTab(FORMOutput.TAB_GeneralOutput, LastGeneralTab)
    End Sub

    ''' <summary>Selects again, in the output window's pipe area, the page shown before the area was rebuilt.</summary>
    Friend Sub SetPipeGridToTab(ByVal WindowType As WindowTypeEnum)
        If WindowType = WindowTypeEnum.windowOutput AndAlso FORMOutput IsNot Nothing Then ReselectTab(FORMOutput.TAB_PipeOutput, LastPipeTab)
    End Sub

    ''' <summary>Selects again, in the output window's junction area, the page shown before the area was rebuilt.</summary>
    Friend Sub SetJctGridToTab(ByVal WindowType As WindowTypeEnum)
        If WindowType = WindowTypeEnum.windowOutput AndAlso FORMOutput IsNot Nothing Then ReselectTab(FORMOutput.TAB_JunctionOutput, LastJctTab)
    End Sub

    ''' <summary>Selects the page named Last (when there is one) and from then on remembers the page the user picks.</summary>
    Private Sub ReselectTab(ByVal Tab As AFTTab, ByRef Last As String)
        ' A page is selected only when one with the remembered name exists; otherwise the area
        ' keeps its current page.
        Dim Page As AFTTabPage = Tab.TabPageFromKey(Last)
        If Page IsNot Nothing Then Tab.SelectedTab = Page
        ' The selection is made before the handler is attached, so the rebuild itself is not what
        ' gets recorded.
        If Tab Is FORMOutput.TAB_GeneralOutput Then
            ' Removing first keeps exactly one handler attached however often the area is rebuilt;
            ' RemoveHandler with no handler attached does nothing.
            RemoveHandler Tab.SelectedIndexChanged, AddressOf GeneralTabPicked
            AddHandler Tab.SelectedIndexChanged, AddressOf GeneralTabPicked
        ElseIf Tab Is FORMOutput.TAB_PipeOutput Then
            RemoveHandler Tab.SelectedIndexChanged, AddressOf PipeTabPicked
            AddHandler Tab.SelectedIndexChanged, AddressOf PipeTabPicked
        Else
            ' Any tab that is neither the general nor the pipe area is treated as the junction
            ' area.
            RemoveHandler Tab.SelectedIndexChanged, AddressOf JctTabPicked
            AddHandler Tab.SelectedIndexChanged, AddressOf JctTabPicked
        End If
    End Sub

    ''' <summary>
    ''' The name is recorded, not the index, because the pages are rebuilt and their order may
    ''' change; with no page selected the last name is kept.
    ''' </summary>
    Private Sub GeneralTabPicked(ByVal sender As Object, ByVal e As EventArgs)
        If FORMOutput.TAB_GeneralOutput.SelectedTab IsNot Nothing Then LastGeneralTab = FORMOutput.TAB_GeneralOutput.SelectedTab.Name
    End Sub

    Private Sub PipeTabPicked(ByVal sender As Object, ByVal e As EventArgs)
        If FORMOutput.TAB_PipeOutput.SelectedTab IsNot Nothing Then LastPipeTab = FORMOutput.TAB_PipeOutput.SelectedTab.Name
    End Sub

    Private Sub JctTabPicked(ByVal sender As Object, ByVal e As EventArgs)
        If FORMOutput.TAB_JunctionOutput.SelectedTab IsNot Nothing Then LastJctTab = FORMOutput.TAB_JunctionOutput.SelectedTab.Name
    End Sub

    ''' <summary>
    ''' Gives the controls of every page of a tab control the border Style (0 none, 1 single line,
    ''' 2 or more sunken), so the tables sit flush in their pages. A list is set only when its
    ''' style differs: setting it again gives the list back the height it had when first docked.
    ''' </summary>
    Friend Sub SetControlBorders(ByVal Tab As AFTTab, ByVal Style As Integer)
        ' Maps Style: 0 or less gives no border, 1 a single line, 2 or more a sunken 3-D border.
        Dim Border As BorderStyle = If(Style <= 0, BorderStyle.None, If(Style = 1, BorderStyle.FixedSingle, BorderStyle.Fixed3D))
        For Each Page As TabPage In Tab.TabPages
            For Each Ctrl As Control In Page.Controls
                ' Only controls placed directly on a page are changed; controls nested inside
                ' panels keep their border.
                If TypeOf Ctrl Is ListBox AndAlso CType(Ctrl, ListBox).BorderStyle <> Border Then CType(Ctrl, ListBox).BorderStyle = Border
                ' Panels get the border on every call, whatever they had before.
                If TypeOf Ctrl Is Panel Then CType(Ctrl, Panel).BorderStyle = Border
            Next
        Next
    End Sub

    ''' <summary>The table of the NFPA report page of the output window (DispNFPAReport).</summary>
    Friend NFPASpreadSheetControl As DataGridView

    ''' <summary>Drops the NFPA report of an earlier run: its page in the output window and its table.</summary>
    Friend Sub ResetNFPAOutput()
        ' The page is looked up by its key and removed only when the output window is open and has
        ' it.
        If FORMOutput IsNot Nothing AndAlso Not FORMOutput.IsDisposed Then
            Dim Page As AFTTabPage = FORMOutput.TAB_GeneralOutput.TabPageFromKey("NFPA_Report")
            If Page IsNot Nothing Then FORMOutput.TAB_GeneralOutput.TabPages.Remove(Page)
        End If
        ' The table is disposed after its page is removed and the field is set to Nothing, so
        ' OutputNFPAData builds a new one.
        If NFPASpreadSheetControl IsNot Nothing Then NFPASpreadSheetControl.Dispose()
        NFPASpreadSheetControl = Nothing
    End Sub

    ''' <summary>
    ''' Builds the NFPA report table: one row for each pipe of the NFPA group
    ''' (OutputData.NFPAGroupName) with its number, name, flow (gal/min), velocity (feet/sec)
    ''' and inlet and outlet stagnation pressures (psia). False when there is no such group or it
    ''' has no pipe.
    ''' </summary>
    Friend Function OutputNFPAData() As Boolean
        ' A GroupIndex of 0 means no workspace group has that name.
        Dim GroupIndex As Integer = WkspGroups.GetGroupNameIndex(OutputData.NFPAGroupName)
        If GroupIndex = 0 Then Return False
        Dim Group As Group_Cls = WkspGroups.Item(GroupIndex)
        ' An empty group gives no table; NFPASpreadSheetControl is left as it was.
        If Group.NumPipes = 0 Then Return False

        ' The field is replaced without disposing an earlier table; only ResetNFPAOutput disposes
        ' it.
        NFPASpreadSheetControl = New DataGridView With {.ReadOnly = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False,
                                                         .RowHeadersVisible = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells}
        With NFPASpreadSheetControl.Columns
            .Add("Pipe", "Pipe")
            .Add("Name", "Name")
            .Add("Flow", "Flow (gal/min)")
            .Add("Velocity", "Velocity (feet/sec)")
            .Add("PIn", "P Stag. In (psia)")
            .Add("POut", "P Stag. Out (psia)")
        End With
        For GroupPipe As Integer = 1 To Group.NumPipes
            Dim PipeIndex As Integer = Group.PipeIndex(GroupPipe)
            ' Group entries below 1 do not name a pipe and are skipped, so the table can have
            ' fewer rows than NumPipes.
            If PipeIndex < 1 Then Continue For
            With PipeObj(PipeIndex)
                ' Mass flow divided by density gives the volume flow; the next line treats it as
                ' cubic feet per second. Example: flow 124.8 and density 62.4 give 2; with a
                ' reduced area of 0.5, velocity is 2 / 0.5 = 4.
                Dim VolFlow As Double = .OutputFlowPipe / .rho
                ' Only the flow is converted, to gal/min; velocity and the stagnation pressures,
                ' inlet (1) and outlet (2), are shown as stored under their headings.
                NFPASpreadSheetControl.Rows.Add(ToSTR(.Number), .Name, FormatStandard(VolFlow * Convert_From_CFS("gal/min"), True),
                                                FormatStandard(VolFlow / .Area(diaChangeEnum.diaSolverReduced), True),
                                                FormatStandard(.OutputPressureStag(1), True), FormatStandard(.OutputPressureStag(2), True))
            End With
        Next GroupPipe
        ' True tells the caller the table is ready to be placed on the report page.
        Return True
    End Function

    ''' <summary>Sets the output window's time strip to the time steps of the run, keeping the step it shows.</summary>
    Friend Sub UpdateTimeIndex()
        ' Nothing to update when the output window is closed.
        If Not OutputWindowOpen() Then Exit Sub
        ' The current step is passed back in so the slider is rebuilt for the run's steps without
        ' moving the view.
        FORMOutput.SetupSlider(FORMOutput.CurrentStep)
    End Sub

    ''' <summary>
    ''' Puts a tip on the time label of the windows Windows names (1 the output window; 3 all):
    ''' the time units shown, the time step and how often output is kept.
    ''' </summary>
    Friend Sub UpdateTimeLabelTooltip(ByVal Windows As Integer)
        ' Bit 1 of Windows selects the output window: 1 and 3 pass, while 0 and 2 leave it
        ' unchanged.
        If (Windows And 1) = 0 OrElse Not OutputWindowOpen() Then Exit Sub
        ' One tip is created on first use and reused; SetToolTip replaces the earlier text on the
        ' label.
        If TimeLabelTip Is Nothing Then TimeLabelTip = New ToolTip
        TimeLabelTip.SetToolTip(FORMOutput.LBL_TimeStep, "Time in " & GetCustomDisplayUnit(24, OutputData.TimeFormat) &
                                "; time step " & FormatStandard(TransientControl.TimeStepSeconds, True) & " seconds, output every " &
                                ToSTR(TransientControl.Frequency) & " steps")
    End Sub
    ''' <summary>
    ''' Created by UpdateTimeLabelTooltip on first use and kept for the module's lifetime.
    ''' </summary>
    Private TimeLabelTip As ToolTip

    ''' <summary>Writes the output window's time label again in the output time units (OutputData.TimeFormat).</summary>
    Friend Sub UpdateTimeFormatting()
        If Not OutputWindowOpen() Then Exit Sub
        ' Rewrites the label for the step the window shows, so only the time units change.
        FORMOutput.LBL_TimeStep.Text = "Time = " & FORMOutput.CurrentTimeText(FORMOutput.CurrentStep, True)
    End Sub

    ''' <summary>Widens the time label of the windows Windows names (1 the output window; 3 all) to fit the longest time of the run.</summary>
    Friend Sub UpdateTimeLabelSize(ByVal Windows As Integer)
        ' Bit 1 of Windows selects the output window, as in UpdateTimeLabelTooltip.
        If (Windows And 1) = 0 OrElse Not OutputWindowOpen() Then Exit Sub
        With FORMOutput.LBL_TimeStep
            ' The last step gives the longest time text; a negative TotalTimeSteps is raised to 0.
            Dim Longest As String = "Time = " & FORMOutput.CurrentTimeText(Math.Max(TransientControl.TotalTimeSteps, 0), True)
            ' The label only ever grows, with 8 pixels of margin. Example: text measuring 120
            ' gives 128, but a label already 150 wide stays 150.
            .Width = Math.Max(.Width, TextRenderer.MeasureText(Longest, .Font).Width + 8)
        End With
    End Sub

    ' True when the output window exists and is not closed.
    Private Function OutputWindowOpen() As Boolean
        ' A closed form is disposed, so IsDisposed tells an open window from a closed one.
        Return FORMOutput IsNot Nothing AndAlso Not FORMOutput.IsDisposed
    End Function

End Module
