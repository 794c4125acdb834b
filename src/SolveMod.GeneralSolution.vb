' Builds the general-solution summary shown in the output screen's general list, posts solver
' status messages, and computes a heat exchanger junction's log mean temperature difference.
' DispGenSolution writes header lines, turns the module-level SolverError into warning text plus
' message-manager entries, then lists execution time, iteration counters, sizing level, matrix
' method and notes about density and workspace labels. GetLMTDHex takes primary-side temperatures
' from the stagnation temperatures at the ends of the junction's two pipes and secondary-side
' temperatures from an energy balance, then applies the LMTD formula. Both read solver results
' from shared module state, so they give meaningful output only after a solve has filled that
' state.
Option Strict Off
Option Explicit On

Imports System.IO
Partial Module SolveMod

    '   Objective: Calculates and displays general solution information in the Output screen.
    Private Sub DispGenSolution(Optional ByVal BatchExport As Boolean = False)
        ' Any exception is logged and swallowed, so a failure partway through leaves the list
        ' partly filled and the caller never sees the error.
        Try


            ' One list carries arguments for several messages; the error branches swap in a new
            ' empty list, so later messages receive whatever list is current: empty after an error
            ' or NO_ERRORS, the three cancel values after a kept-output cancel.
            Dim MessageArgs As New List(Of String) 'Will store messages calculated on the fly
            'Show title, date of run, version, and file. General solution options are in the FORMOutput.
            With GlobalDeclarations.FORMOutput.LST_GeneralOutput
                ' Header lines appear in interactive runs, or in batch runs only when BatchExport
                ' is requested; the same test gates every other display block below.
                If BatchMode = False Or BatchExport Then
                    .Items.Add(GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Title") & ": " & ComponentData.OutputData.Title.Trim())
                    .Items.Add(GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Analysis run on") & ": " & StartDateAndTime)
                    .Items.Add(GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Application version") & ": " & VersionRunForArchive)
                    .Items.Add(GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Input File") & ": " & ProjectPathName)
                    ' The scenario path is shown only when the project has more than one scenario.
                    If ComponentData.ScenarioMgr.NumScenarios > 1 Then
                        .Items.Add(GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Scenario") & ": " & ComponentData.ScenarioMgr.Scenario(ComponentData.ScenarioMgr.CurrentNumber).FullPath)
                    End If
                    .Items.Add(GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Output File") & ": " & ComponentData.ScenarioMgr.Scenario(ComponentData.ScenarioMgr.CurrentNumber).TransientOutputFileNameFullPath)

                End If
                ' These are assigned only in the two error branches; after
                ' CANCEL_SOLVER_KEEP_OUTPUT they stay Nothing, which VB concatenates as an empty
                ' string in the lines written below.
                Dim ErrorText As String
                Dim ErrorText2 As String
                ' Infeasible sizing, kept-output cancellation, success and every other solver
                ' error each post different messages.
                Select Case SolverError
                    Case SolverErrorEnum.CONTINUOUS_INFEASIBLE_ERROR,
                    SolverErrorEnum.DISCRETE_INFEASIBLE_ERROR

                        ErrorText = "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CRITICAL WARNING") & "*** "
                        MessageArgs.Add(GetErrorMessage(SolverError))
                        MessageManager.addMessage(MessageMgr.messageTypeEnum.SolverError, MessageArgs)
                        ' The displayed second line repeats the critical-warning prefix before the
                        ' sizing explanation.
                        ErrorText2 = ErrorText & GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "These results do not represent a valid automated sizing solution. See Pipe or Junction Design Requirement tables for a list of violated design requirements. Use only for error resolution purposes.")
                        ' A fresh empty list is used so the InvalidAutoSizingResult message gets
                        ' no arguments.
                        MessageArgs = New List(Of String)
                        MessageManager.addMessage(MessageMgr.messageTypeEnum.InvalidAutoSizingResult, MessageArgs)

                    Case SolverErrorEnum.CANCEL_SOLVER_KEEP_OUTPUT

                        MessageArgs.Add(RunTerminatedTimeStep.ToString())
                        ' Termination time is stored in seconds and multiplied by the conversion
                        ' factor for the time step units; with a factor of 1/60, 90 s becomes
                        ' "1.50000E+00".
                        MessageArgs.Add(Format(RunTerminatedTime * Units_Mod.Convert_From_seconds(TransientControl.TimeStepUnits), "0.00000E+00"))
                        MessageArgs.Add(TransientControl.TimeStepUnits)
                        MessageManager.addMessage(MessageMgr.messageTypeEnum.UserCancelledPartialOutput, MessageArgs)

                    ' A clean solve adds no message and no warning lines.
                    Case SolverErrorEnum.NO_ERRORS

                    Case Else

                        ErrorText = "*** " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CRITICAL WARNING") & "*** "
                        MessageArgs.Add(GetErrorMessage(SolverError))
                        MessageManager.addMessage(MessageMgr.messageTypeEnum.SolverError, MessageArgs)
                        ' Any error not named above is reported as a non-converged solution.
                        ErrorText2 = "***" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "CRITICAL WARNING") & "*** " & _
                            GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "These results do not represent a converged solution. Use only for error resolution purposes.")
                        MessageArgs = New List(Of String)
                        MessageManager.addMessage(MessageMgr.messageTypeEnum.NotConvergedResults, MessageArgs)
                End Select
                ' Displayed warning lines are followed by a blank entry to separate them from what
                ' follows.
                If SolverError <> SolverErrorEnum.NO_ERRORS Then
                    If BatchMode = False Or BatchExport Then
                        .Items.Add(ErrorText & GetErrorMessage(SolverError))
                        .Items.Add(ErrorText2)
                        .Items.Add("")
                    End If
                End If
                ' Early user termination is posted independently of SolverError, using whichever
                ' argument list is current.
                If UserStopGA Then
                    MessageManager.addMessage(MessageMgr.messageTypeEnum.UserEarlyTermination, MessageArgs)
                End If
                ' This spacer is added even in batch mode without export, unlike the header and
                ' counter lines.
                .Items.Add(" ")
            End With

            If BatchMode = False Or BatchExport Then
                With GlobalDeclarations.FORMOutput.LST_GeneralOutput

                    ' {Counters}
                    If Exec_Time < 60 Then
                        ' Under a minute only seconds are shown, e.g. 12.3456 becomes "12.35
                        ' seconds"; longer runs below also show a formatted duration from
                        ' TimeDisplay.
                        .Items.Add(GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Execution Time") & "= " & Format(Exec_Time, "0.00 ") & GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "seconds"))

                    Else
                        ' The raw seconds are kept in parentheses after the formatted duration.
                        .Items.Add(GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Execution Time") & "= " & Common_Mod.TimeDisplay(Exec_Time) & _
                                    " (" & Format(Exec_Time, "0.00 ") & GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "seconds") & ")")

                    End If

                    'Boolean for KeepHistory.
                    If ComponentData.SolutionData.KeepHistory = 1 Then
                        ' KeepHistory is an integer flag where 1 means on; the note is indented
                        ' three spaces under the execution time.
                        .Items.Add("".PadLeft(3) & "(" & GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Iteration History was ON") & ")")
                    End If

                    'Counters
                    .Items.Add(GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Total Number Of Head/Pressure Iterations") & "= " & ToSTR(TotalPIterations))
                    ' Flow and temperature iteration totals come from module counters filled
                    ' during the solve.
                    .Items.Add(GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Total Number Of Flow Iterations") & "= " & ToSTR(TotalFlowIterations))
                    .Items.Add(GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Total Number Of Temperature Iterations") & "= " & ToSTR(TotalTHIterations))

                    ' The sizing call count is listed only when any automated sizing is in use.
                    If IsAutomatedSizingUsedAny() Then
                        .Items.Add(GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Total Number Of Automated Sizing Calls") & "= " & ToSTR(TotalOptimizationCalls))
                    End If
                    ' MaxPipeIndex and MaxJctIndex are reported directly as the pipe and junction
                    ' counts.
                    .Items.Add(GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Number Of Pipes") & "= " & ToSTR(MaxPipeIndex))
                    .Items.Add(GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Number Of Junctions") & "= " & ToSTR(MaxJctIndex))
                    If IsAutomatedSizingUsedAny() Then

                        ' Only levels 0, 3, 4 and 5 produce a line; any other value adds nothing.
                        Select Case OptimizationData.OptimizeLevel

                            Case 0

                                .Items.Add(GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Sizing Level") & "= " & GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "No Sizing"))

                            Case 3

                                .Items.Add(GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Sizing Level") & "= " & GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Calculate Costs Only"))

                            Case 4

                                .Items.Add(GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Sizing Level") & "= " & GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Continous Sizing"))

                            Case 5

                                .Items.Add(GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Sizing Level") & "= " & GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Full Discrete Sizing"))

                        End Select

                    End If

                    ' The text from GetMatrixMethodText is used as a lookup key, so it is
                    ' translated like the other labels.
                    .Items.Add(GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Matrix Method") & "= " & GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, GetMatrixMethodText(ComponentData.SolutionData.MatrixMethod)))

                End With
            End If

            ' The density note applies only when density is not constant and variable properties
            ' are on; the ElseIf ensures at most one note even if both pipe and junction density
            ' columns are chosen.
            If (ComponentData.SystemData.ConstantDensity = 0) And (ComponentData.SystemData.VariableProperties > 0) Then
                ' Any of the pipe density or flow-density output columns triggers the note.
                If (IsPipeOutputParameterUsed(PipeOutputColEnum.density) = True) Or (IsPipeOutputParameterUsed(PipeOutputColEnum.flowdensity_ft15m15) = True) Or
                    (IsPipeOutputParameterUsed(PipeOutputColEnum.flowdensity_ft40m40) = True) Or (IsPipeOutputParameterUsed(PipeOutputColEnum.flowdensity_ft115m115) = True) Or
                    (IsPipeOutputParameterUsed(PipeOutputColEnum.flowdensity_s13p5kPa) = True) Then
                    MessageManager.addMessage(MessageMgr.messageTypeEnum.NotMeaningfulInVariableDensity, MessageArgs)
                ElseIf (IsJctOutputParameterUsed(JctOutputColEnum.density) = True) Or (IsJctOutputParameterUsed(JctOutputColEnum.density_ft15m15) = True) Or (IsJctOutputParameterUsed(JctOutputColEnum.density_ft40m40) = True) Or
                        (IsJctOutputParameterUsed(JctOutputColEnum.density_ft115m115) = True) Or (IsJctOutputParameterUsed(JctOutputColEnum.density_s13p5kPa) = True) Then
                    MessageManager.addMessage(MessageMgr.messageTypeEnum.NotMeaningfulInVariableDensity, MessageArgs)
                End If
            End If
            ' A note is shown when junction workspace labels are not at their default location.
            If Not AllJctTypeObj.WSLabelDefaultLocation Then
                If BatchMode = False Or BatchExport Then
                    GlobalDeclarations.FORMOutput.LST_GeneralOutput.Items.Add(GlobalDeclarations.LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Workspace labels"))
                End If
            End If

        Catch ex As Exception
            ' Logging replaces propagation, so display problems never stop the caller.
            WriteLog(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns 0 for junctions that are not heat exchangers, are inoperative, are closed, or use a
    ''' heat exchanger model without an LMTD; JctIndex is passed by reference but never changed.
    ''' </summary>
    Private Function GetLMTDHex(ByRef JctIndex As Integer) As Single
        Dim HeatSupply As Single
        Dim DischargeTempIn As Single
        Dim DischargeTempOut As Single
        Dim SupplyTempIn As Single
        Dim SupplyTempOut As Single
        Dim DeltaT1c As Single
        Dim DeltaT2c As Single

        GetLMTDHex = 0

        If JctObj(JctIndex).JctType <> JctTypeEnum.heatx Then
            Exit Function
        End If
        If JctObj(JctIndex).SpecialCondition = SpecialConditionEnum.INOPERATIVE Then
            Exit Function
        End If
        ' A non-empty JctClosedBy marks the junction as closed.
        If JctObj(JctIndex).JctClosedBy <> "" Then
            Exit Function
        End If
        Dim Pipe1 As Integer
        Dim Pipe2 As Integer


        ' A heat exchanger junction connects exactly the pipes in slots 1 and 2; the endpoint
        ' lookup selects which end of each pipe touches this junction so the right stagnation
        ' temperature is read.
        Pipe1 = JctObj(JctIndex).PipeIndex(1)
        Pipe2 = JctObj(JctIndex).PipeIndex(2)

        Dim PipeEndPoint1 As Integer
        Dim PipeEndPoint2 As Integer

        PipeEndPoint1 = FindPipeEndpoint(Pipe1, JctIndex)
        PipeEndPoint2 = FindPipeEndpoint(Pipe2, JctIndex)

        With JctObj(JctIndex).JHeatExch
            'Calculate supply and discharge temperatures.
            Select Case .HexType
                ' These models fix heat rate or temperature directly, so no temperature profile
                ' exists for an LMTD.
                Case HexTypeEnum.NoHeatTransfer,
                     HexTypeEnum.HeatRateFixed,
                     HexTypeEnum.HeatRateCurve,
                     HexTypeEnum.OutletTempFixed,
                     HexTypeEnum.TempChangeFixed,
                     HexTypeEnum.TempChangeCurve
                    GetLMTDHex = 0
                    Exit Function
                Case Else
                    'lmtd calculations are applicable to all other types of heat exchangers
            End Select


            If .HeatRateSolver >= 0 Then
                'the secondary is supplying heat; the primary acts as a sink
                If PipeObj(Pipe1).OutputFlowPipe >= 0 Then
                    ' Non-negative flow in Pipe1 means primary fluid enters from Pipe1 and leaves
                    ' through Pipe2.
                    DischargeTempIn = PipeObj(Pipe1).OutputTemperatureStag(PipeEndPoint1)
                    DischargeTempOut = PipeObj(Pipe2).OutputTemperatureStag(PipeEndPoint2)
                    SupplyTempIn = .SecondInletTempSolver
                    ' The HexCSecond test avoids division by zero; with no secondary capacity the
                    ' secondary temperature is left unchanged. Example: HeatRateSolver 100,
                    ' HexCSecond 10, inlet 80 gives an outlet of 70.
                    If .HexCSecond > 0 Then
                        'The outlet temperature of supplyloop can calculated from overall the energy balance.
                        SupplyTempOut = (-.HeatRateSolver / .HexCSecond) + .SecondInletTempSolver
                    Else
                        SupplyTempOut = SupplyTempIn
                    End If
                Else
                    ' Reversed primary flow swaps which pipe supplies the inlet and outlet
                    ' temperatures.
                    DischargeTempOut = PipeObj(Pipe1).OutputTemperatureStag(PipeEndPoint1)
                    DischargeTempIn = PipeObj(Pipe2).OutputTemperatureStag(PipeEndPoint2)
                    SupplyTempOut = .SecondInletTempSolver
                    ' Mirrors the branch above with the secondary inlet temperature placed as the
                    ' supply outlet and the supply inlet computed from the balance.
                    If .HexCSecond > 0 Then
                        'The outlet temperature of supplyloop can calculated from overall the energy balance.
                        SupplyTempIn = (-.HeatRateSolver / .HexCSecond) + .SecondInletTempSolver
                    Else
                        SupplyTempIn = SupplyTempOut
                    End If
                End If
            Else
                'the secondary is receiving heat; the primary acts as a source
                If PipeObj(Pipe1).OutputFlowPipe >= 0 Then
                    ' Here the primary is the supply side, so the pipe temperatures fill the
                    ' supply pair.
                    SupplyTempIn = PipeObj(Pipe1).OutputTemperatureStag(PipeEndPoint1)
                    SupplyTempOut = PipeObj(Pipe2).OutputTemperatureStag(PipeEndPoint2)
                    DischargeTempIn = .SecondInletTempSolver
                    If .HexCSecond > 0 Then
                        ' HeatRateSolver is negative in this branch, so the secondary outlet ends
                        ' hotter: heat rate -50, HexCSecond 5, inlet 20 gives 30.
                        DischargeTempOut = (-.HeatRateSolver / .HexCSecond) + .SecondInletTempSolver
                    Else
                        DischargeTempOut = DischargeTempIn
                    End If
                Else
                    SupplyTempOut = PipeObj(Pipe1).OutputTemperatureStag(PipeEndPoint1)
                    SupplyTempIn = PipeObj(Pipe2).OutputTemperatureStag(PipeEndPoint2)
                    ' Reversed flow again swaps roles, with the secondary inlet temperature
                    ' treated as the discharge outlet.
                    DischargeTempOut = .SecondInletTempSolver
                    If .HexCSecond > 0 Then
                        DischargeTempIn = (-.HeatRateSolver / .HexCSecond) + .SecondInletTempSolver
                    Else
                        DischargeTempIn = DischargeTempOut
                    End If
                End If
            End If
        End With

        With JctObj(JctIndex).JHeatExch
            Select Case .HexType
                ' Parallel flow pairs inlet with inlet and outlet with outlet.
                Case HexTypeEnum.ParallelFlowTypeSec
                    DeltaT1c = SupplyTempIn - DischargeTempIn
                    DeltaT2c = SupplyTempOut - DischargeTempOut
                Case Else
                    'counter flow configuration for input data defined with highest temperature is supply.
                    DeltaT1c = SupplyTempIn - DischargeTempOut
                    ' Counter flow pairs each stream's inlet with the other stream's outlet, e.g.
                    ' supply 90 to 70 and discharge 30 to 50 give 40 and 40.
                    DeltaT2c = SupplyTempOut - DischargeTempIn
            End Select
        End With

        'calculate LMTD.
        If DeltaT1c = 0 Or DeltaT2c = 0 Then
            ' A zero end difference would make the logarithm undefined, so 0 is returned.
            GetLMTDHex = 0
        ElseIf DeltaT1c = DeltaT2c Then
            ' Equal differences are the limit of the formula, avoiding 0 divided by ln(1); the 40
            ' and 40 example above returns 40.
            GetLMTDHex = Math.Abs(DeltaT1c)
        ElseIf Math.Sign(DeltaT1c) <> Math.Sign(DeltaT2c) Then
            ' Differences of opposite sign mean the temperatures cross, and the log of a negative
            ' ratio is undefined, so 0 is returned.
            GetLMTDHex = 0
        Else
            ' Differences 40 and 20 give (20 - 40) / ln(0.5) = 28.85; Abs keeps the result
            ' positive when both differences are negative.
            GetLMTDHex = Math.Abs((DeltaT2c - DeltaT1c) / Math.Log(DeltaT2c / DeltaT1c))
        End If
    End Function

End Module
