' Sets pressures along a run of pipes in a solver leg that is isolated from flow, starting at a
' pipe with a known pressure and walking outward both ways. Along the way it writes pipe-end and
' junction stagnation pressures with elevation corrections and resets solution statuses in the
' shared PipeObj, JctObj and SolverLegObj arrays. The remaining routines work on output and model
' state: they look up multi-scenario output rows, decide whether the current scenario's output is
' shown, and restore tank reference-pressure flags after a cancelled solve. They also build
' heat-transfer result text for one pipe, pick the outermost applied wall-layer temperature, and
' post messages for negative flows and closed sprays in a named group. GetPipeHTResultStrings
' opens the multi-scenario output files itself when UseOutputFileOnly is set, and closes them
' before returning.
Imports CodeBase.ErrorMgrModule.ErrorMgr
Imports System.Math
Imports CodeBase.encodeDecodeUtilities
Imports DevExpress.XtraEditors
Imports C1.C1Excel
Imports C1.Win.C1FlexGrid
Imports DevExpress.XtraDialogs
Imports System.Management
Imports System.Data.SqlClient
Imports System.IO
Imports System.Web.HttpUtility

Partial Module SolveMod
    ''' <summary>
    ''' PressureInPipeSeqNum is the leg sequence number of the pipe that holds SetPressure, and it
    ''' must lie within StartPipeRun..EndPipeRun, because the Do loop body runs once before its exit
    ''' test. PressureUpDown says which end of that pipe SetPressure belongs to: 1 means the
    ''' PipeEndIndex end, and any other value means the opposite end. The first pass walks down to
    ''' StartPipeRun through the junction at each pipe's PipeEndIndex end. The second pass walks up
    ''' to EndPipeRun through the junction at the other end.
    ''' </summary>
    Private Sub SetIsolatedPipeRunPressure(ByVal SetPressure As Double, ByVal LegIndex As Integer, ByVal PressureInPipeSeqNum As Integer, ByVal PressureUpDown As Integer, ByVal StartPipeRun As Integer, ByVal EndPipeRun As Integer)
        Dim PipeSeqNum As Integer
        Dim CurrentPipeIndex As Integer
        Dim CurrentJctIndex As Integer
        Dim UpstreamDownstreamLoop As Integer
        Dim TempPressureUpDown As Integer
        Dim TempPressure As Double

        ' Each pass restarts from the reference pipe with the caller's pressure and direction, so
        ' the second pass does not depend on where the first pass stopped.
        For UpstreamDownstreamLoop = 1 To 2
            'Set pressure to all pipes through isolated pipe run
            PipeSeqNum = PressureInPipeSeqNum
            TempPressure = SetPressure
            TempPressureUpDown = PressureUpDown
            Do
                ' PipeIndex turns a position in the leg into a global PipeObj index, and
                ' PipeIndexSigned carries the pipe's orientation in the leg as its sign.
                CurrentPipeIndex = SolverLegObj(LegIndex).PipeIndex(PipeSeqNum)
                Dim PipeEndIndex As Integer
                Dim OtherPipeEndIndex As Integer
                ' A positive signed index means the pipe's end 1 faces the lower-sequence side of
                ' the leg. A negative one swaps the roles, so PipeEndIndex always names the
                ' lower-sequence end.
                If SolverLegObj(LegIndex).PipeIndexSigned(PipeSeqNum) > 0 Then
                    PipeEndIndex = 1
                    OtherPipeEndIndex = 2
                Else
                    PipeEndIndex = 2
                    OtherPipeEndIndex = 1
                End If
                If UpstreamDownstreamLoop = 1 Then
                    CurrentJctIndex = PipeObj(CurrentPipeIndex).JctIndexAtPipeEnd(PipeEndIndex)
                Else
                    CurrentJctIndex = PipeObj(CurrentPipeIndex).JctIndexAtPipeEnd(OtherPipeEndIndex)
                End If

                ' The reference pipe was already written in pass 1 from the same SetPressure and
                ' PressureUpDown, so pass 2 would only recompute identical values for it.
                If Not (UpstreamDownstreamLoop = 2 And PipeSeqNum = PressureInPipeSeqNum) Then
                    ' With direction 1, TempPressure is the pressure at the PipeEndIndex end, and
                    ' the other end adds the static head over the elevation drop. For example,
                    ' TempPressure 100, an HToP factor of 0.4, and end elevations 50 and 40 give
                    ' 100 + 0.4 × 10 = 104 at the other end.
                    If TempPressureUpDown = 1 Then
                        'pressure down stream of referenced pipe run
                        PipeObj(CurrentPipeIndex).OutputPressureStag(PipeEndIndex) = TempPressure
                        PipeObj(CurrentPipeIndex).OutputPressureStag(OtherPipeEndIndex) = TempPressure + _
                         HToP(CurrentPipeIndex, G, True, True) * (PipeObj(CurrentPipeIndex).PipeElevationFeet(PipeEndIndex) - _
                         PipeObj(CurrentPipeIndex).PipeElevationFeet(OtherPipeEndIndex))
                        ' Clearing the status lets later solver steps treat this pipe as having a
                        ' pressure solution rather than keeping any earlier isolation marker.
                        PipeObj(CurrentPipeIndex).SolutionStatus = SolStatusName.None

                    Else
                        'Pressure in pipe run upstream from referenced pressure
                        PipeObj(CurrentPipeIndex).OutputPressureStag(PipeEndIndex) = TempPressure - _
                            HToP(CurrentPipeIndex, G, True, True) * (PipeObj(CurrentPipeIndex).PipeElevationFeet(PipeEndIndex) - _
                            PipeObj(CurrentPipeIndex).PipeElevationFeet(OtherPipeEndIndex))
                        ' In this direction TempPressure belongs to the other end, so the
                        ' elevation term is subtracted for the PipeEndIndex end. With the numbers
                        ' above, that end gets 100 − 4 = 96.
                        PipeObj(CurrentPipeIndex).OutputPressureStag(OtherPipeEndIndex) = TempPressure
                        PipeObj(CurrentPipeIndex).SolutionStatus = SolStatusName.None
                    End If
                End If
                ' Pass 1 uses the junction at the PipeEndIndex end, which is the junction between
                ' this pipe and the pipe at the next lower sequence number.
                If UpstreamDownstreamLoop = 1 Then
                    'set tank junction equal to tmp pressure
                    If PipeSeqNum = StartPipeRun Then
                        'Set JunctionPressure to adjacent pipe end pressure
                        If JctObj(CurrentJctIndex).SolutionStatus = SolStatusName.IsolatedTankConnectedToPipeRun Then
                            ' Pass 1 clears only IsolatedTankConnectedToPipeRun at the start
                            ' boundary; pass 2 clears only TankBackFlowIsolatesPipeRun at the end
                            ' boundary.
                            JctObj(CurrentJctIndex).SolutionStatus = SolStatusName.None
                        Else
                            'these statuses must be reset in case last solve found the pipe run isolated and 
                            ' and set them to the current value so calculations at the tank junction are done
                            If JctObj(CurrentJctIndex).SolutionStatus = SolStatusName.ReducingFlowFromTank And JctObj(CurrentJctIndex).NumberOfPipes = 2 Then
                                ' When flow can pass the two-pipe tank junction, the status goes
                                ' back to None. Otherwise the new status depends on whether this
                                ' run's pipe is the junction's pipe 1.
                                If CanFlowGoThroughJct(CurrentJctIndex) = True Then
                                    'check that the non isolated pipe was not isolated for a backflow reason
                                    JctObj(CurrentJctIndex).SolutionStatus = SolStatusName.None
                                ElseIf JctObj(CurrentJctIndex).PipeIndex(1) = CurrentPipeIndex Then
                                    'this statement says that the non isolated pipe is the Pipe1 pipe if the tank
                                    JctObj(CurrentJctIndex).SolutionStatus = SolStatusName.IsolatedTankConnectedToPipeRun
                                Else
                                    'this statement says tnat non-isolated pipe is pipe2 or pipe3
                                    JctObj(CurrentJctIndex).SolutionStatus = SolStatusName.TankBackFlowIsolatesPipeRun
                                End If
                            Else
                                ' Any other prior status at the boundary junction is cleared to
                                ' None.
                                JctObj(CurrentJctIndex).SolutionStatus = SolStatusName.None
                            End If
                        End If
                        ' Junctions with per-pipe connection elevations get the pipe-end pressure
                        ' shifted by the head between this pipe's connection elevation and the
                        ' junction elevation. Other junctions copy the pipe-end pressure
                        ' unchanged.
                        If JctObj(CurrentJctIndex).SpecificJunctionType.JctHasPipeValues Then
                            JctObj(CurrentJctIndex).OutputPressureStag = PipeObj(CurrentPipeIndex).OutputPressureStag(PipeEndIndex) + _
                                HToP(CurrentPipeIndex, G, True, False) * (JctObj(CurrentJctIndex).PipeElevationFeet(PipeObj(CurrentPipeIndex).Number) - _
                                JctObj(CurrentJctIndex).JctElevation(1))
                        Else
                            JctObj(CurrentJctIndex).OutputPressureStag = PipeObj(CurrentPipeIndex).OutputPressureStag(PipeEndIndex)
                        End If
                    Else
                        ' An interior junction gets a pressure here, and TempPressure is reset so
                        ' that the walk continues into the pipe at PipeSeqNum − 1.
                        If JctObj(CurrentJctIndex).SpecificJunctionType.JctHasPipeValues Then
                            JctObj(CurrentJctIndex).OutputPressureStag = PipeObj(CurrentPipeIndex).OutputPressureStag(PipeEndIndex) + _
                            HToP(CurrentPipeIndex, G, True, False) * (JctObj(CurrentJctIndex).PipeElevationFeet(PipeObj(CurrentPipeIndex).Number) - JctObj(CurrentJctIndex).JctElevation(1))
                            ' TempPressure starts at the junction-elevation pressure, and is then
                            ' moved to the next pipe's own connection elevation using this pipe's
                            ' HToP factor.
                            TempPressure = JctObj(CurrentJctIndex).OutputPressureStag
                            ' The guard keeps the lookup of the next pipe inside the run. Past
                            ' StartPipeRun the loop ends anyway, so no adjustment is needed.
                            If Not PipeSeqNum - 1 < StartPipeRun Then
                                TempPressure = TempPressure + HToP(CurrentPipeIndex, G, True, False) * (JctObj(CurrentJctIndex).JctElevation(1) - _
                                 JctObj(CurrentJctIndex).PipeElevationFeet(PipeObj(SolverLegObj(LegIndex).PipeIndex(PipeSeqNum - 1)).Number))
                            End If
                        ElseIf JctObj(CurrentJctIndex).PipeIndex(2) = CurrentPipeIndex And JctObj(CurrentJctIndex).NumberOfPipes = 2 Then
                            'Dont need to add change in pressuure for a single pipe line at the junction
                            JctObj(CurrentJctIndex).OutputPressureStag = PipeObj(CurrentPipeIndex).OutputPressureStag(PipeEndIndex) + _
                            DP_JctHydro(CurrentJctIndex)
                            ' For a two-pipe junction where this pipe is pipe 2, the junction
                            ' pressure adds DP_JctHydro instead of an elevation term. That same
                            ' value is carried on to the next pipe.
                            TempPressure = JctObj(CurrentJctIndex).OutputPressureStag
                        Else
                            ' For every other junction, the pressure is corrected to the junction
                            ' elevation and carried on as is, with no shift to the next pipe's
                            ' connection elevation.
                            JctObj(CurrentJctIndex).OutputPressureStag = PipeObj(CurrentPipeIndex).OutputPressureStag(PipeEndIndex) + _
                            HToP(CurrentPipeIndex, G, True, False) * (JctObj(CurrentJctIndex).PipeElevationFeet(PipeObj(CurrentPipeIndex).Number) - _
                            JctObj(CurrentJctIndex).JctElevation(1))
                            TempPressure = JctObj(CurrentJctIndex).OutputPressureStag
                        End If
                        JctObj(CurrentJctIndex).SolutionStatus = SolStatusName.None
                        ' The next lower pipe meets this junction at its opposite end, so
                        ' direction 2 makes the next cycle assign TempPressure to that pipe's
                        ' OtherPipeEndIndex end.
                        TempPressureUpDown = 2
                    End If
                    GoTo SkipToNextCycle
                Else
                    ' In pass 2, the junction at the OtherPipeEndIndex end joins this pipe to the
                    ' next higher pipe, and EndPipeRun marks the far boundary.
                    If PipeSeqNum = EndPipeRun Then
                        'Set JunctionPressure to adjacent pipe end pressure
                        If JctObj(CurrentJctIndex).SolutionStatus = SolStatusName.TankBackFlowIsolatesPipeRun Then
                            JctObj(CurrentJctIndex).SolutionStatus = SolStatusName.None
                        Else
                            'these statuses must be reset in case last solve found the pipe run isolated and 
                            ' and set them to the current value so calculations at the tank junction are done
                            If JctObj(CurrentJctIndex).SolutionStatus = SolStatusName.ReducingFlowFromTank And JctObj(CurrentJctIndex).NumberOfPipes = 2 Then
                                If CanFlowGoThroughJct(CurrentJctIndex) = True Then
                                    'check that the non isolated pipe was not isolated for a backflow reason
                                    JctObj(CurrentJctIndex).SolutionStatus = SolStatusName.None
                                ElseIf JctObj(CurrentJctIndex).PipeIndex(1) = CurrentPipeIndex Then
                                    'this statement says that the non isolated pipe is the Pipe1 pipe if the tank
                                    JctObj(CurrentJctIndex).SolutionStatus = SolStatusName.IsolatedTankConnectedToPipeRun
                                Else
                                    'this statement says tnat non-isolated pipe is pipe2 or pipe3
                                    JctObj(CurrentJctIndex).SolutionStatus = SolStatusName.TankBackFlowIsolatesPipeRun
                                End If
                            Else
                                JctObj(CurrentJctIndex).SolutionStatus = SolStatusName.None
                            End If
                        End If
                        ' The boundary junction pressure here comes from the pipe's
                        ' OtherPipeEndIndex end, mirroring the start-boundary case, which uses
                        ' PipeEndIndex.
                        If JctObj(CurrentJctIndex).SpecificJunctionType.JctHasPipeValues Then
                            JctObj(CurrentJctIndex).OutputPressureStag = PipeObj(CurrentPipeIndex).OutputPressureStag(OtherPipeEndIndex) + _
                                 HToP(CurrentPipeIndex, G, True, False) * (JctObj(CurrentJctIndex).PipeElevationFeet(PipeObj(CurrentPipeIndex).Number) - _
                                 JctObj(CurrentJctIndex).JctElevation(1))
                        Else
                            JctObj(CurrentJctIndex).OutputPressureStag = PipeObj(CurrentPipeIndex).OutputPressureStag(OtherPipeEndIndex)
                        End If
                    Else
                        ' An interior junction on the upward walk sets TempPressure for the pipe
                        ' at PipeSeqNum + 1, with the same elevation shift to that pipe's
                        ' connection elevation as in pass 1.
                        If JctObj(CurrentJctIndex).SpecificJunctionType.JctHasPipeValues Then
                            JctObj(CurrentJctIndex).OutputPressureStag = PipeObj(CurrentPipeIndex).OutputPressureStag(OtherPipeEndIndex) + _
                            HToP(CurrentPipeIndex, G, True, False) * (JctObj(CurrentJctIndex).PipeElevationFeet(PipeObj(CurrentPipeIndex).Number) - JctObj(CurrentJctIndex).JctElevation(1))
                            TempPressure = JctObj(CurrentJctIndex).OutputPressureStag
                            ' The guard keeps the next-pipe lookup at or below EndPipeRun.
                            If Not PipeSeqNum + 1 > EndPipeRun Then
                                TempPressure = TempPressure + HToP(CurrentPipeIndex, G, True, False) * (JctObj(CurrentJctIndex).JctElevation(1) - _
                                 JctObj(CurrentJctIndex).PipeElevationFeet(PipeObj(SolverLegObj(LegIndex).PipeIndex(PipeSeqNum + 1)).Number))
                            End If
                        ElseIf JctObj(CurrentJctIndex).PipeIndex(1) = CurrentPipeIndex And JctObj(CurrentJctIndex).NumberOfPipes = 2 Then
                            'Dont' need to add change in pressure for a single pipe line at the junction
                            JctObj(CurrentJctIndex).OutputPressureStag = PipeObj(CurrentPipeIndex).OutputPressureStag(OtherPipeEndIndex)
                            ' When this pipe is pipe 1 of a two-pipe junction, the junction keeps
                            ' the bare pipe-end pressure. DP_JctHydro is added only to the value
                            ' carried to the next pipe.
                            TempPressure = JctObj(CurrentJctIndex).OutputPressureStag + DP_JctHydro(CurrentJctIndex)
                        Else
                            JctObj(CurrentJctIndex).OutputPressureStag = PipeObj(CurrentPipeIndex).OutputPressureStag(OtherPipeEndIndex) + _
                            HToP(CurrentPipeIndex, G, True, False) * (JctObj(CurrentJctIndex).PipeElevationFeet(PipeObj(CurrentPipeIndex).Number) - JctObj(CurrentJctIndex).JctElevation(1))
                            ' The junction pressure is corrected to the junction elevation, and
                            ' the carried pressure adds DP_JctHydro on top of that.
                            TempPressure = JctObj(CurrentJctIndex).OutputPressureStag + DP_JctHydro(CurrentJctIndex)
                        End If
                        JctObj(CurrentJctIndex).SolutionStatus = SolStatusName.None
                        ' The next higher pipe meets this junction at its PipeEndIndex end, so
                        ' direction 1 makes the next cycle assign TempPressure to that end.
                        TempPressureUpDown = 1
                    End If
                End If
