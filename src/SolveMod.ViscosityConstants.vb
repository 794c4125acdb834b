' Computes the head, flow and efficiency correction factors (PumpCH, PumpCQ, PumpCE) that the
' solver applies to each pump. It chooses between unity factors, user-entered factors, slurry
' derate models and a viscosity correction. UpdateViscConst reads fluid state from the pump's two
' connected pipes and its solver flow leg, converts densities to specific gravity and writes the
' resulting factors back onto the pump record. Callers choose which pumps to update through
' PumpJctIndex and CheckFixedFlow. UpdateVolBalJcts sets volume-balance junction flows from a
' density ratio, and VaporDataExists reports whether vapor-pressure data is available for a fluid.
' The private helpers evaluate polynomials in the junction constants.
Option Explicit On

Imports System.Math
Imports DUParty = FathomDLL5.Units_Mod
Imports FA = FathomDLL5.FileAccess
Imports EGIS.ShapeFileLib
Imports System.IO
Imports DataDictionary.Models
Imports FathomDLL5

Partial Module SolveMod


#Region "Update Functions"


    ''' <summary>
    ''' Loops over every pump and overwrites its three correction factors in place, so any pass that
    ''' reaches a pump replaces whatever the previous solver iteration left there. PumpFlow, when
    ''' not negative, replaces the solver leg flow. A positive CurrentPumpSpeed replaces the stored
    ''' solver speed. ForceFixedFlow routes a curve-based pump down the sizing path. CheckForErrors
    ''' adds pump messages only on the non-slurry viscosity path.
    ''' </summary>
    Friend Sub UpdateViscConst(CheckFixedFlow As Boolean, Optional ByRef PumpJctIndex As Integer = Nothing, Optional ByVal PumpFlow As Double = -1, Optional ByVal ForceFixedFlow As Boolean = False, Optional ByVal CurrentPumpSpeed As Single = -1, Optional ByVal CheckForErrors As Boolean = False)
        Dim a, NewCH, H, HdData, NewCQ, NewCE, ImpSize, RatedSpeed As Single
        Dim n1, p1, L, J As Integer
        Dim FlowLegIDX As Integer
        Dim Q_s, Q_w, Q_c As Double
        Dim RatedType As Integer
        Dim CalcSLR, CalcWarman, CalcSH As Boolean
        Dim SLR_CV, SLR_V_Water As Single
        Dim FluidIndex As Integer
        Dim SolidsMW As Single
        Dim VoidFraction As Single
        Dim d50 As Single
        Dim Temp, Temp2 As Single
        Dim RefPropPressure, RefPropTemperature As Double
        Dim ChempakError As Integer
        Dim PrevPumpCQ As Single
        For L = 1 To ComponentData.NumberOfComponentTypes(ComponentModule.enumComponentType.PUMP)
            J = JctPump(L).JctIndex
            ' PumpJctIndex defaults to Nothing, which is 0 for an Integer, so a call without it
            ' updates every pump; a junction index limits the work to that one pump.
            If (PumpJctIndex = 0 Or PumpJctIndex = J) Then
                With JctPump(L).JPump
                    ' The first three branches never reach the CheckFixedFlow filter, so unity and
                    ' user factors are set on every pass. Because the user-factor case is tested
                    ' after both unity cases, method 3 gives user factors whenever viscosity
                    ' correction is on, or whenever slurry mode is active.
                    If .ViscosityCorrection = 0 And .SlurryDerateMethod <= 0 Then
                        .PumpCH = 1
                        .PumpCQ = 1
                        .PumpCE = 1
                    ElseIf .ViscosityCorrection = 0 And SlurryMode() = GlobalDeclarations.slurrymodeEnum.slurrymodeNone Then
                        .PumpCH = 1
                        .PumpCQ = 1
                        .PumpCE = 1
                    ElseIf .SlurryDerateMethod = 3 Then
                        .PumpCH = .UserPumpCH 'User input
                        .PumpCQ = .UserPumpCQ
                        .PumpCE = .UserPumpCE
                    Else
                        ' Together with the next line this picks the pass a pump belongs to. With
                        ' CheckFixedFlow True, only fixed-flow or control-flow pumps go on. With
                        ' False, only a pump that is both fixed-flow and control-flow is skipped,
                        ' so a pump with exactly one of the flags is processed in both passes.
                        If Not .IsFixedFlowPump And Not .IsControlFlowPump And CheckFixedFlow Then Continue For
                        If .IsFixedFlowPump <> CheckFixedFlow And .IsControlFlowPump <> CheckFixedFlow Then Continue For
                        ' PipeIndex(1) supplies the fluid, density, viscosity and flow leg used
                        ' throughout. PipeIndex(2) is used only by the Sellgren branch as the
                        ' discharge pipe.
                        n1 = JctObj(J).PipeIndex(1)
                        p1 = JctObj(J).PipeIndex(2)
                        ' The leg index is stored with a sign, so Abs is taken before it is used
                        ' as an index into SolverLegObj.
                        FlowLegIDX = Abs(PipeObj(n1).PipeInWhichLeg)
                        CalcSLR = False
                        CalcWarman = False
                        CalcSH = False
                        If SystemData.VariableProperties = enumVariableProperties.FluidProperties Then
                            FluidIndex = PipeObj(n1).FluidIndex
                            ' A pipe without an assigned fluid falls back to the first project
                            ' fluid after logging, so the property lookups below always have a
                            ' valid index.
                            If FluidIndex = 0 Then
                                WriteLog()
                                FluidIndex = 1
                            End If
                        Else
                            FluidIndex = 1
                        End If
                        ' A MaxEfficiencyType of -1 with a solid-type fluid that has solids added
                        ' turns on the SLR model even when no slurry derate method is selected. If
                        ' a Warman or Sellgren method is also chosen below, the SLR flag stays set
                        ' and wins, because it is tested first.
                        If (.MaxEfficiencyType) = -1 Then
                            If SystemData.ProjectFluid(FluidIndex).FluidType = enumFluidType.ft_Solid And SystemData.ProjectFluid(FluidIndex).NumSolidsAdded > 0 Then
                                CalcSLR = True
                            End If
                        End If
                        If SlurryMode() <> GlobalDeclarations.slurrymodeEnum.slurrymodeNone Then
                            If .SlurryDerateMethod() = 1 Then 'Warman
                                CalcWarman = True
                            ElseIf .SlurryDerateMethod() = 4 Then 'Sellgren
                                CalcSH = True
                            ElseIf .SlurryDerateMethod() = 2 Then 'SLR
                                CalcSLR = True
                            End If
                        End If
                        If CalcSLR = True Or CalcWarman = True Or CalcSH = True Then
                            ' The current flow factor is saved before the reset so that the
                            ' Sellgren viscous step can divide the pump flow by the previous
                            ' iteration's PumpCQ rather than by 1.
                            PrevPumpCQ = .PumpCQ
                            ' Reset to unity so that factors a model does not compute keep the
                            ' value 1; the SLR and Warman branches never assign PumpCQ.
                            .PumpCH = 1
                            .PumpCQ = 1
                            .PumpCE = 1
                            If SystemData.VariableProperties = enumVariableProperties.FluidProperties Then
                                ' The solids density lookup expects deg. C, taken from the pump's
                                ' inlet pipe in fluid-properties mode or from the system
                                ' temperature otherwise.
                                Temp = ConvertTemperature(PipeObj(n1).FluidTemperature, PipeObj(n1).FluidTemperatureUnits, "deg. C")
                            Else
                                Temp = ConvertTemperature(SystemData.Temperature, SystemData.TemperatureUnits, "deg. C")
                            End If
                            With SystemData.ProjectFluid(FluidIndex)
                                SolidsMW = .FluidSolid.GetDensityValue(Temp)
                                ' Solids density and carrier density (SLR_V_Water) are both
                                ' reduced to specific gravity, so the ratio (SolidsMW -
                                ' SLR_V_Water) / SLR_V_Water used in the SLR formula does not
                                ' depend on the units.
                                SolidsMW = SolidsMW * Convert_To_lbm_ft3(.FluidSolid.DensityUnits) * Convert_From_lbm_ft3("S.G.")
                                Select Case .FluidType
                                    Case enumFluidType.ft_WaterSteamMix, enumFluidType.ft_Solid
                                        Temp2 = ConvertTemperature(Temp, "deg. C", .TemperatureUnits)
                                        SLR_V_Water = .GetDensityValue(Temp2, False) * Convert_To_lbm_ft3(.DensityUnits) * Convert_From_lbm_ft3("S.G.")
                                    Case enumFluidType.ft_CO2, enumFluidType.ft_User
                                        If SystemData.VariableProperties = enumVariableProperties.FluidProperties Then
                                            RefPropPressure = PipeObj(n1).FluidPressure
                                            ' The pipe temperature is treated as deg. F and the
                                            ' pipe pressure is passed as stored. In
                                            ' system-properties mode both values are converted
                                            ' explicitly to psia and deg. R before the property
                                            ' call.
                                            RefPropTemperature = ConvertTemperature(PipeObj(n1).FluidTemperature, "deg. F", "deg. R")
                                        Else
                                            RefPropPressure = ConvertPressure(SystemData.Pressure, SystemData.PressureUnits, "psia", -1)
                                            RefPropTemperature = ConvertTemperature(SystemData.Temperature, SystemData.TemperatureUnits, "deg. R")
                                        End If
                                        SLR_V_Water = Chempak.AFTGetChempakPropertyPT(2, RefPropPressure, RefPropTemperature, SystemData.ChempakPhase, ChempakError, 0, False, 1)
                                        SLR_V_Water = SLR_V_Water * Convert_From_lbm_ft3("S.G.")
                                    Case enumFluidType.ft_Steam
                                        If SystemData.VariableProperties = enumVariableProperties.FluidProperties Then
                                            RefPropPressure = PipeObj(n1).FluidPressure
                                            RefPropTemperature = ConvertTemperature(PipeObj(n1).FluidTemperature, "deg. F", "deg. R")
                                        Else
                                            RefPropPressure = ConvertPressure(SystemData.Pressure, SystemData.PressureUnits, "psia", -1)
                                            RefPropTemperature = ConvertTemperature(SystemData.Temperature, SystemData.TemperatureUnits, "deg. R")
                                        End If
                                        SLR_V_Water = SteamCalcProp(stmcalcPropEnum.stmcalcPressure, stmcalcPropEnum.stmcalcTemperature, stmcalcPropEnum.stmcalcDensity, RefPropPressure, RefPropTemperature, -1, False, FluidIndex)
                                        SLR_V_Water = SLR_V_Water * Convert_From_lbm_ft3("S.G.")
                                    Case enumFluidType.ft_RefProp, enumFluidType.ft_DynamicProperty
                                        If SystemData.VariableProperties = enumVariableProperties.FluidProperties Then
                                            RefPropPressure = PipeObj(n1).FluidPressure
                                            RefPropTemperature = ConvertTemperature(PipeObj(n1).FluidTemperature, "deg. F", "deg. R")
                                        Else
                                            RefPropPressure = ConvertPressure(SystemData.Pressure, SystemData.PressureUnits, "psia", -1)
                                            RefPropTemperature = ConvertTemperature(SystemData.Temperature, SystemData.TemperatureUnits, "deg. R")
                                        End If
                                        SLR_V_Water = RefProp.GetProperty_FromPT(RefProp.DynamicPropertyEnum.Density, RefPropPressure, RefPropTemperature, SystemData.ProjectFluid(FluidIndex).RefPropComposition, SystemData.ChempakPhase, False, False, "")
                                        SLR_V_Water = SLR_V_Water * Convert_From_lbm_ft3("S.G.")
                                End Select
                                ' The mass fraction and volume fraction are turned into
                                ' percentages, and d50 is turned into millimetres. For example, a
                                ' volume fraction of 0.25 becomes a VoidFraction of 25.
                                SLR_CV = .SolidMassFraction * 100
                                VoidFraction = .SolidVolFraction * 100
                                d50 = .FluidSolid.d50Meters * 1000 'Make into mm for SHH Slurry Model
                            End With
                            ' Impeller size is chosen in this order: the linked derate size; then
                            ' an explicit solver size; then the ratio times the configured
                            ' diameter, but only when diameter units exist and ImpellerData is
                            ' below 1000; then the configured diameter. For example, a ratio of
                            ' 0.9 on a 1.0 diameter gives 0.9.
                            If .SlurryDerateImpellerLink = 1 Then
                                ImpSize = .SlurryDerateImpellerSizeSolver
                            Else
                                If .ImpellerSizeSolver > 0 Then
                                    ImpSize = .ImpellerSizeSolver
                                ElseIf .ImpellerRatioSolver > 0 And UnitsExist(.get_PumpConfig(.CurrentConfig).ImpellerDiaUnits) And .ImpellerData < 1000 Then
                                    ImpSize = .ImpellerRatioSolver * .get_PumpConfig(.CurrentConfig).ImpellerDiaSolver
                                Else
                                    ImpSize = .get_PumpConfig(.CurrentConfig).ImpellerDiaSolver
                                End If
                            End If

                            If CalcSLR = True Then
                                If d50 > 0 Then
                                    ' Worked example: solids S.G. 2.65, carrier 1.0, SLR_CV 30 and
                                    ' d50 0.5 mm give 0.000385 × 1.65 × 2.509 × 30 × Log(22.03 ≈
                                    ' e^3.092) ≈ 0.148, so NewCH ≈ 0.852. A d50 of zero skips the
                                    ' log and leaves no derate.
                                    NewCH = 1 - 0.000385 * ((SolidsMW - SLR_V_Water) / SLR_V_Water) * (1 + 4 / SolidsMW) * SLR_CV * Log((d50) / (0.0227))
                                Else
                                    NewCH = 1
                                End If
                                Dim dw As Single
                                dw = ImpSize / 0.00328084
                                ' The head reduction (1 - NewCH) is rescaled by the impeller
                                ' diameter dw. Continuing the example with dw = 1000: 1000^0.8 ≈
                                ' 251.2, 120 / 251.2 ≈ 0.478, and NewCH = 1 - 0.478 × 0.148 ≈
                                ' 0.929. A larger impeller moves the factor closer to 1.
                                NewCH = 1 - 120 / (dw) ^ 0.8 * (1 - NewCH)
                                .PumpCH = NewCH
                                ' The efficiency factor comes from the head factor and the solids
                                ' volume percent; PumpCQ keeps the unity value set above.
                                .PumpCE = GetWarmanERFromHR(NewCH, VoidFraction)
                            ElseIf CalcWarman = True Then
                                If d50 > 0 Then

                                    ' The Warman model takes the volume fraction and percent fines
                                    ' back as fractions, and d50 scaled by another 1000, so 0.5 mm
                                    ' is passed as 500.
                                    NewCH = CalcCHSolids(SolidsMW, VoidFraction / 100, ImpSize, .SlurryDeratePercentFines / 100, d50 * 1000)
                                Else
                                    NewCH = 1
                                End If
                                .PumpCH = NewCH
                                .PumpCE = GetWarmanERFromHR(NewCH, VoidFraction)
                            ElseIf CalcSH = True Then
                                Dim P_ID As Integer
                                P_ID = p1

                                'calculate the C_v in the discharge pipe
                                Dim C_v, mux, muw As Single
                                ' The pipe's delivered concentration is scaled by its fines
                                ' fraction. Example: X_Fines 0.2 and Cvd 0.3 give 0.06 / (1 - 0.3
                                ' × 0.8) = 0.06 / 0.76 ≈ 0.079.
                                C_v = (PipeObj(P_ID).SLROutput_X_Fines * PipeObj(P_ID).SLROutput_Cvd) / (1 - PipeObj(P_ID).SLROutput_Cvd * (1 - PipeObj(P_ID).SLROutput_X_Fines))
                                ' The pure-fluid viscosity is multiplied by a factor that grows
                                ' quickly with C_v. For C_v = 0.1 the factor is 1 + 0.25 + 0.1 +
                                ' 0.0019 × e^2 ≈ 1.364.
                                mux = (1 + 2.5 * C_v + 10 * (C_v) ^ 2 + 0.0019 * Exp(20 * C_v)) * SystemData.ProjectFluid(PipeObj(P_ID).FluidIndex).ViscosityPureFluid
                                ' Despite its name, muw holds the mixture density built from the
                                ' fluid and solids specific gravities weighted by C_v. It is
                                ' passed to the HI967 routines in the position where the
                                ' non-slurry path passes the pipe density.
                                muw = (PipeObj(P_ID).SLROutput_Sf + C_v * (PipeObj(P_ID).SLROutput_Ss - PipeObj(P_ID).SLROutput_Sf)) * 62.316 'convert the density of slurry to lb/ft^3

                                'calculate mux in the FlowPipe section of Sellgren's model
                                If .ViscosityCorrection Then
                                    ' The saved flow factor is restored only long enough to
                                    ' compute Q_w, then all three factors are reset to 1 before
                                    ' the viscous routines fill NewCH, NewCQ and NewCE.
                                    .PumpCQ = PrevPumpCQ
                                    If PumpFlow < 0 Then
                                        Q_s = SolverLegObj(FlowLegIDX).FlowLeg / PipeObj(n1).rho / 0.0022280100000000003
                                        Q_w = (SolverLegObj(FlowLegIDX).FlowLeg / JctPump(L).JPump.PumpCQ)
                                    Else
                                        Q_s = PumpFlow / PipeObj(n1).rho / 0.0022280100000000003
                                        Q_w = (PumpFlow / JctPump(L).JPump.PumpCQ)
                                    End If
                                    Q_c = Q_s / JctPump(L).JPump.PumpCQ
                                    .PumpCH = 1 : .PumpCQ = 1 : .PumpCE = 1
                                    ' Rated speed is the rated rpm scaled by a speed fraction. For
                                    ' example, 1800 rpm at 0.9 gives 1620 rpm. A positive
                                    ' CurrentPumpSpeed takes precedence over the stored solver
                                    ' speed.
                                    If CurrentPumpSpeed > 0 Then
                                        RatedSpeed = .RatedPumpSpeedRPM * CurrentPumpSpeed
                                    Else
                                        RatedSpeed = .RatedPumpSpeedRPM * .SpeedSolver
                                    End If
                                    NewCH = 1 : NewCQ = 1 : NewCE = 1
                                    ' With zero or reverse flow on the leg the viscous factors
                                    ' stay at 1, and only the Sellgren model adjusts them
                                    ' afterwards.
                                    If SolverLegObj(FlowLegIDX).FlowLeg > 0 Then
                                        ' Fixed-flow, forced, HPump and ROPump cases take head
                                        ' from the pressure drop the solver assigns to the
                                        ' junction (negated, then converted to head). Other pumps
                                        ' read head from their curve.
                                        If .IsFixedFlowPump Or ForceFixedFlow Or .PumpType = PumpTypeEnum.HPump Or .PumpType = PumpTypeEnum.ROPump Then
                                            'Use FlowRate
                                            H = -DP_FCV_or_PumpFlow(J, True) * PToH(n1, G)
                                            HI967_SizingAssumeBEP(mux * Convert_To_lbm_p_sec_ft("Pa-sec"), muw, Q_s, RatedSpeed, H, NewCQ, NewCH, NewCE, HdData)
                                        Else
                                            If .PumpCH_Flow < 0 Then
                                                H = PumpDP(J, Q_w, True, False, CurrentPumpSpeed, False, False) * PToH(n1, G)
                                            Else
                                                H = PumpDP(J, .PumpCH_Flow * PipeObj(n1).rho * 0.0022280100000000003, True, False, CurrentPumpSpeed, False, False) * PToH(n1, G)
                                            End If
                                            ' A negative PumpCH_Flow means no user flow point, so
                                            ' the curve is evaluated at Q_w under a
                                            ' best-efficiency assumption. Otherwise the user flow
                                            ' is converted with the pipe density and evaluated
                                            ' directly with HI967_CurveCalculate.
                                            If .PumpCH_Flow < 0 Then
                                                H = PumpDP(J, Q_w, True, False, CurrentPumpSpeed, False, False) * PToH(n1, G)
                                                HI967_CurveAssumeBEP(mux * Convert_To_lbm_p_sec_ft("Pa-sec"), muw, Q_s, RatedSpeed, H, NewCQ, NewCH, NewCE, HdData)
                                            Else
                                                H = PumpDP(J, .PumpCH_Flow * PipeObj(n1).rho * 0.0022280100000000003, True, False, CurrentPumpSpeed, False, False) * PToH(n1, G)
                                                HI967_CurveCalculate(mux * Convert_To_lbm_p_sec_ft("Pa-sec"), muw, Q_s, RatedSpeed, .PumpCH_Flow, H, NewCQ, NewCH, NewCE, HdData)
                                            End If
                                        End If
                                    End If
                                Else
                                    NewCH = 1
                                    NewCE = 1
                                    NewCQ = 1
                                End If

                                'call the Sellgren Model
                                CalcCHSolids_4CM(p1, ImpSize * Convert_From_Feet("meters"), NewCH, NewCE, .ViscosityCorrection <> 0, NewCH, NewCE)
                                .PumpCH = NewCH
                                .PumpCE = NewCE
                                .PumpCQ = NewCQ
                            End If
                        Else
                            'no slurry or slurry result is false
                            If .PumpType = enumPumpType.Dynamic Then
                                If .get_PumpConfig(.CurrentConfig).EfficiencyDataExists Then
                                    .UpdateBEP(.CurrentConfig, 0, PipeObj(n1).rho, a)
                                Else
                                    a = 0
                                End If
                                If a <> 0 Then
                                    a = 0.01 * a
                                    RatedType = 0
                                Else
                                    a = 0.8
                                    RatedType = 2
                                End If
                            Else
                                If .NominalEfficiencyDecimal > 0 Then
                                    a = .NominalEfficiencyDecimal
                                    RatedType = 1
                                Else
                                    a = 0.8
                                    RatedType = 2
                                End If
                            End If
                            ' Q_s is the leg or supplied flow converted with the inlet density.
                            ' Q_w divides the same flow by the factor left from the previous
                            ' iteration, before the factors are reset to 1 on the next lines.
                            If PumpFlow < 0 Then
                                Q_s = SolverLegObj(FlowLegIDX).FlowLeg / PipeObj(n1).rho / 0.0022280100000000003
                                Q_w = (SolverLegObj(FlowLegIDX).FlowLeg / JctPump(L).JPump.PumpCQ)
                            Else
                                Q_s = PumpFlow / PipeObj(n1).rho / 0.0022280100000000003
                                Q_w = (PumpFlow / JctPump(L).JPump.PumpCQ)
                            End If
                            Q_c = Q_s / JctPump(L).JPump.PumpCQ
                            .PumpCH = 1 : .PumpCQ = 1 : .PumpCE = 1
                            If CurrentPumpSpeed > 0 Then
                                RatedSpeed = .RatedPumpSpeedRPM * CurrentPumpSpeed
                            Else
                                RatedSpeed = .RatedPumpSpeedRPM * .SpeedSolver
                            End If
                            ' Like the Sellgren path, but using the inlet pipe's viscosity and
                            ' density; with zero or reverse leg flow the factors stay at 1 and no
                            ' messages are raised.
                            If SolverLegObj(FlowLegIDX).FlowLeg > 0 Then
                                If .IsFixedFlowPump Or ForceFixedFlow Or .PumpType = PumpTypeEnum.HPump Or .PumpType = PumpTypeEnum.ROPump Then
                                    'Use FlowRate
                                    H = -DP_FCV_or_PumpFlow(J, True) * PToH(n1, G)
                                    HI967_SizingAssumeBEP(PipeViscosity(n1), PipeObj(n1).rho, Q_s, RatedSpeed, H, NewCQ, NewCH, NewCE, HdData)
                                Else
                                    If .PumpCH_Flow < 0 Then
                                        H = PumpDP(J, Q_w, True, False, CurrentPumpSpeed, False, False) * PToH(n1, G)
                                    Else
                                        H = PumpDP(J, .PumpCH_Flow * PipeObj(n1).rho * 0.0022280100000000003, True, False, CurrentPumpSpeed, False, False) * PToH(n1, G)
                                    End If
                                    If .PumpCH_Flow < 0 Then
                                        H = PumpDP(J, Q_w, True, False, CurrentPumpSpeed, False, False) * PToH(n1, G)
                                        HI967_CurveAssumeBEP(PipeViscosity(n1), PipeObj(n1).rho, Q_s, RatedSpeed, H, NewCQ, NewCH, NewCE, HdData)
                                    Else
                                        H = PumpDP(J, .PumpCH_Flow * PipeObj(n1).rho * 0.0022280100000000003, True, False, CurrentPumpSpeed, False, False) * PToH(n1, G)
                                        HI967_CurveCalculate(PipeViscosity(n1), PipeObj(n1).rho, Q_s, RatedSpeed, .PumpCH_Flow, H, NewCQ, NewCH, NewCE, HdData)
                                    End If
                                End If
                                .PumpCH = NewCH
                                .PumpCQ = NewCQ
                                .PumpCE = NewCE
                                If CheckForErrors Then
                                    ' HdData from the HI967 routines drives the warnings. A value
                                    ' of 1 or less produces a missing-efficiency message that
                                    ' depends on RatedType, with nothing for RatedType 0. A value
                                    ' of 40 or more flags properties outside the correction's
                                    ' valid range. Each message carries the pump number.
                                    If HdData <= 1 Then
                                        Select Case RatedType
                                            Case 0 'Data Given, do nothing
                                            Case 1 'Type given, no data
                                                MessageManager.addMessage(MessageMgr.messageTypeEnum.PumpNoEffCurve, New List(Of String)({ToSTR(JctPump(L).Number)}), JctPump(L).Number, False)
                                            Case 2 'No type, No data
                                                MessageManager.addMessage(MessageMgr.messageTypeEnum.PumpNoEffCurveNoNominalEffData, New List(Of String)({ToSTR(JctPump(L).Number)}), JctPump(L).Number, False)
                                        End Select
                                    ElseIf HdData >= 40 Then
                                        MessageManager.addMessage(MessageMgr.messageTypeEnum.PumpPropOutsideValidRangeViscCorrection, New List(Of String)({ToSTR(JctPump(L).Number)}), JctPump(L).Number, False)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End With
            End If
        Next L
    End Sub
    Friend Sub UpdateTimer()
    End Sub

    ''' <summary>
    ''' Gives each volume-balance junction a flow equal to the volume change between its two pipes,
    ''' so the solver can account for expansion or contraction across it.
    ''' </summary>
    Public Sub UpdateVolBalJcts()
        Dim J, n, p As Integer
        Dim i As Integer
        For i = 1 To ComponentData.NumberOfComponentTypes(enumComponentType.VOLUMEBALANCE)
            J = JctIndexFromTag(JctVolBal(i).Number)
            ' When the first pipe number is not positive, the roles of the two pipes are swapped,
            ' so n is the pipe whose output flow is used and p is the other pipe.
            If JctVolBal(i).PipeNumber(1) > 0 Then
                n = JctVolBal(i).PipeIndex(1)
                p = JctVolBal(i).PipeIndex(2)
            Else
                n = JctVolBal(i).PipeIndex(2)
                p = JctVolBal(i).PipeIndex(1)
            End If
            ' Worked example: an output flow of 10 with densities 62.4 in n and 60 in p gives -10
            ' × (1 - 0.9615) ≈ -0.385. Equal densities give zero junction flow.
            JctObj(J).FlowJct = -PipeObj(n).OutputFlowPipe * (1 - PipeObj(p).rho / PipeObj(n).rho)
        Next i
    End Sub

#End Region

    ''' <summary>
    ''' Returns False unless the fluid type and property mode show vapor-pressure data. Fluid types
    ''' not listed here always return False, and the steam, CO2, user, RefProp and dynamic-property
    ''' types always return True.
    ''' </summary>
    Friend Function VaporDataExists(Optional ByRef FluidIndex As Integer = 1) As Boolean
        VaporDataExists = False
        Dim AvgTemp As Single
        Select Case SystemData.ProjectFluid(FluidIndex).FluidType
            Case enumFluidType.ft_Gas
                Select Case SystemData.VariableProperties
                    Case enumVariableProperties.SystemProperties
                        If UnitsExist(SystemData.VaporPressureUnits) Then VaporDataExists = True
                    Case enumVariableProperties.FluidProperties
                        Dim i As Integer
                        ' In fluid-properties mode a gas counts as having vapor data if any pipe
                        ' carrying this fluid has a positive first vapor-pressure entry. The scan
                        ' stops at the first match.
                        For i = 1 To MaxPipeIndex
                            If PipeObj(i).FluidIndex = FluidIndex Then
                                If PipeObj(i).vp(1) > 0 Then
                                    VaporDataExists = True
                                    Exit For
                                End If
                            End If
                        Next i
                    Case enumVariableProperties.ChemPak, enumVariableProperties.MultiPhase
                        If UnitsExist((SystemData.ProjectFluid(FluidIndex).VaporPressureUnits)) Then VaporDataExists = True
                End Select
            Case enumFluidType.ft_Solid, enumFluidType.ft_WaterSteamMix
                Select Case SystemData.VariableProperties
                    Case enumVariableProperties.SystemProperties
                        If UnitsExist(SystemData.VaporPressureUnits) Then VaporDataExists = True
                    Case enumVariableProperties.FluidProperties
                        If UnitsExist(SystemData.ProjectFluid(FluidIndex).VaporPressureUnits) Then
                            ' Vapor pressure is tested at the midpoint of the fluid's temperature
                            ' range. For example, limits of 50 and 150 test at 100, and only a
                            ' positive value there counts.
                            AvgTemp = (SystemData.ProjectFluid(FluidIndex).MaxTemp + SystemData.ProjectFluid(FluidIndex).MinTemp) / 2
                            If SystemData.ProjectFluid(FluidIndex).GetVaporPressureValue(AvgTemp) > 0 Then VaporDataExists = True
                        End If
                    Case enumVariableProperties.ChemPak, enumVariableProperties.MultiPhase
                        If UnitsExist(SystemData.ProjectFluid(FluidIndex).VaporPressureUnits) Then VaporDataExists = True
                End Select
            Case enumFluidType.ft_Steam, enumFluidType.ft_CO2, enumFluidType.ft_User, enumFluidType.ft_RefProp, enumFluidType.ft_DynamicProperty
                VaporDataExists = True
        End Select
    End Function

