' Decides whether multi-condition transient events have become true during a transient solve, and
' starts new junction events. StartNewEventsMulti looks up a condition group and reads the
' monitored quantity of each simple event in it from the PipeObj and JctObj arrays. It passes that
' value and the event's threshold and operator to TestEvent. It then combines the results with the
' group's AND, OR or NOT operator, recursing into nested groups. UpdateEvents walks every
' junction, picks a level from its event flag and AbsoluteTime, and hands each qualifying junction
' to StartNewEvents_Fathom. ChempakPropertyFromP_Any turns a known property into a temperature,
' then asks Chempak for the wanted property at that pressure and temperature.
Partial Module SolveMod

    ''' <summary>
    ''' Returns True only when the group's combined test holds. It returns False when the group is
    ''' not found, when any exception escapes, or when no member left a result. JctIndex and
    ''' NextIndex are only handed on to nested calls, and CurrentTime is only read. Level counts the
    ''' nesting depth and grows by one per recursive call.
    ''' </summary>
    Friend Function StartNewEventsMulti(ByRef JctIndex As Integer, ByVal NextIndex As Integer, _
                                    ByVal MultiConditionalEventID As Integer, _
                                    ByRef CurrentTime As Single, ByVal Level As Integer) As Boolean

        Dim CurrentValue As Single
        Dim CurrentThreshold As Single
        Dim CurrentOperator As Integer
        Dim CurEvent As TransientEventSimple
        Dim FirstIndex As Integer
        Dim Location As Integer
        Dim Ambient As Single
        Dim OutputArray() As Double
        Dim PA As Single
        Dim PB As Single
        Dim PipeIndex As Integer

        Try

            'Find the conditional event.
            Dim EventMulti As TransientEventMultiCondition

            ' Groups are keyed as "M" followed by the ID padded to three digits. For example, ID 7
            ' becomes "M007"; an ID of 1234 keeps all four digits as "M1234".
            If TransientEventMultiConditionList.ContainsKey("M" & Format(MultiConditionalEventID, "000")) Then
                EventMulti = TransientEventMultiConditionList("M" & Format(MultiConditionalEventID, "000"))
            Else
                Return False
            End If

            ' Holds one Boolean per member that was evaluated. Nested groups skipped for depth,
            ' and members after an OR stop, add nothing here.
            Dim ListEventResult As New List(Of Boolean)
            Dim RetBool As Boolean


            For Each SimpleEventID As String In EventMulti.Events

                ' A leading "M" marks a nested condition group; any other key is looked up as a
                ' simple event.
                If SimpleEventID.StartsWith("M") Then
                    'This is a nested conditional event

                    'Check levels to make sure we don't go too deep. This isn't checked in the GUI.
                    If Level >= 6 Then
                        ' A nested group that is skipped for depth adds no entry, so it neither
                        ' passes nor fails this group. If every member is skipped, the list stays
                        ' empty and the result below is False.
                        Continue For

                    Else
                        RetBool = StartNewEventsMulti(JctIndex, NextIndex, CInt(Val(SimpleEventID.Replace("M", ""))), CurrentTime, Level + 1)
                        ListEventResult.Add(RetBool)

                    End If

                Else
                    'This is a primary event. Test it.

                    'Find the simple event.
                    If TransientEventSimpleList.ContainsKey(SimpleEventID) Then
                        CurEvent = TransientEventSimpleList(SimpleEventID)

                    Else
                        ' A simple event that cannot be found counts as False. Under AND this
                        ' makes the group False at the end; under OR it just adds nothing true.
                        ListEventResult.Add(False)
                        Continue For

                    End If

                    'Test whether it is true.
                    With CurEvent.Data
                        ' Any exception while reading the object counts as False, as for a
                        ' missing simple event, and TestEvent below is not run for that event.
                        Try
                            'Get some defaults that may be different for different types of events.
                            FirstIndex = .EventFirstObjectIndex
                            ' Location is read before the Select for every event type. The static,
                            ' stagnation, HGL and EGL cases use it as the pipe end to sample.
                            Location = .EventFirstLocation.Value

                            ' Each case fills CurrentValue, CurrentThreshold and CurrentOperator
                            ' for TestEvent. Thresholds always come from EventValueSolver.Value.
                            Select Case .EventParameter
                                Case eventEnum.eventTime
                                    CurrentValue = CurrentTime
                                    CurrentThreshold = .EventValueSolver.Value
                                    CurrentOperator = .EventOperator
                                ' Evaluated exactly like eventTime here: the current time against
                                ' the threshold.
                                Case eventEnum.eventTimeDiff
                                    'This one starts at having taken at least one step.
                                    CurrentValue = CurrentTime
                                    CurrentThreshold = .EventValueSolver.Value
                                    CurrentOperator = .EventOperator
                                Case eventEnum.eventStaticPressure
                                    CurrentValue = PipeObj(FirstIndex).OutputPressureStatic(Location)
                                    CurrentThreshold = .EventValueSolver.Value
                                    CurrentOperator = .EventOperator
                                Case eventEnum.eventStagPressure
                                    CurrentValue = PipeObj(FirstIndex).OutputPressureStag(Location)
                                    CurrentThreshold = .EventValueSolver.Value
                                    CurrentOperator = .EventOperator
                                Case eventEnum.eventMassFlow
                                    CurrentValue = PipeObj(FirstIndex).OutputFlowPipe
                                    CurrentThreshold = .EventValueSolver.Value
                                    CurrentOperator = .EventOperator
                                Case eventEnum.eventVolFlow
                                    ' Volume flow is mass flow divided by density; for example,
                                    ' 124.8 / 62.4 gives 2.
                                    CurrentValue = PipeObj(FirstIndex).OutputFlowPipe / PipeObj(FirstIndex).rho
                                    CurrentThreshold = .EventValueSolver.Value
                                    CurrentOperator = .EventOperator
                                Case eventEnum.eventVelocity
                                    ' Velocity divides the volume flow further by the pipe's area
                                    ' at the reduced solver diameter; for example, 124.8 / 62.4 /
                                    ' 0.5 gives 4.
                                    CurrentValue = PipeObj(FirstIndex).OutputFlowPipe / PipeObj(FirstIndex).rho / PipeObj(FirstIndex).Area(diaChangeEnum.diaSolverReduced)
                                    CurrentThreshold = .EventValueSolver.Value
                                    CurrentOperator = .EventOperator
                                Case eventEnum.eventHGL
                                    CurrentValue = PipeObj(FirstIndex).OutputPressureStatic(Location)
                                    ' Gradeline height: the ambient pressure at the pipe end's
                                    ' elevation is removed, the rest is divided by HToP, and the
                                    ' elevation is added. For example, P=20, ambient=14.7,
                                    ' HToP=0.53 and elevation 10 give 5.3/0.53+10 = 20.
                                    Ambient = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, PipeObj(FirstIndex).PipeElevationFeet(Location), 0)
                                    CurrentValue = (CurrentValue - Ambient) / PipeObj(FirstIndex).HToP + PipeObj(FirstIndex).PipeElevationFeet(Location)
                                    CurrentThreshold = .EventValueSolver.Value
                                    CurrentOperator = .EventOperator
                                Case eventEnum.eventEGL
                                    ' Same conversion as the HGL case, but it starts from
                                    ' stagnation pressure.
                                    CurrentValue = PipeObj(FirstIndex).OutputPressureStag(Location)
                                    Ambient = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, PipeObj(FirstIndex).PipeElevationFeet(Location), 0)
                                    CurrentValue = (CurrentValue - Ambient) / PipeObj(FirstIndex).HToP + PipeObj(FirstIndex).PipeElevationFeet(Location)
                                    CurrentThreshold = .EventValueSolver.Value
                                    CurrentOperator = .EventOperator
                                Case eventEnum.eventPumpSpeed
                                    If JctObj(FirstIndex).JctType = JunctionEnum.Pump Then
                                        CurrentValue = JctObj(FirstIndex).JPump.SpeedSolver
                                    Else
                                        'Error.
                                    End If
                                    CurrentThreshold = .EventValueSolver.Value
                                    CurrentOperator = .EventOperator
                                Case eventEnum.eventCheckValve
                                    FirstIndex = .EventFirstObjectIndex
                                    If JctObj(FirstIndex).JctType = JunctionEnum.Check Then
                                        CurrentValue = JctObj(FirstIndex).JCheckValve.ValveState
                                    End If
                                    CurrentThreshold = .EventValueSolver.Value
                                    ' Operator 5 makes TestEvent compare the valve state and
                                    ' threshold as rounded integers, whatever operator the event
                                    ' itself stores.
                                    CurrentOperator = 5
                                Case eventEnum.eventReliefValve
                                    FirstIndex = .EventFirstObjectIndex
                                    If JctObj(FirstIndex).JctType = JunctionEnum.RelieftValve Then
                                        CurrentValue = JctObj(FirstIndex).JReliefValve.ValveState
                                    End If
                                    CurrentThreshold = .EventValueSolver.Value
                                    CurrentOperator = 5
                                Case eventEnum.eventControlValve
                                    If JctObj(FirstIndex).JctType = JunctionEnum.ControlValve Then
                                        CurrentValue = JctObj(FirstIndex).JControlValve.TransientState
                                    End If
                                    CurrentThreshold = .EventValueSolver.Value
                                    CurrentOperator = 5
                                Case eventEnum.eventJctDiffPress
                                    'Find CurrentValue and CurrentThreshold from the relationships with the two connected pipes
                                    FirstIndex = .EventFirstObjectIndex
                                    ' Location is reused here as a slot in the junction's
                                    ' PipeIndex list, replacing the value read above. Slot 2's
                                    ' pipe is sampled at its end 1, and slot 1's pipe at its end
                                    ' 2.
                                    Location = 2
                                    PipeIndex = JctObj(FirstIndex).PipeIndex(Location)
                                    PA = PipeObj(PipeIndex).OutputPressureStatic(1)
                                    Location = 1
                                    PipeIndex = JctObj(FirstIndex).PipeIndex(Location)
                                    PB = PipeObj(PipeIndex).OutputPressureStatic(2)
                                    ' Reported as slot-1 pipe minus slot-2 pipe; for example,
                                    ' PB=50 and PA=45 give 5.
                                    CurrentValue = PB - PA
                                    CurrentThreshold = .EventValueSolver.Value
                                    CurrentOperator = .EventOperator
                                Case eventEnum.eventJctDiffStagPress
                                    'Same as above, for differential stagnation pressure
                                    FirstIndex = .EventFirstObjectIndex
                                    Location = 2
                                    PipeIndex = JctObj(FirstIndex).PipeIndex(Location)
                                    PA = PipeObj(PipeIndex).OutputPressureStag(1)
                                    Location = 1
                                    PipeIndex = JctObj(FirstIndex).PipeIndex(Location)
                                    PB = PipeObj(PipeIndex).OutputPressureStag(2)
                                    CurrentValue = PB - PA
                                    CurrentThreshold = .EventValueSolver.Value
                                    CurrentOperator = .EventOperator
                                Case eventEnum.eventJctDiffHGL
                                    'Same as above, for differential HGL
                                    FirstIndex = .EventFirstObjectIndex
                                    Location = 2
                                    PipeIndex = JctObj(FirstIndex).PipeIndex(Location)
                                    PA = PipeObj(PipeIndex).OutputPressureStatic(1)
                                    ' Each side is converted at its own pipe end's elevation,
                                    ' using that pipe's HToP, before the difference is taken.
                                    Ambient = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, PipeObj(PipeIndex).PipeElevationFeet(1), 0)
                                    PA = (PA - Ambient) / PipeObj(PipeIndex).HToP + PipeObj(PipeIndex).PipeElevationFeet(1)
                                    Location = 1
                                    PipeIndex = JctObj(FirstIndex).PipeIndex(Location)
                                    PB = PipeObj(PipeIndex).OutputPressureStatic(2)
                                    Ambient = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, PipeObj(PipeIndex).PipeElevationFeet(2), 0)
                                    PB = (PB - Ambient) / PipeObj(PipeIndex).HToP + PipeObj(PipeIndex).PipeElevationFeet(2)
                                    CurrentValue = PB - PA
                                    CurrentThreshold = .EventValueSolver.Value
                                    CurrentOperator = .EventOperator

                                Case eventEnum.eventJctDiffEGL
                                    'Just like above, for differential stagnation pressure
                                    FirstIndex = .EventFirstObjectIndex
                                    Location = 2
                                    PipeIndex = JctObj(FirstIndex).PipeIndex(Location)
                                    PA = PipeObj(PipeIndex).OutputPressureStag(1)
                                    ' The EGL difference uses the same per-side conversion as the
                                    ' HGL case, applied to stagnation pressures.
                                    Ambient = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, PipeObj(PipeIndex).PipeElevationFeet(1), 0)
                                    PA = (PA - Ambient) / PipeObj(PipeIndex).HToP + PipeObj(PipeIndex).PipeElevationFeet(1)
                                    Location = 1
                                    PipeIndex = JctObj(FirstIndex).PipeIndex(Location)
                                    PB = PipeObj(PipeIndex).OutputPressureStag(2)
                                    Ambient = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, PipeObj(PipeIndex).PipeElevationFeet(2), 0)
                                    PB = (PB - Ambient) / PipeObj(PipeIndex).HToP + PipeObj(PipeIndex).PipeElevationFeet(2)
                                    CurrentValue = PB - PA
                                    CurrentThreshold = .EventValueSolver.Value
                                    CurrentOperator = .EventOperator


                                Case eventEnum.eventPipeDiffPress
                                    'Same as above, for differential pipe pressures
                                    PipeIndex = .EventFirstObjectIndex
                                    ' Any first location other than 1 is treated as end 2.
                                    If .EventFirstLocation = 1 Then
                                        Location = 1
                                    Else
                                        Location = 2
                                    End If
                                    PA = PipeObj(PipeIndex).OutputPressureStatic(Location)
                                    PipeIndex = .EventSecondObjectIndex
                                    If .EventSecondLocation = 1 Then
                                        Location = 1
                                    Else
                                        Location = 2
                                    End If
                                    PB = PipeObj(PipeIndex).OutputPressureStatic(Location)
                                    ' The order here is first object minus second, the reverse of
                                    ' the junction cases above: PA=50 and PB=45 give 5.
                                    CurrentValue = PA - PB
                                    CurrentThreshold = .EventValueSolver.Value
                                    CurrentOperator = .EventOperator
                                Case eventEnum.eventPipeDiffStagPress
                                    'Same as above, for differential pipe pressures
                                    PipeIndex = .EventFirstObjectIndex
                                    If .EventFirstLocation = 1 Then
                                        Location = 1
                                    Else
                                        Location = 2
                                    End If
                                    PA = PipeObj(PipeIndex).OutputPressureStag(Location)
                                    PipeIndex = .EventSecondObjectIndex
                                    If .EventSecondLocation = 1 Then
                                        Location = 1
                                    Else
                                        Location = 2
                                    End If
                                    PB = PipeObj(PipeIndex).OutputPressureStag(Location)
                                    CurrentValue = PA - PB
                                    CurrentThreshold = .EventValueSolver.Value
                                    CurrentOperator = .EventOperator
                                Case eventEnum.eventPipeDiffHGL
                                    'Same as above, for differential pipe pressures
                                    PipeIndex = .EventFirstObjectIndex
                                    If .EventFirstLocation = 1 Then
                                        Location = 1
                                    Else
                                        Location = 2
                                    End If
                                    PA = PipeObj(PipeIndex).OutputPressureStatic(Location)
                                    ' Each pipe's pressure is turned into head using its own end
                                    ' elevation and HToP before subtracting.
                                    Ambient = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, PipeObj(PipeIndex).PipeElevationFeet(Location), 0)
                                    PA = (PA - Ambient) / PipeObj(PipeIndex).HToP + PipeObj(PipeIndex).PipeElevationFeet(Location)
                                    PipeIndex = .EventSecondObjectIndex
                                    If .EventSecondLocation = 1 Then
                                        Location = 1
                                    Else
                                        Location = 2
                                    End If
                                    PB = PipeObj(PipeIndex).OutputPressureStatic(Location)
                                    Ambient = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, PipeObj(PipeIndex).PipeElevationFeet(Location), 0)
                                    PB = (PB - Ambient) / PipeObj(PipeIndex).HToP + PipeObj(PipeIndex).PipeElevationFeet(Location)
                                    CurrentValue = PA - PB
                                    CurrentThreshold = .EventValueSolver.Value
                                    CurrentOperator = .EventOperator
                                Case eventEnum.eventPipeDiffEGL
                                    'Same as above, for differential pipe pressures
                                    PipeIndex = .EventFirstObjectIndex
                                    If .EventFirstLocation = 1 Then
                                        Location = 1
                                    Else
                                        Location = 2
                                    End If
                                    PA = PipeObj(PipeIndex).OutputPressureStag(Location)
                                    ' The EGL difference uses the same per-pipe conversion as the
                                    ' HGL case, applied to stagnation pressures.
                                    Ambient = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, PipeObj(PipeIndex).PipeElevationFeet(Location), 0)
                                    PA = (PA - Ambient) / PipeObj(PipeIndex).HToP + PipeObj(PipeIndex).PipeElevationFeet(Location)
                                    PipeIndex = .EventSecondObjectIndex
                                    If .EventSecondLocation = 1 Then
                                        Location = 1
                                    Else
                                        Location = 2
                                    End If
                                    PB = PipeObj(PipeIndex).OutputPressureStag(Location)
                                    Ambient = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, PipeObj(PipeIndex).PipeElevationFeet(Location), 0)
                                    PB = (PB - Ambient) / PipeObj(PipeIndex).HToP + PipeObj(PipeIndex).PipeElevationFeet(Location)
                                    CurrentValue = PA - PB
                                    CurrentThreshold = .EventValueSolver.Value
                                    CurrentOperator = .EventOperator

                                Case eventEnum.eventSprayOutflow
                                    FirstIndex = .EventFirstObjectIndex ' Returns Object Index, where Event is attached to.
                                    ' Volumetric spray outflow is the exit flow rate divided by
                                    ' the junction's density.
                                    CurrentValue = JctObj(FirstIndex).JSpray.ExitFlowrate / JctObj(FirstIndex).rho
                                    CurrentThreshold = .EventValueSolver.Value
                                    CurrentOperator = .EventOperator

                                Case eventEnum.eventReservoirGradeline
                                    FirstIndex = .EventFirstObjectIndex
                                    ' The gradeline is taken as the tank's liquid elevation at the
                                    ' initial-level index.
                                    CurrentValue = JctObj(FirstIndex).JTank.LiquidElevationFt(LiqLevelEnum.LiqLevelInitial)
                                    CurrentThreshold = .EventValueSolver.Value
                                    CurrentOperator = .EventOperator

                                Case eventEnum.eventReservoirLiquidHeight
                                    FirstIndex = .EventFirstObjectIndex
                                    ' For atmospheric tanks the liquid height test reads the
                                    ' liquid elevation; other tanks report the liquid height.
                                    If JctObj(FirstIndex).JTank.TankType = TankEnum.Atmospheric Then
                                        'Use elevation instead.
                                        CurrentValue = JctObj(FirstIndex).JTank.LiquidElevationFt(LiqLevelEnum.LiqLevelInitial)
                                    Else
                                        CurrentValue = JctObj(FirstIndex).JTank.LiquidHeightFt(LiqLevelEnum.LiqLevelInitial)
                                    End If
                                    CurrentThreshold = .EventValueSolver.Value
                                    CurrentOperator = .EventOperator

                                Case eventEnum.eventReservoirLiquidVolume
                                    FirstIndex = .EventFirstObjectIndex
                                    ' Atmospheric tanks report a volume of 0, so the comparison
                                    ' runs against zero.
                                    If JctObj(FirstIndex).JTank.TankType = TankEnum.Atmospheric Then
                                        'This is not active.
                                        CurrentValue = 0
                                    Else
                                        'Note that this CANNOT be negative.
                                        CurrentValue = JctObj(FirstIndex).JTank.LastLiquidVolumeFt3
                                    End If
                                    CurrentThreshold = .EventValueSolver.Value
                                    CurrentOperator = .EventOperator

                                Case eventEnum.eventReservoirSurfacePressure
                                    FirstIndex = .EventFirstObjectIndex

                                    CurrentValue = JctObj(FirstIndex).JTank.SurfacePressureSolver

                                    CurrentThreshold = .EventValueSolver.Value
                                    CurrentOperator = .EventOperator

                                Case eventEnum.eventValvePercentOpen

                                    FirstIndex = .EventFirstObjectIndex
                                    ' The array is sized to indices 0 and 1, and only index 1 is
                                    ' read back after the call.
                                    ReDim OutputArray(1)
                                    GetValveSumOutputVars(1, New Integer() {0, FirstIndex}, OutputArray, 9, "Decimal", 1, True, -1, False)
                                    CurrentValue = OutputArray(1)
                                    CurrentThreshold = .EventValueSolver.Value
                                    CurrentOperator = .EventOperator

                                ' Cv and Kv events both read LastCv from the junction's valve
                                ' object. FirstIndex here is still the EventFirstObjectIndex set
                                ' at the top of the Try.
                                Case eventEnum.eventValveCv, eventEnum.eventValveKv

                                    'Get the current Cv/Kv using common.LastCv, same as what is set for each independently
                                    'added valve types in TimeMod after a TimeStep.
                                    Select Case JctObj(FirstIndex).JctType
                                        Case JunctionEnum.Valve
                                            CurrentValue = JctObj(FirstIndex).JValve.LastCv
                                        Case JunctionEnum.ControlValve
                                            CurrentValue = JctObj(FirstIndex).JControlValve.LastCv
                                        Case JunctionEnum.Check
                                            CurrentValue = JctObj(FirstIndex).JCheckValve.LastCv
                                        Case JunctionEnum.RelieftValve
                                            CurrentValue = JctObj(FirstIndex).JReliefValve.LastCv
                                    End Select

                                    CurrentThreshold = .EventValueSolver.Value
                                    CurrentOperator = .EventOperator


                            End Select

                        Catch ex As Exception
                            ' Any failure while reading the monitored object counts as False for
                            ' that event, and TestEvent is skipped.
                            ListEventResult.Add(False)
                            Continue For
                        End Try

                        'Check for whether it is true.
                        Dim ListEvent As Boolean = TestEvent(CurrentValue, CurrentThreshold, CurrentOperator)

                        ' Early exits: AND returns False at the first false primary event, and NOT
                        ' returns False at the first true one. OR records the result and stops the
                        ' loop at the first true one, so later members, nested groups included,
                        ' are never evaluated.
                        Select Case EventMulti.Oper
                            Case TransientEventOperatorEnum.opAND
                                If ListEvent = False Then
                                    'If ANDing, exit now. False.
                                    Return False
                                Else
                                    ListEventResult.Add(ListEvent)
                                End If
                            Case TransientEventOperatorEnum.opNOT
                                If ListEvent = True Then
                                    'If NOTing, exit now. False.
                                    Return False
                                Else
                                    ListEventResult.Add(ListEvent)
                                End If
                            Case TransientEventOperatorEnum.opOR
                                'OR. go through each.
                                ListEventResult.Add(ListEvent)
                                If ListEvent = True Then
                                    Exit For 'No further events need be triggered.
                                End If
                        End Select

                    End With

                End If

            Next

            'Now test for the final group of events.
            Dim BoolTestResult As Boolean = False

            ' Final combination: OR is True if any entry is True, AND if none is False, and NOT if
            ' none is True. For example, AND over {True, False} gives False, and NOT over {False,
            ' False} gives True. An empty list gives False for every operator.
            If ListEventResult.Count > 0 Then
                Select Case EventMulti.Oper
                    Case TransientEventOperatorEnum.opOR
                        For Each item As Boolean In ListEventResult
                            If item = True Then
                                BoolTestResult = True
                                Exit For
                            End If
                        Next
                    Case TransientEventOperatorEnum.opAND
                        BoolTestResult = True
                        For Each item As Boolean In ListEventResult
                            If item = False Then
                                BoolTestResult = False
                                Exit For
                            End If
                        Next
                    Case TransientEventOperatorEnum.opNOT
                        BoolTestResult = True
                        For Each item As Boolean In ListEventResult
                            If item = True Then
                                BoolTestResult = False
                                Exit For
                            End If
                        Next
                End Select
            End If

            Return BoolTestResult

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Compares a monitored value with its threshold and returns False for any operator not listed.
    ''' The ByRef arguments are only read. opEquals is an exact Single comparison, so values that
    ''' differ in any bit fail.
    ''' </summary>
    Friend Function TestEvent(ByRef CurrentValue As Single, ByRef ThresholdValue As Single, ByRef CurrentOperator As Integer) As Boolean

        TestEvent = False

        Select Case CurrentOperator
            Case eventOperatorEnum.opGreater
                If CurrentValue > ThresholdValue Then TestEvent = True

            Case eventOperatorEnum.opGreaterOrEq
                If CurrentValue >= ThresholdValue Then TestEvent = True

            Case eventOperatorEnum.opEquals
                If CurrentValue = ThresholdValue Then TestEvent = True

            Case eventOperatorEnum.opLessOrEq
                If CurrentValue <= ThresholdValue Then TestEvent = True

            Case eventOperatorEnum.opLess
                If CurrentValue < ThresholdValue Then TestEvent = True

            Case 5
                ' Both sides go through CInt, which rounds half to even: 2.5 becomes 2 and 3.5
                ' becomes 4, so a state of 2.4 matches a threshold of 2.
                If CInt(CurrentValue) = CInt(ThresholdValue) Then TestEvent = True

        End Select

    End Function
    ''' <summary>
    ''' Visits junctions 1 through MaxJctIndex and derives a Level for each. Only a Level of 1 or
    ''' more leads to StartNewEvents_Fathom, which also receives CurrentTime.
    ''' </summary>
    Friend Sub UpdateEvents(ByRef CurrentTime As Single)
        'Check for new events that have not yet been seen (based on ancestor condition and start time/location/pressure.)

        Dim Level As Integer

        For JctIndex As Integer = 1 To MaxJctIndex
            With JctObj(JctIndex)
                Select Case .TransEventFlag
                    Case TransientEventFlagEnum.NotSeen
                        Level = 1
                    Case TransientEventFlagEnum.Wait
                        ' A waiting junction gets Level 2 once AbsoluteTime is at least 2, and
                        ' Level 0 before that.
                        If .AbsoluteTime >= 2 Then
                            Level = 2
                        Else
                            Level = 0
                        End If
                    Case TransientEventFlagEnum.Partial
                        ' A partial junction gets Level 1 only when AbsoluteTime equals 2 exactly;
                        ' any other value gives 0.
                        If .AbsoluteTime = 2 Then
                            Level = 1
                        Else
                            Level = 0
                        End If
                    Case Else
                        ' Every other flag value gives Level 0, so no events are started for that
                        ' junction.
                        Level = 0
                End Select

                'Look for new events.
                If Level >= 1 Then
                    StartNewEvents_Fathom(JctIndex, Level, CurrentTime)
                End If

            End With
        Next


    End Sub

#Region "Property Functions"

    ''' <summary>
    ''' Returns the property picked by UnknownType at pressure P1. Known is treated as a temperature
    ''' only when KnownType is property_temp; otherwise it is first converted to one. An UnknownType
    ''' below 2 that is not temperature leaves the result at the Double default of 0.
    ''' </summary>
    Friend Function ChempakPropertyFromP_Any(ByRef UnknownType As Integer, ByRef KnownType As Integer, ByRef P1 As Double, ByRef Known As Double) As Double
        'Use chempak to determine density/dpdrho/u from temperature and pressure.
        'This differs from the others above in that the specific property thermal conductivity, dynamic, or kinematic viscosity 
        '  can be specified through the UnknownType. The input is either temperature or density. (at least for rho/u)

        Dim Temp As Double
        'Check the Known type.
        If KnownType <> PropertyEnum.property_temp Then
            ' A known value other than temperature is first turned into the matching temperature
            ' at pressure P1, and the lookup below uses that temperature.
            Temp = ChempakTempFromP_Any(KnownType, Known, P1)
        Else
            Temp = Known
        End If

        ' S is handed to the Chempak call and is not read afterwards.
        Dim S As Integer

        Select Case UnknownType
            Case PropertyEnum.property_temp
                ' Asking for temperature returns the known or converted temperature directly,
                ' without a Chempak property call.
                ChempakPropertyFromP_Any = Temp
            Case Is >= 2
                ' Any property code of 2 or more goes to Chempak with pressure P1 and the
                ' temperature found above.
                ChempakPropertyFromP_Any = Chempak.AFTGetChempakPropertyPT(UnknownType, P1, Temp, 0, S, 0, True, 1)
            Case Else
                'We have specified an invalid property.
        End Select

        Exit Function

    End Function

#End Region

End Module
