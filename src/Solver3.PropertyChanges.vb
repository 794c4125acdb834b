' Junction checks, pump suction and heating calculations, heat-exchanger effectiveness and
' per-pipe fluid property refresh for the solver, all working on the shared JctObj, PipeObj and
' SystemData arrays. CheckEventsExist and CanFlowGoThroughJct only read junction state, while
' CalcNPSHA, CalcNPSHR and CalcPumpTempRise read the pump's first connected pipe. CalcNPSHR and
' the efficiency branch of CalcPumpTempRise refresh the pump curve at the current speed before
' they query it. ChangeProperties picks a property mode from SystemData and writes density,
' viscosity, vapor pressure, specific heat and conductivity into each pipe from 1 to MaxPipeIndex.
' It then updates tank densities and pipe solid information. GetPropTemp turns a Rankine
' temperature into the unit that a fluid's property tables expect.
Partial Module Solver3
    ''' <summary>
    ''' Returns True at the first junction whose TransEventFlag is zero or more and whose
    ''' TransientSpecialCondition is 0. A negative flag means no event, and a nonzero special
    ''' condition excludes the junction even when its flag is set. With MaxJctIndex below 1 the loop
    ''' never runs and the result stays False.
    ''' </summary>
    Friend Function CheckEventsExist() As Boolean
        Dim Jct As Integer
        CheckEventsExist = False
        For Jct = 1 To MaxJctIndex
            If JctObj(Jct).TransEventFlag >= 0 And JctObj(Jct).TransientSpecialCondition = 0 Then
                CheckEventsExist = True
                Exit For
            End If
        Next Jct
    End Function

    ''' <summary>
    ''' Posts one message for each disabled balance, so both messages appear when flow and energy
    ''' balance are both off, and neither appears when both are on.
    ''' </summary>
    Friend Sub CheckDisabledBalance()
        Dim msglst As New List(Of String)
        If SolutionData.FlowBalance = False Then
            MessageManager.addMessage(MessageMgr.messageTypeEnum.FlowBalanceDisabled, msglst, -1, False)
        End If
        msglst = New List(Of String)
        If SolutionData.EnergyBalance = False Then
            MessageManager.addMessage(MessageMgr.messageTypeEnum.EnergyBalanceDisabled, msglst, -1, False)
        End If
    End Sub

    ''' <summary>
    ''' The result starts as True, and only the listed cases turn it False, so any junction type or
    ''' valve type not named here counts as passable.
    ''' </summary>
    Friend Function CanFlowGoThroughJct(ByRef JctIndex As Integer) As Boolean
        ' With On Error Resume Next, a runtime error skips to the next statement instead of
        ' raising, so the function still returns whatever was last assigned.
        If GlobalDeclarations.EXE_Mode Then
            On Error Resume Next
        End If
        CanFlowGoThroughJct = True
        With JctObj(JctIndex)
            Select Case .JctType
                ' Tees, two-in wyes, single flow controls and orifice meters always pass flow,
                ' whatever their state.
                Case vbJctTypeEnum.JctTeeIn, vbJctTypeEnum.JctWye2In1Out, vbJctTypeEnum.JctSingleFlowControl, vbJctTypeEnum.JctISO_Orifice_Meter
                    CanFlowGoThroughJct = True
                Case vbJctTypeEnum.JctReliefValve
                    ' Check-type valves pass when solved in in/out loss mode or when not closed, a
                    ' relief valve always passes, and any other valve type keeps the True default.
                    Select Case .JReliefValve.ValveType
                        Case vbReliefValveTypeEnum.CV_Type, vbReliefValveTypeEnum.PCV_Type, vbReliefValveTypeEnum.ApprovedCheckValve
                            If .SpecialConditionSolver = vbSpecialConditionSolverEnum.InOutModeLoss Then
                                CanFlowGoThroughJct = True
                            Else
                                If Not .GetJctState = jctstatusEnum.jctstatusClosed Then
                                    CanFlowGoThroughJct = True
                                Else
                                    CanFlowGoThroughJct = False
                                End If
                            End If
                        Case vbReliefValveTypeEnum.ReliefValve
                            CanFlowGoThroughJct = True
                        Case Else
                            'ok
                    End Select

                ' A pressure boundary with exactly one pipe is blocked only under InFlowOnly. With
                ' any other pipe count it always passes.
                Case vbJctTypeEnum.JctPressurePressureBoundary
                    If .NumberOfPipes = 1 Then
                        If .SpecialConditionSolver = vbSpecialConditionSolverEnum.InFlowOnly Then
                            CanFlowGoThroughJct = False
                        End If
                    Else
                        CanFlowGoThroughJct = True
                    End If
                Case vbJctTypeEnum.JctNotIncludedPipes
                    CanFlowGoThroughJct = False
                ' Any other junction is blocked by InFlowOnly, by a no-flow model status or by a
                ' closed state, and each of these is enough on its own.
                Case Else
                    If .SpecialConditionSolver = vbSpecialConditionSolverEnum.InFlowOnly Then
                        CanFlowGoThroughJct = False
                    Else
                        If .ModelStatus = vbModelStatusEnum.StatusNoFlow Then
                            CanFlowGoThroughJct = False
                        Else
                            If .GetJctState = jctstatusEnum.jctstatusClosed Then
                                CanFlowGoThroughJct = False
                            End If
                        End If
                    End If
            End Select
        End With
    End Function

    ''' <summary>
    ''' Available suction head is the junction pressure minus the vapor pressure at the pipe end
    ''' touching this junction, converted to head with PToH. For example, a pressure of 20 and a
    ''' vapor pressure of 1 give 19 before conversion.
    ''' </summary>
    Friend Function CalcNPSHA(ByRef JctIndex As Integer, Optional ByRef CalcTransient As Boolean = False) As Single
        Dim Press As Single
        Dim PipeIndex As Integer
        Dim TotalHead As Single
        Dim EndPoint As Integer

        With JctObj(JctIndex)
            PipeIndex = .PipeIndex(1)
            Press = InOutJctPress(JctIndex, 3)

            ' A head is computed only when the pressure exceeds GetSpecialOutputFlags(0, True).
            ' Otherwise the function returns GetSpecialOutputFlags(3, False) in place of a head.
            If Press > GetSpecialOutputFlags(0, True) Then
                EndPoint = FindPipeEndpoint(PipeIndex, JctIndex)
                TotalHead = Press - PipeObj(PipeIndex).vp(EndPoint)
                'then convert it to height above juncton elevation
                TotalHead = TotalHead * PToH(PipeIndex, G)
                ' With a second elevation in use, the head is shifted by the junction elevation
                ' minus the pump's NPSH reference elevation. For example, an elevation of 10 and a
                ' reference of 8 add 2.
                If .SecondElevationUsed <> 0 Then
                    TotalHead = TotalHead + (.JctElevation(1) - .JPump.NPSHRefElevationFt)
                End If
                CalcNPSHA = TotalHead
            Else
                Return GetSpecialOutputFlags(3, False)
            End If
        End With
    End Function

    ''' <summary>
    ''' Required suction head is read from the pump curve at the current flow of the pump's first
    ''' pipe.
    ''' </summary>
    Friend Function CalcNPSHR(ByRef JctIndex As Integer) As Single
        Dim PipeIndex As Integer
        Dim Flow As Double
        Dim ImpRatio As Single

        PipeIndex = JctObj(JctIndex).PipeIndex(1)
        Flow = PipeObj(PipeIndex).OutputFlowPipe
        ImpRatio = GetPumpSpeed(JctIndex, False)

        With JctObj(JctIndex).JPump
            ' The curve is rebuilt for the present speed ratio before GetPumpNPSH runs, so the
            ' NPSH lookup uses the curve at that speed and not stale curve data.
            .UpdatePumpCurveData(.ImpellerSizeSolver, .ImpellerRatioSolver, ImpRatio, .PumpCH, .PumpCQ, .PumpCE)
        End With

        CalcNPSHR = JctObj(JctIndex).JPump.GetPumpNPSH(Flow)

    End Function

    ''' <summary>
    ''' Effectiveness-NTU relations selected by HexType. CMin and CMax are ByRef outputs, sorted
    ''' here from the two capacity rates and written back to the caller. HexType values other than 1
    ''' to 6 and 9 leave eff at 0.
    ''' </summary>
    Friend Function CalcHexEffectiveness(ByRef HexType As Integer, ByRef NTU As Single, ByRef CSystem As Single, ByRef CSecond As Single, ByRef CMax As Single, ByRef CMin As Single) As Single
        Dim eff As Single
        Dim c2 As Single
        Dim CStar As Single
        Dim W As Single, G1 As Single

        If CSystem < CSecond Then
            CMin = CSystem
            CMax = CSecond
        Else
            CMin = CSecond
            CMax = CSystem
        End If

        ' CStar lies between 0 and 1. If CMax is zero, Single division gives Infinity or NaN
        ' instead of throwing.
        CStar = CMin / CMax

        Select Case HexType
            ' Parallel-flow relation. For example, NTU 1 and CStar 0.5 give (1 - e^-1.5) / 1.5 ≈
            ' 0.518.
            Case 1
                eff = (1.0 - System.Math.Exp(-NTU * (1 + CStar))) / (1 + CStar)

            Case 2 'Counter Flow
                eff = (1.0 - System.Math.Exp(-NTU * (1 - CStar))) / (1.0 - CStar * System.Math.Exp(-NTU * (1 - CStar)))

            Case 3 'Cross Flow, Both Fluids Unmixed
                eff = 1.0 - System.Math.Exp(1 / CStar * NTU ^ 0.22 * (System.Math.Exp(-CStar * NTU ^ 0.78) - 1.0))

            Case 4 'Cross Flow, Cmax Mixed, Cmin Unmixed
                ' The branch depends on which side holds CMax. When the two rates are equal,
                ' CSystem equals CMax and the first branch is taken.
                If CSystem = CMax Then
                    eff = (1 / CStar) * (1.0 - System.Math.Exp(-CStar * (1.0 - System.Math.Exp(-NTU))))
                Else
                    eff = 1.0 - System.Math.Exp((-1 / CStar) * (1.0 - System.Math.Exp(-CStar * NTU)))
                End If

            Case 5 'Cross Flow, Cmin Mixed, Cmax Unmixed
                ' Mirror of case 4, keyed on the secondary side. With equal rates, CSecond also
                ' equals CMax, so the first branch is taken here too.
                If CSecond = CMax Then
                    eff = (1 / CStar) * (1.0 - System.Math.Exp(-CStar * (1.0 - System.Math.Exp(-NTU))))
                Else
                    eff = 1.0 - System.Math.Exp((-1 / CStar) * (1.0 - System.Math.Exp(-CStar * NTU)))
                End If

            ' Single-shell relation, where c2 is the exponential term shared by the numerator and
            ' denominator of the hyperbolic factor.
            Case 6
                c2 = System.Math.Exp(-NTU * System.Math.Pow(1.0 + CStar ^ 2, 0.5))
                eff = 2.0 / (1 + CStar + System.Math.Pow(1.0 + CStar ^ 2, 0.5) * ((1 + c2) / (1 - c2)))

            ' G1 repeats the case 6 value. Squaring the ratio (1 - G1·C*) / (1 - G1) applies the
            ' standard series-combination formula for two identical passes.
            Case 9
                W = System.Math.Exp(-NTU * System.Math.Pow(1.0 + CStar ^ 2, 0.5))
                G1 = 2.0 / (1 + CStar + System.Math.Pow(1.0 + CStar ^ 2, 0.5) * ((1 + W) / (1 - W)))
                eff = (((1 - G1 * CStar) / (1 - G1)) ^ 2 - 1.0) / (((1 - G1 * CStar) / (1 - G1)) ^ 2 - CStar)
        End Select

        CalcHexEffectiveness = eff

    End Function

    ''' <summary>
    ''' Finds the heat added at the pump, then iterates the outlet temperature T2 = T1 + QDot /
    ''' (mdot1·cp), where cp is evaluated at the mean of the inlet and the current outlet guess. T2
    ''' is returned ByRef.
    ''' </summary>
    Friend Sub CalcPumpTempRise(ByRef jct As Integer, mdot1 As Double, ByRef T1 As Double, ByRef T2 As Double, ByRef RunningSolver As Boolean)
        Dim es As Single, Hmty1 As Single, Eff As Single, QDot As Single
        Dim Pstag As Double
        Dim pipeindex As Integer, Speed As Single
        Dim relax As Single, convg As Single, maxit As Integer, iter As Integer
        Dim oldT1 As Double, Tavg As Single

        ' Zero mass flow or a zero thermal percentage means no heating, so the outlet equals the
        ' inlet, and this also avoids dividing by mdot1 below.
        If mdot1 = 0 Or JctObj(jct).JPump.ThermalPercentage = 0 Then
            T2 = T1
            Exit Sub
        End If

        pipeindex = JctObj(jct).PipeIndex(1)

        'Calculate Qdot (Heat gain at pump) 
        Pstag = PipeObj(pipeindex).OutputPipePressureAverage(-1)
        ' The pressure for the cp lookup is the average pressure of the pump's first pipe, read
        ' once before the loop. A ThermalEffType outside 0 to 2 leaves QDot at 0, so the loop
        ' gives T2 = T1.
        With JctObj(jct).JPump
            Select Case .ThermalEffType
                Case 0 'Use Ideal Power
                    es = CalcPumpIdealPower(jct, RunningSolver)
                    QDot = es * .ThermalPercentage / 100.0
                Case 1 'Use Pump Efficiency
                    ' Efficiency comes from the pump curve at the current speed when a
                    ' configuration is set, otherwise from the nominal value converted to a
                    ' decimal. With neither, it is 100, which means no heat loss.
                    If .CurrentConfig > 0 Then
                        Speed = GetPumpSpeed(jct, False)
                        .UpdatePumpCurveData(.ImpellerSizeSolver, .ImpellerRatioSolver, Speed, .PumpCH, .PumpCQ, .PumpCE)
                        Eff = CSng(.GetPowerEffValueAt(pumpsumOutputEnum.pumpsumPumpEff, pipeindex, .ViscosityCorrection <> CorrList.vbNoCorrection, RunningSolver, False, False) * 100.0)
                    ElseIf UnitsExist(.NominalEfficiencyUnits) Then
                        Eff = .NominalEfficiency * Convert_To_Decimal(.NominalEfficiencyUnits) * 100.0
                    Else
                        Eff = 100.0
                    End If
                    ' A pump at 100 percent efficiency adds no heat, so the loop is skipped.
                    If Eff = 100.0 Then
                        T2 = T1
                        Exit Sub
                    Else
                        ' At or below zero the efficiency is clamped and QDot is left at 0, so T2 ends
                        ' up equal to T1.
                        If Eff <= 0 Then
                            Eff = 0
                        Else
                            Eff = Eff / 100.0
                            Eff = Eff * .PumpCE
                            ' The lost power is the shaft power minus the ideal power, that is (1
                            ' - Eff)·Pideal / Eff. For example, Eff 0.8 and an ideal power of 80
                            ' give 20, and a 50 percent thermal share then gives QDot 10.
                            es = (1.0 - Eff) * .GetPowerEffValueAt(pumpsumOutputEnum.pumpsumIdealPower, pipeindex, .ViscosityCorrection <> CorrList.vbNoCorrection, RunningSolver, False, False) / Eff
                            QDot = es * .ThermalPercentage / 100.0
                        End If
                    End If
                Case 2 'Use Fixed Heat Rate
                    ' The fixed rate is used as given. The thermal percentage only matters through
                    ' the zero check at the top.
                    QDot = .HeatRateFixed
            End Select
        End With

        ' relax starts at 1 so the loop is entered. The loop stops when the relative change drops
        ' below 1e-4 or when iter passes 1000, which allows at most 1001 passes.
        relax = 1.0
        convg = 0.0001
        maxit = 1000
        iter = 0
        Tavg = CSng(T1)
        T2 = T1
        Do While Not (relax < convg Or iter > maxit)
            iter = iter + 1
            oldT1 = T2
            Tavg = Avg_D(T1, T2)
            Hmty1 = CP_Fathom(Tavg, Pstag, JctObj(jct).FluidIndex)
            T2 = T1 + QDot / (mdot1 * Hmty1)
            ' A zero outlet temperature falls back to the absolute change so that the relative
            ' test never divides by zero.
            If T2 <> 0 Then
                relax = CSng(System.Math.Abs((T2 - oldT1) / T2))
            Else
                relax = CSng(System.Math.Abs(T2 - oldT1))
            End If
        Loop

    End Sub

    ''' <summary>
    ''' Rewrites per-pipe fluid properties according to SystemData.VariableProperties. The tank and
    ''' solid updates at the end run for every mode, including a mode that no case matches.
    ''' </summary>
    Friend Sub ChangeProperties()
        Dim nD As Integer
        Dim TempProp As Single, PTOT As Double, TAV As Double
        Dim TStag As Single
        Dim ChempakErr As Integer
        Dim MATCH As Integer
        Dim CurrentPipeIndex As Integer
        Dim gotSteam As Boolean

        If GlobalDeclarations.EXE_Mode And ErrorTrap Then
            On Error Resume Next
        End If
        ' While the system-curve solver is running, properties are left exactly as they are.
        If FORMGraph.RunningSolverForSystemCurve Then Exit Sub

        ' gotSteam holds the settling-slurry check, and below it only decides whether
        ' SetSolidFractions runs and, in the temperature modes, which pressure is used.
        gotSteam = IsSettlingSlurryMode()

        Select Case SystemData.VariableProperties
            Case vbVariableProp.CteProperties
                ' Constant mode: every pipe gets the system viscosity and density, or 1.0 when
                ' units are missing, and its per-pipe fluid fields are reset to zero and "None"
                ' with FluidIndex 1.
                For CurrentPipeIndex = 1 To MaxPipeIndex
                    With PipeObj(CurrentPipeIndex)
                        If UnitsExist(SystemData.ViscosityUnits) Then
                            .mu = SystemData.Viscosity * Convert_To_lbm_p_sec_ft(SystemData.ViscosityUnits)
                        Else
                            .mu = 1.0
                        End If
                        If UnitsExist(SystemData.DensityUnits) Then
                            .rho = SystemData.Density * Convert_To_lbm_ft3(SystemData.DensityUnits)
                        Else
                            .rho = 1.0
                        End If
                        ' Without vapor-pressure units, vp keeps whatever value it already had in
                        ' this mode.
                        If UnitsExist(SystemData.VaporPressureUnits) Then
                            .vp(1) = ConvertPressure(SystemData.VaporPressure, SystemData.VaporPressureUnits, "", -1)
                            .vp(2) = .vp(1)
                        End If
                        .FluidIndex = 1
                        .FluidName = "None"
                        .FluidBulkModulus = 0.0
                        .FluidBulkModulusUnits = "None"
                        .FluidDensity = 0.0
                        .FluidDensityUnits = "None"
                        .FluidPressure = 0.0
                        .FluidPressureUnits = "None"
                        .FluidTemperature = 0.0
                        .FluidTemperatureUnits = "None"
                        .FluidVaporPressure = 0.0
                        .FluidVaporPressureUnits = "None"
                        .FluidViscosity = 0.0
                        .FluidViscosityUnits = "None"
                    End With
                Next CurrentPipeIndex

            Case vbVariableProp.VariableWMatProperties
                ' Per-pipe mode: each property uses the pipe's own value when its units exist,
                ' then the system value, then a fixed fallback.
                For CurrentPipeIndex = 1 To MaxPipeIndex
                    With PipeObj(CurrentPipeIndex)
                        If gotSteam Then
                            Select Case SystemData.ProjectFluid(.FluidIndex).FluidType
                                Case vbFluidType.BrineCaCl2, vbFluidType.BrineNaCl, vbFluidType.BrineXCl, vbFluidType.BrineXCl2, MatLibFathom13D.vbFluidType.CustomSolid
                                    ' Temperature 530 is the fallback when units are missing or
                                    ' the fluid's independent variable is not type 0. Salt and
                                    ' custom-solid fluids pass the average pipe pressure, and
                                    ' other fluids pass the ambient pressure at the pipe.
                                    If UnitsExist(.FluidTemperatureUnits) And SystemData.ProjectFluid(.FluidIndex).IndependentVariableType = 0 Then
                                        TempProp = ConvertTemperature(.FluidTemperature, .FluidTemperatureUnits, "")
                                    Else
                                        TempProp = 530
                                    End If
                                    TAV = TempProp
                                    PTOT = .OutputPipePressureAverage(-1)
                                    SystemData.ProjectFluid(.FluidIndex).SetSolidFractions(.OutputPipePressureAverage(-1), TempProp)
                                Case Else
                                    If UnitsExist(.FluidTemperatureUnits) And SystemData.ProjectFluid(.FluidIndex).IndependentVariableType = 0 Then
                                        TempProp = ConvertTemperature(.FluidTemperature, .FluidTemperatureUnits, "")
                                        nD = GetTemperatureUnitsIndex(SystemData.ProjectFluid(.FluidIndex).TemperatureUnits)
                                        ' Only this branch converts the temperature into the
                                        ' fluid's own temperature units through GetPropTemp, while
                                        ' the 530 fallback is passed unconverted.
                                        TempProp = GetPropTemp(TempProp, nD)
                                    Else
                                        TempProp = 530
                                    End If
                                    PTOT = GetPAmbientAt(PressureAmbientLocationEnum.UsePipeIndex, CurrentPipeIndex, 1, 0, 0)
                                    SystemData.ProjectFluid(.FluidIndex).SetSolidFractions(PTOT, TempProp)
                            End Select
                        End If

                        ' When DemoType is 2, the system density is applied without checking that
                        ' its units exist.
                        If DemoType <> 2 Then
                            ' The pipe's own density is used only when the system allows
                            ' non-constant density. Otherwise the system density applies, or 1.0.
                            If UnitsExist(.FluidDensityUnits) And SystemData.ConstantDensity = vbConstantDensity.Non_ConstantDensity Then
                                .rho = .FluidDensity * Convert_To_lbm_ft3(.FluidDensityUnits)
                            Else
                                If UnitsExist(SystemData.DensityUnits) Then
                                    .rho = SystemData.Density * Convert_To_lbm_ft3(SystemData.DensityUnits)
                                Else
                                    .rho = 1.0
                                End If
                            End If
                        Else
                            .rho = SystemData.Density * Convert_To_lbm_ft3(SystemData.DensityUnits)
                        End If

                        If UnitsExist(.FluidViscosityUnits) Then
                            .mu = .FluidViscosity * Convert_To_lbm_p_sec_ft(.FluidViscosityUnits)
                        Else
                            If UnitsExist(SystemData.ViscosityUnits) Then
                                .mu = SystemData.Viscosity * Convert_To_lbm_p_sec_ft(SystemData.ViscosityUnits)
                            Else
                                .mu = 1.0
                            End If
                        End If

                        ' The vapor pressure falls back to 0 here, unlike constant mode, and both
                        ' pipe ends always get the same value.
                        If UnitsExist(.FluidVaporPressureUnits) Then
                            .vp(1) = ConvertPressure(.FluidVaporPressure, .FluidVaporPressureUnits, "", -1)
                        Else
                            .vp(1) = 0.0
                        End If
                        .vp(2) = .vp(1)
                    End With
                Next CurrentPipeIndex

            Case vbVariableProp.VariableWAveTempProperties, vbVariableProp.VariableWTempProfileProperties
                ' Temperature modes: properties are evaluated at one stagnation temperature per
                ' pipe, taken from its two end temperatures.
                For CurrentPipeIndex = 1 To MaxPipeIndex
                    With PipeObj(CurrentPipeIndex)
                        If .HeatTransferModel = HT.Convection Or .HeatTransferModel = HT.Convection_HeatFlux Or .HeatTransferModel = HT.Convection_HeatTrace Or .HeatTransferModel = HT.BuriedPipe Then
                            'Pipe Heat transfer
                            If .OutputTemperatureStag(1) = .OutputTemperatureStag(2) Then
                                TStag = .OutputTemperatureStag(1)
                            Else
                                'Log Average Stag Temerature
                                TStag = GetLogMeanTemperature(.OutputTemperatureStag(1), .OutputTemperatureStag(2), .AmbientTemperatureDegR)
                            End If
                        Else
                            TStag = 0.5 * (.OutputTemperatureStag(1) + .OutputTemperatureStag(2))
                        End If

                        TempProp = GetTemperatureForProperty(TStag, Temp_Prop(.FluidIndex))
                        ' PTOT defaults to the average pipe pressure. For non-salt fluids under
                        ' gotSteam it is replaced by the ambient pressure at the pipe, and that
                        ' value then feeds the density and property calls below.
                        Select Case SystemData.ProjectFluid(.FluidIndex).FluidType
                            Case vbFluidType.BrineCaCl2, vbFluidType.BrineNaCl, vbFluidType.BrineXCl, vbFluidType.BrineXCl2, MatLibFathom13D.vbFluidType.CustomSolid
                                TAV = TempProp
                                PTOT = .OutputPipePressureAverage(-1)
                                If gotSteam Then
                                    SystemData.ProjectFluid(.FluidIndex).SetSolidFractions(.OutputPipePressureAverage(-1), TempProp)
                                End If

                            Case Else
                                TAV = TempProp
                                PTOT = .OutputPipePressureAverage(-1)
                                If gotSteam Then
                                    PTOT = GetPAmbientAt(PressureAmbientLocationEnum.UsePipeIndex, CurrentPipeIndex, 1, 0, 0)
                                    SystemData.ProjectFluid(.FluidIndex).SetSolidFractions(PTOT, TempProp)
                                End If
                        End Select

                        ' A fluid type not listed keeps its previous density. A density of zero or
                        ' less becomes 100, and DemoType 2 forces 10.
                        If DemoType <> 2 Then
                            If SystemData.ConstantDensity = vbConstantDensity.Non_ConstantDensity Then
                                Select Case SystemData.ProjectFluid(.FluidIndex).FluidType
                                    Case vbFluidType.GasFuel, vbFluidType.LiquidFuel
                                        PipeObj(CurrentPipeIndex).rho = SystemData.ProjectFluid(.FluidIndex).GetDensityValue(TempProp, True)
                                        PipeObj(CurrentPipeIndex).rho = PipeObj(CurrentPipeIndex).rho * Convert_To_lbm_ft3(SystemData.ProjectFluid(.FluidIndex).DensityUnits)
                                    Case vbFluidType.RefPropFluid, vbFluidType.ChempakFluid
                                        .rho = Chempak.AFTGetChempakPropertyPT(2, PTOT, TAV, 0, ChempakErr, 0, True, 1)
                                    Case vbFluidType.SteamFluid
                                        ' A non-positive or NaN pressure skips the steam lookup,
                                        ' so the previous density stays in place.
                                        If PTOT > 0 And Not Double.IsNaN(PTOT) Then
                                            .rho = SteamCalcProp(stmcalcPropEnum.stmcalcPressure, stmcalcPropEnum.stmcalcTemperature, stmcalcPropEnum.stmcalcDensity, PTOT, TAV, -1, True, .FluidIndex)
                                        End If
                                    Case vbFluidType.CoolPropFluid
                                        .rho = RefProp.GetProperty_FromPT(RefProp.DynamicPropertyEnum.Density, PTOT, TAV, SystemData.ProjectFluid(.FluidIndex).RefPropComposition, SystemData.ChempakPhase, False, False, "")
                                End Select
                            Else
                                .rho = SystemData.Density * Convert_To_lbm_ft3(SystemData.DensityUnits)
                            End If
                            If .rho <= 0.0 Then .rho = 100.0 'Default density 
                        Else
                            .rho = 10.0
                        End If

                        ' Viscosity, specific heat and conductivity come from the same source as
                        ' the density, and other fluid types keep their previous values.
                        Select Case SystemData.ProjectFluid(.FluidIndex).FluidType
                            Case vbFluidType.GasFuel, vbFluidType.LiquidFuel
                                With SystemData.ProjectFluid(.FluidIndex)
                                    GlobalDeclarations.PipeObj(CurrentPipeIndex).mu = .GetViscosityValue(TempProp, True)
                                    GlobalDeclarations.PipeObj(CurrentPipeIndex).mu = GlobalDeclarations.PipeObj(CurrentPipeIndex).mu * Convert_To_lbm_p_sec_ft(.ViscosityUnits)
                                    ' The fuel specific heat and conductivity are only updated
                                    ' when the fluid defines units for them.
                                    If UnitsExist(.SpecificHeatUnits) Then
                                        GlobalDeclarations.PipeObj(CurrentPipeIndex).FluidSpecificHeat = .GetSpecificHeatValue(TempProp, True)
                                        GlobalDeclarations.PipeObj(CurrentPipeIndex).FluidSpecificHeat = GlobalDeclarations.PipeObj(CurrentPipeIndex).FluidSpecificHeat * Convert_To_Btu_p_lbm_R(.SpecificHeatUnits)
                                    End If
                                    If UnitsExist(.ThermalConductivityUnits) Then
                                        GlobalDeclarations.PipeObj(CurrentPipeIndex).FluidThermalConductivity = .GetThermalConductivityValue(TempProp, True)
                                        GlobalDeclarations.PipeObj(CurrentPipeIndex).FluidThermalConductivity = GlobalDeclarations.PipeObj(CurrentPipeIndex).FluidThermalConductivity * Convert_To_Btu_p_hr_ft_R(.ThermalConductivityUnits)
                                    End If
                                End With
                            Case vbFluidType.RefPropFluid, vbFluidType.ChempakFluid
                                .mu = Chempak.AFTGetChempakPropertyPT(6, PTOT, TAV, 0, ChempakErr, 0, True, 1)
                                .FluidSpecificHeat = Chempak.AFTGetChempakPropertyPT(5, PTOT, TAV, 0, ChempakErr, 0, True, 1)
                                .FluidThermalConductivity = Chempak.AFTGetChempakPropertyPT(7, PTOT, TAV, 0, ChempakErr, 0, True, 1)
                            ' Steam resets PTOT to the average pipe pressure, overriding any
                            ' ambient pressure chosen above, and the same positive, non-NaN check
                            ' as for density applies.
                            Case vbFluidType.SteamFluid
                                TAV = TempProp
                                PTOT = .OutputPipePressureAverage(-1)
                                If PTOT > 0 And Not Double.IsNaN(PTOT) Then
                                    .mu = SteamCalcProp(stmcalcPropEnum.stmcalcPressure, stmcalcPropEnum.stmcalcTemperature, stmcalcPropEnum.stmcalcViscosity, PTOT, TAV, -1, True, .FluidIndex)
                                    .FluidSpecificHeat = SteamCalcProp(stmcalcPropEnum.stmcalcPressure, stmcalcPropEnum.stmcalcTemperature, stmcalcPropEnum.stmcalcCp, PTOT, TAV, -1, True, .FluidIndex)
                                    .FluidThermalConductivity = SteamCalcProp(stmcalcPropEnum.stmcalcPressure, stmcalcPropEnum.stmcalcTemperature, stmcalcPropEnum.stmcalcThermalConductivity, PTOT, TAV, -1, True, .FluidIndex)
                                End If
                            Case vbFluidType.CoolPropFluid
                                .mu = RefProp.GetProperty_FromPT(RefProp.DynamicPropertyEnum.Viscosity, PTOT, TempProp, SystemData.ProjectFluid(.FluidIndex).RefPropComposition, SystemData.ChempakPhase, False, False, "")
                                .FluidSpecificHeat = RefProp.GetProperty_FromPT(RefProp.DynamicPropertyEnum.Cp, PTOT, TempProp, SystemData.ProjectFluid(.FluidIndex).RefPropComposition, SystemData.ChempakPhase, False, False, "")
                                .FluidThermalConductivity = RefProp.GetProperty_FromPT(RefProp.DynamicPropertyEnum.ThermalConductivity, PTOT, TempProp, SystemData.ProjectFluid(.FluidIndex).RefPropComposition, SystemData.ChempakPhase, False, False, "")
                        End Select
                        ' Any non-positive result is floored to 1.0 so that later divisions by
                        ' these properties stay finite.
                        If PipeObj(CurrentPipeIndex).mu <= 0.0 Then PipeObj(CurrentPipeIndex).mu = 1.0
                        If .FluidSpecificHeat <= 0.0 Then .FluidSpecificHeat = 1.0
                        If .FluidThermalConductivity <= 0.0 Then .FluidThermalConductivity = 1.0
                    End With
                Next CurrentPipeIndex

        End Select

        ' Runs once after the pipe loop, whatever the property mode.
        MATCH = 0
        UpdateTankDensities(MATCH, False)
        SetSolidInformationInPipes()

    End Sub

    ''' <summary>
    ''' Converts a Rankine temperature to the unit chosen by TempType. For example, 530 gives 70.33
    ''' for index 2, 294.44 for index 3 and about 21.29 for index 1. Any other index returns 0.
    ''' </summary>
    Friend Function GetPropTemp(ByVal Temperature As Single, TempType As Integer) As Single
        Select Case TempType
            Case 4 'Rankine
                GetPropTemp = Temperature
            Case 2 'Fahrenheit
                GetPropTemp = Temperature - 459.67
            Case 1 'Celsius
                GetPropTemp = Temperature / 1.8 - 273.15
            Case 3 'Kelvin
                GetPropTemp = Temperature / 1.8
        End Select
    End Function

End Module
