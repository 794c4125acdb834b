' Junction-level thermal and bookkeeping routines for the pipe-network solver, all working on the
' shared JctObj, PipeObj and SolverLegObj arrays and the SolutionData settings. The heat-exchanger
' routine reads the pressures, flows and end temperatures already stored on the pipes next to each
' heat-exchanger junction and returns an outlet temperature, storing the heat rate on the
' junction. The mixing routine sets each junction's temperature as the flow-weighted enthalpy
' average of its incoming streams. The other routines number the junctions that need a pressure
' equation, choose flow and pressure relaxation factors, and resolve the pipe–junction index links
' from their labels, which the other routines rely on.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System.Math
Partial Module SolveMod

    'EXTERNAL VARIABLE

    'INTERNAL VARIABLES

    '====================================================================================================================================
    '====================================================================================================================================
    Private Sub CalcHeatExchangerConditions_Fathom(ByRef JctIndex As Integer, ByVal mdot1 As Double, ByRef T1 As Double, ByRef T2 As Double)
        'JctIndex - input - if zero then input temperature T1 is set to some arbitrary value, otherwise the specified flow direction is used.
        'mdot1 - flowrate.
        'T1 - input/output depending on JctIndex passed - hexinlettemp
        'T2 - output - heat exchanger temperature.

        Dim SectionNo As Integer
        ' Gives the outlet temperature T2 of one heat-exchanger junction, or of every one when
        ' JctIndex is zero. It first finds a whole-exchanger outlet temperature or heat rate for
        ' the exchanger type. It then marches through the thermal sections so that the specific
        ' heat follows the temperature along the exchanger. A junction that is skipped leaves T2
        ' as it was.
        Dim NumberOfHeatExchangerSections As Integer
        Dim CP1 As Single
        Dim Q_HeatExchanger As Single
        Dim J1 As Integer
        Dim Fn As Integer
        Dim PipeIndex1 As Integer
        Dim PipeIndex2 As Integer
        Dim TsubF As Double
        Dim TsubF_Old As Double
        Dim Ratio As Single
        Dim Cap As Single
        Dim Effectiveness As Single
        Dim CPrime As Single
        Dim HeatExchangerU As Single
        Dim CT As Single
        Dim heatrate_CCtype As Integer
        Dim heatrate_temp As Double
        Dim heatrate_density As Double
        Dim heatrate_V As Double
        Dim heatrate_m As Double
        Dim k As Integer
        Dim RawDataSetIndex As Integer
        Dim StartJct As Integer, StopJct As Integer
        Dim i As Integer
        Dim TemperatureSTagOutletLimitedHeatExchanger As Double
        Dim Relative As Double
        Dim RelTemperatureEnthalpyToleranceLocal As Single
        Dim maxiterations As Integer
        Dim iterations As Integer
        Dim TemperatureSTagBefore As Double
        Dim Temperature_In As Double
        Dim QHexSection As Double
        Dim Temperature_Out As Double
        Dim PressureStagAverage As Double
        Dim heatexchangesection As Integer

        ' JctIndex = 0 scans all junctions. In that mode the caller's mdot1 and T1 are overwritten
        ' for each exchanger, so after the call T1 holds the inlet temperature of the last one
        ' handled.
        If JctIndex = 0 Then
            StartJct = 1
            StopJct = MaxJctIndex
        Else
            StartJct = JctIndex
            StopJct = JctIndex
        End If
        ' The convergence tolerance is the tighter of 1e-4 and the global
        ' RelTemperatureEnthalpyTolerance, so a global value of 1e-6 is used as is, while 1e-2 is
        ' cut to 1e-4.
        RelTemperatureEnthalpyToleranceLocal = 0.0001
        If RelTemperatureEnthalpyTolerance < RelTemperatureEnthalpyToleranceLocal Then RelTemperatureEnthalpyToleranceLocal = RelTemperatureEnthalpyTolerance
        maxiterations = 500
        For i = StartJct To StopJct
            With JctObj(i)
                If .JctType <> jcttypeEnum.jcttypeHEX Then Continue For
                ' PipeIndex(1) is treated as the pipe entering the exchanger for positive flow and
                ' PipeIndex(2) as the pipe leaving it. J1 is the end of the first pipe that
                ' touches this junction.
                PipeIndex1 = .PipeIndex(1)
                J1 = FindPipeEndpoint(PipeIndex1, i)
                PipeIndex2 = .PipeIndex(2)
                With PipeObj(PipeIndex1)
                    Dim leg As Integer = .PipeInWhichLeg
                    ' The solution values of both adjoining pipes' legs are transferred before
                    ' their outputs are read. The second call is made only when the second pipe
                    ' lies in a different leg.
                    XferSolutionVars(leg, False, True, False, 0)
                    With PipeObj(PipeIndex2)
                        If .PipeInWhichLeg <> leg Then
                            leg = .PipeInWhichLeg
                            XferSolutionVars(leg, False, True, False, 0)
                        End If
                    End With
                    If JctIndex = 0 Then
                        mdot1 = .OutputFlowPipe 'fathom
                        If mdot1 >= 0.0# Then
                            ' For forward flow the inlet temperature is the first pipe's
                            ' temperature at this junction. For reverse flow it is the second
                            ' pipe's temperature at its own end 1.
                            T1 = .OutputTemperatureStag(J1)
                        Else
                            T1 = PipeObj(PipeIndex2).OutputTemperatureStag(1)
                        End If
                    End If
                    ' When the pipe leaving the exchanger in the current flow direction is
                    ' isothermal, the junction is skipped and T2 is not set.
                    If mdot1 >= 0.0# Then
                        If PipeObj(PipeIndex2).HeatTransferModel = HT.Isothermal Then Continue For
                    Else
                        If PipeObj(PipeIndex1).HeatTransferModel = HT.Isothermal Then Continue For
                    End If
                    With PipeObj(PipeIndex1)
                        ' A single pressure for specific-heat lookups, the mean of the first
                        ' pipe's end-2 pressure and the second pipe's end-1 pressure. The
                        ' sectional pass below replaces it with a per-section value.
                        PressureStagAverage = Avg_D(.OutputPressureStag(2), PipeObj(PipeIndex2).OutputPressureStag(1))
                    End With
                End With
                If .SpecialConditionSolver = JctSpecialConditionEnum.specialJctCondHexIsentropic Then
                    T2 = T1
                Else
                    With .JHeatExch
                        ' From here on the flow is used as a magnitude, so reverse flow gives the
                        ' same temperature change as forward flow.
                        mdot1 = Abs(mdot1)
                        If mdot1 = 0.0# Then
                            T2 = T1
                        Else
                            CP1 = CP_Fathom(T1, PressureStagAverage, JctObj(i).FluidIndex)
                            ' A missing section count is filled in from the solution default and
                            ' kept on the exchanger object for later calls.
                            If .NumThermalHexSections < 1 Then .NumThermalHexSections = SolutionData.NumHEXThermSections
                            ' The effectiveness types (Countercurrent through Tube, and
                            ' ClosedLoop1) never set a section count, so they are always solved as
                            ' one section.
                            NumberOfHeatExchangerSections = 1
                            Select Case .HexType
                                Case ThermalHeatExchanger.hextypeEnum.hextypeThermalHeatRate
                                    NumberOfHeatExchangerSections = .NumThermalHexSections
                                    ' Fixed heat rate, so T2 = T1 + Q/(m·cp). For example, Q = 10,
                                    ' m = 2 and cp = 0.25 give a rise of 20 degrees.
                                    Q_HeatExchanger = .HexHeatRate * .DesignFactorHeatTransfer
                                    If mdot1 <> 0.0# And CP1 <> 0.0# Then
                                        T2 = T1 + Q_HeatExchanger / mdot1 / CP1
                                    Else
                                        T2 = T1
                                    End If
                                ' These types fix the outlet temperature directly. The heat rate
                                ' is then rebuilt from the section temperatures in the sectional
                                ' pass.
                                Case ThermalHeatExchanger.hextypeEnum.hextypeThermalDischargeTemperature, ThermalHeatExchanger.hextypeEnum.hextypeClosedLoop2
                                    NumberOfHeatExchangerSections = .NumThermalHexSections
                                    T2 = .DischargeTemperatureR
                                Case ThermalHeatExchanger.hextypeEnum.hextypeThermalTemperatureRise
                                    NumberOfHeatExchangerSections = .NumThermalHexSections
                                    T2 = T1 + .TemperatureRiseR * .DesignFactorHeatTransfer
                                Case ThermalHeatExchanger.hextypeEnum.hextypeThermalEnthalpyRise
                                    NumberOfHeatExchangerSections = .NumThermalHexSections
                                    ' Q = Δh·m·factor, so the m cancels in the next line and the
                                    ' rise is Δh·factor/cp. For example, Δh = 5, factor 1 and cp =
                                    ' 0.25 give 20 degrees.
                                    Q_HeatExchanger = .EnthalpyRise * mdot1 * .DesignFactorHeatTransfer
                                    T2 = T1 + Q_HeatExchanger / mdot1 / CP1
                                Case ThermalHeatExchanger.hextypeEnum.hextypeThermalHeatRateCurveFit
                                    NumberOfHeatExchangerSections = .NumThermalHexSections
                                    ' The curve is evaluated against volumetric flow (mass flow
                                    ' over the first pipe's density) for type 0, and against mass
                                    ' flow for type 1.
                                    If .HeatRateFlowType = 0 Then
                                        heatrate_density = PipeObj(PipeIndex1).rho
                                        heatrate_V = mdot1 / heatrate_density
                                        heatrate_m = heatrate_V
                                    ElseIf .HeatRateFlowType = 1 Then
                                        heatrate_m = mdot1
                                    End If
                                    If .HeatRateCurveFitType = 1 Then
                                        Q_HeatExchanger = 0.0#
                                        ' Polynomial in the flow with the constant term first. For
                                        ' constants {1, 2} and flow 3, Q = 1 + 2·3 = 7.
                                        For k = 0 To .NumHeatRateCurveFitConsts - 1
                                            Q_HeatExchanger = Q_HeatExchanger + .HeatRateCurveFitConstantSolver(k) * (heatrate_m ^ k)
                                        Next k
                                    ElseIf .HeatRateCurveFitType = 2 Then
                                        RawDataSetIndex = ComponentData.RawDataManager.GetDataSetIndex(.HeatRateRawDataFileName)
                                        Q_HeatExchanger = 0.0#
                                        ' If the named raw data set is not found (index not
                                        ' positive), the heat rate stays zero and T2 equals T1.
                                        If RawDataSetIndex > 0 Then
                                            Q_HeatExchanger = ComponentData.RawDataManager.Item(RawDataSetIndex).GetInterpolatedValueSolverUnits(CSng(heatrate_m), 1, True, 0, False, False, False)
                                        End If
                                    End If
                                    Q_HeatExchanger = Q_HeatExchanger * .DesignFactorHeatTransfer
                                    T2 = T1 + Q_HeatExchanger / mdot1 / CP1
                                ' Fixed-point iteration on the outlet temperature TsubF, starting
                                ' from the inlet temperature. Each pass re-evaluates cp at the
                                ' mean of inlet and current outlet, recomputes the heat rate and
                                ' the new outlet. It ends when the change drops below tolerance or
                                ' after 501 passes.
                                Case ThermalHeatExchanger.hextypeEnum.hextypeThermalCountercurrent To ThermalHeatExchanger.hextypeEnum.hextypeThermalTube, ThermalHeatExchanger.hextypeEnum.hextypeClosedLoop1
                                    TsubF = T1
                                    Fn = 0
                                    CT = 1.0E+10
                                    Do Until CT < RelTemperatureEnthalpyToleranceLocal Or Fn > maxiterations
                                        Fn = Fn + 1
                                        TsubF_Old = TsubF
                                        CP1 = CP_Fathom(Avg_D(T1, TsubF), PressureStagAverage, JctObj(i).FluidIndex)
                                        Cap = Abs(mdot1) * CP1
                                        ' Ratio is the smaller of this stream's capacity rate
                                        ' (m·cp) and the second stream's HexCSecond. Q is scaled
                                        ' by this smaller capacity rate.
                                        If Cap < .HexCSecond Then
                                            Ratio = Cap
                                        Else
                                            Ratio = .HexCSecond
                                        End If
                                        If Ratio > 0.0# Then
                                            ' U is divided by 3600 to move from a per-hour to a
                                            ' per-second basis. U·A over the smaller capacity rate
                                            ' is the dimensionless group passed to
                                            ' CalcHexEffectiveness.
                                            HeatExchangerU = .HexU / 3600 * .HexArea / Ratio
                                            Effectiveness = CalcHexEffectiveness(.HexType, HeatExchangerU, Cap, .HexCSecond, CPrime, Ratio)
                                            ' The heat rate is positive, heating this stream, when
                                            ' the second stream's inlet temperature HexInletTemp
                                            ' is above T1.
                                            Q_HeatExchanger = Effectiveness * Ratio * (.HexInletTemp - T1) * .DesignFactorHeatTransfer 'btu/sec
                                        Else
                                            Q_HeatExchanger = 0.0#
                                        End If
                                        TsubF = T1 + Q_HeatExchanger / mdot1 / CP1
                                        TsubF = TemperatureLimit(TsubF)
                                        ' With the enthalpy-tolerance setting the change is
                                        ' measured relative to the new value, falling back to
                                        ' absolute at zero. Otherwise the change is always
                                        ' absolute.
                                        If SolutionData.TemperatureEnthalpyType = TemperatureEnthalpyTypeEnum.typeEnthalpyTolerance Then
                                            If TsubF <> 0.0# Then
                                                CT = Abs((TsubF - TsubF_Old) / TsubF)
                                            Else
                                                CT = Abs(TsubF - TsubF_Old)
                                            End If
                                        Else
                                            CT = Abs(TsubF - TsubF_Old)
                                        End If
                                    Loop
                                    T2 = TsubF
                            End Select
                            T2 = TemperatureLimit(T2)
                            TsubF = T2 '----------------------------------break up the hex and find the T and temperature at inlet.
                            TsubF_Old = 0.0#
                            TemperatureSTagBefore = TsubF
                            TemperatureSTagOutletLimitedHeatExchanger = T1
                            ' Temperature_In holds the negative of the total rise. The first guess
                            ' for each section outlet is the previous outlet plus an equal share
                            ' of the rise. For example, T1 = 500, T2 = 540 and 2 sections give
                            ' guesses 520 and 540.
                            Temperature_In = T1 - T2
                            With JctObj(i).JHeatExch
                                For heatexchangesection = 1 To NumberOfHeatExchangerSections
                                    TsubF = TemperatureSTagOutletLimitedHeatExchanger - Temperature_In / NumberOfHeatExchangerSections
                                    ' Pressure is interpolated linearly at the section midpoint
                                    ' between the two pipe-end pressures. With 4 sections, section
                                    ' 1 sits at 0.5/4, one eighth of the way along.
                                    PressureStagAverage = Interpolate_Y(CSng(heatexchangesection - 0.5), 0, NumberOfHeatExchangerSections, PipeObj(PipeIndex1).OutputPressureStag(2), PipeObj(PipeIndex2).OutputPressureStag(1))
                                    Select Case .HexType
                                        ' For temperature-specified types the section outlets stay
                                        ' at the equal-step guesses. The heat rate is accumulated
                                        ' as ΔT·cp·m per section, with cp taken at each section's
                                        ' mean temperature.
                                        Case ThermalHeatExchanger.hextypeEnum.hextypeThermalTemperatureRise, ThermalHeatExchanger.hextypeEnum.hextypeClosedLoop2, ThermalHeatExchanger.hextypeEnum.hextypeThermalDischargeTemperature
                                            If heatexchangesection = 1 Then Q_HeatExchanger = 0.0#
                                            CP1 = CP_Fathom(Avg_D(TemperatureSTagOutletLimitedHeatExchanger, TsubF), PressureStagAverage, JctObj(i).FluidIndex)
                                            Q_HeatExchanger = Q_HeatExchanger + (TsubF - TemperatureSTagOutletLimitedHeatExchanger) * CP1 * mdot1
                                        ' For heat-rate types the total Q found above is split
                                        ' equally across sections. Each section's outlet is
                                        ' iterated until cp at the section mean is consistent with
                                        ' its share.
                                        Case ThermalHeatExchanger.hextypeEnum.hextypeThermalHeatRate, ThermalHeatExchanger.hextypeEnum.hextypeThermalEnthalpyRise, ThermalHeatExchanger.hextypeEnum.hextypeThermalHeatRateCurveFit, ThermalHeatExchanger.hextypeEnum.hextypeThermalCountercurrent To ThermalHeatExchanger.hextypeEnum.hextypeThermalTube, ThermalHeatExchanger.hextypeEnum.hextypeClosedLoop1
                                            Fn = 0
                                            CT = 1.0E+10
                                            Do Until CT < RelTemperatureEnthalpyToleranceLocal Or Fn > maxiterations
                                                Fn = Fn + 1
                                                TsubF_Old = TsubF
                                                CP1 = CP_Fathom(Avg_D(TemperatureSTagOutletLimitedHeatExchanger, TsubF), PressureStagAverage, JctObj(i).FluidIndex)
                                                ' With zero flow or zero cp the outlet keeps its
                                                ' first guess, avoiding division by zero.
                                                If mdot1 <> 0.0# And CP1 <> 0.0# Then
                                                    TsubF = TemperatureSTagOutletLimitedHeatExchanger + Q_HeatExchanger / NumberOfHeatExchangerSections / mdot1 / CP1
                                                End If
                                                TsubF = TemperatureLimit(TsubF)
                                                If SolutionData.TemperatureEnthalpyType = TemperatureEnthalpyTypeEnum.typeEnthalpyTolerance Then
                                                    If TsubF <> 0.0# Then
                                                        CT = Abs((TsubF - TsubF_Old) / TsubF)
                                                    Else
                                                        CT = Abs(TsubF - TsubF_Old)
                                                    End If
                                                Else
                                                    CT = Abs(TsubF - TsubF_Old)
                                                End If
                                            Loop
                                    End Select
                                    TemperatureSTagOutletLimitedHeatExchanger = TsubF
                                Next heatexchangesection
                                T2 = TsubF '4/1/2009
                                T2 = TemperatureLimit(T2)
                                ' The heat rate left on the junction is either the accumulated
                                ' sectional sum or the total found above, depending on the type.
                                .HeatRateSolver = Q_HeatExchanger
                            End With
                            ' Fn holds the count from the most recent iteration loop that ran, so
                            ' hitting the pass limit there flags a solver error.
                            If Fn > maxiterations Then SolverError = SolverErrorEnum.HEAT_EXCHANGER_ERROR
                        End If
                    End With
                End If
            End With
        Next i

    End Sub
    '====================================================================================================================================
    '====================================================================================================================================
    Private Sub CalcJctTemp()
        ' Sets each junction's stagnation temperature by adiabatic mixing. It sums |m|·h over the
        ' streams entering the junction and converts the mean enthalpy back to a temperature at
        ' the junction pressure. Junctions with one leg, and fluid sources other than the PMOV
        ' type, are not touched.
        Dim HSubJctSum As Double, FlowSum As Double
        Dim i As Integer, k As Integer, Leg As Integer
        Dim PipeIndex As Integer
        Dim Temperature As Double
        Dim CPAvg As Single
        Dim NumLegsAdded As Integer
        Dim Fn As Double
        Dim TabsSum As Double
        Dim HstDotMdot As Double
        Dim hsubj As Single

        For i = 1 To MaxJctIndex
            With JctObj(i)
                FlowSum = 0.0#
                HSubJctSum = 0.0#
                If .NumLegsAtJct > 1 And (Not JctFluidSource(i) Or .JctType = jcttypeEnum.jcttypePMOV) Then
                    NumLegsAdded = 0
                    For Leg = 1 To .NumLegsAtJct
                        k = .LegsAtJct(Leg)
                        ' A leg counts as inflow when its flow sign matches its orientation at the
                        ' junction. A zero-flow leg has sign 0 and is therefore left out.
                        If Sign(.LegsAtJctSigned(Leg)) = Sign(SolverLegObj(k).FlowLeg) Then
                            NumLegsAdded = NumLegsAdded + 1
                            ' A positively oriented leg ends at this junction, so its last pipe's
                            ' end-2 temperature is used. Otherwise the leg starts here and its
                            ' first pipe's end-1 temperature is used.
                            If .LegsAtJctSigned(Leg) > 0 Then
                                PipeIndex = SolverLegObj(k).LastPipeIndex(False)
                                Temperature = PipeObj(PipeIndex).OutputTemperatureStag(2)
                            Else
                                PipeIndex = SolverLegObj(k).PipeIndex(1)
                                Temperature = PipeObj(PipeIndex).OutputTemperatureStag(1)
                            End If
                            FlowSum = FlowSum + Abs(PipeObj(PipeIndex).OutputFlowPipe)
                            CPAvg = CP_Fathom(Temperature, PipeObj(PipeIndex).OutputPipePressureAverage(-1), PipeObj(PipeIndex).FluidIndex)
                            HSubJctSum = HSubJctSum + Abs(PipeObj(PipeIndex).OutputFlowPipe) * Enthalpy(CPAvg, Temperature, PipeObj(PipeIndex).OutputPipePressureAverage(-1), PipeObj(PipeIndex).FluidIndex)
                        End If
                    Next Leg
                    ' A PMOV junction with positive flow, or any flow-pump junction, adds its own
                    ' flow as a further stream, taken at the temperature from
                    ' Temperature_InFlowPipe.
                    If .JctType = jcttypeEnum.jcttypePMOV And .FlowJct > 0 Then
                        NumLegsAdded = NumLegsAdded + 1
                        FlowSum = FlowSum + .FlowJct
                        Temperature = Temperature_InFlowPipe(i)
                        CPAvg = CP_Fathom(Temperature, .OutputPressureStag, JctObj(i).FluidIndex)
                        HSubJctSum = HSubJctSum + Abs(.FlowJct) * Enthalpy(CPAvg, Temperature, .OutputPressureStag, JctObj(i).FluidIndex)
                    ElseIf .JctType = jcttypeEnum.jcttypeFlowPump Then
                        NumLegsAdded = NumLegsAdded + 1
                        FlowSum = FlowSum + .FlowJct
                        Temperature = Temperature_InFlowPipe(i)
                        CPAvg = CP_Fathom(Temperature, .OutputPressureStag, JctObj(i).FluidIndex)
                        HSubJctSum = HSubJctSum + Abs(.FlowJct) * Enthalpy(CPAvg, Temperature, .OutputPressureStag, JctObj(i).FluidIndex)
                    End If
                    If FlowSum <> 0.0# Then
                        ' With exactly one contributing stream its temperature is copied directly,
                        ' without the enthalpy round trip. Temperature still holds that stream's
                        ' value, because non-matching legs do not assign it.
                        If NumLegsAdded = 1 Then
                            JctObj(i).OutputTemperatureStag = Temperature
                        Else
                            ' Mass-weighted mean enthalpy. For example, 2 units of flow at h = 100
                            ' and 1 unit at h = 130 give h = 110.
                            hsubj = HSubJctSum / FlowSum
                            JctObj(i).OutputTemperatureStag = T_FROM_H_Fathom(hsubj, .OutputPressureStag, JctObj(i).FluidIndex) 'T_from_H depends on jctpress be set (that is done elsewhere()
                        End If
                        JctObj(i).OutputTemperatureStag = TemperatureLimit(JctObj(i).OutputTemperatureStag)
                    ElseIf .JctType = jcttypeEnum.jcttypeSolidSinkPMOV Then 'sink closes down to nearly zero
                        'don't set temperature
                    Else
                        ' When no inflow is found, every leg is weighted by its flow magnitude
                        ' regardless of direction. The weights sum leg flows while the enthalpy
                        ' terms use pipe flows.
                        Leg = 1
                        Fn = 0.0#
                        TabsSum = 0.0#
                        HstDotMdot = 0.0#
                        For Leg = 1 To .NumLegsAtJct
                            k = .LegsAtJct(Leg)
                            TabsSum = TabsSum + Abs(SolverLegObj(k).FlowLeg)
                            If .LegsAtJctSigned(Leg) > 0 Then
                                PipeIndex = SolverLegObj(k).LastPipeIndex(False)
                                Temperature = PipeObj(PipeIndex).OutputTemperatureStag(2)
                            Else
                                PipeIndex = SolverLegObj(k).PipeIndex(1)
                                Temperature = PipeObj(PipeIndex).OutputTemperatureStag(1)
                            End If
                            CPAvg = CP_Fathom(Temperature, .OutputPressureStag, PipeObj(PipeIndex).FluidIndex)
                            HstDotMdot = HstDotMdot + Abs(PipeObj(PipeIndex).OutputFlowPipe) * Enthalpy(CPAvg, Temperature, .OutputPressureStag, PipeObj(PipeIndex).FluidIndex)
                        Next Leg
                        If TabsSum <> 0.0# Then
                            hsubj = HstDotMdot / TabsSum
                            JctObj(i).OutputTemperatureStag = T_FROM_H_Fathom(hsubj, .OutputPressureStag, JctObj(i).FluidIndex) 'T_from_H depends on jctpress be set (that is done elsewhere()
                        Else
                            ' If every leg has zero flow, the junction takes the end temperature
                            ' of its first leg.
                            k = .LegsAtJct(1)
                            If .LegsAtJctSigned(1) > 0 Then
                                PipeIndex = SolverLegObj(k).LastPipeIndex(False)
                                JctObj(i).OutputTemperatureStag = PipeObj(PipeIndex).OutputTemperatureStag(2)
                            Else
                                PipeIndex = SolverLegObj(k).PipeIndex(1)
                                JctObj(i).OutputTemperatureStag = PipeObj(PipeIndex).OutputTemperatureStag(1)
                            End If
                        End If
                        JctObj(i).OutputTemperatureStag = TemperatureLimit(JctObj(i).OutputTemperatureStag)
                    End If
                End If
            End With

        Next i

    End Sub
    '====================================================================================================================================
    Friend Sub DbgPrintLegConnections()
        ' Walks every junction's pipes and legs and then every pipe's leg assignment. Junction
        ' indexes run from 1 to MaxJctIndex and pipe indexes from 1 to MaxPipeIndex.
        Dim LegIndex As Integer, PipeIndex As Integer, j As Integer
        For LegIndex = 1 To MaxJctIndex
            With JctObj(LegIndex)
                For j = 1 To .NumberOfPipes
                Next j
                For j = 1 To .NumLegsAtJct
                Next j
            End With
        Next LegIndex
        For PipeIndex = 1 To MaxPipeIndex
            With PipeObj(PipeIndex)
                If PipeObj(PipeIndex).PipeInWhichLeg <= 0 Then
                Else
                End If
            End With
        Next PipeIndex
    End Sub
    '====================================================================================================================================
    Private Sub SetNEQNS() 'Replaces Make_SpEqu in c version
        'This determines how many pressure equations are needed...

        Dim NEQN As Integer
        ' Numbers the junctions that get a pressure equation from 1 upward. JctNumOfEqn maps an
        ' equation number to a junction and JctEqnNumber maps back, with 0 meaning no equation.
        Dim LegIndex As Integer
        Dim JctIndex As Integer
        Dim VariableLegExistsOnJct As Boolean

        NEQN = 0 'N in c version

        For JctIndex = 1 To MaxJctIndex
            With JctObj(JctIndex)
                ' Cleared first, so a junction that no longer qualifies on a later call loses its
                ' old equation number.
                .JctEqnNumber = 0
                ' A junction needs more than one open leg before it can need an equation.
                If .NumLegsAtJct - .NumClosedLegsAtJct > 1 Then
                    'Does a variable leg exist at the junction? 
                    'entire loops can not be set to variable 8/23/2007
                    If Not IsKnownPressure(JctIndex) And Not IsKnownFlow(JctIndex) And GetToppingArrIndex(JctIndex, 2) = 0 Then 'if the junction does not have known pressure and has an unknown flow.
                        ' Bypassed and out-of-service junctions, and tanks in the inadequate
                        ' state, get no equation even when the other tests pass.
                        If .ModelStatus = JunctionCommon.jctModelStatus.modstatusBypassUserES Then
                        ElseIf .ModelStatus = JunctionCommon.jctModelStatus.modstatusOutOfServiceZeroFlow Or .ModelStatus = JunctionCommon.jctModelStatus.modstatusOutOfServiceZeroFlowES Then
                        ElseIf .ModelStatus = JunctionCommon.jctModelStatus.modstatusOutOfServiceMinKvsset Then
                        ElseIf .JctType = jcttypeEnum.jcttypeTank And JctObj(JctIndex).GetJctState = jctstatusEnum.jctstatusInadequate Then
                        Else
                            'Count the number of equations needed and renumber the junctions accordingly
                            VariableLegExistsOnJct = False
                            For LegIndex = 1 To .NumLegsAtJct
                                If SolverLegObj(.LegsAtJct(LegIndex)).LegType = SolverLegObject.legtypeEnum.legtypeVariable Then
                                    VariableLegExistsOnJct = True
                                    Exit For
                                End If
                            Next LegIndex
                            ' Only junctions touching at least one variable-type leg are counted.
                            ' Each one grows the map by one entry, so numbering follows junction
                            ' index order.
                            If VariableLegExistsOnJct = True Then
                                NEQN = NEQN + 1
                                ReDim Preserve JctNumOfEqn(NEQN)
                                JctNumOfEqn(NEQN) = JctIndex
                                .JctEqnNumber = NEQN
                            End If
                        End If
                    End If
                End If
            End With
        Next JctIndex
        NEQNS = CShort(NEQN)

    End Sub
    '====================================================================================================================================
    Private Sub SetRelaxationParams(Optional ByRef UpdateFormIterateLocal As Boolean = True)
        ' Chooses flow and pressure relaxation factors and the relative flow tolerance before
        ' solving. Optionally it shows the relaxation setting on the progress form.
        Dim PumpCtrlStateX As PumpCtrlStateEnum
        Dim JctIndex As Integer
        Dim RELAXT As Single
        Dim PumpIndex As Integer
        Dim ResidFlow As String
        Dim TempString As String

        'reset flowchange
        RELAXT = CSng((1 * 10 ^ 30))  'set flow and pressure corrections to a large number - Range.Single
        LowestAbsFlowChange = RELAXT
        LowestRelFlowChange = RELAXT
        '-------------------------------------------------------------------------------------------------------------------     
        With SolutionData

            ' Automatic mode fixes pressure relaxation at 0.5. Flow relaxation is 0.02 if any
            ' component of type count 18 exists, otherwise 0.2 if a qualifying pump exists,
            ' otherwise 1.
            If .RelaxationType = ReLaxType.relaxAuto Then  'ADJUST RELAXATION DEPENDING ON WHAT DEVICES ARE IN THE NETWORK
                UserRelax = 0
                PressureRelax = 0.5
                FlowRelax = 1.0 'no flow relaxation if no flow control devices exist
                If NumberOfComponentTypes(18) > 0 Then
                    FlowRelax = 0.02
                ElseIf NumberOfComponentTypes(17) > 0 Then
                    'IF ANY PUMPS EXIST, DETERMINE THE MINIMUM FLOW RELAXATION NECESSARY AND APPLY TO THE OTHER JUNCTIONS
                    For PumpIndex = 1 To NumberOfComponentTypes(17)
                        JctIndex = JctIndexFromTag(JctPump(PumpIndex).Number)
                        PumpCtrlStateX = PumpCtrlState(JctIndex)
                        ' A pump qualifies only if its control state is at or below
                        ' PressureNotExceeded, it is not a flow pump, and it has no special
                        ' condition. The first qualifying pump decides the value and the loop
                        ' stops there.
                        If (PumpCtrlStateX <= PumpCtrlStateEnum.PumpCtrlStatePressureNotExceeded) And JctIsFlowPump(JctIndex) = False And JctObj(JctIndex).SpecialConditionSolver = JctSpecialConditionEnum.specialJctCondNone Then
                            'this pump not out of service, or under flow control. Adjust MinFlowRelax based on pump
                            FlowRelax = 0.2
                            Exit For
                        End If
                    Next PumpIndex
                End If
            Else 'use loaded values of relaxation params -- all can range from 0.1 to 1 with 1 being no relaxation
                ' In manual mode UserRelax is −1 and both factors come straight from the loaded
                ' settings.
                UserRelax = -1
                FlowRelax = .FlowRelaxation
                PressureRelax = .PressureRelaxation
            End If
            ' The relative flow tolerance is left unchanged for no-flow solutions.
            If SolutionData.FlowType <> SolutionInfo.flowtypeEnum.NoFlow Then
                RelFlowTolerance = .RelFlow
            End If
            NumIterationsSinceFlowChangeLowered = 0
        End With
        If UpdateFormIterateLocal = True Then 'ONLY UPDATE THE GUI LABEL IF CALLED FOR IT (SOLVESS ROUTINE IS CALLED MANY TIMES )
            ResidFlow = FORMSolutionProgress.LBL_Relaxation.Text
            If SolutionData.RelaxationType = ReLaxType.relaxAuto Then
                TempString = "Automatic"
            Else
                TempString = "Flow Rate = " & ToSTR(FlowRelax) & ", Pressure = " & ToSTR(PressureRelax)
            End If
            ' The label is written only when its text differs from the new text, so repeated calls
            ' with the same settings do not touch the form.
            If ResidFlow <> TempString Then
                FORMSolutionProgress.LBL_Relaxation.Text = TempString
            End If
        End If
    End Sub
    '====================================================================================================================================
    Friend Sub SetSolverObjConnectionIndexes(Optional ByRef LocalObjType As objtypesEnum = objtypesEnum.objtypeBoth, Optional ByRef ObjIndex As Integer = 0) '8/1/2017
        ' Resolves each pipe's upstream and downstream junction index from its labels, then each
        ' junction's pipe index list. The pipe pass runs before the junction pass when both are
        ' requested.
        Dim LocalStart As Integer
        Dim LocalStop As Integer
        Dim ObjIndex2 As Integer
        Dim searchtag As Integer
        Dim i As Integer
        If LocalObjType = objtypesEnum.objtypeBoth Or LocalObjType = objtypesEnum.objtypePipe Then 'Establish Pipe indexes for all pipes with pipes with closed legs
            'joind junction indexes with the pipes
            If ObjIndex = Nothing Then
                LocalStart = 1
                LocalStop = MaxPipeIndex
            Else
                LocalStart = ObjIndex
                LocalStop = ObjIndex
            End If
            For ObjIndex2 = LocalStart To LocalStop
                With PipeObj(ObjIndex2)
                    'UPSTREAM JUNCTION
                    searchtag = .UpstreamJctLabel
                    .UpstreamJctIndex = JctIndexFromTag(searchtag)
                    searchtag = .DownstreamJctLabel
                    .DownstreamJctIndex = JctIndexFromTag(searchtag)
                End With
            Next ObjIndex2
        End If
        If LocalObjType = objtypesEnum.objtypeBoth Or LocalObjType = objtypesEnum.objtypeJct Then
            If ObjIndex = Nothing Then
                LocalStart = 1
                LocalStop = MaxJctIndex
            Else
                LocalStart = ObjIndex
                LocalStop = ObjIndex
            End If
            For ObjIndex2 = LocalStart To LocalStop
                With JctObj(ObjIndex2)
                    ' Slot 0 of the junction's pipe list is cleared. Slots 1 to NumberOfPipes
                    ' receive the 1st to Nth connected pipe from GetNthPipeIndex.
                    .PipeIndex(0) = 0
                    For i = 1 To .NumberOfPipes
                        .PipeIndex(i) = GetNthPipeIndex(ObjIndex2, i, False)
                    Next i
                End With
            Next ObjIndex2
        End If
    End Sub


End Module
