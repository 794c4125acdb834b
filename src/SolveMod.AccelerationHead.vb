#Region "Imports"
Imports System.Web
Imports FTGraphics
Imports IWshRuntimeLibrary
#End Region

Partial Module SolveMod

#Region "Variables Declarations"
#End Region

#Region "Subroutines and Functions"
    ''' <summary>
    ''' Maps the negative PipeTag codes stored by CalcPDPumpAccHead to messages. Any other number
    ''' returns Nothing.
    ''' </summary>
    Private Function GetPDPumpAccHeadErrorText(ByRef ErrorNumber As Integer) As String

        Select Case ErrorNumber
            Case -1
                GetPDPumpAccHeadErrorText = "Unable to determine the suction flow path."
            Case Is = -2
                GetPDPumpAccHeadErrorText = "Pump is a submerged pump with no suction piping. Unable to calculate Acceleration Head."
            Case Is = -3
                GetPDPumpAccHeadErrorText = "Junction xxxx has multiple inflows. Unable to calculate Acceleration Head."
        End Select
    End Function
    ''' <summary>
    ''' For each pump, walks the suction side upstream from the pump, one pipe per step, summing
    ''' each pipe's acceleration head into OutputAccHeadTotal and recording each pipe in
    ''' PDAccHeadPipeList.
    ''' </summary>
    Private Sub CalcPDPumpAccHead()

        Dim PipeIndex As Integer
        Dim TmpPipeIndex As Integer
        Dim NumInflows As Integer
        Dim MySign As Object
        Dim returnWithAnError As Boolean
        Dim PipeNumber As Integer
        Dim ValErr As Single
        Dim JI As Integer
        Dim tmpIndex As Object
        Dim I As Integer
        Dim tmpNumber As Integer
        Dim tmpPipeList As Pump.PDAccHeadItem = Nothing
        ' GetPipeOutputVars fills this array, but only the entry at the pipe being examined is
        ' read.
        Dim PipeOutputValue(GlobalDeclarations.MaxPipeIndex) As Double

        'Compute list of calculated pipes used to calc pump acc head (for information only)
        For PumpIndex As Integer = 1 To ComponentData.NumberOfComponentTypes(ComponentData.iComponentTypes.iPump)

            Dim TmpiCount As Integer = 0
            With GlobalDeclarations.JctPump(PumpIndex).JPump

                GlobalDeclarations.JctPump(PumpIndex).JPump.PDAccHeadPipeList.Clear()

                Try

                    If .PumpCategory = PumpCatEnum.Positive_Displacement And .CalcPDAccHead And Not .SubmergedPump Then

                        .PDAccHeadPipeList.Clear()
                        .OutputAccHeadTotal = 0

                        'get the adjacent pipe on the suction flowpath
                        PipeIndex = GlobalDeclarations.JctPump(PumpIndex).GetUpstreamPipeIndex(False)
                        PipeNumber = PipeObj(PipeIndex).Number
                        Call GetPipeOutputVars(PipeOutputValue, 7, "feet/sec", PipeIndex, False, True, -1, False)
                        ' Example: 100 ft pipe, 2 ft/s, 60 RPM, C = 0.066, K = 1.4 gives
                        ' 100*2*60*0.066/1.4/32.17404 = about 17.58 ft. The speed is taken as an
                        ' absolute value, so reverse flow still adds head.
                        ValErr = PipeObj(PipeIndex).LengthTotalFeet * Math.Abs(PipeOutputValue(PipeIndex)) * .PDAccHead_SpeedRPM * .PDAccHead_C / .PDAccHead_K / 32.17404
                        'now get the total accel head (in case we have case multiple pipes).
                        .OutputAccHeadTotal = .OutputAccHeadTotal + ValErr
                        TmpiCount = TmpiCount + 1
                        'add the above info to the list of pipes contributing to PD Pump Acc Head 
                        tmpPipeList.PipeTag = PipeNumber
                        tmpPipeList.PDAccHead = ValErr
                        ' Keys are TmpiCount, numbered 1, 2, 3 in walk order, because the list is
                        ' cleared before each pump.
                        .PDAccHeadPipeList.Add(TmpiCount, tmpPipeList)

                        'Now get adjacent piped on the other side of this pipe
                        JI = PipeObj(PipeIndex).UpstreamJctIndex

                        Do
                            'see if JI has multiple inflows
                            'Exit loop if we encounter a tank or a pump
                            If JctObj(JI).JctType = iJunctionComponentType.Tank OrElse JctObj(JI).JctType = iJunctionComponentType.Pump OrElse IsSubmergedPump(JI) Then
                                ' Only a tank, a pump or a submerged pump ends the walk normally.
                                ' Otherwise it ends on the multiple-inflow case, at a dead end or
                                ' on an exception.
                                Exit Do
                            End If

                            NumInflows = 0
                            tmpIndex = -1
                            If JctObj(JI).NumberOfPipes > 2 Then
                                For I = 1 To JctObj(JI).NumberOfPipes
                                    If JctObj(JI).PipeIndex(I) <> PipeIndex Then
                                        If PipeObj(JctObj(JI).PipeIndex(I)).PipeClosedBy.Length = 0 Then
                                            'check if it's an inflow or an outflow
                                            Call GetPipeOutputVars(PipeOutputValue, 7, "feet/sec", JctObj(JI).PipeIndex(I), False, True, -1, False)
                                            ' A positive PipeNumber sign times the pipe's velocity
                                            ' counts as flow into JI. Closed pipes and the pipe
                                            ' just walked are not counted.
                                            MySign = JctObj(JI).PipeNumber(I) * PipeOutputValue(JctObj(JI).PipeIndex(I))
                                            If Sign(MySign, True) > 0 Then
                                                NumInflows = NumInflows + 1
                                                tmpIndex = JctObj(JI).PipeIndex(I)
                                            End If
                                        End If
                                    End If
                                Next
                                ' The walk goes on only when exactly one other pipe flows into JI.
                                ' Zero or several inflows both record the -3 entry.
                                If NumInflows = 1 Then
                                    'pump is the only inflow.  This is the Adjacent Pipe
                                    PipeIndex = CInt(tmpIndex)
                                    PipeNumber = PipeObj(PipeIndex).Number
                                    ' If JI is the new pipe's downstream end, the next junction is
                                    ' its upstream end. Otherwise the next junction is its
                                    ' downstream end.
                                    If PipeObj(CInt(tmpIndex)).DownstreamJctIndex = JI Then
                                        returnWithAnError = True
                                    Else
                                        returnWithAnError = False
                                    End If
                                Else
                                    'we have to stop for multiple adjacent pipes (cannot define Acc Head) 
                                    TmpiCount = TmpiCount + 1
                                    tmpPipeList.PipeTag = -3
                                    ' For a -3 entry, PDAccHead holds the junction index rather
                                    ' than a head value.
                                    tmpPipeList.PDAccHead = JI         'We let user know which junction has multiple inflows
                                    .PDAccHeadPipeList.Add(TmpiCount, tmpPipeList)
                                    ' This overwrites the summed total with the special flag, but
                                    ' pipe entries already in the list are kept.
                                    .OutputAccHeadTotal = GetSpecialOutputFlags(4, False)
                                    Exit Do
                                End If

                            Else
                                ' At a junction with two or fewer pipes, the pipe that is not the
                                ' one just walked is taken as the next pipe. The sign of its
                                ' PipeNumber sets which end to step to next.
                                TmpPipeIndex = -1
                                For I = 1 To JctObj(JI).NumberOfPipes
                                    If JctObj(JI).PipeIndex(I) <> PipeIndex Then
                                        TmpPipeIndex = JctObj(JI).PipeIndex(I)
                                        tmpNumber = PipeObj(TmpPipeIndex).Number
                                        If JctObj(JI).PipeNumber(I) > 0 Then
                                            'this is the adj pipe
                                            returnWithAnError = True
                                        Else
                                            'this is the adj pipe
                                            returnWithAnError = False
                                        End If
                                    End If
                                Next
                                'we have a single new Adj Pipe
                                If TmpPipeIndex = -1 Then
                                    Exit Do
                                End If
                                PipeIndex = TmpPipeIndex
                                PipeNumber = tmpNumber
                            End If

                            Call GetPipeOutputVars(PipeOutputValue, 7, "feet/sec", PipeIndex, False, True, -1, False)

                            ValErr = PipeObj(PipeIndex).LengthTotalFeet * Math.Abs(PipeOutputValue(PipeIndex)) * .PDAccHead_SpeedRPM * .PDAccHead_C / .PDAccHead_K / 32.17404
                            'now get the total accel head (in case we have case multiple pipes).
                            .OutputAccHeadTotal = .OutputAccHeadTotal + ValErr
                            TmpiCount = TmpiCount + 1
                            'add the above info to the list of pipes contributing to PD Pump Acc Head 
                            tmpPipeList.PipeTag = PipeNumber
                            tmpPipeList.PDAccHead = ValErr
                            .PDAccHeadPipeList.Add(TmpiCount, tmpPipeList)

                            If returnWithAnError Then
                                JI = PipeObj(PipeIndex).UpstreamJctIndex
                            Else
                                JI = PipeObj(PipeIndex).DownstreamJctIndex
                            End If

                        Loop
                    Else

                        ' Pumps that are not positive displacement, or that do not have
                        ' CalcPDAccHead set, end with an empty list and a flagged total.
                        If GlobalDeclarations.JctPump(PumpIndex).JPump.SubmergedPump = True Then
                            'Add error code to the pump accel head list
                            TmpiCount = TmpiCount + 1
                            tmpPipeList.PipeTag = -2
                            tmpPipeList.PDAccHead = 0
                            .PDAccHeadPipeList.Add(TmpiCount, tmpPipeList)
                            .OutputAccHeadTotal = GetSpecialOutputFlags(4, False)
                        Else
                            GlobalDeclarations.JctPump(PumpIndex).JPump.PDAccHeadPipeList.Clear()
                            .OutputAccHeadTotal = GetSpecialOutputFlags(4, False)
                        End If
                    End If

                Catch ex As Exception
                    'If for whatever reason we cannot calculate PD Acc Head Lists
                    'Add an error code to the list and flag the total Acc Head
                    TmpiCount = TmpiCount + 1
                    ' Any exception during the walk adds a -1 entry. The pipe entries already
                    ' added are kept.
                    tmpPipeList.PipeTag = -1
                    tmpPipeList.PDAccHead = 0
                    .PDAccHeadPipeList.Add(TmpiCount, tmpPipeList)
                    .OutputAccHeadTotal = GetSpecialOutputFlags(4, False)
                End Try

            End With

        Next

    End Sub
    Friend Sub OpenMSOutputFiles()

        Dim i As Integer

        For i = 1 To MSOutputNumScenarios
            ' A later scenario can share scenario 1's file object only when both are the current
            ' scenario and the display mode is outscenDispCurrentBoth.
            If i > 1 And MSOutputScenarioIndex(i) = ScenarioMgr.CurrentNumber And
               MSOutputScenarioIndex(1) = ScenarioMgr.CurrentNumber And
               ScenarioMgr.MSOutputDispCurrent = ScenarioManager.outscenDispCurrentEnum.outscenDispCurrentBoth Then        'If scenario 1 was also using current data, can reuse it
                MSOutputTransFile(MSOutputTransFileIndex(i)) = MSOutputTransFile(1)
            Else
                MSOutputTransFile(MSOutputTransFileIndex(i)).OpenFile(False, MSOutputScenarioIndex(i), False, False)
            End If
        Next i
    End Sub

    Friend Sub CloseMSOutputFiles()

        Dim i As Integer

        Try
            For i = 1 To MSOutputNumScenarios
                ' This uses the index directly, not MSOutputTransFileIndex. Any exception is
                ' ignored and ends the loop at that file.
                MSOutputTransFile(i).CloseFile(False)
            Next
        Catch ex As Exception
            'Do nothing - error if file does not exist
        End Try
    End Sub
#End Region

End Module
