Option Compare Text
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports DevExpress.XtraCharts
Partial Module SolveMod
    '======================================================
    Friend Function InOutJctPress(ByRef JctIndex As Integer, ByRef Direction As Integer) As Single
        'This function returns the pressure possibly different for each connected pipe.
        '=============================================================
        '+++Assumption
        '  1. If a JctIndex is 0, that means there is no connection.
        '=============================================================
        'Note: The explanation of variables are in the MAIN program.
        Dim LegIndex As Integer
        Dim IsSpecialJctAtInlet As Short
        Dim PipeIndex As Integer, PipeIndex1 As Integer, PipeIndex2 As Integer
        Dim DP As Single
        Dim IsAmbientJct As Boolean
        Dim JctType As Short
        Dim pressure1, pressure2, Press As Single
        Dim EndOfPipe As Integer, EndOfPipe1 As Integer, EndOfPipe2 As Integer
        Dim UseTankHeadAtFlowJctInlet As Short
        Dim FlowJctSign As Short
        Dim Pipe1 As Integer, Pipe2 As Integer
        Dim UseTankHeadAtFlowJctOutlet As Short
        Dim UseTankHeadAtValveJctInlet As Short
        Dim TankWaterSurface As Double
        Dim TankWaterLevel As Double
        Dim PipeWaterLevel As Double
        Dim StaticHead As Double
        Dim StaticDP As Double
        Dim UseTankHeadAtValveJctOutlet As Boolean
        Dim PRVAtPipeJunction As Boolean, PSVAtPipeJunction As Boolean
        Dim PipeIndexAdjust As Short, PipeIndexAdjust2 As Short
        Dim TankAtPipeJunction As Boolean
        Dim IsFlowPump As Boolean
        Dim NumOpenLegsAtJct As Integer
        Dim NumOpenPipesAtJct As Integer
        Dim NumberOfClosedBranches As Integer
        Dim PipeCounter As Integer
        Dim PipeIndex1Sign As Integer
        Dim PumpFlow As Double
        If ErrorTrap Then On Error GoTo ErrorHandler
        Dim EnterSpellMsg As Boolean
        Dim PumpType As Short
        Dim InsertJctIndex As Integer, PumpFlowWrong As Boolean
        Dim TotalPumps As Short
        Dim PumpNameIndex As Integer
        Dim EndPoint1 As Integer, EndPoint2 As Integer
        Dim pressin, pressout As Single

        Dim DPSign1, DPSign2, DPSign3, DPSign4 As Short
        Dim UseHead1, UseHead2 As Boolean
        Dim FlowDirAtLeg1, FlowDirAtLeg2 As Integer
        Dim OutletToAtmos, InletToAtmos, BothDirToAtmos As Boolean
        Dim StaticPropagation As Single
        ' Defaults: the dynamic pressure is subtracted on both input sides and no head override
        ' applies. Individual junction types clear a DPSign or set a UseHead flag.
        UseHead1 = False
        UseHead2 = False
        DPSign1 = 1
        DPSign2 = 1
        With JctObj(JctIndex)
            'UPGRADE_WARNING: Arrays in structure DeadOnly may need to be initialized before they can be used. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="814DF224-76BD-4BB4-BFE1-FEE44A9D7A6C"'
            PipeIndex1 = .PipeIndex(1)
            'UPGRADE_WARNING: Arrays in structure DeadOnly may need to be initialized before they can be used. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="814DF224-76BD-4BB4-BFE1-FEE44A9D7A6C"'
            PipeIndex2 = .PipeIndex(2)
            Select Case .JctType
                Case jcttypeJUNCTION 'Regular Jct
                    If .NumberOfPipes = 2 And .FlowJct = 0.0# Then 'No special condition
                        EndOfPipe1 = FindPipeEndpoint(PipeIndex1, JctIndex)
                        EndOfPipe2 = FindPipeEndpoint(PipeIndex2, JctIndex)
                        ' When pipe 1 meets the junction at its end 2, pipe 1 gives pressout;
                        ' otherwise the two pipes swap roles. Only plain two-pipe junctions with
                        ' FlowJct = 0 read pipe ends; all others use the junction pressure on both
                        ' sides.
                        If EndOfPipe1 = 2 Then
                            pressout = PipeObj(PipeIndex1).OutputPressureStag(EndOfPipe1)
                            pressin = PipeObj(PipeIndex2).OutputPressureStag(EndOfPipe2)
                        Else
                            pressin = PipeObj(PipeIndex1).OutputPressureStag(EndOfPipe1)
                            pressout = PipeObj(PipeIndex2).OutputPressureStag(EndOfPipe2)
                        End If
                    Else
                        pressout = .OutputPressureStag
                        pressin = pressout
                    End If

                Case jcttypePIPECONTRACTION
                    'Get the pressure from OutputPressureStag. DP for NONE zero Pipe Elevation differences is computed
                    'in  in PointSolv.bas
                    EndOfPipe1 = FindPipeEndpoint(PipeIndex1, JctIndex)
                    EndOfPipe2 = FindPipeEndpoint(PipeIndex2, JctIndex)
                    pressout = PipeObj(PipeIndex1).OutputPressureStag(EndOfPipe1)
                    pressin = PipeObj(PipeIndex2).OutputPressureStag(EndOfPipe2)

                Case jcttypeRELIEF_VALVE
                    'UPGRADE_WARNING: Couldn't resolve default property of object JunctionCommon().JReliefValve. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    Select Case .JReliefValve.ValveType
                        Case JRELIEFVALVETYPEFIXEDDISCHARGEVALVE
                            'UPGRADE_WARNING: Couldn't resolve default property of object OutputPressureStag. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            pressout = .OutputPressureStag + DP_Jct(JctIndex)
                            pressin = P_Exit(JctIndex)
                            DPSign2 = 0
                        Case JRELIEFVALVETYPEBINARY
                            'UPGRADE_WARNING: Couldn't resolve default property of object OutputPressureStag. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            pressout = .OutputPressureStag
                            pressin = P_Exit(JctIndex)
                            ' UseHead1 makes the inside-input result GetSpecialOutputFlags(3,
                            ' False) in place of the pressure computed below.
                            DPSign2 = 0 : UseHead1 = True
                        Case JRELIEFVALVETYPEREGULATING
                            EndOfPipe1 = FindPipeEndpoint(PipeIndex1, JctIndex)
                            EndOfPipe2 = FindPipeEndpoint(PipeIndex2, JctIndex)
                            pressout = PipeObj(PipeIndex1).OutputPressureStag(EndOfPipe1)
                            pressin = PipeObj(PipeIndex2).OutputPressureStag(EndOfPipe2)

                    End Select

                Case jcttypePUMP
                    'UPGRADE_WARNING: Couldn't resolve default property of object JunctionCommon.JPump. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    If .JPump.SubmergedPump Then
                        'UPGRADE_WARNING: Couldn't resolve default property of object JctSubmergedPressure(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        pressout = .JPump.SubmergedPressureSolver
                        PipeIndex1 = .PipeIndex(1)
                        EndOfPipe1 = FindPipeEndpoint(PipeIndex1, JctIndex)
                        pressin = PipeObj(PipeIndex1).OutputPressureStag(EndOfPipe1)
                    Else 'If not type above
                        'Get the pipe conected at this junction.
                        PipeIndex1 = .PipeIndex(1)
                        PipeIndex2 = .PipeIndex(2)
                        'Find the end of pipe this junction is connected.
                        EndOfPipe1 = FindPipeEndpoint(PipeIndex1, JctIndex)
                        EndOfPipe2 = FindPipeEndpoint(PipeIndex2, JctIndex)
                        'Get the pressure from OutputPressureStag.
                        pressout = PipeObj(PipeIndex1).OutputPressureStag(EndOfPipe1)
                        pressin = PipeObj(PipeIndex2).OutputPressureStag(EndOfPipe2)
                    End If

                Case jcttypeTANK
                    pressout = .OutputPressureStag
                    ' With one pipe or all pipes at the same depth, the inlet is hydrostatic
                    ' pressure at pipe 1 plus the surface pressure. Otherwise the value comes from
                    ' GetSpecialOutputFlags(3, False).
                    If .NumberOfPipes = 1 Or .JTank.AllPipesSameDepth Then
                        PipeIndex1 = .PipeIndex(1)
                        'UPGRADE_WARNING: Couldn't resolve default property of object JTank(JctIndex).HydroPressAtPipe(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        pressin = .JTank.HydroPressAtPipe(1) + .JTank.SurfacePressureSolver
                    Else
                        'Pipes are connected at different elevations so many times that the results depend
                        'on the physical location of water at each pipe and water surface elevation changes
                        'according to the change of global flow direction.
                        pressin = GetSpecialOutputFlags(3, False) 'Handled in FCalcs.bas.
                    End If

                Case jcttypeTANKTOATMOSPHERE
                    If .NumberOfPipes = 1 Then
                        'UPGRADE_WARNING: Couldn't resolve default property of object JctPipeIndexSigned(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        If .PipeIndexSigned(1) > 0 Then
                            pressout = .OutputPressureStag + DP_Jct(JctIndex)
                            pressin = .OutputPressureStag
                        Else
                            pressout = .OutputPressureStag
                            pressin = .OutputPressureStag - DP_Jct(JctIndex)
                        End If
                    Else
                        'Temp fix until multiple pipes at Jct is handeled correctly
                        pressout = .OutputPressureStag
                        pressin = pressout
                        UseHead1 = True
                        UseHead2 = True
                    End If

                Case jcttypeSPARE17
                    If .NumOpenLegsAtJct <= 1 Then
                        'UPGRADE_WARNING: Couldn't resolve default property of object JctPipeIndexSigned(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        If .PipeIndexSigned(1) < 0 Then
                            DP = DP_Jct(JctIndex)
                            ' Above the GetSpecialOutputFlags(0, True) threshold, DP is added or
                            ' subtracted according to the sign of signed index times pipe flow, so
                            ' a reversed flow turns the step around. At or below the threshold,
                            ' the far side takes P_Exit instead.
                            If DP > GetSpecialOutputFlags(0, True) Then
                                'UPGRADE_WARNING: Couldn't resolve default property of object JctPipeIndexSigned(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                pressin = .OutputPressureStag + DP * System.Math.Sign(.PipeIndexSigned(1) * PipeObj(PipeIndex1).OutputFlowPipe)
                                'UPGRADE_WARNING: Couldn't resolve default property of object OutputPressureStag. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                pressout = .OutputPressureStag
                            Else
                                'UPGRADE_WARNING: Couldn't resolve default property of object OutputPressureStag. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                pressin = .OutputPressureStag
                                pressout = P_Exit(JctIndex)
                            End If
                            ' The pressout side here holds the junction pressure or P_Exit, and
                            ' clearing DPSign1 keeps the dynamic term off it.
                            DPSign1 = 0
                        Else
                            DP = DP_Jct(JctIndex)
                            If DP > GetSpecialOutputFlags(0, True) Then
                                'UPGRADE_WARNING: Couldn't resolve default property of object JctPipeIndexSigned(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                pressout = .OutputPressureStag + DP * System.Math.Sign(.PipeIndexSigned(1) * PipeObj(PipeIndex1).OutputFlowPipe)
                                'UPGRADE_WARNING: Couldn't resolve default property of object OutputPressureStag. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                pressin = .OutputPressureStag
                            Else
                                'UPGRADE_WARNING: Couldn't resolve default property of object OutputPressureStag. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                pressout = .OutputPressureStag
                                pressin = P_Exit(JctIndex)
                            End If
                            ' Mirror of the branch above: clearing DPSign2 keeps the dynamic term
                            ' off pressin.
                            DPSign2 = 0
                        End If
                    Else
                        'UPGRADE_WARNING: Couldn't resolve default property of object OutputPressureStag. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        pressout = .OutputPressureStag
                        pressin = P_Exit(JctIndex)
                        DPSign2 = 0
                        UseHead1 = True
                    End If

                Case jcttypePIPEEXPANSION, jcttypePIPESTARTNODE
                    pressout = .OutputPressureStag
                    pressin = pressout

                Case jcttypeBALANCING_VALVE 'Control valve type.
                    If .JValve.ExitType = -1 Then 'Exit type
                        'UPGRADE_WARNING: Couldn't resolve default property of object OutputPressureStag. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        pressout = .OutputPressureStag + DP_Jct(JctIndex)
                        'UPGRADE_WARNING: Couldn't resolve default property of object OutputPressureStag. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        pressin = .OutputPressureStag
                        DPSign2 = 0
                    Else
                        EndOfPipe1 = FindPipeEndpoint(PipeIndex1, JctIndex)
                        EndOfPipe2 = FindPipeEndpoint(PipeIndex2, JctIndex)
                        pressout = PipeObj(PipeIndex1).OutputPressureStag(EndOfPipe1)
                        pressin = PipeObj(PipeIndex2).OutputPressureStag(EndOfPipe2)
                    End If

                Case jcttypeORIFICE 'Control orifice jct type.
                    'UPGRADE_WARNING: Couldn't resolve default property of object JOrifice. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    If .JOrifice.ExitType = -1 Then 'Exit type
                        'UPGRADE_WARNING: Couldn't resolve default property of object OutputPressureStag. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        pressout = .OutputPressureStag + DP_Jct(JctIndex)
                        'UPGRADE_WARNING: Couldn't resolve default property of object OutputPressureStag. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        pressin = .OutputPressureStag
                        DPSign2 = 0
                    Else
                        EndOfPipe1 = FindPipeEndpoint(PipeIndex1, JctIndex)
                        EndOfPipe2 = FindPipeEndpoint(PipeIndex2, JctIndex)
                        pressout = PipeObj(PipeIndex1).OutputPressureStag(EndOfPipe1)
                        pressin = PipeObj(PipeIndex2).OutputPressureStag(EndOfPipe2)
                    End If

                Case jcttypeFLOWJUNCTION
                    ' As at the tank-to-atmosphere case, both branches keep pressout - pressin =
                    ' DP_Jct(JctIndex).
                    If .PipeIndexSigned(1) > 0 Then
                        pressout = .OutputPressureStag + DP_Jct(JctIndex)
                        pressin = .OutputPressureStag
                    Else
                        pressout = .OutputPressureStag
                        pressin = .OutputPressureStag - DP_Jct(JctIndex)
                    End If

                Case jcttypeWEIR
                    ' A negative UseDownstreamAreaData reads only pipe 1. The other side takes the
                    ' junction pressure, so no second pipe is needed.
                    If .JWeir.UseDownstreamAreaData < 0 Then 'Indicates free or submerged outfall
                        EndOfPipe1 = FindPipeEndpoint(PipeIndex1, JctIndex)
                        pressout = PipeObj(PipeIndex1).OutputPressureStag(EndOfPipe1)
                        pressin = .OutputPressureStag
                    Else
                        EndOfPipe1 = FindPipeEndpoint(PipeIndex1, JctIndex)
                        EndOfPipe2 = FindPipeEndpoint(PipeIndex2, JctIndex)
                        pressout = PipeObj(PipeIndex1).OutputPressureStag(EndOfPipe1)
                        pressin = PipeObj(PipeIndex2).OutputPressureStag(EndOfPipe2)
                    End If

                Case Else
                    'Deadends, ball_check, iobranch and the other jct types.
                    If IsDeadEndType(JctIndex) Then
                        pressout = .OutputPressureStag
                        pressin = .OutputPressureStag
                    Else
                        EndOfPipe1 = FindPipeEndpoint(PipeIndex1, JctIndex)
                        EndOfPipe2 = FindPipeEndpoint(PipeIndex2, JctIndex)
                        pressout = PipeObj(PipeIndex1).OutputPressureStag(EndOfPipe1)
                        pressin = PipeObj(PipeIndex2).OutputPressureStag(EndOfPipe2)

                    End If
            End Select

            'Sets P at Jct to Output for specified flow condition
            'UPGRADE_WARNING: Couldn't resolve default property of object JctSystemCurveFlow(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            If .SystemCurveIsFixedFlow Then
                'UPGRADE_WARNING: Couldn't resolve default property of object OutputPressureStag. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                pressout = .OutputPressureStag
                'UPGRADE_WARNING: Couldn't resolve default property of object OutputPressureStag. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                pressin = .OutputPressureStag
            End If

            ' Statuses 8 and 10 replace the inside-direction result with GetSpecialOutputFlags(4,
            ' False), and statuses 8 and 9 replace the other-side result. Max/Min keeps to the
            ' same split: status 10 falls back to pressin and status 9 to pressout.
            Select Case Direction
                Case JCTINPUTFROMINSIDEDIRECTION, JCTOUTPUTFROMINSIDEDIRECTION
                    If .SolutionStatus = 8 Or .SolutionStatus = 10 Then 'Press is KnownConst
                        InOutJctPress = GetSpecialOutputFlags(4, False)
                    Else
                        If Direction = JCTINPUTFROMINSIDEDIRECTION Then
                            'UPGRADE_WARNING: Couldn't resolve default property of object pressout. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            InOutJctPress = pressout - JctDynPress(JctIndex, JCTINPUTFROMINSIDEDIRECTION, pressout) * DPSign1
                            ' UseHead1 overrides the value just computed, so it wins over DPSign1
                            ' whatever its setting.
                            If UseHead1 Then
                                InOutJctPress = GetSpecialOutputFlags(3, False)
                            End If
                        ElseIf Direction = JCTOUTPUTFROMINSIDEDIRECTION Then
                            'UPGRADE_WARNING: Couldn't resolve default property of object pressout. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            InOutJctPress = pressout
                        End If
                    End If

                Case JCTINPUTFROMOTHERSIDEDIRECTION, JCTOUTPUTFROMOTHERSIDEDIRECTION
                    If .SolutionStatus = 8 Or .SolutionStatus = 9 Then
                        InOutJctPress = GetSpecialOutputFlags(4, False)
                    Else
                        If Direction = JCTINPUTFROMOTHERSIDEDIRECTION Then
                            'UPGRADE_WARNING: Couldn't resolve default property of object pressin. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            InOutJctPress = pressin - JctDynPress(JctIndex, JCTINPUTFROMOTHERSIDEDIRECTION, pressin) * DPSign2
                            If UseHead2 Then
                                InOutJctPress = GetSpecialOutputFlags(3, False)
                            End If
                        ElseIf Direction = JCTOUTPUTFROMOTHERSIDEDIRECTION Then
                            If OutletToAtmos = True Then
                                InOutJctPress = GetSpecialOutputFlags(3, False)
                            Else
                                'UPGRADE_WARNING: Couldn't resolve default property of object pressin. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                InOutJctPress = pressin
                            End If
                        End If
                    End If

                Case JCTMAXDIRECTION, JCTMINDIRECTION
                    If .SolutionStatus = 8 Then
                        InOutJctPress = GetSpecialOutputFlags(4, False)
                    ElseIf .SolutionStatus = 10 Then
                        InOutJctPress = pressin
                    ElseIf .SolutionStatus = 9 Then
                        InOutJctPress = pressout
                    Else
                        If Direction = JCTMAXDIRECTION Then
                            InOutJctPress = CSng(Maximum(pressout, pressin))
                        Else
                            InOutJctPress = CSng(Minimum(pressout, pressin))
                        End If
                    End If

            End Select
        End With
        Exit Function

' The handler shows the error and falls through to End Function, so the caller gets the value
' assigned before the error, or 0 if none was.
ErrorHandler:
        If ErrorTrap Then
            'UPGRADE_ISSUE: Err object has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="248EC9EA-D4DD-4A3D-AD5B-A362DF4A5430"'
            MsgBox("Error " & Err.Number & " " & Err.Description, MsgBoxStyle.OkOnly, "InOutJctPress")
        End If
    End Function
    Private Function InOutJctTemp(ByRef JctIndex As Integer, ByRef Direction As String, Optional ByRef StaticProps As Boolean = False) As Single
        'This function returns the temperature possibly different for each connected pipe.
        '=============================================================
        '+++Assumption
        '  1. If a JctIndex is 0, that means there is no connection.
        '=============================================================
        'Note: The explanation of variables are in the MAIN program.
        Dim PipeIndex1, PipeIndex2 As Integer
        Dim EndOfPipe1, EndOfPipe2 As Integer
        Dim FlowJctSign As Short
        Dim Pipe1, Pipe2 As Integer
        Dim junctemp1, junctemp2 As Single
        Dim PipeIndex As Integer
        Dim EndOfPipe As Integer
        Dim oppside As Integer
        Dim Stat As Boolean
        With JctObj(JctIndex)
            Stat = CBool(Not CBool(StaticProps))
            Stat = CBool(Not CBool(Stat))

            Select Case .JctType
                Case jcttypeTANK, jcttypeFLOWJUNCTION, jcttypeTANKTOATMOSPHERE
                    ' AndAlso keeps pipe 1 from being read unless there is exactly one pipe. The
                    ' inlet takes that pipe's end temperature only when flow times the signed
                    ' index sign is positive; otherwise it takes the junction temperature. The
                    ' outlet is always the junction temperature.
                    If .NumberOfPipes = 1 AndAlso PipeObj(.PipeIndex(1)).OutputFlowPipe * System.Math.Sign(.PipeIndexSigned(1)) > 0 Then
                        EndOfPipe = FindPipeEndpoint(.PipeIndex(1), JctIndex)
                        junctemp1 = PipeObj(.PipeIndex(1)).OutputTemperatureStag(EndOfPipe)
                    Else
                        junctemp1 = .OutputTemperatureStag
                    End If
                    junctemp2 = .OutputTemperatureStag
                Case jcttypePUMP 'Pump
                    If .JPump.SubmergedPump Then
                        'UPGRADE_WARNING: Couldn't resolve default property of object JctSubmergedTemperature(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        junctemp1 = .JPump.SubmergedTemperatureSolver
                        PipeIndex = .PipeIndex(1)
                        oppside = FindPipeEndpoint(PipeIndex, JctIndex)
                        junctemp2 = PipeObj(PipeIndex).OutputTemperatureStag(oppside)
                    Else
                        'Get the pipe conected at this junction.
                        PipeIndex1 = .PipeIndex(1)
                        PipeIndex2 = .PipeIndex(2)
                        'Find the end of pipe this junction is connected.
                        EndOfPipe1 = FindPipeEndpoint(PipeIndex1, JctIndex)
                        EndOfPipe2 = FindPipeEndpoint(PipeIndex2, JctIndex)
                        'Get the Temperature from OutputTemperatureStag.
                        junctemp1 = PipeObj(PipeIndex1).OutputTemperatureStag(EndOfPipe1)
                        junctemp2 = PipeObj(PipeIndex2).OutputTemperatureStag(EndOfPipe2)
                    End If
                    Exit Select
                Case jcttypeSPRAY_JUNCTION
                    'Get the Temperature from OutputTemperatureStag.
                    PipeIndex1 = .PipeIndex(1)
                    PipeIndex2 = .PipeIndex(2)
                    'Find the end of pipe this junction is connected.
                    EndOfPipe1 = FindPipeEndpoint(PipeIndex1, JctIndex)
                    EndOfPipe2 = FindPipeEndpoint(PipeIndex2, JctIndex)
                    'Get the Temperature from OutputTemperatureStag.
                    junctemp1 = PipeObj(PipeIndex1).OutputTemperatureStag(EndOfPipe1)
                    junctemp2 = PipeObj(PipeIndex2).OutputTemperatureStag(EndOfPipe2)
                    Exit Select
                Case Else 'Deadends, BALV, PRV, Ball_check, FCV, IOBranch, FCV and
                    'Control valve with an exit type of tank or Revr_Rtn.
                    junctemp1 = .OutputTemperatureStag
                    junctemp2 = junctemp1
            End Select
            ' Option Compare Text makes these string tests ignore case, but each literal must
            ' otherwise match exactly, including "Accross". Any other Direction leaves the result
            ' at 0.
            If Direction = "Inlet" Then
                If .SolutionStatus = 8 Or .SolutionStatus = 10 Then
                    InOutJctTemp = GetSpecialOutputFlags(4, False)
                Else
                    InOutJctTemp = junctemp1 'Leave static stuff out
                End If
            ElseIf Direction = "Outlet" Then
                If .SolutionStatus = 8 Or .SolutionStatus = 9 Then
                    InOutJctTemp = GetSpecialOutputFlags(4, False)
                Else
                    InOutJctTemp = junctemp2 'Leave static stuff out
                End If
            ElseIf Direction = "Accross" Then
                If .SolutionStatus = 8 Or .SolutionStatus = 10 Or .SolutionStatus = 9 Then
                    InOutJctTemp = GetSpecialOutputFlags(4, False)
                Else
                    ' Across gives the outlet minus the inlet temperature, for example 60 - 50 =
                    ' 10. Statuses 8, 9 and 10 all return the flag value instead.
                    InOutJctTemp = junctemp2 - junctemp1 'Leave static stuff out

                End If
            End If
        End With 'JctObj(JctIndex)
    End Function
    Friend Function Is_Exit_Type(ByRef JctIndex As Integer) As Boolean
        If ErrorTrap Then On Error GoTo ErrHandler
        'Purpose: To check if this Jct is an exit Type.
        'Called By: All_Sections.bas : Sect_Text_Writer
        'Return:    True/False
        '===========================================================
        'Note: The following local variables are used
        '   1. PipeIndex : To hold a pipe index connected to this Jct.
        '   2. LegIndex :  To hold a leg index this Jct is on.
        'Assumption
        '   1. this subroutine will be called only when this Jct has two legs.
        '===========================================================
        Dim BV_jct As Boolean
        Dim relief_jct As Boolean
        Dim FCV_jct As Boolean
        Dim PSV_jct As Boolean
        ' Only the cases below can return True: balancing valve or orifice with ExitType -1,
        ' fixed-discharge relief valve always, binary relief valve only when open, and submerged
        ' pump. Every other type returns False.
        Is_Exit_Type = False
        With JctObj(JctIndex)
            Select Case .JctType
                Case jcttypeBALANCING_VALVE 'Control valve type.
                    'UPGRADE_WARNING: Couldn't resolve default property of object JctObj().JValve.ExitType. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    If .JValve.ExitType = -1 Then ' Exit type
                        Is_Exit_Type = True
                    End If
                Case jcttypeRELIEF_VALVE
                    'UPGRADE_WARNING: Couldn't resolve default property of object JctObj().JReliefValve. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    Select Case .JReliefValve.ValveType
                        Case JRELIEFVALVETYPEFIXEDDISCHARGEVALVE
                            Is_Exit_Type = True
                        Case JRELIEFVALVETYPEBINARY
                            If .GetJctState = GlobalDeclarations.jctstatusEnum.jctstatusOpen Then
                                Is_Exit_Type = True
                            End If
                    End Select
                Case jcttypeORIFICE 'Control orifice jct type.
                    'UPGRADE_WARNING: Couldn't resolve default property of object JctObj().JOrifice. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    If .JOrifice.ExitType = -1 Then 'Exit type
                        Is_Exit_Type = True
                    End If
                Case jcttypePUMP
                    'UPGRADE_WARNING: Couldn't resolve default property of object JctObj().JPump. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    If .JPump.SubmergedPump = -1 Then
                        Is_Exit_Type = True
                    End If
            End Select
        End With
        Exit Function
ErrHandler:       'This error handler provides Run-time error checking .
        If ErrorTrap Then
            'UPGRADE_ISSUE: Err object has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="248EC9EA-D4DD-4A3D-AD5B-A362DF4A5430"'
            MsgBox("Error " & Err.Number & " " & Err.Description, MsgBoxStyle.OkOnly, "Is_Exit_Type")
        End If
    End Function
    Private Function IsKnownFlow(ByRef JctIndex As Integer) As Boolean

        Dim ReliefValveType As Short
        IsKnownFlow = False
        ' The tests run in order and the first match wins. Or does not short-circuit, so
        ' JctIsFlowPump is always called.
        If JctObj(JctIndex).JctType = jcttypeFLOWJUNCTION Or JctObj(JctIndex).JctType = jcttypeDEADEND Or JctIsFlowPump(JctIndex) Then
            IsKnownFlow = True 'Its a constant flow jct or a pump control with a flow condition
        ElseIf JctObj(JctIndex).SystemCurveIsFixedFlow Then
            IsKnownFlow = True 'Applies to all jcts
        ElseIf IsDeadEndType(JctIndex) Then
            IsKnownFlow = True 'Types with zero flow
        ElseIf JctIsFCV(JctIndex) Then
            IsKnownFlow = True 'Its a control or check valve
        ElseIf JctObj(JctIndex).JctType = jcttypeSPARE17 Then
            ' A spray junction counts as known flow only when it is not open and has exactly one
            ' open leg.
            If Not (SprayJctIsOpen(JctIndex)) And (JctObj(JctIndex).NumOpenLegsAtJct = 1) Then
                IsKnownFlow = True
            End If
        ElseIf JctObj(JctIndex).JctType = jcttypeRELIEF_VALVE Then
            'UPGRADE_WARNING: Couldn't resolve default property of object JctObj().JReliefValve. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            ReliefValveType = JctObj(JctIndex).JReliefValve.ValveType
            Select Case ReliefValveType
                ' Regulating and fixed-discharge relief valves count only when closed. A binary
                ' relief valve never counts here unless an earlier test already matched.
                Case JRELIEFVALVETYPEREGULATING, JRELIEFVALVETYPEFIXEDDISCHARGEVALVE 'Solved leg may have a comp state but solution type is closed, no flow
                    If JctObj(JctIndex).GetJctState() = GlobalDeclarations.jctstatusEnum.jctstatusClosed Then
                        If JctObj(JctIndex).JReliefValve.ValveType = JRELIEFVALVETYPEREGULATING Or JctObj(JctIndex).JReliefValve.ValveType = JRELIEFVALVETYPEFIXEDDISCHARGEVALVE Then
                            IsKnownFlow = True
                        End If
                    End If
                Case JRELIEFVALVETYPEBINARY
                    'Do Nothing
            End Select
        End If
    End Function
    Private Function IsKnownPressure(ByRef JctIndex As Integer) As Boolean
        With JctObj(JctIndex)
            ' A fixed-flow system curve forces False ahead of every other rule.
            If .SystemCurveIsFixedFlow Then
                IsKnownPressure = False
            Else
                If .JctType = jcttypeTANK Then
                    ' A tank that is not a reference pressure leaves the result unassigned, so the
                    ' function returns False.
                    If .JTank.IsReferencePressure Then
                        IsKnownPressure = True 'To solve hydraulic flow at other legs
                    End If
                ElseIf .JctType = jcttypeTANKTOATMOSPHERE Then
                    IsKnownPressure = True

                    'ChangeAll JctWeirIsReferencePressure to JctIsWeir because when solving in multiple passes the pressure setting in Pass 2 has been
                    'set with JctWeirIsReferencePressure in Pass 1 even when the junction should solve for flow.   1-4-2011
                ElseIf .JctType = jcttypeWEIR Then
                    IsKnownPressure = True
                ElseIf (.JctType = jcttypePHASESHIFT Or .JctType = jcttypeBOUNDARYPIPEHGLLEG Or .JctType = jcttypeFLOWJUNCTION) And .IsReferencePressure Then
                    IsKnownPressure = True 'To solve leg hydraulic flow at other legs
                ElseIf (.JctType = jcttypePUMP And IsSubmergedPump(JctIndex)) And (.SpecialConditionSolver = PcsOff Or .SpecialConditionSolver = PcsLevelOff) Then
                    IsKnownPressure = True
                ElseIf (.GetJctState() = GlobalDeclarations.jctstatusEnum.jctstatusOpen) And ((.JctType = jcttypeBALANCING_VALVE And Is_Exit_Type(JctIndex)) Or (.JctType = jcttypeORIFICE And Is_Exit_Type(JctIndex)) Or (.JctType = jcttypeRELIEF_VALVE And ReliefValveType(JctIndex) = JRELIEFVALVETYPEFIXEDDISCHARGEVALVE) Or (.JctType = jcttypeRELIEF_VALVE And ReliefValveType(JctIndex) = JRELIEFVALVETYPEBINARY And .NumOpenLegsAtJct = 1)) Then
                    IsKnownPressure = True
                ' Inactive junctions return False here, ahead of the spray, PRV, PSV and
                ' pump-control tests, so those tests apply only to active junctions.
                ElseIf .ModelStatus <> JCTSTATUSACTIVE Then 'Includes Spraypipe open and closed as in EPRST 1/3/2013
                    IsKnownPressure = False 'Typically the .OutputPressureStag is set to Jctsystem presetCurve in CalcPointFlowCond
                ElseIf (.JctType = jcttypeSPARE17 And .NumOpenLegsAtJct = 1) Then  'Spray.
                    IsKnownPressure = True
                ElseIf JctIsPRV(JctIndex) Then  'This is here because a reverse flowing PRV
                    'looks like a Reverse Rtn at this point.
                    IsKnownPressure = True
                ElseIf JctIsPSV(JctIndex) Then  'This is here because a reverse flowing PSV
                    IsKnownPressure = True
                    'Used to restock .OutputPressureStag when it was set to HydraulicPipeFlowCalc at the end of SetBalvCV.
                ElseIf Pump_Mod.PumpCtrlState(JctIndex) >= PumpControlStates.controlset Then 'Prevents .OutputPressureStag to be reset to HydraulicPipeFlowCalc
                    'Prevents FlowCalcs from calc rpt if present.
                    IsKnownPressure = True
                Else
                    IsKnownPressure = False
                End If
            End If
            'UPGRADE_NOTE: End With replaced. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="063E1DC3-DB26-44A7-A764-5CD133B0209F"'
        End With
    End Function
    Private Function IsKnownTemperature(ByRef JctIndex As Integer) As Boolean
        With JctObj(JctIndex)
            ' The type list is checked first, so these types count as known temperature without
            ' calling Is_Exit_Type.
            If .JctType = jcttypeFLOWJUNCTION Or .JctType = jcttypeTANK Or .JctType = jcttypeTANKTOATMOSPHERE Or .JctType = jcttypeSPARE17 Then
                IsKnownTemperature = True 'To solve leg hydraulic flow at other legs
            ElseIf Is_Exit_Type(JctIndex) Then
                IsKnownTemperature = True 'Since this is the exit point, the temperature of this point
                'equals to the temp of the solved leg already. Since its the OutputTemperatureStag
                'from the solved leg, this jct is not needed to be updated for temp.
            Else
                IsKnownTemperature = False 'All of the above are Open and Active and jctstatusClosed.
            End If
            'UPGRADE_NOTE: End With replaced. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="063E1DC3-DB26-44A7-A764-5CD133B0209F"'
        End With
    End Function

    Private Function IsPipeInFlow(ByRef jct As Integer, ByRef Pipe As Integer) As Boolean
        'Purpose: This function return true if the given Pipe is on the given leg of the jct in flow.
        '   1. Pipe: The Pipe to be tested for in flow or not.
        'Called by PipeSolv.
        '===========================================================
        If JctObj(jct).PipeIndexSigned(1) = Pipe Or JctObj(jct).PipeIndexSigned(2) = Pipe Then
            IsPipeInFlow = True
        Else
            IsPipeInFlow = False
        End If
    End Function
    Private Sub JacobianDiag(ByRef DF(,) As Double)
        '* ********************************************************************
        '              SET UP JACOBIAN MATRIX OF DERIVATIVES DF
        '              FOR THE SYSTEM OF EQUATIONS.
        '              First dimension is for equation #
        '              Second dimension is for derivative number
        '
        'Note: K denotes equation index
        '   L denotes derivative index
        '   PROB denotes jct #
        '   DP denotes dp/dq in flow equations
        '
        'Input Variables:
        '   NEQNS:  number of equations is the number of
        '           variable pressure junctions   (integer type)
        '   JctNumOfEqn:   A one based list of junction indices for
        '           variable pressure junctions which shows
        '           what JctNumOfEqn the junction is.

        Dim K As Integer        'Equation index and number of variables.
        Dim L As Integer        'Derivative index   and dimension number.
        Dim PROB As Integer     'Problem counter and number of junctions.
        Dim FixedP As Double    'The three fixed pressure jcttype.
        Dim DP As Double        'Pressure difference.
        Dim LegIndex2 As Integer  'Leg index for adjacent leg.
        Dim Leg As Integer      'Leg index
        Dim kAdjacent As Integer 'Equation index for adjacent junction
        Dim QQ As Double        'Flow.

        ' ReDim discards the previous contents and zeros every entry. Indices run from 0 to NEQNS,
        ' so row and column 0 stay unused; NEQNS = 3 gives a 4 x 4 array.
        ReDim DF(NEQNS, NEQNS)  'See Fixed pressure vs Variable pressure junction.

        For K = 1 To NEQNS
            'Set up equation for variable pressure junctions.
            PROB = JctNumOfEqn(K)
            ' .dP/dfAtJct += 1 / (Count)Sqrt(dP/dfAtJct)
            With JctObj(PROB)
                'UPGRADE_WARNING: Couldn't resolve default property of object JctNumLegsAtJct(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                For L = 1 To .NumLegsAtJct
                    'UPGRADE_WARNING: Couldn't resolve default property of object JctLegsAtJct(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    LegIndex2 = .LegsAtJct(L)
                    With SolverLegObj(LegIndex2)
                        If .LegType = SolverLegObject.legtypeEnum.legtypeVariable Then
                            'UPGRADE_WARNING: Couldn't resolve default property of object JctLegsAtJctSigned(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            If JctObj(PROB).LegsAtJctSigned(L) > 0 Then
                                ' A positive signed leg makes the leg's first junction the
                                ' neighbour, and a negative one makes its last junction the
                                ' neighbour. dPAddLeg is added or subtracted to match that
                                ' direction.
                                kAdjacent = .FirstJctIndex
                                DP = JctObj(kAdjacent).OutputPressureStag - JctObj(PROB).OutputPressureStag + .dPAddLeg
                            Else
                                kAdjacent = .LastJctIndex
                                DP = JctObj(kAdjacent).OutputPressureStag - JctObj(PROB).OutputPressureStag - .dPAddLeg
                            End If
                            If .LegType = SolverLegObject.legtypeEnum.legtypeClosed Then DP = 0
                            If System.Math.Abs(DP) > 0 And System.Math.Abs(.RLeg) > 0 Then
                                ' Each variable leg adds -0.5/Sqrt(|DP|*RLeg) to the diagonal, the
                                ' slope of Sqrt(|DP|/RLeg) with respect to DP. Example: DP 400 and
                                ' RLeg 1 add -0.025. A zero DP or zero RLeg is skipped so the
                                ' division never sees a zero root.
                                DF(K, K) = DF(K, K) - 0.5 / System.Math.Sqrt(System.Math.Abs(DP) * .RLeg)
                            End If
                        End If
                    End With
                    'UPGRADE_NOTE: End With replaced. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="063E1DC3-DB26-44A7-A764-5CD133B0209F"'
                Next L
                ' Open spray and open binary relief junctions add a diagonal term from the
                ' difference between P_Exit and the junction pressure. This term has no
                ' off-diagonal partner, because P_Exit is not an unknown of the system.
                If JctObj(PROB).JctType = jcttypeSPARE17 Then
                    DP = P_Exit(PROB) - JctObj(PROB).OutputPressureStag
                    If System.Math.Abs(DP) > 0 Then 'Spray Diagonal
                        If SprayJctIsOpen(PROB) Then
                            If JctObj(PROB).JSpray.RSpray <> 0 Then
                                DF(K, K) = DF(K, K) - 0.5 / System.Math.Sqrt(System.Math.Abs(DP * JctObj(PROB).JSpray.RSpray))
                            End If
                        End If
                    End If
                ElseIf JctObj(PROB).JctType = jcttypeRELIEF_VALVE Then
                    If JctObj(PROB).JReliefValve.ValveType = JRELIEFVALVETYPEBINARY And JctObj(PROB).GetJctState = GlobalDeclarations.jctstatusEnum.jctstatusOpen Then
                        DP = P_Exit(PROB) - JctObj(PROB).OutputPressureStag
                        If System.Math.Abs(DP) > 0 Then 'Relief Valve Dischage Valve Diagonal
                            If ReliefValveJctIsOpen(PROB) Then
                                If JctObj(PROB).JReliefValve.RSpray <> 0 Then
                                    DF(K, K) = DF(K, K) - 0.5 / System.Math.Sqrt(System.Math.Abs(DP * JctObj(PROB).JReliefValve.RSpray))
                                End If
                            End If
                        End If
                    End If
                End If
                ' A row that received no term is given 1 on the diagonal, so that row never makes
                ' the matrix singular.
                If DF(K, K) = 0 Then DF(K, K) = 1
            End With
            'UPGRADE_NOTE: End With replaced. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="063E1DC3-DB26-44A7-A764-5CD133B0209F"'
        Next K
    End Sub
    Private Sub JacobianOffDiag(ByRef DF(,) As Double)
        Dim K As Integer        'Equation index and number of variables.
        Dim L As Integer        'Derivative index   and dimension number.
        Dim PROB As Integer     'Problem counter and number of junctions.
        Dim DP As Double        'Pressure difference.
        Dim J As Integer        'Dummy variable.
        Dim LegIndex2 As Integer  'Adjacent leg index.
        Dim kAdjacent As Integer 'Equation index for adjacent variable pressure junction.
        Dim QQ As Double        'Flow.
        Dim kTr As Integer      'KEq In DF Matrix

        ' This routine neither sizes nor clears DF and only adds to it. DF must already be
        ' dimensioned (NEQNS, NEQNS) with zero off-diagonals, as JacobianDiag leaves it, so
        ' JacobianDiag has to run first on the same array.
        For K = 1 To NEQNS - 1
            'Set up equations for variable pressure junction.
            PROB = JctNumOfEqn(K)
            ' .dP/dfAtAdjacentJct += -2*Sqrt(.dP/dfAtJct)
            With JctObj(PROB)
                'UPGRADE_WARNING: Couldn't resolve default property of object JctNumLegsAtJct(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                For L = 1 To .NumLegsAtJct
                    'UPGRADE_WARNING: Couldn't resolve default property of object JctLegsAtJct(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                    LegIndex2 = .LegsAtJct(L)
                    With SolverLegObj(LegIndex2)
                        DP = 0
                        If .LegType = SolverLegObject.legtypeEnum.legtypeVariable Then
                            'UPGRADE_WARNING: Couldn't resolve default property of object JctLegsAtJctSigned(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                            If JctObj(PROB).LegsAtJctSigned(L) > 0 Then
                                kAdjacent = .FirstJctIndex
                            Else
                                kAdjacent = .LastJctIndex
                            End If
                            kTr = JctObj(kAdjacent).JctEqnNumber
                            ' Only neighbours with a higher equation number are written from this
                            ' row, and each value is mirrored below the diagonal. Every pair is
                            ' therefore filled once, from its lower row, and the last row needs no
                            ' pass of its own.
                            If kTr > K Then
                                'UPGRADE_WARNING: Couldn't resolve default property of object JctLegsAtJctSigned(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                If JctObj(PROB).LegsAtJctSigned(L) > 0 Then
                                    ' DP here is the negative of the DP JacobianDiag forms for the
                                    ' same leg, including the dPAddLeg sign, so Abs(DP) and the
                                    ' size of the term match the diagonal's.
                                    DP = JctObj(PROB).OutputPressureStag - JctObj(kAdjacent).OutputPressureStag - .dPAddLeg
                                Else
                                    DP = JctObj(PROB).OutputPressureStag - JctObj(kAdjacent).OutputPressureStag + .dPAddLeg
                                End If
                                If System.Math.Abs(DP) > 0 And System.Math.Abs(.RLeg) > 0 Then
                                    ' Off-diagonal terms are the positive counterparts of the
                                    ' diagonal terms. The diagonal gets a term for every variable
                                    ' leg at the junction, but an off-diagonal term appears only
                                    ' where the neighbour has a higher equation number.
                                    DF(K, kTr) = DF(K, kTr) + 0.5 / System.Math.Sqrt(System.Math.Abs(DP) * .RLeg)
                                    ' The mirror copies the running total after the addition, so
                                    ' DF stays symmetric even when two legs join the same pair of
                                    ' junctions.
                                    DF(kTr, K) = DF(K, kTr)
                                End If
                            End If
                        Else
                            DP = 0
                        End If
                    End With
                    'UPGRADE_NOTE: End With replaced. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="063E1DC3-DB26-44A7-A764-5CD133B0209F"'
                Next L
            End With
            'UPGRADE_NOTE: End With replaced. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="063E1DC3-DB26-44A7-A764-5CD133B0209F"'
        Next K
    End Sub
    Private Function JctAtLegEndPoint(ByRef jct As Integer, ByRef IncludeClosed As Boolean) As Integer
        Dim PipeIndex As Integer
        Dim NumClosedPipesCount As Integer
        Dim PipeCounter As Integer
        Dim RefJct As Boolean
        Dim AtPipeJunctionEnd As Boolean
        Dim NumberOfClosedBranches As Integer

        ' 0 means the junction lies inside a leg and -1 means a leg ends here. A fixed-flow system
        ' curve always ends the leg.
        JctAtLegEndPoint = 0
        If JctObj(jct).SystemCurveIsFixedFlow Then
            JctAtLegEndPoint = -1
        Else
            With JctObj(jct)
                Select Case .JctType
                    Case JctTypeEnum.jcttypeTANK
                        ' A tank stays inside a leg only when it has exactly two pipes and is not
                        ' a reference pressure.
                        If .NumberOfPipes = 2 And Not .JTank.IsReferencePressure Then
                            JctAtLegEndPoint = 0 'leg
                        Else
                            JctAtLegEndPoint = -1 'not leg
                        End If
                    ' A jet pump is a node: JetPumpDP reads its pressure and its suction leg apart
                    ' from the discharge leg, and its supply flow (FlowJct) joins there (FVector).
                    Case JctTypeEnum.jcttypeFLOWJUNCTION, JctTypeEnum.jcttypeTANKTOATMOSPHERE, JctTypeEnum.jcttypeDEADEND, JctTypeEnum.jcttypeBOUNDARYPIPEFLOWLEG, JctTypeEnum.jcttypeESPARE5, JctTypeEnum.jcttypeORIFICECALC, JctTypeEnum.jctJetPump
                        JctAtLegEndPoint = -1 'not leg
                    Case JctTypeEnum.jcttypeSPARE17   'Spray
                        ' More than two pipes, a zero SpecialConditionSolver, or a TSMPIPE spray
                        ' not in the open state each end the leg. Otherwise the result stays 0.
                        If .NumberOfPipes > 2 Then
                            JctAtLegEndPoint = -1 'not leg
                        ElseIf .SpecialConditionSolver = 0 Then
                            JctAtLegEndPoint = -1 'Typically when the pipe is pipe open flowing into spray junction
                        ElseIf .SpecialCondition = EPANETSubCategorySpray.TSMPIPE And .JSpray.FlowState <> PipeStateOptions.pipestatusOPEN Then
                            JctAtLegEndPoint = -1 'Spray pipe is used as a strictly discharge pipe
                        End If
                    Case JctTypeEnum.jcttypePIPEEXPANSION, JctTypeEnum.jcttypePIPESTARTNODE, JctTypeEnum.jcttyp_3WayValve

                        ' With IncludeClosed set, expansion, start-node and three-way valve
                        ' junctions always end a leg.
                        If Not IncludeClosed Then 'Don't need to solve enda around closed branches
                            NumberOfClosedBranches = 0
                            For PipeCounter = 1 To .NumberOfPipes
                                'UPGRADE_WARNING: Couldn't resolve default property of object GetNthPipeIndex(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                PipeIndex = Junction_Mod.GetNthPipeIndex(jct, PipeCounter, False)
                                ' Zero indices are skipped. More than two pipes passing the
                                ' PipeClosedBy test end the leg; two or fewer keep the junction
                                ' inside it.
                                If PipeIndex > 0 Then
                                    If PipeObj(PipeIndex).PipeClosedBy = "" Then NumberOfClosedBranches = NumberOfClosedBranches + 1
                                End If
                            Next PipeCounter
                            If NumberOfClosedBranches > 2 Then
                                JctAtLegEndPoint = -1 'Not leg
                            End If
                        Else
                            JctAtLegEndPoint = -1 'Not leg
                        End If
                    Case jcttypeJUNCTION
                        ' Boundary flow ends the leg before IncludeClosed is considered. With
                        ' IncludeClosed set, only a junction of more than two pipes ends it.
                        If .JBranch.IsThereBoundaryFlow Then
                            JctAtLegEndPoint = -1 'Typically Boundary Point
                        ElseIf Not IncludeClosed Then 'Don't need to solve enda around closed branches
                            NumberOfClosedBranches = 0
                            For PipeCounter = 1 To .NumberOfPipes
                                'UPGRADE_WARNING: Couldn't resolve default property of object JctPipeIndex(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                PipeIndex = .PipeIndex(PipeCounter)
                                If PipeIndex > 0 Then
                                    If PipeObj(PipeIndex).PipeClosedBy = "" Then NumberOfClosedBranches = NumberOfClosedBranches + 1
                                End If
                            Next PipeCounter
                            If NumberOfClosedBranches > 2 Then
                                JctAtLegEndPoint = -1 'Not leg
                            End If
                        ElseIf .NumberOfPipes > 2 Then
                            JctAtLegEndPoint = -1 'Internal sensor flow branch
                        End If
                    Case JctTypeEnum.jcttypeBALANCING_VALVE, JctTypeEnum.jcttypeORIFICE 'Control valve type.
                        If Is_Exit_Type(jct) Then
                            JctAtLegEndPoint = -1 'Typically Boundary Point
                        End If
                    Case JctTypeEnum.jcttypeWEIR
                        JctAtLegEndPoint = -1
                    Case JctTypeEnum.jcttypeRELIEF_VALVE
                        Select Case .JReliefValve.ValveType
                            Case JRELIEFVALVETYPEREGULATING
                                ' Either test alone ends the leg, so a balanced regulating valve
                                ' ends it even when open.
                                If .GetJctState() = GlobalDeclarations.jctstatusEnum.jctstatusClosed Then JctAtLegEndPoint = -1
                                If .JReliefValve.Balanced Then JctAtLegEndPoint = -1
                            Case JRELIEFVALVETYPEFIXEDDISCHARGEVALVE
                                JctAtLegEndPoint = -1
                            Case JRELIEFVALVETYPEBINARY
                                If .GetJctState() = GlobalDeclarations.jctstatusEnum.jctstatusOpen Then JctAtLegEndPoint = -1
                        End Select
                    Case jcttypePUMP
                        'Controlled pumps are handled in SetUpEnds static is applied below.
                        If JctIsFlowPump(jct) Or IsSubmergedPump(jct) Or JctIsControlDischargePressurePump(jct) Or JctIsControlSuctionPressurePump(jct) Then
                            JctAtLegEndPoint = -1 'Typically Boundary Point JCTSTATICPRESSWFLOWPUMP is handled in SetUpEnds
                        End If
                    Case Else 'Check valves and the other jct types
                        If JctIsPRV(jct) Then
                            JctAtLegEndPoint = -1 'Typically Boundary Point
                        ElseIf JctIsPSV(jct) Then
                            JctAtLegEndPoint = -1 'Typically Boundary Point
                        ElseIf JctIsFCV(jct) Then
                            JctAtLegEndPoint = -1 'Typically Boundary Point
                        End If
                End Select
            End With 'JctObj(jct)
        End If
    End Function
    Friend Function JctCanSetLegPressure(ByRef LegIndex As Integer, ByRef JctIndex As Integer) As Boolean
        'This function returns whether this jct's pressure can be set by the leg
        '=============================================================
        'Calls JctIsPRV, JctIsPSV
        '=============================================================
        JctCanSetLegPressure = False
        With JctObj(JctIndex)
            ' A fixed-flow system curve returns False before any type test.
            If .SystemCurveIsFixedFlow Then
                JctCanSetLegPressure = False
            ElseIf .JctType = JctTypeEnum.jcttypeTANK Then
                If .JTank.IsReferencePressure Then JctCanSetLegPressure = True
            ElseIf .JctType = JctTypeEnum.jcttypeTANKTOATMOSPHERE Then
                JctCanSetLegPressure = True
            ElseIf .JctType = JctTypeEnum.jcttypeSPARE17 Then
                If SprayJctIsOpen(JctIndex) And .ModelStatus = JCTSTATUSACTIVE Then JctCanSetLegPressure = True


                'Next 'JctTypes used to have another condition in the If statement below,
                'AndAlso .GetJctState <> jctstatusClosed . It was removed
                'because it causes a problem when the valve is simultaneously opening and
                'closing in legs adjacent to a transient solve valve.  When not simultaneously
                'closing or opening a jct state change is required to set tank heads. Therefore
                'A tank head will be set to values that match up when I)DynamicSolver is turned on
                'or II) the User initializes the model to a SS solve and waits 25-50 time steps
                'Note the following JctTypes that used to have this condition include
                'BALV, ORIFICE, RELIEF, CHECK, and LEAK or SPINDOWN check valve.
            ElseIf .JctType = JctTypeEnum.jcttypeBALANCING_VALVE Then
                ' And does not short-circuit, so Is_Exit_Type runs even when the valve is closed.
                If Is_Exit_Type(JctIndex) And .GetJctState = GlobalDeclarations.jctstatusEnum.jctstatusOpen Then JctCanSetLegPressure = True
            ElseIf .JctType = JctTypeEnum.jcttypeORIFICE Then
                If Is_Exit_Type(JctIndex) And .GetJctState = GlobalDeclarations.jctstatusEnum.jctstatusOpen Then JctCanSetLegPressure = True
            ElseIf .JctType = JctTypeEnum.jcttypeRELIEF_VALVE Then
                If Is_Exit_Type(JctIndex) And .GetJctState = GlobalDeclarations.jctstatusEnum.jctstatusOpen Then JctCanSetLegPressure = True
            ElseIf .JctType = jcttypeBALL_CHECK_VALVE Then
                If LegIndex > 0 Then 'This junction can set the other leg's pressure
                    'However, if it is in the same leg as this valve, then setting leg's
                    'pressure does not help its setting the pressure at the jct (valve).
                    'Therefore, we check and do not return True if it is in the same leg.
                    If .SpecialCondition <> jcttypeSPRAYJUNCTION Then
                        ' An open PRV sets only the leg holding its second pipe, and an open PSV
                        ' only the leg holding its first pipe. In both cases the junction must be
                        ' active and the leg not closed.
                        If JctIsPRV(JctIndex) And .GetJctState = GlobalDeclarations.jctstatusEnum.jctstatusOpen Then
                            'DP across PRV is known, so set its leg's pressure.
                            If LegIndex = PipeObj(.PipeIndex(2)).PipeInWhichLeg And .ModelStatus = JCTSTATUSACTIVE And SolverLegObj(LegIndex).LegType <> SolverLegObject.legtypeEnum.legtypeClosed Then JctCanSetLegPressure = True
                        ElseIf JctIsPSV(JctIndex) And .GetJctState = GlobalDeclarations.jctstatusEnum.jctstatusOpen Then
                            'DP across PSV is known, so set its leg's pressure.
                            If LegIndex = PipeObj(.PipeIndex(1)).PipeInWhichLeg And .ModelStatus = JCTSTATUSACTIVE And SolverLegObj(LegIndex).LegType <> SolverLegObject.legtypeEnum.legtypeClosed Then JctCanSetLegPressure = True
                        End If
                    End If
                End If
            ElseIf .JctType = JctTypeEnum.jcttypePUMP Then
                'Note: Variables involving delivery heads for operating pumps
                'have to be updated every time steps.
                'UPGRADE_WARNING: Couldn't resolve default property of object JctIsSubmergedPump(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                'UPGRADE_WARNING: Couldn't resolve default property of object JctObj().JPump.SubmergedPump. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                If .JPump.SubmergedPump And (.SpecialConditionSolver = PcsOff) Then
                    If Not JctIsFlowPump(JctIndex) Then
                        JctCanSetLegPressure = True
                    End If
                ElseIf (.JPump.SubmergedPump And .SpecialCondition = PcsLevelOff And (.ModelStatus = 0 Or .ModelStatus = 2)) Then
                    JctCanSetLegPressure = True
                ElseIf LegIndex > 0 Then
                    ' A controlled pump sets the leg pressure only once its control state is at or
                    ' beyond controlset. A discharge-pressure pump sets the leg of its second
                    ' pipe, and a suction-pressure pump the leg of its first pipe.
                    If Pump_Mod.PumpCtrlState(JctIndex) >= PumpControlStates.controlset Then
                        If JctIsControlDischargePressurePump(JctIndex) Then
                            If LegIndex = PipeObj(.PipeIndex(2)).PipeInWhichLeg Then
                                'DP across pump is known, so set its leg's pressure.
                                'UPGRADE_WARNING: Couldn't resolve default property of object JctPipeInWhichLeg(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                JctCanSetLegPressure = True
                            End If
                        ElseIf JctIsControlSuctionPressurePump(JctIndex) Then
                            If LegIndex = PipeObj(.PipeIndex(1)).PipeInWhichLeg Then
                                'DP across pump is known, so set its leg's pressure.
                                'UPGRADE_WARNING: Couldn't resolve default property of object JctPipeInWhichLeg(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                                JctCanSetLegPressure = True
                            End If
                        End If
                    End If
                End If

            ElseIf .JctType = JctTypeEnum.jcttypeWEIR Then
                If .JWeir.IsReferencePressure Then
                    JctCanSetLegPressure = True
                End If

            End If
        End With 'JctObj(JctIndex)
    End Function
    Private Function IsDeadEndType(ByRef JctIndex As Integer) As Boolean
        'This function returns whether this jct is one of those types with
        'which we could assume a zero flow in a leg.
        'This function has been implemented in order to solve the problem
        'found in 'FATHOM'.
        'JctAtLegEndPoint is called by SetSolverLegs which is called by SetSolverPars
        'during initialization and also which is called by DoSteadyStateSolver
        'to move legs around if necessary; that could happen every time step
        'if needed.
        With JctObj(JctIndex)
            ' A fixed-flow system curve is never a dead end. Otherwise only dead-end types, closed
            ' fixed-discharge relief valves and one-pipe non-reference tanks return True;
            ' everything else defaults to False.
            If .SystemCurveIsFixedFlow Then
                IsDeadEndType = False
            Else
                Select Case .JctType
                    Case JctTypeEnum.jcttypeDEADEND 'Pipe end jct types.
                        IsDeadEndType = True
                    Case JctTypeEnum.jcttypeRELIEF_VALVE
                        'UPGRADE_WARNING: Couldn't resolve default property of object JctObj().JReliefValve. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                        If .JReliefValve.ValveType = JRELIEFVALVETYPEFIXEDDISCHARGEVALVE Then
                            If .GetJctState() = GlobalDeclarations.jctstatusEnum.jctstatusClosed Then 'Leg has zero leg flow even when State is open with zero flow in the leg.
                                IsDeadEndType = True
                            End If
                        End If
                    Case JctTypeEnum.jcttypeTANK
                        If .NumberOfPipes = 1 And Not .JTank.IsReferencePressure Then
                            IsDeadEndType = True
                        End If
                End Select
            End If
            'UPGRADE_NOTE: End With replaced. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="063E1DC3-DB26-44A7-A764-5CD133B0209F"'
        End With
    End Function
    Public Function JctDynPress(ByRef JctIndex As Integer, ByRef EndPoint As Integer, Optional ByRef JctPressure As Single = -1) As Single
        'This function calculates dynamic pressure of flow at both ends of a jct.
        ' If there is no pipe attached to one end of a jct, then the dynamic pressure is zero.
        '=============================================================
        'Note:
        '   1. In parameters
        '   -<PipeIndex> is PipeIndex.
        '   -<EndPoint> is the end of pipe connected to this jct.
        '   2. Local variables: i - dummy variables.
        '=============================================================
        Dim LegIndex, PipeIndex, i, EndPoint2 As Integer
        Dim dyn_press1, dyn_press2, dyn_press3, dyn_press4, dPtotal1, dPtotal2, dPfriction As Single
        Dim dyn_press As Single
        Dim ReservoirTankJct As Boolean
        Dim TankAtPipeJct As Boolean
        Dim IsPRVJct As Boolean
        Dim IsPSVJct As Boolean
        Dim X As Double
        Dim y As Double
        Dim OutputSystemCurveFlow As Double
        dyn_press = 0
        dyn_press1 = 0
        dyn_press2 = 0
        dPfriction = 0
        X = 0
        y = 0
        OutputSystemCurveFlow = 0
        ' Tanks and weirs always return 0, before any pipe is read.
        If JctObj(JctIndex).JctType = jcttypeTANK Then
            JctDynPress = 0 'Because a bogus number is being returned from below
        ElseIf JctObj(JctIndex).JctType = jcttypeWEIR Then
            JctDynPress = 0
        Else
            ' Tank-to-atmosphere junctions average over more than one pipe, and other types over
            ' more than two. Otherwise the one or two ends are read directly.
            If JctObj(JctIndex).JctType = jcttypeTANKTOATMOSPHERE Then
                If JctObj(JctIndex).NumberOfPipes > 1 Then
                    JctDynPress = AvgJctDynPress(JctIndex)
                    Exit Function
                End If
            Else
                If JctObj(JctIndex).NumberOfPipes > 2 Then
                    JctDynPress = AvgJctDynPress(JctIndex)
                    Exit Function
                End If
            End If
            dyn_press1 = 0
            dyn_press2 = 0
            dyn_press3 = 0
            ' With one pipe, both ends return the same value.
            If JctObj(JctIndex).NumberOfPipes = 1 Then
                PipeIndex = JctObj(JctIndex).PipeIndex(1)
                dyn_press1 = DynPressureInPipe_Fathom(PipeObj(PipeIndex).OutputFlowPipe, PipeIndex)
                dyn_press2 = dyn_press1
            Else
                For i = 1 To JctObj(JctIndex).NumberOfPipes
                    PipeIndex = JctObj(JctIndex).PipeIndexSigned(i)
                    'Note: Use OutputFlowPipe value because this subroutine is called by PrintRes.
                    If PipeIndex > 0 Then
                        'Dyn press defined positive in downstream direction.
                        dyn_press1 = DynPressureInPipe_Fathom(PipeObj(PipeIndex).OutputFlowPipe, PipeIndex)
                    ElseIf PipeIndex < 0 Then
                        PipeIndex = System.Math.Abs(PipeIndex)
                        'Dyn press defined positive in upstream direction.
                        dyn_press2 = DynPressureInPipe_Fathom(PipeObj(PipeIndex).OutputFlowPipe, PipeIndex)
                    End If
                Next i
            End If
            ' EndPoint 1 selects the first-end value, and any other value selects the second.
            If EndPoint = 1 Then
                JctDynPress = dyn_press1
            Else
                JctDynPress = dyn_press2
            End If
        End If
    End Function

End Module
