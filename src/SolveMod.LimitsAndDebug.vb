' Runs solver-side work around a solution. A per-time-step tank balance sums each tank junction's
' pipe volume flows and turns the net into a liquid level change. Limit scans flag pipes whose end
' temperatures or pressures reach the user limits and post one sorted message per direction. Debug
' helpers load results from a text file or print leg objects. All of these read and write the
' module-wide SolverLegObj, PipeObj and JctObj arrays and their counts directly, and
' TankBalanceCalc reports any SpecialConditionSolver flag it flips through a ByRef Boolean.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.ControlChars
Imports VB = Microsoft.VisualBasic
Imports System.Math

Partial Module SolveMod
              



    ''' <summary>
    ''' Reads results.dat strictly line by line, one value per line, so the file must match the leg,
    ''' pipe and junction loop order below exactly.
    ''' </summary>
    Private Sub dbgReadOutput()

        'Obsolete function


        If EXE_Mode = True Then Exit Sub


        Dim JctIndex As Int32
        Dim PipeIndex As Int32
        Dim strin As String
        Dim LegIndex As Int32
        Dim strLine As String


        strin = BuildFilePath("results.dat", 7, 0)

        ' FreeFile supplies an unused file number, held here in LegIndex, and the Finally block
        ' closes it even if a LineInput or conversion throws part way through.
        LegIndex = FreeFile()
        FileOpen(LegIndex, strin, OpenMode.Input, OpenAccess.Default, OpenShare.Shared)
        Try

        ' Each leg takes four lines in the order shown, so with 2 legs, 3 pipes and 1 junction the
        ' file needs 2*4 + 3*10 + 1*3 = 41 lines.
        For JctIndex = 1 To NumSolverLegObjs
            With SolverLegObj(JctIndex)

                strLine = LineInput(LegIndex)
                .FlowLeg = CDouble(strLine, False, False)

                strLine = LineInput(LegIndex)
                .PumpDPArray = CDouble(strLine, False, False)

                strLine = LineInput(LegIndex)
                .LegDP_Hydro = CDouble(strLine, False, False)

                strLine = LineInput(LegIndex)
                .AddedTYPressureInLeg = CDouble(strLine, False, False)

            End With
        Next JctIndex

        ' Each pipe takes ten lines, and for the paired values element 1 is read before element 2.
        For PipeIndex = 1 To MaxPipeIndex
            With PipeObj(PipeIndex)

                strLine = LineInput(LegIndex)
                .OutputFlowPipe = CDouble(strLine, False, False)

                'pressure
                strLine = LineInput(LegIndex)
                .OutputPressureStag(1) = CDouble(strLine, False, False)
                strLine = LineInput(LegIndex)
                .OutputPressureStag(2) = CDouble(strLine, False, False)

                strLine = LineInput(LegIndex)
                .OutputTemperatureStag(1) = CDouble(strLine, False, False)
                strLine = LineInput(LegIndex)
                .OutputTemperatureStag(2) = CDouble(strLine, False, False)

                strLine = LineInput(LegIndex)
                .rho = CDouble(strLine, False, False)

                strLine = LineInput(LegIndex)
                .mu = CDouble(strLine, False, False)

                strLine = LineInput(LegIndex)
                .vp(1) = CDouble(strLine, False, False)
                strLine = LineInput(LegIndex)
                .vp(2) = CDouble(strLine, False, False)

                strLine = LineInput(LegIndex)
                .OutputRPipe = CDouble(strLine, False, False)

            End With
        Next PipeIndex

        ' Each junction takes three lines: pressure, temperature, then rho.
        For JctIndex = 1 To MaxJctIndex
            With JctObj(JctIndex)

                strLine = LineInput(LegIndex)
                .OutputPressureStag = CDouble(strLine, False, False)

                strLine = LineInput(LegIndex)
                .OutputTemperatureStag = CDouble(strLine, False, False)


                strLine = LineInput(LegIndex)
                .rho = CDouble(strLine, False, False)

            End With
        Next JctIndex

        Finally
            FileClose(LegIndex)
        End Try

    End Sub

    ''' <summary>
    ''' Returns at once in EXE_Mode; otherwise it only selects pipe entries 82, 18 and 23 in turn,
    ''' and the empty With blocks change no state.
    ''' </summary>
    Private Sub DbgPrintOutput()


        'obsolete function

        If EXE_Mode = True Then Exit Sub



        Dim i As Int32

        i = 82

        With PipeObj(i)


        End With


        i = 18
        With PipeObj(i)

        End With


        i = 23
        With PipeObj(i)

        End With

    End Sub

    ''' <summary>
    ''' Scans every solver leg against a flow threshold; with the default FlowVal of 0, the test
    ''' matches only legs whose flow is exactly zero.
    ''' </summary>
    Friend Sub DbgPrintOpenLegsWithSmallFlow(Optional ByRef FlowVal As Single = 0)


        'obsolete function

       
        Dim LegIndex As Int32

        For LegIndex = 1 To NumSolverLegObjs

            ' Both conditions must hold: the leg type is below 8 and the absolute flow is at or
            ' under FlowVal.
            If SolverLegObj(LegIndex).LegType < 8 And
                        Abs(SolverLegObj(LegIndex).FlowLeg) <= FlowVal Then

            End If

        Next LegIndex

    End Sub

   

    ''' <summary>
    ''' Sets VolFlowIn to the net volume moved over DeltaTime and LevelChange to the resulting
    ''' height change. SpecialConditionChange is only ever set to True here, so the caller must
    ''' clear it beforehand to detect a change.
    ''' </summary>
    Private Sub TankBalanceCalc(ByRef JctIndex As Int32, ByRef VolFlowIn As Single, ByRef LevelChange As Single, ByRef SpecialConditionChange As Boolean, Optional ByRef AllowSpecialConditionChange As Boolean = True)


        ' These early exits leave VolFlowIn, LevelChange and SpecialConditionChange exactly as the
        ' caller passed them.
        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then Exit Sub
        If JctObj(JctIndex).JctType <> 2 Then Exit Sub
        If JctObj(JctIndex).JTank.TankType = 0 Then Exit Sub

        Dim PipeIndex As Int32
        Dim JTank As Tank
        Dim LegIndex As Int32

        Dim VolFlow As Single
        Dim EndpointIndex As Int32

        With JctObj(JctIndex)
            JTank = .JTank

            VolFlow = 0
            ' A pipe counts as inflow when its signed index and its flow agree in sign: positive
            ' index with flow >= 0, or negative index with flow <= 0.
            For LegIndex = 1 To .NumberOfPipes
                PipeIndex = .PipeIndex(LegIndex)


                'Spray Pipes
                If PipeObj(PipeIndex).SpecialConditionSolver = 1 And PipeObj(PipeIndex).SpecialCondition = 0 Then


                    ' The endpoint of this pipe at the tank selects which of the two
                    ' OutputPressureStag values is compared with the tank surface pressure.
                    EndpointIndex = FindPipeEndpoint(PipeIndex, JctIndex)


                    ' A pipe flagged as spraying adds no flow here; it drops back to
                    ' SpecialConditionSolver 0 once it has positive depth or its end pressure
                    ' exceeds the surface pressure.
                    If AllowSpecialConditionChange = True Then
                        If JTank.PipeDepthFt(LegIndex, -1) > 0 Then
                            PipeObj(PipeIndex).SpecialConditionSolver = 0
                            SpecialConditionChange = True
                        ElseIf PipeObj(PipeIndex).OutputPressureStag(EndpointIndex) > JTank.SurfacePressureSolver Then
                            PipeObj(PipeIndex).SpecialConditionSolver = 0
                            SpecialConditionChange = True
                        End If
                    End If
                    'going in  add flow
                ElseIf (.PipeIndexSigned(LegIndex) > 0 And PipeObj(PipeIndex).OutputFlowPipe >= 0) Or
                    (.PipeIndexSigned(LegIndex) < 0 And PipeObj(PipeIndex).OutputFlowPipe <= 0) Then
                    ' Each pipe's flow is divided by its own rho before being summed.
                    VolFlow = VolFlow + Abs(PipeObj(PipeIndex).OutputFlowPipe) / PipeObj(PipeIndex).rho

                Else
                    'going out subtract flow
                    'give the tank switch to flow out from above the surface
                    If JTank.PipeDepthFt(LegIndex, -1) > 0 Or AllowSpecialConditionChange = False Then
                        ' Outflow is subtracted directly when the pipe has positive depth, or when
                        ' flag changes are not allowed.
                        VolFlow = VolFlow - Abs(PipeObj(PipeIndex).OutputFlowPipe) / PipeObj(PipeIndex).rho
                    ElseIf AllowSpecialConditionChange = True Then
                        ' Otherwise the outflow is subtracted only when the flag is not already 1,
                        ' and the flag is then set to 1 with the change reported; a pipe already
                        ' at 1 here contributes nothing.
                        If PipeObj(PipeIndex).SpecialConditionSolver <> 1 Then
                            VolFlow = VolFlow - Abs(PipeObj(PipeIndex).OutputFlowPipe) / PipeObj(PipeIndex).rho
                            PipeObj(PipeIndex).SpecialConditionSolver = 1
                            SpecialConditionChange = True
                        End If
                    End If
                End If


            Next LegIndex
            'assumes that tank metric units are ft3 and ft
            VolFlowIn = VolFlow * DeltaTime

            If VolFlowIn = 0 Then
                LevelChange = 0

            Else

                ' With no volume table, the level change is volume over area: for example, a net 2
                ' per second with DeltaTime 0.5 gives VolFlowIn 1, and an area of 4 gives
                ' LevelChange 0.25.
                If JTank.UseTankVolumeData = 0 Then
                    LevelChange = (VolFlowIn / JTank.TankAreaFt2)
                Else

                    ' With a volume table, the new height is interpolated from the initial height
                    ' plus VolFlowIn, and the initial height is then subtracted to leave only the
                    ' change.
                    LevelChange = JTank.TankVolumeData.GetInterpolatedXValueFromVolume(
                        JTank.LiquidHeightFt(LiqLevelEnum.LiqLevelInitial), VolFlowIn, 1, False, 0) -
                        JTank.LiquidHeightFt(LiqLevelEnum.LiqLevelInitial)

                End If

            End If
        End With


    End Sub

    ''' <summary>
    ''' Returns False whenever there is no output; otherwise it is True only when NEQNS is 0.
    ''' </summary>
    Friend Function ModelIsSinglePath() As Boolean


        If Not OutputData.IsThereOutput Then Return False
        If NEQNS = 0 Then Return True
        Return False

    End Function


    ''' <summary>
    ''' Delegates entirely to UpdateSprayJcts_Fathom.
    ''' </summary>
    Private Sub UpdateSprayJcts()

        UpdateSprayJcts_Fathom()

    End Sub

 
    ''' <summary>
    ''' Runs only when heat transfer is modeled, and collects pipe numbers at or past each limit
    ''' into separate high and low lists.
    ''' </summary>
    Private Sub CheckTemperatureLimits()

        Dim PipeIndex As Integer, jjc As Integer
        Dim tmpStr As String
        Dim setMaxTemp As Boolean
        Dim setMinTemp As Boolean
        Dim highTempPipeRefList As New List(Of String)
        Dim lowTempPipeRefList As New List(Of String)

        If Not IsHeatTransferModeled() Then Exit Sub


        ' The scan is skipped only when both SolutionData limits are below -9999; if just one is,
        ' the loop still runs and tests both.
        If SolutionData.MaxTemperatureLimit < -9999 And SolutionData.MinTemperatureLimit < -9999 Then
            Exit Sub
        End If

        For PipeIndex = 1 To MaxPipeIndex

            setMaxTemp = False
            setMinTemp = False

            With PipeObj(PipeIndex)

                ' Pipes with SolutionStatus 8 or 10 are left out of both lists.
                If PipeObj(PipeIndex).SolutionStatus = 8 Or PipeObj(PipeIndex).SolutionStatus = 10 Then
                    Continue For
                End If

                For jjc = 1 To 2
                    ' A pipe is flagged if either of its two end temperatures is near the limit
                    ' according to NearRealNumbers or strictly beyond it; each pipe is added at
                    ' most once per list.
                    If NearRealNumbers(.OutputPipeTemperature(jjc), MaxTemperatureLimit, 0.99999) Or .OutputPipeTemperature(jjc) > MaxTemperatureLimit Then
                        setMaxTemp = True
                    End If
                    If NearRealNumbers(.OutputPipeTemperature(jjc), MinTemperatureLimit, 0.99999) Or .OutputPipeTemperature(jjc) < MinTemperatureLimit Then
                        setMinTemp = True
                    End If
                Next jjc

                If setMaxTemp Then highTempPipeRefList.Add(.Number)
                If setMinTemp Then lowTempPipeRefList.Add(.Number)

            End With

        Next PipeIndex

        If highTempPipeRefList.Count > 0 Then
            ' Sorting compares the numbers as integers rather than text, so "12", "3", "7" become
            ' 3, 7, 12; each is then prefixed to give P3, P7, P12.
            highTempPipeRefList.Sort(
              Function(p1 As String, p2 As String)
                  Return CInt(p1).CompareTo(CInt(p2))
              End Function)
            For jjc = 0 To highTempPipeRefList.Count - 1
                highTempPipeRefList(jjc) = "P" & highTempPipeRefList(jjc)
            Next jjc
            ' The whole list is joined into a single string such as "P3, P7, P12" and passed as
            ' the message's only argument.
            Dim wrkList As New List(Of String)
            wrkList.Add(String.Join(", ", highTempPipeRefList))
            MessageManager.addMessage(MessageMgr.messageTypeEnum.PipeTempAtOrAboveUserMaxTemp, wrkList, -1, False)
        End If

        If lowTempPipeRefList.Count > 0 Then
            lowTempPipeRefList.Sort(
              Function(p1 As String, p2 As String)
                  Return CInt(p1).CompareTo(CInt(p2))
              End Function)
            For jjc = 0 To lowTempPipeRefList.Count - 1
                lowTempPipeRefList(jjc) = "P" & lowTempPipeRefList(jjc)
            Next jjc
            Dim wrkList As New List(Of String)
            wrkList.Add(String.Join(", ", lowTempPipeRefList))
            MessageManager.addMessage(MessageMgr.messageTypeEnum.PipeTempAtOrBeloweUserMinTemp, wrkList, -1, False)
        End If

    End Sub

    ''' <summary>
    ''' Mirrors CheckTemperatureLimits using both end OutputPressureStag values, but it has no
    ''' heat-transfer gate.
    ''' </summary>
    Private Sub CheckPressureLimits()

        Dim PipeIndex As Integer, jjc As Integer
        Dim tmpStr As String
        Dim setMaxPres As Boolean
        Dim setMinPres As Boolean
        Dim highPresPipeRefList As New List(Of String)
        Dim lowPresPipeRefList As New List(Of String)


        ' As with temperature, the scan is skipped only when both pressure limits are below -9999.
        If SolutionData.MaxPressureLimit < -9999 And SolutionData.MinPressureLimit < -9999 Then
            Exit Sub
        End If

        For PipeIndex = 1 To MaxPipeIndex

            setMaxPres = False
            setMinPres = False

            With PipeObj(PipeIndex)

                ' Pipes with SolutionStatus 8 or 10 are left out of both lists.
                If PipeObj(PipeIndex).SolutionStatus = 8 Or PipeObj(PipeIndex).SolutionStatus = 10 Then
                    Continue For
                End If

                For jjc = 1 To 2
                    If NearRealNumbers(.OutputPressureStag(jjc), MaxPressureLimit, 0.99999) Or .OutputPressureStag(jjc) > MaxPressureLimit Then
                        setMaxPres = True
                    End If
                    If NearRealNumbers(.OutputPressureStag(jjc), MinPressureLimit, 0.99999) Or .OutputPressureStag(jjc) < MinPressureLimit Then
                        setMinPres = True
                    End If
                Next jjc

                If setMaxPres Then highPresPipeRefList.Add(.Number)
                If setMinPres Then lowPresPipeRefList.Add(.Number)

            End With

        Next PipeIndex

        If highPresPipeRefList.Count > 0 Then
            ' The numeric sort and "P" prefix work as in the temperature check, giving one
            ' comma-joined message per direction.
            highPresPipeRefList.Sort(
              Function(p1 As String, p2 As String)
                  Return CInt(p1).CompareTo(CInt(p2))
              End Function)
            For jjc = 0 To highPresPipeRefList.Count - 1
                highPresPipeRefList(jjc) = "P" & highPresPipeRefList(jjc)
            Next jjc
            Dim wrkList As New List(Of String)
            wrkList.Add(String.Join(", ", highPresPipeRefList))
            MessageManager.addMessage(MessageMgr.messageTypeEnum.PipePresAtOrAboveUserMaxPres, wrkList, -1, False)
        End If

        If lowPresPipeRefList.Count > 0 Then
            lowPresPipeRefList.Sort(
              Function(p1 As String, p2 As String)
                  Return CInt(p1).CompareTo(CInt(p2))
              End Function)
            For jjc = 0 To lowPresPipeRefList.Count - 1
                lowPresPipeRefList(jjc) = "P" & lowPresPipeRefList(jjc)
            Next jjc
            Dim wrkList As New List(Of String)
            wrkList.Add(String.Join(", ", lowPresPipeRefList))
            MessageManager.addMessage(MessageMgr.messageTypeEnum.PipePresAtOrBelowUserMinPres, wrkList, -1, False)
        End If

    End Sub

    ''' <summary>
    ''' For each leg in order, a title line built from its index goes to the general debug file only
    ''' when SendToGenDebugFile is True; the leg then prints itself with the same flag.
    ''' </summary>
    Friend Sub dbgPrintLegObjList(ByVal SendToGenDebugFile As Boolean)

        Dim TitleStr As String
        Dim i As Integer

        For i = 1 To NumSolverLegObjs
            TitleStr = "==== Leg #" & ToSTR(i) & " ===="

            If SendToGenDebugFile = True Then
                WriteDebugLineToFile(TitleStr, 0, "", 1, 0, False)
            Else
            End If

            SolverLegObj(i).dbgPrintObjList(SendToGenDebugFile)

        Next i

    End Sub

End Module
