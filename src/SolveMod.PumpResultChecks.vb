' Scans every regular pump junction after a solve and posts warning messages to MessageManager
' when the results break pump limits. The limits cover NPSH or NPSP margin, inlet static pressure,
' percent of BEP against the POR band, flow against the AOR band, fixed-flow pressure sign, runout
' flow, reverse flow, integral check valve closure and viscosity sensitivity. Each check first
' reads a steady-state value from the junction and pipe arrays. For a transient run it instead
' pulls a per-time-step series through GetPumpSumOutputVarsTimeRange and samples it every
' TransientControl.Frequency steps. Most transient checks stop at the first offending step and
' report its time text in the message. The routine returns nothing; its only output is the
' messages it adds, so it must run after results are available.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports DevExpress.XtraEditors

Partial Module SolveMod
    ''' <summary>
    ''' Each pump junction is handled in one pass. Messages are built as a List(Of String) of
    ''' display fields. The first field is always the junction label, followed by formatted values
    ''' with units and, for transient runs, the offending time.
    ''' </summary>
    Private Sub ChkPumpResults()

        'Performs checks of pump data.

        Dim i As Integer, v As Integer, p As Integer, n As Integer, Units As String
        Dim NPSHA As Single, NPSHR As Single, Temp As Single
        Dim TransArray(,) As Double, Time As Integer
        ' WringTime carries the time text of the reported step. Every transient check refills it
        ' before building its own message. MaxPressure likewise receives whatever GetMaxMin2D
        ' returns for the series currently being scanned.
        Dim WringTime As String = Nothing, MaxPressure As Double, P_Array(,) As Double, DP_Array(,) As Double
        Dim StaticPress As Single, TempStr As String = Nothing, Zero As Double
        Dim TransPump As Boolean, MsgList As List(Of String), StatusCode As Integer, config As PumpConfig
        Dim MassFlow As Single, FlowPercent As Single, QBEP As Single, HBEP As Single, Rated_Speed As Single, Lower_PercentBep As Single, Tmp_Percent As Single, Q_MaxMinNorm As Single, H_Interp As Single, H_MaxMinNorm As Single, Percent_BEP As Single, QCubed As Single
        Dim PumpSpeed As Single, QRunoutSpeed As Double, TransArray2(,) As Double, DP_constant As Single
        ' Only element 1 is used. It holds the current junction index for each
        ' GetPumpSumOutputVarsTimeRange call, whose arrays are read at row 1 to match.
        Dim PumpNums(1) As Integer

        ' The units are fetched once before the loop. They are used only for the NPSP message when
        ' G is zero.
        Units = GetDPUnits()
        For i = 1 To MaxJctIndex
            ' Junctions are visited in row order, so messages come out in the same order as the
            ' junction rows.
            p = JctIndexFromRow(i)
            With JctObj(p)
                ' Only junctions with JctType 17 and no special condition are checked. Because
                ' VB's And does not short-circuit, both sides are always evaluated.
                If JctObj(p).JctType = 17 And JctObj(p).SpecialCondition = 0 Then 'check only for regular pump junctions
                    With JctObj(p).JPump
                        ' The NPSH block needs NPSH data for the pump, vapor data for its fluid,
                        ' and no closing reason recorded in JctClosedBy. If any of these is
                        ' missing, the margin cannot be checked or was already reported elsewhere.
                        If NPSHDataExists(p) = True And VaporDataExists(JctObj(p).FluidIndex) And String.IsNullOrEmpty(JctObj(p).JctClosedBy) Then
                            'if closed because of ejector pump no need to check because error message given in BuildPumpPtr in Pump_Mod.vb

                            If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                                ' The steady-state values come back in the base head units. The
                                ' PressureType switch below converts both values into display
                                ' units before comparing them.
                                NPSHA = CalcNPSHA(p, False)
                                NPSHR = CalcNPSHR(p)
                            Else 'SPT case
                                PumpNums(1) = p
                                ' The arrays are resized per pump so that row 1 holds one value
                                ' per time step, from 0 to TotalTimeSteps.
                                ReDim TransArray(1, TransientControl.TotalTimeSteps)
                                GetPumpSumOutputVarsTimeRange(1, PumpNums, TransArray, pumpsumOutputEnum.pumpsumNPSHA, "", 1, False, False, -1, -1)
                                ReDim TransArray2(1, TransientControl.TotalTimeSteps)
                                GetPumpSumOutputVarsTimeRange(1, PumpNums, TransArray2, pumpsumOutputEnum.pumpsumNPSHR, "", 1, False, False, -1, -1) 'Get NPSHR
                                ' Steps are sampled every Frequency steps. For example, with 100
                                ' total steps and Frequency 10, steps 0, 10, …, 100 are read. The
                                ' loop stops at the first step where NPSHA < NPSHR. If no step
                                ' fails, the last sampled pair is left, and it passes the
                                ' comparisons below.
                                For Time = 0 To TransientControl.TotalTimeSteps Step TransientControl.Frequency
                                    NPSHA = TransArray(1, Time)
                                    NPSHR = TransArray2(1, Time)
                                    If NPSHA < NPSHR Then Exit For
                                Next Time
                            End If

                            ' Both values are converted to the pump's display units before
                            ' comparing, so the message shows user-facing numbers. A PressureType
                            ' other than 0 or 1 skips the NPSH message entirely.
                            Select Case .PressureType
                                Case 0 'Feet of head & feet of liquid
                                    ' With a nonzero G, head in feet is scaled into .PressureUnits
                                    ' and reported as NPSH. With G = 0, head cannot be turned into
                                    ' pressure by gravity, so the values go through
                                    ' ConvertPressure into the DP units and are reported as NPSP.
                                    If G <> 0 Then 'NPSH Comp calc
                                        NPSHA = Convert_From_Feet(.PressureUnits) * NPSHA
                                        NPSHR = Convert_From_Feet(.PressureUnits) * NPSHR
                                        If NPSHA < NPSHR Then
                                            MsgList = New List(Of String)
                                            MsgList.Add(JctObj(p).NumberAndName(False, 1, True))
                                            MsgList.Add(FormattedNumber(NPSHR, NPSHR, NPSHR, OutputData.Digits) & " " & .PressureUnits.Trim)
                                            MsgList.Add(FormattedNumber(NPSHA, Math.Abs(NPSHA), Math.Abs(NPSHA), OutputData.Digits) & " " & .PressureUnits.Trim)
                                            MessageManager.addMessage(MessageMgr.messageTypeEnum.PumpInsufficientNPSH, MsgList, JctObj(p).Number, False)
                                        End If
                                    Else
                                        NPSHA = ConvertPressure(NPSHA, "", Units, -1)
                                        NPSHR = ConvertPressure(NPSHR, "", Units, -1)
                                        If NPSHA < NPSHR Then
                                            MsgList = New List(Of String)
                                            MsgList.Add(JctObj(p).NumberAndName(False, 1, True))
                                            MsgList.Add(FormattedNumber(NPSHR, NPSHR, NPSHR, OutputData.Digits) & " " & Units.Trim)
                                            MsgList.Add(FormattedNumber(NPSHA, Math.Abs(NPSHA), Math.Abs(NPSHA), OutputData.Digits) & " " & Units.Trim)
                                            MessageManager.addMessage(MessageMgr.messageTypeEnum.PumpInsufficientNPSP, MsgList, JctObj(p).Number, False)
                                        End If
                                    End If
                                Case 1 'PSI
                                    ' HToP is evaluated on the junction's first connected pipe,
                                    ' PipeIndex(1). This turns head into pressure using that
                                    ' pipe's fluid before converting to .PressureUnits.
                                    n = JctObj(p).PipeIndex(1)
                                    NPSHA = NPSHA * HToP(n, G, True, False)
                                    NPSHR = NPSHR * HToP(n, G, True, False)
                                    NPSHA = ConvertPressure(NPSHA, "", .PressureUnits, -1)
                                    NPSHR = ConvertPressure(NPSHR, "", .PressureUnits, -1)
                                    If NPSHA < NPSHR Then
                                        MsgList = New List(Of String)
                                        MsgList.Add(JctObj(p).NumberAndName(False, 1, True))
                                        MsgList.Add(FormattedNumber(NPSHR, NPSHR, NPSHR, OutputData.Digits) & " " & .PressureUnits.Trim)
                                        MsgList.Add(FormattedNumber(NPSHA, Math.Abs(NPSHA), Math.Abs(NPSHA), OutputData.Digits) & " " & .PressureUnits.Trim)
                                        MessageManager.addMessage(MessageMgr.messageTypeEnum.PumpInsufficientNPSP, MsgList, JctObj(p).Number, False)
                                    End If
                            End Select
                        End If

                        ' The submerged-pump check uses the same vapor-data and not-closed gates
                        ' as the NPSH block. It compares the inlet static pressure with vp(1) of
                        ' the first connected pipe, held in Tmp_Percent.
                        If (JctObj(p).JPump.SubmergedPump AndAlso VaporDataExists(JctObj(p).FluidIndex)) And String.IsNullOrEmpty(JctObj(p).JctClosedBy) Then
                            'if closed because of ejector pump no need to check because error message given in BuildPumpPtr in Pump_Mod.vb

                            v = JctObj(p).PipeIndex(1)
                            Tmp_Percent = PipeObj(v).vp(1)

                            If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                                StaticPress = InOutJctPress(p, 1)
                            Else 'SPT case
                                PumpNums(1) = p
                                ReDim P_Array(1, TransientControl.TotalTimeSteps)
                                GetPumpSumOutputVarsTimeRange(1, PumpNums, P_Array, pumpsumOutputEnum.pumpsumPStaticIn, "", 1, False, False, -1, -1)
                                ' In the transient case, StaticPress starts at the flag value from
                                ' GetSpecialOutputFlags(3, False). It is replaced only by the
                                ' first sampled step whose inlet pressure is below Tmp_Percent. If
                                ' no step qualifies, it keeps that starting value for the
                                ' comparison below.
                                StaticPress = GetSpecialOutputFlags(3, False) 'initialize high
                                For Time = 0 To TransientControl.TotalTimeSteps Step TransientControl.Frequency
                                    If P_Array(1, Time) < Tmp_Percent Then
                                        StaticPress = P_Array(1, Time)
                                        WringTime = FORMOutput.CurrentTimeText(Time, False)
                                        Exit For
                                    End If
                                Next
                            End If

                            ' The second bound keeps results at or below GetSpecialOutputFlags(0,
                            ' True) from raising the message, as the comment notes for cavitation.
                            If StaticPress < Tmp_Percent AndAlso StaticPress > GetSpecialOutputFlags(0, True) Then
                                'don't show error if cavitating
                                MsgList = New List(Of String)
                                Dim AddTime As Boolean = False
                                MsgList.Add(JctObj(p).NumberAndName(False, 1, True))
                                MsgList.Add(FormattedNumber(StaticPress, Math.Abs(StaticPress), Math.Abs(StaticPress), OutputData.Digits))
                                MsgList.Add(ParameterData.PreferredUnits(6).Trim)
                                ' The time field is appended only for TransientXTS runs. WringTime
                                ' was set by the loop above when a low step was found.
                                If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                                    MsgList.Add(AddParen(WringTime & " " & GetCustomDisplayUnit(24, OutputData.TimeFormat), False))
                                    AddTime = True
                                End If
                                MessageManager.addMessage(MessageMgr.messageTypeEnum.JctInletStaticPressureLowerVapor, MsgList, JctObj(p).Number, True)
                            End If

                        End If

                        With JctObj(p).JPump

                            ' The POR and AOR checks apply only to PumpType 0. The configuration
                            ' selected here is shared by both checks.
                            If (.PumpType = 0) Then
                                n = JctObj(p).PipeIndex(1)

                                config = .PumpConfig(.CurrentConfig)
                                ' A negative PORSourceType skips the percent-of-BEP check. The AOR
                                ' check further down still runs.
                                If config.PORSourceType >= 0 Then
                                    'Check Percent BEP

                                    Rated_Speed = JctObj(p).JPump.GetBEP(Graph.AORPORProcessor.PumpSpeedEnum.None)
                                    ' Rated_Speed receives the GetBEP result and serves as the
                                    ' divisor below. The guard excludes zero and flagged values,
                                    ' so the percentage is never computed from them.
                                    If Rated_Speed > GetSpecialOutputFlags(0, True) And Rated_Speed <> 0.0# Then
                                        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                                            If String.IsNullOrEmpty(JctObj(p).JctClosedBy) Then
                                                ' The percentage is OutputFlowPipe/rho over the BEP
                                                ' value, times 100. For example, 0.6 / 1.0 gives 60.
                                                ' With a POR band of 70 to 120, that raises the
                                                ' below-POR message; 0.8 would give 80 and no
                                                ' message.
                                                MassFlow = PipeObj(n).OutputFlowPipe / PipeObj(n).rho
                                                FlowPercent = MassFlow / Rated_Speed * 100.0!

                                                MsgList = New List(Of String)
                                                MsgList.Add(JctObj(p).NumberAndName(False, 1, True))
                                                MsgList.Add(FormattedNumber(FlowPercent, FlowPercent, FlowPercent, OutputData.Digits))

                                                'Check lower bound
                                                If FlowPercent < config.PORLower Then
                                                    ' Because of the ElseIf, at most one of the below-
                                                    ' or above-POR messages is posted per pump.
                                                    MessageManager.addMessage(MessageMgr.messageTypeEnum.JctBEPBelowPORRange, MsgList, JctObj(p).Number, False)
                                                ElseIf FlowPercent > config.PORUpper Then
                                                    MessageManager.addMessage(MessageMgr.messageTypeEnum.JctBEPAbovePORRange, MsgList, JctObj(p).Number, False)
                                                End If
                                            End If
                                        Else
                                            PumpNums(1) = p
                                            ReDim TransArray(1, TransientControl.TotalTimeSteps)
                                            ' The pumpsumPctBEP series is a fraction, so it is
                                            ' multiplied by 100 below. For example, 0.45 becomes
                                            ' 45 before comparing with PORLower and PORUpper.
                                            GetPumpSumOutputVarsTimeRange(1, PumpNums, TransArray, pumpsumOutputEnum.pumpsumPctBEP, "", 1, False, False, -1, -1)
                                            For Time = 0 To TransientControl.TotalTimeSteps Step TransientControl.Frequency
                                                FlowPercent = TransArray(1, Time) * 100.0

                                                MsgList = New List(Of String)
                                                MsgList.Add(JctObj(p).NumberAndName(False, 1, True))
                                                MsgList.Add(FormattedNumber(FlowPercent, FlowPercent, FlowPercent, OutputData.Digits))
                                                MsgList.Add(FORMOutput.CurrentTimeText(Time, False))

                                                ' The time text is the third field, at index 2. Unit
                                                ' text is appended only when TimeFormatIndex is 0.
                                                If OutputData.TimeFormatIndex = 0 Then
                                                    MsgList(2) = MsgList(2) & " " & GetCustomDisplayUnit(24, OutputData.TimeFormat)
                                                End If

                                                'Check lower bound
                                                If FlowPercent < config.PORLower Then
                                                    ' Exit For limits the transient POR check to the
                                                    ' first sampled step outside the band.
                                                    MessageManager.addMessage(MessageMgr.messageTypeEnum.JctBEPBelowPORRange, MsgList, JctObj(p).Number, True)
                                                    Exit For
                                                ElseIf FlowPercent > config.PORUpper Then
                                                    MessageManager.addMessage(MessageMgr.messageTypeEnum.JctBEPAbovePORRange, MsgList, JctObj(p).Number, True)
                                                    Exit For
                                                End If
                                            Next
                                        End If
                                    End If
                                End If

                                ' The AOR limits are compared in config.AORFlowUnits. No check is
                                ' made if those units are not recognized by UnitsExist.
                                If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                                    If UnitsExist(config.AORFlowUnits) Then
                                        'Check for flow below AoR range
                                        'this logic should stay the same as that for the transient case
                                        Select Case JctObj(p).JPump.FlowType
                                            Case 0 'Volume
                                                ' For volume flow, the pipe flow is divided by
                                                ' density and then scaled by Convert_From_CFS into
                                                ' the AOR units. For mass flow, it is scaled
                                                ' directly by Convert_from_lbm_s.
                                                MassFlow = PipeObj(n).OutputFlowPipe / PipeObj(n).rho * Convert_From_CFS(config.AORFlowUnits)
                                            Case 1 'Mass
                                                MassFlow = PipeObj(n).OutputFlowPipe * Convert_from_lbm_s(config.AORFlowUnits, -1, -1, -1)
                                        End Select
                                        ' A limit of zero or less turns that side of the band off.
                                        ' The low side is tested first, so a flow produces at most
                                        ' one AOR message.
                                        If config.AORLowFlowFullSpeed > 0 And MassFlow < config.AORLowFlowFullSpeed Then
                                            MsgList = New List(Of String)
                                            MsgList.Add(JctObj(p).NumberAndName(False, 1, True))
                                            MsgList.Add(FormattedNumber(MassFlow, MassFlow, MassFlow, OutputData.Digits) & " " & config.AORFlowUnits)
                                            MsgList.Add(FormattedNumber(config.AORLowFlowFullSpeed, config.AORLowFlowFullSpeed, config.AORLowFlowFullSpeed, OutputData.Digits) & " " & config.AORFlowUnits)
                                            MessageManager.addMessage(MessageMgr.messageTypeEnum.JctFlowBelowAORRange, MsgList, JctObj(p).Number, False)
                                        ElseIf config.AORHighFlowFullSpeed > 0 And MassFlow > config.AORHighFlowFullSpeed Then
                                            'Check for high range
                                            MsgList = New List(Of String)
                                            MsgList.Add(JctObj(p).NumberAndName(False, 1, True))
                                            MsgList.Add(FormattedNumber(MassFlow, MassFlow, MassFlow, OutputData.Digits) & " " & config.AORFlowUnits)
                                            MsgList.Add(FormattedNumber(config.AORHighFlowFullSpeed, config.AORHighFlowFullSpeed, config.AORHighFlowFullSpeed, OutputData.Digits) & " " & config.AORFlowUnits)
                                            MessageManager.addMessage(MessageMgr.messageTypeEnum.JctFlowAboveAORRange, MsgList, JctObj(p).Number, False)
                                        End If
                                    End If
                                Else
                                    If UnitsExist(config.AORFlowUnits) Then
                                        PumpNums(1) = p
                                        ReDim TransArray(1, TransientControl.TotalTimeSteps)
                                        'Check for flow below AoR range
                                        Select Case JctObj(p).JPump.FlowType
                                            Case 0 'Volume
                                                ' The AOR units are passed into the summary call, so
                                                ' the series is compared with the limits below
                                                ' without further conversion.
                                                GetPumpSumOutputVarsTimeRange(1, PumpNums, TransArray, pumpsumOutputEnum.pumpsumVolumeFlow, config.AORFlowUnits, 1, False, True, -1, -1)
                                            Case 1 'Mass
                                                GetPumpSumOutputVarsTimeRange(1, PumpNums, TransArray, pumpsumOutputEnum.pumpsumMassFlow, config.AORFlowUnits, 1, False, True, -1, -1)
                                        End Select

                                        ' As in the steady case, the low side takes priority and
                                        ' zero limits are skipped. Exit For reports only the first
                                        ' sampled step outside the band.
                                        For Time = 0 To TransientControl.TotalTimeSteps Step TransientControl.Frequency
                                            MassFlow = TransArray(1, Time)
                                            If config.AORLowFlowFullSpeed > 0 And MassFlow < config.AORLowFlowFullSpeed Then
                                                MsgList = New List(Of String)
                                                MsgList.Add(JctObj(p).NumberAndName(False, 1, True))
                                                MsgList.Add(FormattedNumber(MassFlow, MassFlow, MassFlow, OutputData.Digits) & " " & config.AORFlowUnits)
                                                MsgList.Add(FormattedNumber(config.AORLowFlowFullSpeed, config.AORLowFlowFullSpeed, config.AORLowFlowFullSpeed, OutputData.Digits) & " " & config.AORFlowUnits)
                                                MsgList.Add(FORMOutput.CurrentTimeText(Time, False))
                                                If OutputData.TimeFormatIndex = 0 Then
                                                    ' The time text is the fourth field here, at index
                                                    ' 3, because both the flow and the limit precede it.
                                                    MsgList(3) = MsgList(3) & " " & GetCustomDisplayUnit(24, OutputData.TimeFormat)
                                                End If
                                                MessageManager.addMessage(MessageMgr.messageTypeEnum.JctFlowBelowAORRange, MsgList, JctObj(p).Number, False)
                                                Exit For
                                                'Check for high range
                                            ElseIf config.AORHighFlowFullSpeed > 0 And MassFlow > config.AORHighFlowFullSpeed Then
                                                MsgList = New List(Of String)
                                                MsgList.Add(JctObj(p).NumberAndName(False, 1, True))
                                                MsgList.Add(FormattedNumber(MassFlow, MassFlow, MassFlow, OutputData.Digits) & " " & config.AORFlowUnits)
                                                MsgList.Add(FormattedNumber(config.AORHighFlowFullSpeed, config.AORHighFlowFullSpeed, config.AORHighFlowFullSpeed, OutputData.Digits) & " " & config.AORFlowUnits)
                                                MsgList.Add(FORMOutput.CurrentTimeText(Time, False))
                                                If OutputData.TimeFormatIndex = 0 Then
                                                    MsgList(3) = MsgList(3) & " " & GetCustomDisplayUnit(24, OutputData.TimeFormat)
                                                End If
                                                MessageManager.addMessage(MessageMgr.messageTypeEnum.JctFlowAboveAORRange, MsgList, JctObj(p).Number, False)
                                                Exit For
                                            End If
                                        Next Time
                                    End If
                                End If
                            End If

                            ' For fixed-flow pumps, the pressure added is taken as -DP_Jct +
                            ' DP_JctHydro in steady state. In TransientXTS, it is the value
                            ' GetMaxMin2D writes into MaxPressure from the DP series. Any other
                            ' analysis type leaves DP_constant holding whatever it held before.
                            If .IsFixedFlowPump Then
                                Select Case FORMMDI.AnalysisType
                                    Case analysisTypeEnum.analysisTypeSteady
                                        DP_constant = -DP_Jct(p) + DP_JctHydro(p)
                                    Case analysisTypeEnum.analysisTypeTransientXTS 'Transient case
                                        PumpNums(1) = p
                                        ReDim DP_Array(1, TransientControl.TotalTimeSteps)
                                        GetPumpSumOutputVarsTimeRange(1, PumpNums, DP_Array, pumpsumOutputEnum.pumpsumDP, "", 1, False, False, -1, -1)
                                        ' WringTime is filled by this call and later appears as
                                        ' the time in the message.
                                        GetMaxMin2D(DP_Array, objtypesEnum.objtypePumpSummary, 1, 0.0, MaxPressure, "", WringTime, -1, -1)
                                        DP_constant = MaxPressure
                                End Select

                                'confirm that pressure is positive
                                If DP_constant < 0.0# And DP_constant > GetSpecialOutputFlags(0, True) Then
                                    ' The message is raised only for a negative value above the
                                    ' flag value from GetSpecialOutputFlags(0, True). Flagged
                                    ' results therefore produce no warning.
                                    Dim AddTime As Boolean = False
                                    MsgList = New List(Of String)
                                    MsgList.Add(JctObj(p).NumberAndName(False, 1, True))
                                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                                        AddTime = True
                                        MsgList.Add(AddParen(WringTime & " " & GetCustomDisplayUnit(24, OutputData.TimeFormat), False))
                                    End If
                                    MessageManager.addMessage(MessageMgr.messageTypeEnum.PumpAddedNegPressure, MsgList, JctObj(p).Number, AddTime)
                                End If
                            End If

                            'Check Runout Flow
                            n = JctObj(p).PipeIndex(1)
                            ' The runout, reverse-flow and check-valve checks run only when
                            ' CurrentConfig is above 0. The configuration is reread here because
                            ' the POR/AOR block may have been skipped.
                            If .CurrentConfig > 0 Then
                                config = .PumpConfig(.CurrentConfig)

                                If UnitsExist(config.RunoutFlowUnits) Then
                                    ' TransPump starts True, meaning the flow is within runout.
                                    ' Any step or steady value above the runout flow clears it.
                                    TransPump = True 'initialize
                                    'Get Pump Speed
                                    Select Case FORMMDI.AnalysisType
                                        Case analysisTypeEnum.analysisTypeSteady
                                            PumpSpeed = GetPumpSpeed(p, False)
                                            QRunoutSpeed = GetRunoutFlow(p, PumpSpeed)
                                            ' With several pumps in the junction, the pipe flow is
                                            ' split evenly before comparing with the runout flow
                                            ' of one pump. For example, 300 with NumPumps 3
                                            ' compares 100 against QRunoutSpeed.
                                            If JctObj(p).JPump.NumPumps > 1 Then
                                                'get flow through 1 pump
                                                If PipeObj(n).OutputFlowPipe / JctObj(p).JPump.NumPumps > QRunoutSpeed Then
                                                    TransPump = False
                                                End If
                                            Else
                                                If PipeObj(n).OutputFlowPipe > QRunoutSpeed Then
                                                    TransPump = False
                                                End If
                                            End If
                                        Case analysisTypeEnum.analysisTypeTransientXTS 'SPT Case
                                            PumpNums(1) = p
                                            '1. Get Pump Speed Vector
                                            ReDim TransArray(1, TransientControl.TotalTimeSteps)
                                            ' Speed and flow series are fetched together, so each
                                            ' sampled step compares its own flow with the runout
                                            ' flow at that step's speed.
                                            GetPumpSumOutputVarsTimeRange(1, PumpNums, TransArray, pumpsumOutputEnum.pumpsumSpeed, "", 1, False, False, -1, -1)
                                            '2. Get Mass Flow Vector
                                            ReDim TransArray2(1, TransientControl.TotalTimeSteps)
                                            GetPumpSumOutputVarsTimeRange(1, PumpNums, TransArray2, pumpsumOutputEnum.pumpsumMassFlow, "", 1, False, False, -1, -1)
                                            '3. Get Runout Speed Vector & Compare to Flow
                                            For Time = 0 To TransientControl.TotalTimeSteps Step TransientControl.Frequency
                                                'Get Runout Flow
                                                PumpSpeed = TransArray(1, Time)
                                                ' This loop has no Exit For. WringTime ends up
                                                ' holding the last exceeding step, and PumpSpeed
                                                ' keeps the speed of the last sampled step.
                                                QRunoutSpeed = GetRunoutFlow(p, PumpSpeed)
                                                'Compare to Mass Flow
                                                If TransArray2(1, Time) > QRunoutSpeed Then
                                                    TransPump = False
                                                    WringTime = FORMOutput.CurrentTimeText(Time, False)
                                                End If
                                            Next Time
                                    End Select

                                    If Not (TransPump) Then
                                        'Pumps are running out of speed - exceed volumetric flow
                                        QRunoutSpeed = config.RunoutFlow * PumpSpeed * JctObj(p).JPump.ImpellerRatio 'modify standard runout flow using pump speed and impeller ratio
                                        Dim AddTime As Boolean = False
                                        MsgList = New List(Of String)
                                        MsgList.Add(JctObj(p).NumberAndName(False, 1, True)) 'Junction Label
                                        MsgList.Add(FormattedNumber(QRunoutSpeed, QRunoutSpeed, QRunoutSpeed, OutputData.Digits) & " " & config.RunoutFlowUnits) 'exceeds runout flow
                                        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                                            AddTime = True
                                            MsgList.Add(AddParen(WringTime & " " & GetCustomDisplayUnit(24, OutputData.TimeFormat), False))
                                        End If
                                        MessageManager.addMessage(MessageMgr.messageTypeEnum.JctExceededRunoutFlow, MsgList, JctObj(p).Number, AddTime)
                                    End If
                                End If

                                '5.25.98 add check for negative flow
                                'Compare Mass Flow

                                'this check probably should only be made for pumps with pump configuration of fixed flow, but this is not available
                                TransPump = True 'initialize
                                ' In steady state, a negative OutputFlowPipe marks reverse flow.
                                ' In TransientXTS, the flag is cleared when the MaxPressure value
                                ' from the mass-flow series is below zero.
                                Select Case FORMMDI.AnalysisType
                                    Case analysisTypeEnum.analysisTypeSteady
                                        If PipeObj(n).OutputFlowPipe < 0 Then
                                            TransPump = False
                                        End If
                                    Case analysisTypeEnum.analysisTypeTransientXTS
                                        'SPT Case
                                        PumpNums(1) = p
                                        ReDim TransArray(1, TransientControl.TotalTimeSteps)
                                        GetPumpSumOutputVarsTimeRange(1, PumpNums, TransArray, pumpsumOutputEnum.pumpsumMassFlow, "", 1, False, False, -1, -1)
                                        ' MaxPressure and WringTime are reused here for the
                                        ' mass-flow series. WringTime becomes the time shown in
                                        ' the reverse-flow message.
                                        GetMaxMin2D(TransArray, objtypesEnum.objtypePumpSummary, 1, 0.0, MaxPressure, "", WringTime, -1, -1)
                                        If MaxPressure < 0.0# Then
                                            TransPump = False
                                        End If
                                End Select

                                If Not (TransPump) Then
                                    'Pump is sending flow in wrong direction
                                    Dim AddTime As Boolean = False
                                    MsgList = New List(Of String)
                                    MsgList.Add(JctObj(p).NumberAndName(False, 1, True))
                                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                                        AddTime = True
                                        MsgList.Add(AddParen(WringTime & " " & GetCustomDisplayUnit(24, OutputData.TimeFormat), False))
                                    End If
                                    MessageManager.addMessage(MessageMgr.messageTypeEnum.JctRevFlowHeadUncalculated, MsgList, JctObj(p).Number, AddTime)
                                End If

                                'Check check valve flow
                                If JctObj(p).JPump.IntegralCheckValve Then
                                    ' The integral check valve is tested against the junction
                                    ' state in steady runs and against a junction output series in
                                    ' transient runs.
                                    Select Case FORMMDI.AnalysisType
                                        Case analysisTypeEnum.analysisTypeSteady
                                            'SS Case
                                            'Report error if check valve closed
                                            If JctObj(p).GetJctState = jctstatusEnum.jctstatusClosed Then
                                                MsgList = New List(Of String)
                                                MsgList.Add(JctObj(p).NumberAndName(False, 1, False))
                                                MessageManager.addMessage(MessageMgr.messageTypeEnum.PumpChkValveClose, MsgList, JctObj(p).Number, False)
                                            End If
                                        Case analysisTypeEnum.analysisTypeTransientXTS
                                            'Transient Case
                                            'Verify that closed time is zero (immediately closes upon startup)
                                            ReDim TransArray(p, TransientControl.TotalTimeSteps)
                                            GetJctOutputVarsTimeRange(TransArray, 62, "", p, False, -1, -1)
                                            ' Zero and TempStr are passed in for GetMaxMin2D to
                                            ' fill. TempStr becomes the time text in the message
                                            ' when Zero is above 0.
                                            GetMaxMin2D(TransArray, objtypesEnum.objtypeJct, p, Zero, MaxPressure, TempStr, WringTime, -1, -1)
                                            If Zero > 0 Then
                                                'Report error if check valve closes after initial time of zero
                                                MsgList = New List(Of String)
                                                MsgList.Add(JctObj(p).NumberAndName(False, 1, False))
                                                MsgList.Add(AddParen(TempStr & " " & GetCustomDisplayUnit(24, OutputData.TimeFormat), False))
                                                MessageManager.addMessage(MessageMgr.messageTypeEnum.PumpChkValveClose, MsgList, JctObj(p).Number, True)
                                            End If
                                    End Select

                                End If

                            End If

                        End With

                        ''''''''''''  Check Viscosity Correction based on HI9.67

                        If ((.PumpCategory = 0) And (.PumpType = 0)) And Not (.ViscosityCorrection) _
                            And SlurryMode() <> slurrymodeEnum.slurrymodeSettling _
                            And Not (IsWater(p)) Then

                            ' The viscosity test runs only for PumpCategory 0 and PumpType 0 with
                            ' no viscosity correction applied, outside settling slurry mode, and
                            ' for a non-water fluid. Flows and heads are brought to gal/min and
                            ' feet so the HI967 routines receive consistent units.
                            n = JctObj(p).PipeIndex(1)
                            QCubed = PipeObj(n).OutputFlowPipe / PipeObj(n).rho * Convert_From_CFS("gal/min")

                            If .EfficiencyDataExists(0) Then
                                If .FlowType = 1 Then ' Mass flow 
                                    ' Mass BEP flow is converted to lbm/s and divided by the inlet
                                    ' pipe's density before the gal/min scaling. This puts QBEP in
                                    ' the same volume units as QCubed.
                                    QBEP = JctObj(p).JPump.BEP_Flow * Convert_To_lbm_s(JctObj(p).JPump.FlowUnits, -1) / PipeObj(n).rho * Convert_From_CFS("gal/min")
                                Else ' Volume flow
                                    QBEP = JctObj(p).JPump.BEP_Flow * Convert_To_CFS(JctObj(p).JPump.FlowUnits) * Convert_From_CFS("gal/min")
                                End If
                                If JctObj(p).JPump.PressureType = 0 Then ' use feet rather than psi
                                    ' For PressureType 0 the BEP head is converted to feet.
                                    ' Otherwise the BEP pressure is turned into head through PToH.
                                    HBEP = JctObj(p).JPump.BEP_DH * Convert_To_Feet(JctObj(p).JPump.PressureUnits)
                                Else
                                    ' Pressure units are first converted to the base units given
                                    ' by the empty unit string. PToH on the inlet pipe then turns
                                    ' that pressure into head.
                                    HBEP = ConvertPressure(JctObj(p).JPump.BEP_DH, JctObj(p).JPump.PressureUnits, "", -1) * PToH(n, G)
                                End If
                            Else
                                ' Without efficiency data, the operating point stands in for BEP.
                                ' The flow is the current flow, and the head comes from the
                                ' junction pressure rise.
                                QBEP = QCubed
                                DP_constant = -DP_Jct(p) + DP_JctHydro(p)
                                HBEP = (DP_constant) * PToH(n, G)
                            End If

                            'Check for viscosity corrections
                            If (.RatedSpeed > 0) Then

                                ' Lower_PercentBep is reset per pump. It collects the largest of
                                ' |1 − H_Interp|, |1 − Percent_BEP| and |1 − Q_MaxMinNorm|
                                ' returned by the curve routine.
                                Lower_PercentBep = 0.0#
                                If .EfficiencyDataExists(0) Then
                                    HI967_CurveCalculate(PipeViscosity(n), PipeObj(n).rho, QCubed, .RatedSpeed, QBEP, HBEP, _
                                        Percent_BEP, H_Interp, Q_MaxMinNorm, H_MaxMinNorm)
                                Else

                                    'Calculate H based on Q and Rated Speed
                                    HBEP = PumpDP(p, QCubed, True, False, .RatedSpeed, False, False) * PToH(n, G)
                                    ' This branch first overwrites HBEP with the head PumpDP gives
                                    ' at the current flow and rated speed. The curve routine
                                    ' therefore assumes that point as BEP.
                                    HI967_CurveAssumeBEP(PipeViscosity(n), PipeObj(n).rho, QCubed, .RatedSpeed, HBEP, _
                                        Percent_BEP, H_Interp, Q_MaxMinNorm, H_MaxMinNorm)

                                End If
                                ' For example, H_Interp 0.96, Percent_BEP 1.01 and Q_MaxMinNorm
                                ' 0.98 give deviations 0.04, 0.01 and 0.02. Lower_PercentBep
                                ' becomes 0.04.
                                Temp = Math.Abs(1 - H_Interp)
                                If Temp > Lower_PercentBep Then Lower_PercentBep = Temp
                                Temp = Math.Abs(1 - Percent_BEP)
                                If Temp > Lower_PercentBep Then Lower_PercentBep = Temp
                                Temp = Math.Abs(1 - Q_MaxMinNorm)
                                If Temp > Lower_PercentBep Then Lower_PercentBep = Temp

                            Else
                                'Fake a rated speed and test 3 times
                                Rated_Speed = 900.0#
                                Lower_PercentBep = 0.0#
                                For StatusCode = 1 To 3
                                    If .EfficiencyDataExists(0) Then
                                        HI967_CurveCalculate(PipeViscosity(n), PipeObj(n).rho, QCubed, Rated_Speed, QBEP, HBEP, _
                                            Percent_BEP, H_Interp, Q_MaxMinNorm, H_MaxMinNorm)
                                    Else
                                        ' When there is no efficiency data, the assumed BEP head
                                        ' is recomputed from PumpDP at each trial speed before the
                                        ' curve routine is called.
                                        HBEP = PumpDP(p, QCubed, True, False, Rated_Speed, False, False) * PToH(n, G)
                                        HI967_CurveAssumeBEP(PipeViscosity(n), PipeObj(n).rho, QCubed, Rated_Speed, HBEP, _
                                          Percent_BEP, H_Interp, Q_MaxMinNorm, H_MaxMinNorm)
                                    End If
                                    Temp = Math.Abs(1 - H_Interp)
                                    If Temp > Lower_PercentBep Then Lower_PercentBep = Temp
                                    Temp = Math.Abs(1 - Percent_BEP)
                                    If Temp > Lower_PercentBep Then Lower_PercentBep = Temp
                                    Temp = Math.Abs(1 - Q_MaxMinNorm)
                                    If Temp > Lower_PercentBep Then Lower_PercentBep = Temp

                                    Rated_Speed = Rated_Speed * 2#
                                Next StatusCode
                            End If
                            ' Any deviation above 0.03 raises the viscosity message. For example,
                            ' 0.04 triggers it, while exactly 0.03 does not.
                            If Lower_PercentBep > 0.03 Then
                                MsgList = New List(Of String)
                                MsgList.Add(JctObj(p).NumberAndName(False, 1, False))
                                MessageManager.addMessage(MessageMgr.messageTypeEnum.PumpAffectedByVisc, MsgList, JctObj(p).Number, False)
                            End If
                        End If

                        ''''''''''''  End Check Viscosity Correction based on HI9.67

                    End With
                End If
            End With
        Next i

    End Sub

End Module
