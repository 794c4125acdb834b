''' <summary>
''' Pump helpers of the solver: the control state of a pump junction, the check of its curve,
''' its NPSH data and a kinematic viscosity in centistokes.
''' </summary>
Partial Friend Module Pump_Mod

    ''' <summary>
    ''' The control state of junction JctIndex (SolveMod.PumpCtrlStateEnum): not a pump 0,
    ''' a pump without control 1, a pump shut off 2, a pressure control pump not controlling 3,
    ''' a flow control pump 4, a pressure control pump controlling 5, one that always controls 6.
    ''' So states up to 3 run on the curve and from 5 on the pump sets a pressure.
    ''' </summary>
    Friend Function PumpCtrlState(ByVal JctIndex As Integer) As SolveMod.PumpCtrlStateEnum
        If JctIndex < 1 Or JctIndex > MaxJctIndex Then Return SolveMod.PumpCtrlStateEnum.PumpCtrlStateNotPump
        With JctObj(JctIndex)
            If .JctType <> jcttypePump Then Return SolveMod.PumpCtrlStateEnum.PumpCtrlStateNotPump
            If .SpecialCondition <> 0 Or .SpecialConditionSolver = 2 Then Return SolveMod.PumpCtrlStateEnum.PumpCtrlStateOff
            With .JPump
                If .IsControlFlowPump Then Return SolveMod.PumpCtrlStateEnum.PumpCtrlStateFlow
                If .IsControlDischargePressurePump Or .IsControlSuctionPressurePump Then
                    If .ControlIfExceeded = 0 Then Return SolveMod.PumpCtrlStateEnum.PumpCtrlStatePressureAlways
                    If .IsPumpControlling Then Return SolveMod.PumpCtrlStateEnum.PumpCtrlStatePressureExceeded
                    Return SolveMod.PumpCtrlStateEnum.PumpCtrlStatePressureNotExceeded
                End If
            End With
        End With
        Return SolveMod.PumpCtrlStateEnum.PumpCtrlStateNotControlled
    End Function

    ''' <summary>
    ''' True when the pump of junction JctIndex has usable performance data in configuration
    ''' ConfigIndex (0 = the current one): a fixed flow or rise with units, or a curve with flow
    ''' and rise units and a constant that is not zero. Otherwise Message gets a line on the
    ''' problem. IsValid gets the result as well.
    ''' </summary>
    Friend Function PumpCurveOK(ByVal JctIndex As Integer, ByRef Message As String, ByVal ConfigIndex As Integer, ByRef IsValid As Boolean) As Boolean
        IsValid = True
        If JctIndex < 1 Or JctIndex > MaxJctIndex OrElse JctObj(JctIndex).JctType <> jcttypePump Then Return True
        With JctObj(JctIndex).JPump
            If .IsFixedFlowPump Or .PumpType = pumptypeFixedHead Then
                IsValid = UnitsExist(.DesignFlowHeadUnits)
                If Not IsValid Then Message &= JctObj(JctIndex).NumberAndName(True, 1, True) & ": the fixed flow or pressure rise has no units." & vbCrLf
                Return IsValid
            End If
            If ConfigIndex <= 0 Then ConfigIndex = .CurrentConfig
            Dim Cfg As PumpConfig = .PumpConfig(ConfigIndex)
            If .NumConfigs < 1 Or Not UnitsExist(.FlowUnits) Or Not UnitsExist(.PressureUnits) Then
                IsValid = False
            ElseIf Cfg.CurveFitType = PumpCurveTypeEnum.pumpCurveTypeTable Then
                IsValid = Cfg.RawDataFileName.Length > 0
            Else
                IsValid = False
                For i As Integer = 0 To Cfg.NumCurveFitConsts - 1
                    If Cfg.CurveFitConstant(i) <> 0 Then IsValid = True : Exit For
                Next
                If IsValid Then IsValid = Cfg.CurveFitConstant(0) > 0
            End If
            If Not IsValid Then Message &= JctObj(JctIndex).NumberAndName(True, 1, True) & ": the pump curve is not defined." & vbCrLf
        End With
        Return IsValid
    End Function

    ''' <summary>True when the pump of junction JctIndex has an NPSH required curve in its current configuration.</summary>
    Friend Function NPSHDataExists(ByVal JctIndex As Integer) As Boolean
        If JctIndex < 1 Or JctIndex > MaxJctIndex OrElse JctObj(JctIndex).JctType <> jcttypePump Then Return False
        With JctObj(JctIndex).JPump
            Return .PumpConfig(.CurrentConfig).NPSHDataExists
        End With
    End Function

    ''' <summary>Kinematic viscosity in centistokes from the viscosity Mu (lbm/ft-s) and density Rho (lbm/ft3).</summary>
    Friend Function Convert_to_CStoke(ByVal Mu As Double, ByVal Rho As Double) As Double
        If Rho <= 0 Then Return 0
        Return Mu / Rho * 92903.04
    End Function

    ' ---- Viscosity correction of centrifugal pump performance (ANSI/HI 9.6.7) ------------------
    ' Viscosity in lbm/(ft-s), density in lbm/ft3, flow in gal/min, head in feet, speed in rpm.
    ' B = 26.6 nu^0.5 H_BEP^0.0625 / (Q_BEP^0.375 N^0.25) with nu in cSt; for B > 1
    ' CQ = 2.71^(-0.165 (log10 B)^3.15), CH = 1 - (1 - CQ) (Q/Q_BEP)^0.75 and
    ' Ceta = B^-(0.0547 B^0.69); for B up to 1 no correction (all 1). B is returned as well.

    ''' <summary>The HI 9.6.7 parameter B (see above); 0 when an input is not positive.</summary>
    Private Function HI967_B(ByVal Viscosity As Double, ByVal Density As Double, ByVal QBEP As Double, ByVal HBEP As Double, ByVal Speed As Double) As Double
        If Viscosity <= 0 Or Density <= 0 Or QBEP <= 0 Or HBEP <= 0 Or Speed <= 0 Then Return 0
        Dim nu_cSt As Double = Viscosity / Density * 92903.04
        Return 26.6 * nu_cSt ^ 0.5 * HBEP ^ 0.0625 / (QBEP ^ 0.375 * Speed ^ 0.25)
    End Function

    ''' <summary>
    ''' HI 9.6.7 correction factors of a pump whose best efficiency point (QBEP gpm, HBEP ft) is
    ''' known, at flow Q: CQ (flow), CH (head) and CE (efficiency); B the viscosity parameter.
    ''' </summary>
    Friend Sub HI967_CurveCalculate(ByVal Viscosity As Single, ByVal Density As Single, ByVal Q As Single, ByVal Speed As Single,
                                    ByVal QBEP As Single, ByVal HBEP As Single,
                                    ByRef CQ As Single, ByRef CH As Single, ByRef CE As Single, ByRef B As Single)
        Dim bb As Double = HI967_B(Viscosity, Density, QBEP, HBEP, Speed)
        B = CSng(bb)
        If bb <= 1 Then
            CQ = 1 : CH = 1 : CE = 1
            Exit Sub
        End If
        Dim cq_ As Double = 2.71 ^ (-0.165 * Math.Log10(bb) ^ 3.15)
        Dim Ratio As Double = If(QBEP > 0, Math.Abs(Q) / QBEP, 1.0)
        CQ = CSng(cq_)
        CH = CSng(1 - (1 - cq_) * Ratio ^ 0.75)
        CE = CSng(bb ^ -(0.0547 * bb ^ 0.69))
    End Sub

    ''' <summary>HI 9.6.7 correction factors taking the operating point (Q gpm, H ft) as the best efficiency point (CH then equals CQ).</summary>
    Friend Sub HI967_CurveAssumeBEP(ByVal Viscosity As Single, ByVal Density As Single, ByVal Q As Single, ByVal Speed As Single, ByVal H As Single,
                                    ByRef CQ As Single, ByRef CH As Single, ByRef CE As Single, ByRef B As Single)
        HI967_CurveCalculate(Viscosity, Density, Q, Speed, Math.Abs(Q), H, CQ, CH, CE, B)
    End Sub

    ''' <summary>
    ''' HI 9.6.7 correction factors for sizing: the required viscous duty (Q gpm, H ft) is taken
    ''' as the best efficiency point, so the water pump needs Q / CQ and H / CH.
    ''' </summary>
    Friend Sub HI967_SizingAssumeBEP(ByVal Viscosity As Single, ByVal Density As Single, ByVal Q As Single, ByVal Speed As Single, ByVal H As Single,
                                     ByRef CQ As Single, ByRef CH As Single, ByRef CE As Single, ByRef B As Single)
        HI967_CurveAssumeBEP(Viscosity, Density, Q, Speed, H, CQ, CH, CE, B)
    End Sub

    ' ---- Slurry derating of centrifugal pumps ---------------------------------------------------

    ''' <summary>
    ''' Head ratio (slurry head over water head) of the Warman-type correlation:
    ''' 1 - 0.000385 (S - 1)(1 + 4/S) Cw ln(d50/0.227), with S the solids specific gravity, Cw the
    ''' solids concentration by weight in percent (from Cv, the fraction by volume), d50 in
    ''' micrometres. The share of fines (FinesFraction) does not derate, and the ratio is held
    ''' between 0.3 and 1. A correlation for the pump alone: the impeller size does not enter.
    ''' </summary>
    Friend Function CalcCHSolids(ByVal SolidsSG As Single, ByVal Cv As Single, ByVal ImpSize As Single, ByVal FinesFraction As Single, ByVal d50_um As Single) As Single
        If SolidsSG <= 1 Or Cv <= 0 Or d50_um <= 0.227 Then Return 1
        Dim Cw As Double = 100 * Cv * SolidsSG / (1 + Cv * (SolidsSG - 1))
        Cw *= Math.Max(0.0, 1 - FinesFraction)
        Dim HR As Double = 1 - 0.000385 * (SolidsSG - 1) * (1 + 4 / SolidsSG) * Cw * Math.Log(d50_um / 0.227)
        Return CSng(Math.Max(0.3, Math.Min(1.0, HR)))
    End Function

    ''' <summary>Efficiency ratio of the Warman method: equal to the head ratio at any concentration.</summary>
    Friend Function GetWarmanERFromHR(ByVal HR As Single, ByVal VoidFraction As Single) As Single
        Return HR
    End Function

    ''' <summary>
    ''' Head and efficiency ratios of the four-component slurry model, from the solids in pipe
    ''' PipeIndex (its settling slurry outputs): the fines and the carrier are already in the
    ''' viscous factors CH and CE (used only when ViscousCorrection); the coarse solids
    ''' (Cvd (1 - X_Fines)) derate by 0.5 Cc (Ss - 1)^0.7 (0.5 m / impeller diameter)^0.25, held
    ''' so the ratio stays at least 0.3. The efficiency falls by the same ratio.
    ''' </summary>
    Friend Sub CalcCHSolids_4CM(ByVal PipeIndex As Integer, ByVal ImpellerDia_m As Single, ByVal CH As Single, ByVal CE As Single,
                                ByVal ViscousCorrection As Boolean, ByRef NewCH As Single, ByRef NewCE As Single)
        Dim BaseCH As Double = If(ViscousCorrection, CH, 1.0)
        Dim BaseCE As Double = If(ViscousCorrection, CE, 1.0)
        Dim Ratio As Double = 1.0
        If PipeIndex > 0 And ImpellerDia_m > 0 Then
            With PipeObj(PipeIndex)
                Dim Cc As Double = .SLROutput_Cvd * (1 - .SLROutput_X_Fines)
                If Cc > 0 And .SLROutput_Ss > 1 Then
                    Ratio = 1 - 0.5 * Cc * (.SLROutput_Ss - 1) ^ 0.7 * (0.5 / ImpellerDia_m) ^ 0.25
                    Ratio = Math.Max(0.3, Math.Min(1.0, Ratio))
                End If
            End With
        End If
        NewCH = CSng(BaseCH * Ratio)
        NewCE = CSng(BaseCE * Ratio)
    End Sub

    ''' <summary>
    ''' True when the current curves of pumps JctIndex1 and JctIndex2 give the same head (within
    ''' 0.01 %) at NumPoints flows from 0 to MaxFlow (in each pump's flow units).
    ''' </summary>
    Friend Function PumpConfigurationHeadDataAreSame(ByVal JctIndex1 As Integer, ByVal JctIndex2 As Integer, ByVal MaxFlow As Single, ByVal NumPoints As Integer) As Boolean
        Dim P1 As Pump = JctObj(JctIndex1).JPump, P2 As Pump = JctObj(JctIndex2).JPump
        Dim C1 As PumpConfig = P1.PumpConfig(P1.CurrentConfig), C2 As PumpConfig = P2.PumpConfig(P2.CurrentConfig)
        If NumPoints < 2 Then NumPoints = 2
        For i As Integer = 0 To NumPoints - 1
            Dim Q As Double = MaxFlow * i / (NumPoints - 1)
            Dim H1 As Double = C1.HeadAt(Q), H2 As Double = C2.HeadAt(Q)
            If Math.Abs(H1 - H2) > 0.0001 * Math.Max(Math.Abs(H1), Math.Abs(H2)) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' The interstage bleed pump curves: bleed head, discharge with the bleed closed and open, and
    ''' (item 3) the closed and the open operating point. This program has no interstage bleed pumps,
    ''' so the curves are empty and both operating points are at the origin.
    ''' </summary>
    Friend Function GetBleedPumpCurves(ByVal Instruction As AFTGraphFunctions.AFTGraphInstruction_PumpvSystem) As List(Of List(Of PointF))
        Return New List(Of List(Of PointF)) From {New List(Of PointF), New List(Of PointF), New List(Of PointF), New List(Of PointF) From {PointF.Empty, PointF.Empty}}
    End Function

End Module