#Region "Module only functions"

    ''' <summary>
    ''' Evaluates the fourth-degree polynomial c0 + c1·F + c2·F² + c3·F³ + c4·F⁴ in the junction's
    ''' constants. The result starts at zero as the function's default value. For example, constants
    ''' 1, 2, 0, 0, 0 with F = 3 give 7.
    ''' </summary>
    Private Function VarDPSum(ByRef JctIndex As Integer, ByVal FlowVariable As Single) As Single
        Dim X As Integer
        For X = 0 To 4
            VarDPSum = VarDPSum + JctConstant(JctIndex, X) * FlowVariable ^ X
        Next X
    End Function
    ''' <summary>
    ''' Evaluates a quadratic in the junction constants plus a power term c3·F^c4, where the fourth
    ''' constant is used as an exponent rather than as a coefficient.
    ''' </summary>
    Private Function VarKSum(ByRef JctIndex As Integer, ByRef FlowVariable As Single) As Single
        Dim X As Integer
        For X = 0 To 2
            VarKSum = VarKSum + JctConstant(JctIndex, X) * FlowVariable ^ X
        Next X
        ' At zero flow the power term is left out, so 0 is never raised to the exponent; with a
        ' negative exponent that would be infinite.
        If FlowVariable <> 0 Then VarKSum = VarKSum + JctConstant(JctIndex, 3) * FlowVariable ^ JctConstant(JctIndex, 4)
    End Function

#End Region

End Module
