' Prepares the solver from the current scenario's data by running a fixed sequence of setup steps,
' but only when that scenario has data available and every model object is defined. The steps run
' in this order: connections, system data and ambient fluids, initial solver data for steady or
' transient analysis, model setup, configuration check, optional pipe and junction costs, the
' equation setup, and optional closed-portion data. The local Action names the step in progress
' and is returned if model setup leaves a fatal solver error. Each step logs its name to the debug
' file when the startup debug flag is set.
Imports System.Runtime.CompilerServices
Imports DevExpress.Utils.Drawing.TransformMatrix
Imports FthCoeffLib
Imports FthDBLib
Imports GoPrinting
Imports Microsoft.VisualBasic.Devices

Partial Module SolveMod

#Region " Solver Library Code "
    ''' <summary>
    ''' Returns an empty string both when the scenario has no data and when setup finishes, so a
    ''' caller cannot tell a skipped setup from a completed one by the result alone.
    ''' </summary>
    Friend Function SetupSolverForUnarchive() As String
        ' Clear the shared error state first, so an error left from an earlier run is not carried
        ' into this setup.
        SolverError = SolverErrorEnum.NO_ERRORS
        ' Receives results from the junction-cost and closed-portion calls; those results are
        ' never read afterwards.
        Dim UnusedB As Boolean
        Dim L1 As Integer
        ' Set before each step; it becomes the return value after a fatal model-setup error and is
        ' passed to GSCManager.SetupSolver.
        Dim Action As String
        Dim DebugString As String
        Dim DebugStringTitle As String
        Dim DebugStringLevel As Integer

        ' Every debug block puts the message in the first argument and an empty string in the
        ' third, whichever of the two locals holds it.
        If GeneralDebugFlag = gendebugEnum.gendebugStatup Then
            DebugString = "In SetupSolverForUnarchive, data available = " & ToSTR(ScenarioMgr.DoesCurrentHaveDataAvailable())
            DebugStringTitle = ""
            DebugStringLevel = 1
            WriteDebugLineToFile(DebugString, 0, DebugStringTitle, DebugStringLevel, 0, False)
        End If

        ' With no data there is nothing to set up, so the function leaves without changing any
        ' further state.
        If ScenarioMgr.DoesCurrentHaveDataAvailable() = False Then

            Return ""
        Else

            If GeneralDebugFlag = gendebugEnum.gendebugStatup Then
                DebugStringTitle = "In SetupSolverForUnarchive, model defined = " & ToSTR(AreAllObjDefined())
                DebugString = ""
                DebugStringLevel = 1
                WriteDebugLineToFile(DebugStringTitle, 0, DebugString, DebugStringLevel, 0, False)
            End If
            ' The only early return that yields a fixed message rather than an empty string or a
            ' step name.
            If AreAllObjDefined() = False Then
                Return "- Model Is Not all defined"
            End If
            Action = "Setting connection data"
            If GeneralDebugFlag = gendebugEnum.gendebugStatup Then
                DebugString = "SetupSolverForUnarchive: " & Action
                DebugStringTitle = ""
                DebugStringLevel = 1
                WriteDebugLineToFile(DebugString, 0, DebugStringTitle, DebugStringLevel, 0, False)
            End If
            ' Connections are made before system data and arrays are built, which later steps
            ' depend on.
            AutoConnectAll(True, False)

            Action = "Setting up arrays And status"
            If GeneralDebugFlag = gendebugEnum.gendebugStatup Then
                DebugStringTitle = "SetupSolverForUnarchive: " & Action
                DebugString = ""
                DebugStringLevel = 1
                WriteDebugLineToFile(DebugStringTitle, 0, DebugString, DebugStringLevel, 0, False)
            End If

            SetupSystemData(False)
            SetupAmbientFluids()

            ' Any analysis type other than steady is set up as the transient XTS type.
            If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                If GeneralDebugFlag = gendebugEnum.gendebugStatup Then
                    DebugString = "Calling SetupInitialSolverData steady"
                    DebugStringTitle = ""
                    DebugStringLevel = 1
                    WriteDebugLineToFile(DebugString, 0, DebugStringTitle, DebugStringLevel, 0, False)
                End If
                SetupInitialSolverData(analysisTypeEnum.analysisTypeSteady, True)
            Else
                If GeneralDebugFlag = gendebugEnum.gendebugStatup Then
                    DebugStringTitle = "Calling SetupInitialSolverData transient"
                    DebugString = ""
                    DebugStringLevel = 1
                    WriteDebugLineToFile(DebugStringTitle, 0, DebugString, DebugStringLevel, 0, False)
                End If
                SetupInitialSolverData(analysisTypeEnum.analysisTypeTransientXTS, True)
            End If

            Action = "Setting up model to run"
            If GeneralDebugFlag = gendebugEnum.gendebugStatup Then
                DebugString = "SetupSolverForUnarchive: " & Action
                DebugStringTitle = ""
                DebugStringLevel = 1
                WriteDebugLineToFile(DebugString, 0, DebugStringTitle, DebugStringLevel, 0, False)
            End If
            ' The fatal-error check right after this call is the only one in the function; errors
            ' from later steps do not stop the sequence.
            SetupModelToRun(True, False, True)

            If FatalSolverErrorExists() Then
                ' Action still holds "Setting up model to run" here, and that text is what the
                ' caller receives.
                Return Action
            End If

            Action = "Checking configuration"
            If GeneralDebugFlag = gendebugEnum.gendebugStatup Then
                DebugStringTitle = "SetupSolverForUnarchive: " & Action
                DebugString = ""
                DebugStringLevel = 1
                WriteDebugLineToFile(DebugStringTitle, 0, DebugString, DebugStringLevel, 0, False)
            End If
            ChkConfig(False)

            ' Whether costs are set depends on OptimizationData.OptimizeLevel when automated
            ' sizing is used anywhere, and on CostOrSizingLevel otherwise; in either case a level
            ' of 2 or more is needed, so a level of 1 skips both pipe and junction costs.
            If (IsAutomatedSizingUsedAny()) Then
                If Not (OptimizationData.OptimizeLevel < 2) Then
                    Action = "Setting the pipe costs"
                    If GeneralDebugFlag = gendebugEnum.gendebugStatup Then
                        DebugString = "SetupSolverForUnarchive: " & Action
                        DebugStringTitle = ""
                        DebugStringLevel = 1
                        WriteDebugLineToFile(DebugString, 0, DebugStringTitle, DebugStringLevel, 0, False)
                    End If
                    ' Unique pipes are set before their costs are computed.
                    SetUniquePipes()
                    SetPipeCosts()

                    ' Index 0 stays 0 and each entry from 1 to MaxJctIndex holds its own index,
                    ' for example MaxJctIndex 3 gives {0, 1, 2, 3}.
                    Dim Jcts(0 To MaxJctIndex) As Integer
                    For L1 = 1 To MaxJctIndex
                        Jcts(L1) = L1   ' Was looping from 1 to NumJctsWithOptData (Dynamic). This could change during array.
                    Next L1
                    Action = "Setting the junction costs"
                    If GeneralDebugFlag = gendebugEnum.gendebugStatup Then
                        DebugStringTitle = "SetupSolverForUnarchive: " & Action
                        DebugString = ""
                        DebugStringLevel = 1
                        WriteDebugLineToFile(DebugStringTitle, 0, DebugString, DebugStringLevel, 0, False)
                    End If
                    ' The comparison with zero is stored but never used, so junction-cost problems
                    ' do not stop the setup here.
                    UnusedB = (SetAndCheckJctCosts(Jcts, False) <> 0)
                End If
            Else
                ' Same cost steps as the automated-sizing branch, gated by the general cost or
                ' sizing level instead.
                If Not (CInt(CostOrSizingLevel()) < 2) Then
                    Action = "Setting the pipe costs"
                    If GeneralDebugFlag = gendebugEnum.gendebugStatup Then
                        DebugString = "SetupSolverForUnarchive: " & Action
                        DebugStringTitle = ""
                        DebugStringLevel = 1
                        WriteDebugLineToFile(DebugString, 0, DebugStringTitle, DebugStringLevel, 0, False)
                    End If
                    SetUniquePipes()
                    SetPipeCosts()

                    Dim Jcts(0 To MaxJctIndex) As Integer
                    For L1 = 1 To MaxJctIndex
                        Jcts(L1) = L1   ' Was looping from 1 to NumJctsWithOptData (Dynamic). This could change during array.
                    Next L1
                    Action = "Setting the junction costs"
                    If GeneralDebugFlag = gendebugEnum.gendebugStatup Then
                        DebugStringTitle = "SetupSolverForUnarchive: " & Action
                        DebugString = ""
                        DebugStringLevel = 1
                        WriteDebugLineToFile(DebugStringTitle, 0, DebugString, DebugStringLevel, 0, False)
                    End If
                    UnusedB = (SetAndCheckJctCosts(Jcts, False) <> 0)
                End If

            End If

            Action = "Setting the equations"
            If GeneralDebugFlag = gendebugEnum.gendebugStatup Then
                DebugString = "SetupSolverForUnarchive: " & Action
                DebugStringTitle = ""
                DebugStringLevel = 1
                WriteDebugLineToFile(DebugString, 0, DebugStringTitle, DebugStringLevel, 0, False)
            End If
            ' Runs after any cost setup and before the closed-portion data.
            SetNEQNS()

            Action = "Setting the data for closed portions"
            If GeneralDebugFlag = gendebugEnum.gendebugStatup Then
                DebugStringTitle = "SetupSolverForUnarchive: " & Action
                DebugString = ""
                DebugStringLevel = 1
                WriteDebugLineToFile(DebugStringTitle, 0, DebugString, DebugStringLevel, 0, False)
            End If
            ' Both conditions are evaluated because VB's And does not short-circuit;
            ' closed-portion setup runs only when GSC is enabled and the access mode is Use.
            If (GSCEnabled And FORMMDI.gscAccess = gscAccessEnum.gscAccessUse) Then
                If GeneralDebugFlag = gendebugEnum.gendebugStatup Then
                    DebugString = "SetupSolverForUnarchive: calling GSCManager.SetupSolver"
                    DebugStringTitle = ""
                    DebugStringLevel = 1
                    WriteDebugLineToFile(DebugString, 0, DebugStringTitle, DebugStringLevel, 0, False)
                End If
                ' Action is "Setting the data for closed portions" at this point, and the Boolean
                ' result is discarded.
                UnusedB = GSCManager.SetupSolver(Action)
            End If


            ' IF we reach here, there are no fatal errors; warnings may be possible
            SetupSolverForUnarchive = ""

            If GeneralDebugFlag = gendebugEnum.gendebugStatup Then
                DebugStringTitle = "Leaving SetupSolverForUnarchive"
                DebugString = ""
                DebugStringLevel = 1
                WriteDebugLineToFile(DebugStringTitle, 0, DebugString, DebugStringLevel, 0, False)
            End If
            ' The empty string assigned through the function name above is what this exit returns.
            Exit Function

        End If
    End Function

#End Region
End Module