SkipToNextCycle:
                ' Pass 1 steps down and pass 2 steps up. Each pass stops when the sequence number
                ' leaves StartPipeRun..EndPipeRun, so a reference pipe at StartPipeRun gives a
                ' one-cycle first pass.
                If UpstreamDownstreamLoop = 1 Then
                    PipeSeqNum = PipeSeqNum - 1
                Else
                    PipeSeqNum = PipeSeqNum + 1
                End If
            Loop Until PipeSeqNum < StartPipeRun Or PipeSeqNum > EndPipeRun
        Next 'UpstreamDownstreamLoop

    End Sub

    ''' <summary>
    ''' Returns the first row, from 1 to NumItems, of the chosen summary store whose object index
    ''' and scenario index both match. It returns 0 when nothing matches or when ObjType is not one
    ''' of the five handled types. For example, rows (object 3, scenario 1) and (object 3, scenario
    ''' 2) searched for object 3, scenario 2 give 2.
    ''' </summary>
    Private Function GetOutputRowForObjIndex(ByVal ObjType As ComponentData.objtypesEnum, ByVal ObjIndex As Integer, ByVal SceanrioIndex As Integer) As Integer

        Dim ResultRow As Integer
        Dim I As Integer

        ResultRow = 0
        ' Every case runs the same linear search; only the store being searched differs.
        Select Case ObjType
            Case ComponentData.objtypesEnum.objtypeSlurryOutput
                With MSSlurryOutput
                    For I = 1 To .NumItems
                        If .CurrentScenarioObjIndex(I) = ObjIndex Then
                            If .ScenIndex(I) = SceanrioIndex Then
                                ResultRow = I
                                Exit For
                            End If
                        End If
                    Next
                End With
            Case ComponentData.objtypesEnum.objtypeHexSummary
                With MSHexSumOutput
                    For I = 1 To .NumItems
                        If .CurrentScenarioObjIndex(I) = ObjIndex Then
                            If .ScenIndex(I) = SceanrioIndex Then
                                ResultRow = I
                                Exit For
                            End If
                        End If
                    Next
                End With
            Case ComponentData.objtypesEnum.objtypePumpSummary
                With MSPumpSumOutput
                    For I = 1 To .NumItems
                        If .CurrentScenarioObjIndex(I) = ObjIndex Then
                            If .ScenIndex(I) = SceanrioIndex Then
                                ResultRow = I
                                Exit For
                            End If
                        End If
                    Next
                End With
            Case ComponentData.objtypesEnum.objtypeTankSummary
                With MSTankSumOutput
                    For I = 1 To .NumItems
                        If .CurrentScenarioObjIndex(I) = ObjIndex Then
                            If .ScenIndex(I) = SceanrioIndex Then
                                ResultRow = I
                                Exit For
                            End If
                        End If
                    Next
                End With
            Case ComponentData.objtypesEnum.objtypeValveSummary
                With MSValveSumOutput
                    For I = 1 To .NumItems
                        If .CurrentScenarioObjIndex(I) = ObjIndex Then
                            If .ScenIndex(I) = SceanrioIndex Then
                                ResultRow = I
                                Exit For
                            End If
                        End If
                    Next
                End With
        End Select
        Return ResultRow
    End Function
    Private Sub AutoVaryValveUpdate(ByVal LocalAutoVaryCurrentCycleTime_ms As Single)
    End Sub
    Private Sub AutoVaryValveSetup(ByVal JctIndex As Integer)

    End Sub
    Private Sub AutoVaryValveFinish()
    End Sub
    Private Sub AutoVaryWriteOutput(ByVal JctIndex As Integer, ByVal ThisIsThePrimaryValve As Boolean)
    End Sub
    ''' <summary>
    ''' In multi-scenario display mode, the result is True only when the current scenario number is
    ''' among the displayed scenario indices, so zero displayed scenarios gives False. Otherwise any
    ''' existing output counts as displayed.
    ''' </summary>
    Friend Function IsCurrentScenarioOutputDisplayed() As Boolean
        Dim ScenarioIndex As Integer
        Dim ScenarioDisplayed As Boolean

        ScenarioDisplayed = False
        If OutputData.MultiScenDisplay = 1 Then
            For ScenarioIndex = 1 To MSOutputNumScenarios
                If MSOutputScenarioIndex(ScenarioIndex) = ScenarioMgr.CurrentNumber Then
                    ScenarioDisplayed = True
                End If
            Next
        Else
            If OutputData.IsThereOutput Then
                ScenarioDisplayed = True
            End If
        End If
        Return ScenarioDisplayed
    End Function
    ''' <summary>
    ''' Clears solver status on the model, then turns reference pressure back on for some tanks,
    ''' marks the graphics for redraw, and sets the model status again.
    ''' </summary>
    Friend Sub ResetModelToOnCancel()
        Dim I As Integer
        'Reset things that could be changed by interactive solve hot keys or ctrl-clicks despite cancel
        ClearModelStatus(True)
        ' The tank loop runs only when JctTank exists, and it visits every junction index up to
        ' MaxJctIndex. Only tank junctions are changed, and only those whose tank type is not
        ' CONSTPRESS.
        If Not JctTank Is Nothing Then
            For I = 1 To MaxJctIndex
                With JctObj(I)
                    If .JctType = JctTypeName.Tank Then
                        If .JTank.TankType <> TankTypeName.CONSTPRESS Then
                            ' In application 1, tanks whose parameters were known initially are
                            ' made reference-pressure tanks again.
                            If GetAppNumber("") = 1 Then 'STEADY
                                If .JTank.KnownParametersInitially Then
                                    If Not .JTank.IsReferencePressure Then
                                        .JTank.IsReferencePressure = True
                                    End If
                                End If
                            ElseIf GetAppNumber("") = 6 Then 'TRANSIENT
                                ' In application 6, the test is reversed: tanks without known
                                ' initial conditions are made reference-pressure tanks again.
                                If Not .JTank.KnownInitialConditions Then
                                    If Not .JTank.IsReferencePressure Then
                                        .JTank.IsReferencePressure = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                End With
            Next
        End If
        GraphicsChange = True                                       'Need to redraw the screen
        ' These debug lines write the current Err description after each status call, but only
        ' when the debug flag is set to the interactive-cancel value.
        If GeneralDebugFlag = gendebugEnum.gendebugInterCancel Then WriteDebugLineToFile("ClearModelStatus Error = " & Err.Description, 0, "", 1, 0, False)
        Call SetModelStatus(False, False, True)                      'but only the global model currently exists
        If GeneralDebugFlag = gendebugEnum.gendebugInterCancel Then WriteDebugLineToFile("SetModelStatus Error = " & Err.Description, 0, "", 1, 0, False)

    End Sub
    ''' <summary>
    ''' Builds display strings for one pipe's heat-transfer results: six inlet values, six outlet
    ''' values and the ambient temperature. It also fills PipeParamValue with the requested pipe
    ''' outputs in the given units. InletText and OutletText are filled at indices 0 to 5, while
    ''' PipeParams, PipeParamUnits and PipeParamValue are used from index 1 to NumPipeParams.
    ''' </summary>
    Friend Sub GetPipeHTResultStrings(ByRef PipeIndex As Integer, ByRef NumInsulations As Integer, ByRef InletText() As String, ByRef OutletText() As String, ByRef TAmb As String, ByRef LocalTemperatureUnits As String, ByVal NumPipeParams As Integer, ByVal PipeParams() As Integer, ByVal PipeParamUnits() As String, ByRef PipeParamValue() As Double)
        Dim ParamValues(MaxPipeIndex) As Double
        Dim [ParamArray](13) As Double
        Dim ParamMaxAbsoluteValue As Double
        Dim ParamMinAbsoluteValue As Double
        Dim ParameterIndex As Integer
        Dim CloseFile As Boolean

        ' When results come only from the output file, this routine opens the files and passes
        ' CloseFile to each reader. It closes the files again at the end.
        If UseOutputFileOnly = True Then
            CloseFile = True
            Call OpenMSOutputFiles()
        End If
        ' The preferred degree unit is the default. It is replaced by the display units of the
        ' first displayed pipe heat-transfer parameter that has a degree unit type and valid
        ' units.
        LocalTemperatureUnits = ParameterData.PreferredUnits(UnitsDataPak.UnitsEnum.DegreeUnit)
        For ParameterIndex = 1 To OutputData.NumPipeHTParamsUsed
            If PipeHTOutputParams(OutputData.DisplayOrderPipeHT(ParameterIndex).ParamID).UnitType = UnitsDataPak.UnitsEnum.DegreeUnit Then
                If UnitsExist(OutputData.DisplayOrderPipeHT(ParameterIndex).OutputDisplayUnits) Then
                    LocalTemperatureUnits = OutputData.DisplayOrderPipeHT(ParameterIndex).OutputDisplayUnits
                    Exit For
                End If
            End If
        Next
        NumInsulations = 0
        'Inner surface result are always in screen units
        ReDim ParamValues(MaxPipeIndex)
        ' Output codes 2 to 14 fill slots 1 to 13 in order. Slots 1–6 are inlet values, 7–12 are
        ' outlet values, and 13 is the ambient temperature. Each call fills an array indexed by
        ' pipe, of which only this pipe's entry is kept.
        Call GetPipeHTOutputVars(ParamValues, 2, LocalTemperatureUnits, PipeIndex, CloseFile, True)
        [ParamArray](1) = ParamValues(PipeIndex)
        Call GetPipeHTOutputVars(ParamValues, 3, LocalTemperatureUnits, PipeIndex, CloseFile, True)
        [ParamArray](2) = ParamValues(PipeIndex)
        Call GetPipeHTOutputVars(ParamValues, 4, LocalTemperatureUnits, PipeIndex, CloseFile, True)
        [ParamArray](3) = ParamValues(PipeIndex)
        Call GetPipeHTOutputVars(ParamValues, 5, LocalTemperatureUnits, PipeIndex, CloseFile, True)
        [ParamArray](4) = ParamValues(PipeIndex)
        Call GetPipeHTOutputVars(ParamValues, 6, LocalTemperatureUnits, PipeIndex, CloseFile, True)
        [ParamArray](5) = ParamValues(PipeIndex)
        Call GetPipeHTOutputVars(ParamValues, 7, LocalTemperatureUnits, PipeIndex, CloseFile, True)
        [ParamArray](6) = ParamValues(PipeIndex)
        ' ReDim without Preserve gives the outlet and ambient reads a fresh zeroed array.
        ReDim ParamValues(MaxPipeIndex)
        Call GetPipeHTOutputVars(ParamValues, 8, LocalTemperatureUnits, PipeIndex, CloseFile, True)
        [ParamArray](7) = ParamValues(PipeIndex)
        Call GetPipeHTOutputVars(ParamValues, 9, LocalTemperatureUnits, PipeIndex, CloseFile, True)
        [ParamArray](8) = ParamValues(PipeIndex)
        Call GetPipeHTOutputVars(ParamValues, 10, LocalTemperatureUnits, PipeIndex, CloseFile, True)
        [ParamArray](9) = ParamValues(PipeIndex)
        Call GetPipeHTOutputVars(ParamValues, 11, LocalTemperatureUnits, PipeIndex, CloseFile, True)
        [ParamArray](10) = ParamValues(PipeIndex)
        Call GetPipeHTOutputVars(ParamValues, 12, LocalTemperatureUnits, PipeIndex, CloseFile, True)
        [ParamArray](11) = ParamValues(PipeIndex)
        Call GetPipeHTOutputVars(ParamValues, 13, LocalTemperatureUnits, PipeIndex, CloseFile, True)
        [ParamArray](12) = ParamValues(PipeIndex)
        Call GetPipeHTOutputVars(ParamValues, 14, LocalTemperatureUnits, PipeIndex, CloseFile, True)
        [ParamArray](13) = ParamValues(PipeIndex)
        ' The same min and max absolute values, taken over all 13 slots, are passed to every
        ' FormattedNumber call below.
        Find_MaxMin_AbsoluteValues_In_Array([ParamArray], 13, ParamMinAbsoluteValue, ParamMaxAbsoluteValue)
        For ParameterIndex = 1 To 6
            ' Values not above the special-output threshold are flags and are shown as their
            ' special text instead of a number.
            If [ParamArray](ParameterIndex) > GetSpecialOutputFlags(0, True) Then
                InletText(ParameterIndex - 1) = FormattedNumber([ParamArray](ParameterIndex), ParamMinAbsoluteValue, ParamMaxAbsoluteValue, OutputData.Digits)
                ' Slots 4–6 are checked in ascending order, so NumInsulations ends at the highest
                ' of them that holds a real value. For example, with slots 4 and 5 valid and slot
                ' 6 a flag, it ends at 2.
                If ParameterIndex = 4 Then NumInsulations = 1
                If ParameterIndex = 5 Then NumInsulations = 2
                If ParameterIndex = 6 Then NumInsulations = 3
            Else
                InletText(ParameterIndex - 1) = GetSpecialOutputText([ParamArray](ParameterIndex))
            End If
        Next
        ' Outlet slots 7–12 map to OutletText indices 0–5 by subtracting 7.
        For ParameterIndex = 7 To 12
            If [ParamArray](ParameterIndex) > GetSpecialOutputFlags(0, True) Then
                OutletText(ParameterIndex - 7) = FormattedNumber([ParamArray](ParameterIndex), ParamMinAbsoluteValue, ParamMaxAbsoluteValue, OutputData.Digits)
            Else
                OutletText(ParameterIndex - 7) = GetSpecialOutputText([ParamArray](ParameterIndex))
            End If
        Next
        If [ParamArray](13) > GetSpecialOutputFlags(0, True) Then
            TAmb = FormattedNumber([ParamArray](13), ParamMinAbsoluteValue, ParamMaxAbsoluteValue, OutputData.Digits)
        Else
            TAmb = GetSpecialOutputText([ParamArray](13))
        End If
        ' The pipe-output reads get a fresh zeroed array, and each call again keeps only this
        ' pipe's entry.
        ReDim ParamValues(MaxPipeIndex)
        For ParameterIndex = 1 To NumPipeParams
            Call GetPipeOutputVars(ParamValues, PipeParams(ParameterIndex), PipeParamUnits(ParameterIndex), PipeIndex, False, True, -1, CloseFile)
            PipeParamValue(ParameterIndex) = ParamValues(PipeIndex)
        Next
        If CloseFile Then
            Call CloseMSOutputFiles()
        End If
    End Sub
    ''' <summary>
    ''' Returns the wall temperature of the outermost applied resistance layer at one node, working
    ''' inward from the fifth level and falling back to the second level. SpecificNode, when 0 or
    ''' more, is capped at NumSections; for example, 12 with 10 sections becomes 10. Without it, the
    ''' to-node end uses the last node and any other location uses node 0.
    ''' </summary>
    Friend Function GetOuterSurfaceTemp(ByVal PipeIndex As Integer, ByVal Location As Integer, Optional ByVal SpecificNode As Long = -1) As Single
        Dim NodeIndex As Integer
        If SpecificNode > -1 Then
            If SpecificNode <= PipeObj(PipeIndex).PipeWallHT.NumSections Then
                NodeIndex = SpecificNode
            Else
                NodeIndex = PipeObj(PipeIndex).PipeWallHT.NumSections
            End If
        ElseIf Location = FlowEndEnum.toNode Then
            NodeIndex = PipeObj(PipeIndex).PipeWallHT.NumSections
        Else
            NodeIndex = 0
        End If
        ' Minus one marks "no layer chosen yet". Because of this, a stored value below zero at an
        ' outer layer also lets the search fall through to the next inner layer.
        Dim OuterTemp As Single = -1
        ' A layer is used only if it is applied and its order is greater than the next inner
        ' level's order.
        If PipeObj(PipeIndex).HTResistance(LocationOrderEnum.FifthLevel).Applied And PipeObj(PipeIndex).HTResistanceOrder(LocationOrderEnum.FifthLevel) > PipeObj(PipeIndex).HTResistanceOrder(LocationOrderEnum.FourthLevel) Then
            OuterTemp = CSng(PipeObj(PipeIndex).PipeWallHT(LocationOrderEnum.FifthLevel, NodeIndex))
        End If
        If OuterTemp < 0.0 And PipeObj(PipeIndex).HTResistance(LocationOrderEnum.FourthLevel).Applied And PipeObj(PipeIndex).HTResistanceOrder(LocationOrderEnum.FourthLevel) > PipeObj(PipeIndex).HTResistanceOrder(LocationOrderEnum.ThirdLevel) Then
            OuterTemp = CSng(PipeObj(PipeIndex).PipeWallHT(LocationOrderEnum.FourthLevel, NodeIndex))
        End If
        If OuterTemp < 0.0 And PipeObj(PipeIndex).HTResistance(LocationOrderEnum.ThirdLevel).Applied And PipeObj(PipeIndex).HTResistanceOrder(LocationOrderEnum.ThirdLevel) > PipeObj(PipeIndex).HTResistanceOrder(LocationOrderEnum.SecondLevel) Then
            OuterTemp = CSng(PipeObj(PipeIndex).PipeWallHT(LocationOrderEnum.ThirdLevel, NodeIndex))
        End If
        ' The second level needs no applied test and always supplies a value if nothing outer was
        ' chosen.
        If OuterTemp < 0.0 Then
            OuterTemp = CSng(PipeObj(PipeIndex).PipeWallHT(LocationOrderEnum.SecondLevel, NodeIndex))
        End If
        Return OuterTemp
    End Function


    Private Function JctIsInertialCheckValve(ByVal JctIndex As Integer) As Boolean
        Return False
    End Function
    ''' <summary>
    ''' Looks up the general group named by OutputData.NFPAGroupName and returns quietly if no such
    ''' group exists. Otherwise it posts one message listing every group pipe with negative flow,
    ''' plus one message per closed, shut-off spray in the group.
    ''' </summary>
    Private Sub ChecNFPAGroupFlows()
        Dim GroupIndex As Integer
        Dim NumNegativeFlowsFound As Integer = 0
        Dim PipesWithNegativeFlow() As Integer
        GroupIndex = WkspGroups.GetGroupNameIndex(OutputData.NFPAGroupName, Group_Cls.grouptypeEnum.grouptypeGeneral)
        If GroupIndex = 0 Then Return
        With WkspGroups.Item(GroupIndex)
            'check pipes for negative flows
            For GroupPipeIndex = 1 To .NumPipes
                Dim PipeIndex = .PipeIndex(GroupPipeIndex)
                ' Entries of zero in the group's pipe list are skipped before PipeObj is indexed.
                If PipeIndex > 0 Then
                    If PipeObj(PipeIndex).OutputFlowPipe < 0 Then
                        NumNegativeFlowsFound += 1
                        ' The array grows by one for each hit and is used from index 1, so slot 0
                        ' stays unused. The message reports user pipe numbers, not internal
                        ' indices.
                        ReDim Preserve PipesWithNegativeFlow(NumNegativeFlowsFound)
                        PipesWithNegativeFlow(NumNegativeFlowsFound) = PipeObj(PipeIndex).Number
                    End If
                End If
            Next
            If NumNegativeFlowsFound > 0 Then
                Dim InfoList As New List(Of String)
                For index = 1 To NumNegativeFlowsFound
                    InfoList.Add(CStr(PipesWithNegativeFlow(index)))
                Next
                MessageManager.addMessage(MessageMgr.messageTypeEnum.PipeNegFlowInNFPAPath, InfoList, -1, False)
            End If
            'check sprays for closed
            For GroupJctIndex = 1 To .NumJcts
                Dim JctIndex = .JctIndex(GroupJctIndex)
                ' A spray is reported only when it is both in the closed flow state and has the
                ' shut-off special condition.
                If JctIndex > 0 And JctObj(JctIndex).JctType = JunctionType.Spray Then
                    If JctObj(JctIndex).JSpray.FlowState = SprayFlow2FlowStateEnum.Closed And JctObj(JctIndex).SpecialCondition = JctSpecialConditionEnum.ShuttOff Then
                        Dim infoList As New List(Of String)
                        infoList.Add(CStr(JctObj(JctIndex).Number))
                        MessageManager.addMessage(MessageMgr.messageTypeEnum.SprayinNFPAPathClosed, infoList, JctObj(JctIndex).Number, False)
                    End If
                End If
            Next
        End With
    End Sub


End Module
