' Gathers solver helpers built on the shared PipeObj, JctObj and SystemData state: ambient
' pressure by elevation, pump suction pressure and runout flow, valve status parsing, temperature
' unit conversion and pipe heat transfer coefficients. The internal coefficient comes from fluid
' properties, a Reynolds number and a Nusselt correlation chosen per pipe, blended across the
' laminar-to-turbulent band. The external coefficient uses ambient fluid properties taken at the
' average of surface and ambient temperature. These feed Prandtl, Grashof or Reynolds numbers and
' then an ambient Nusselt number for forced flow or free convection around a horizontal or
' vertical shape. hc_external can cache its result on the pipe, so callers decide when the
' correlation is re-run.
Partial Module SolveMod

    ''' <summary>
    ''' Returns NumberOfPureFluids when either fluid package is in use, with Chempak checked first;
    ''' otherwise returns 0.
    ''' </summary>
    Friend Function GetNumberOfPureChempakRefpropFluids() As Integer
        Dim pur As Integer = 0
        If IsAChempakFluidUsed(SystemData) Then
            pur = NumberOfPureFluids
        ElseIf IsARefpropFluidUsed(SystemData) Then
            pur = NumberOfPureFluids
        Else
            pur = 0

        End If
        Return pur
    End Function


    ''' <summary>
    ''' Converts mass flow to volumetric flow, then to velocity over the circular area (0.785398175
    ''' is pi/4). A Froude-type number is that velocity over the root of PipeID times G, and the
    ''' result is PipeID*(1+2.3*Fr). For example, MassFlowRate 10, Density 62.4, PipeID 1 and G
    ''' 32.174 give velocity 0.204, Fr 0.036 and a result of about 1.083.
    ''' </summary>
    Private Function SubmergenceMin(ByRef MassFlowRate As Single, ByRef Density As Single, ByRef PipeID As Single) As Single


        ' Guards the square root and division below; a non-positive G yields the sentinel -1
        ' instead of a computed depth.
        If G <= 0 Then Return -1.0#

        Dim FrudeNumber As Single
        Dim Parameter As Single
        Dim cnt As Single
        Dim dnt As Single

        cnt = MassFlowRate / Density
        dnt = 0.785398175 * (PipeID ^ 2)

        Parameter = cnt / dnt

        FrudeNumber = Parameter / ((PipeID * G) ^ 0.5)

        Return PipeID * (1 + (2.3 * FrudeNumber))

    End Function

    ''' <summary>
    ''' Gives ambient pressure either at a pipe end or at a supplied elevation. Constant mode with
    ''' user data returns the user pressure at once. In every other path, rtn starts at 0 and stays
    ''' 0 when no case assigns it.
    ''' </summary>
    Friend Function GetPAmbientAt(ByVal RefLocation As PressureAmbientLocationEnum, ByVal PipeIndex As Integer,
                                  ByVal UpOrDown As Integer, ByVal ElevationFT As Single, Optional UseOutputFromScenario As Integer = PressureDataEnum.UseFromUserData) As Single

        ' Returning early skips the elevation lookup entirely for the common constant case.
        If SystemData.AmbientPressureVariation = AmbientPressureVariationEnum.ConstantPressure Then
            If UseOutputFromScenario = PressureDataEnum.UseFromUserData Then Return SystemData.PAmbientPSIA
        End If

        Dim ElevationToUse As Single

        Select Case RefLocation
            Case Is = PressureAmbientLocationEnum.UsePipeIndex
                ' A pipe index of 0 or less falls back to elevation 0. If RefLocation matches
                ' neither case, ElevationToUse also stays 0.
                If PipeIndex > 0 Then ElevationToUse = PipeObj(PipeIndex).PipeElevationFeet(UpOrDown) Else ElevationToUse = 0.0#
            Case Is = PressureAmbientLocationEnum.UseElevation
                ElevationToUse = ElevationFT
        End Select

        Dim rtn As Single

        Select Case SystemData.AmbientPressureVariation
            ' Reached only when UseOutputFromScenario is not user data, so rtn is returned as 0.
            Case Is = AmbientPressureVariationEnum.ConstantPressure

            Case Is = AmbientPressureVariationEnum.SubZeroDensity
                ' At or above zero elevation the user pressure applies unchanged; below zero a
                ' hydrostatic term is added.
                If ElevationToUse >= 0.0# Then
                    If UseOutputFromScenario = PressureDataEnum.UseFromUserData Then rtn = SystemData.PAmbientPSIA
                Else
                    If UseOutputFromScenario = PressureDataEnum.UseFromUserData Then
                        ' Negating the negative elevation gives a positive depth, so pressure
                        ' rises below datum. For example, -10 ft with density 62.4 gives
                        ' 10*62.4*32.17404 = 20076.6 before scaling by pCon.
                        rtn = (-ElevationToUse * SystemData.AmbientPressSubZeroDenity_Lbm_p_ft3 * 32.17404 * pCon)
                        rtn += SystemData.PAmbientPSIA
                    End If
                End If
            Case Is = AmbientPressureVariationEnum.UseTable
                With SystemData.AmbientPressureTable
                    ' The table is read in solver units with the chosen elevation as the
                    ' independent value; the interpolation options are passed through as given.
                    rtn = .GetInterpolatedValueSolverUnits(ElevationToUse, 1, True, 0, False, False, True)
                End With
        End Select

        Return rtn

    End Function
    ''' <summary>
    ''' Returns the pipe's end junctions, but swaps them when the upstream index is not positive.
    ''' For example, upstream 0 and downstream 5 give UpJct 5 and DownJct 0, so callers get a
    ''' positive index first whenever one exists.
    ''' </summary>
    Friend Sub GetPipeUpDownJcts(ByRef PipeIndex As Integer, ByRef UpJct As Integer, ByRef DownJct As Integer)
        With PipeObj(PipeIndex)
            If .UpstreamJctIndex > 0 Then
                UpJct = .UpstreamJctIndex
                DownJct = .DownstreamJctIndex
            Else
                UpJct = .DownstreamJctIndex
                DownJct = .UpstreamJctIndex
            End If
        End With

    End Sub

    ''' <summary>
    ''' Converts a Rankine solver temperature into the unit a property table expects, selected by
    ''' TempType: R unchanged, F by subtracting 459.67, C as R/1.8-273.15, K as R/1.8. For example,
    ''' 671.67 R gives 212 F or 100 C. Any other TempType falls through and returns 0.
    ''' </summary>
    Friend Function GetTemperatureForProperty(ByVal Temperature As Single, ByRef TempType As Integer) As Single

        Select Case TempType
            Case Is = eTemperatureType.R
                Return Temperature
            Case Is = eTemperatureType.deg_F
                Return Temperature - 459.67
            Case Is = eTemperatureType.deg_C
                Return Temperature / 1.8 - 273.15
            Case Is = eTemperatureType.K
                Return Temperature / 1.8
        End Select

    End Function
    ''' <summary>
    ''' Reads the stagnation pressure at a pump junction and can subtract the dynamic pressure of
    ''' the junction's first pipe to give static pressure. A junction that is not a pump returns 0.
    ''' </summary>
    Friend Function GetPumpSuctionPressure(ByVal jct As Integer,
                                           Optional ByVal ReturnStaticPressure As Boolean = False) As Single
        Dim rtn As Single

        With JctObj(jct)
            If .JctType <> GlobalDeclarations.eJunctionType.Pump_jct Then Exit Function

            ' With two connected pipes, solution values for the leg holding the first pipe are
            ' transferred before reading, so OutputPressureStag reflects that leg's current
            ' solution.
            If .NumberOfPipes = 2 Then
                Dim pint As Integer = .PipeIndex(1)
                Dim Leg As Integer = PipeObj(pint).PipeInWhichLeg
                XferSolutionVars(Leg, True, True, False, 0)
                rtn = JctObj(jct).OutputPressureStag
            Else
                rtn = JctObj(jct).OutputPressureStag
            End If
            ' The static correction always uses the flow and index of PipeIndex(1), whichever
            ' branch was taken.
            If ReturnStaticPressure Then rtn = rtn - DynPressureInPipe_Fathom(PipeObj(.PipeIndex(1)).OutputFlowPipe, .PipeIndex(1))
        End With
        Return rtn
    End Function

    ''' <summary>
    ''' Computes pump runout as a mass flow, scaled by speed, impeller ratio and the number of
    ''' parallel pumps. A SpeedDecimal below -1000, such as the default -1001, means "ask
    ''' GetPumpSpeed"; otherwise the supplied value is used as the speed.
    ''' </summary>
    Friend Function GetRunoutFlow(ByRef JctIndex As Integer, Optional ByRef SpeedDecimal As Single = -1001) As Single
        Dim RunoutFlow As Single = 1.0E+30
        Dim PipeIndex As Integer = JctObj(JctIndex).PipeIndex(1)
        Dim FlowTmp As Single

        Dim Speed As Single
        With JctObj(JctIndex).JPump
            If SpeedDecimal < -1000 Then Speed = GetPumpSpeed(JctIndex, False) Else Speed = SpeedDecimal

            With .PumpConfig(.CurrentConfig)
                ' First choice: an explicit runout flow with units. Volumetric values become CFS
                ' times pipe density; mass values convert straight to lbm/s.
                If UnitsExist(.RunoutFlowUnits) Then 'actual runout flow defined
                    If (.RunoutFlowType = RightOr100PercentFlowEnum.Flow) Then
                        FlowTmp = Speed * .RunoutFlow * PipeObj(PipeIndex).rho * Convert_To_CFS(.RunoutFlowUnits) * JctObj(JctIndex).JPump.ImpellerRatio
                    Else
                        FlowTmp = Speed * .RunoutFlow * Convert_To_lbm_s(.RunoutFlowUnits, -1) * JctObj(JctIndex).JPump.ImpellerRatio
                    End If

                    RunoutFlow = FlowTmp

                ElseIf Not CommonStrings.EmptyString(.RawDataFileName) Then
                    .RunoutFlowEstimated = RawDataManager(RawDataManager.GetDataSetIndex(.RawDataFileName)).GetIndependentAtMaxValue(0)
                    If JctObj(JctIndex).JPump.FlowType = BaseFlowEnum.Volumetric Then
                        .RunoutFlowEstimated = .RunoutFlowEstimated * Convert_To_CFS(JctObj(JctIndex).JPump.FlowUnits) * PipeObj(JctObj(JctIndex).PipeIndex(1)).rho
                    ElseIf JctObj(JctIndex).JPump.FlowType = BaseFlowEnum.Mass Then
                        .RunoutFlowEstimated = .RunoutFlowEstimated * Convert_To_lbm_s(JctObj(JctIndex).JPump.FlowUnits, -1)
                    End If
                    RunoutFlow = Speed * .RunoutFlowEstimated * JctObj(JctIndex).JPump.ImpellerRatio
                Else 'flow not defined
                    ' With neither source, runout is 0, so the initial 1.0E+30 is always
                    ' overwritten before the parallel multiplier.
                    RunoutFlow = 0.0#
                End If

            End With

        End With

        ' For example, speed 0.9, runout 100 lbm/s, impeller ratio 1 and 2 parallel pumps give
        ' 90*2 = 180.
        RunoutFlow *= JctObj(JctIndex).JPump.NumberParallelPumps

        Return RunoutFlow

    End Function
    ''' <summary>
    ''' Maps a closed-by tag to a valve status. Null or empty means open. A "J", or failing that a
    ''' "P", found from the second character onward means controlled by pipe, and any other tag
    ''' means closed by the user.
    ''' </summary>
    Public Function GetStatusFromClosedBy(ByRef ClosedByTag As String) As Integer

        If String.IsNullOrEmpty(ClosedByTag) Then
            Return eValveStatus.Open
        Else
            ' The search starts at index 1, so a leading J or P is ignored. For example, "J5"
            ' yields ClosedAsUser, while "XJ5" yields ControlledByPipe.
            Dim indx As Integer = ClosedByTag.IndexOf("J", 1)
            If indx = -1 Then
                indx = ClosedByTag.IndexOf("P", 1)
            End If
            If indx = -1 Then
                Return eValveStatus.ClosedAsUser
            Else
                Return eValveStatus.ControlledByPipe
            End If
        End If

    End Function
    Private Function hc_correlation_Gnielski_DEAD(ByVal ReynoldsNumber As Single, ByVal Visc As Single,
                                                  ByVal SpecHeat As Single, ByVal TCond As Single, ByVal diameter As Single, ByVal FricFactor As Single) As Single

    End Function


    ''' <summary>
    ''' Returns the Prandtl number mu*cp/k and, through ThermalConductivity, the conductivity in
    ''' Btu/hr-ft-R. Properties come from the package matching the pipe's fluid type. Fluid types
    ''' not listed leave all three properties at zero.
    ''' </summary>
    Private Function Calc_PrandtlNumber_and_ThermalCond(ByRef Pipe As Integer,
                                                        ByVal T_Bulk As Double, ByVal PStat As Double,
                                                        ByVal MassFlow As Double, ByRef ThermalConductivity As Single) As Single

        ' Clamps the bulk temperature before any property call, so every package sees the limited
        ' value.
        T_Bulk = TemperatureLimit(T_Bulk)

        Dim SpecHeat As Single
        Dim DynViscosity As Single
        Dim Viscosity As Single
        Dim ChempakError As Integer
        Dim TPropF As Single

        Dim FluidIndex As Integer = PipeObj(Pipe).FluidIndex
        With SystemData.ProjectFluid(FluidIndex)
            Select Case SystemData.ProjectFluid(FluidIndex).FluidType
                Case Is = eFluidPackageType.IncompressibleUserDefined, eFluidPackageType.Refprop
                    ' Table-based packages are read at a temperature converted to the fluid's
                    ' property unit, with the result scaled by each property's unit factor. Flash
                    ' packages below take pressure and Rankine temperature directly.
                    TPropF = GetTemperatureForProperty(T_Bulk, Temp_Prop(FluidIndex))
                    DynViscosity = .GetViscosityValue(TPropF, True) * Convert_To_lbm_p_sec_ft(.ViscosityUnits)
                    SpecHeat = .GetSpecificHeatValue(TPropF, True) * Convert_To_Btu_p_lbm_R(.SpecificHeatUnits)
                    ThermalConductivity = .GetThermalConductivityValue(TPropF, True) _
                        * Convert_To_Btu_p_hr_ft_R(.ThermalConductivityUnits)

                Case Is = eFluidPackageType.PCHEM_PT_flash, eFluidPackageType.PCHEM_TV_flash
                    DynViscosity = Chempak.AFTGetChempakPropertyPT(HydCalcChempakPropertyEnum.cpViscosity, PStat, T_Bulk, 0, ChempakError, 0, True, 1)
                    SpecHeat = Chempak.AFTGetChempakPropertyPT(HydCalcChempakPropertyEnum.cpHeat_Capacity_CP, PStat, T_Bulk, 0, ChempakError, 0, True, 1)
                    ThermalConductivity = Chempak.AFTGetChempakPropertyPT(HydCalcChempakPropertyEnum.cpThermal_Conductivity, PStat, T_Bulk, 0, ChempakError, 0, True, 1)

                Case Is = eFluidPackageType.Steam_IF97
                    DynViscosity = SteamCalcProp(stmcalcPropEnum.stmcalcPressure, stmcalcPropEnum.stmcalcTemperature, stmcalcPropEnum.stmcalcViscosity, PStat, T_Bulk, -1, True, FluidIndex)
                    SpecHeat = SteamCalcProp(stmcalcPropEnum.stmcalcPressure, stmcalcPropEnum.stmcalcTemperature, stmcalcPropEnum.stmcalcCp, PStat, T_Bulk, -1, True, FluidIndex)
                    ThermalConductivity = SteamCalcProp(stmcalcPropEnum.stmcalcPressure, stmcalcPropEnum.stmcalcTemperature, stmcalcPropEnum.stmcalcThermalConductivity, PStat, T_Bulk, -1, True, FluidIndex)

                Case Is = eFluidPackageType.Refprop_P_T_flash, eFluidPackageType.Refprop_T_v_flash

                    DynViscosity = RefProp.GetProperty_FromPT(RefProp.DynamicPropertyEnum.Viscosity, PStat, T_Bulk, .RefPropComposition, ComponentData.SystemData.ChempakPhase, False, False, "")
                    SpecHeat = RefProp.GetProperty_FromPT(RefProp.DynamicPropertyEnum.Cp, PStat, T_Bulk, .RefPropComposition, ComponentData.SystemData.ChempakPhase, False, False, "")
                    ThermalConductivity = RefProp.GetProperty_FromPT(RefProp.DynamicPropertyEnum.ThermalConductivity, PStat, T_Bulk, .RefPropComposition, ComponentData.SystemData.ChempakPhase, False, False, "")

            End Select
        End With
        ' The 3600 reconciles per-second viscosity with per-hour conductivity. For example, mu
        ' 6.0e-4 lbm/s-ft, cp 1.0 and k 0.35 give Pr = 6.0e-4*1.0/0.35*3600, about 6.17.
        Return Math.Abs(DynViscosity * SpecHeat / ThermalConductivity * 3600.0#) 'Convert lbm/s-ft, Btu/lbm-R, Btu/hr-ft-R to consistent units

    End Function
    ''' <summary>
    ''' Produces the interior Nusselt number, Prandtl number and conductivity for a pipe. The pipe's
    ''' ConvectionCoeff setting picks the correlation; a laminar value of 3.66 and a turbulent value
    ''' are then combined by where Re falls relative to ReTransLam and ReTransTurb.
    ''' </summary>
    Private Sub CalcInteriorNuPrAndThermCond(ByRef Pipe As Integer,
                                             ByVal T_Bulk As Double, ByVal PStat As Double,
                                             ByVal MassFlow As Double, ByRef NusseltNumber As Single,
                                             ByRef PrandtlNumber As Single, ByRef ThermalConductivity As Single)

        Dim ReynoldsNumber As Single
        Dim NusseltNumberLowRe As Single
        Dim NusseltNumberHighRe As Single
        Dim NusseltPrExponent As Single
        Dim NusseltReExponent As Single
        Dim NusseltConstant As Single
        Dim FricFactor As Single

        ' Prandtl must come first because it also fills ThermalConductivity, which hc_internal
        ' needs.
        PrandtlNumber = Calc_PrandtlNumber_and_ThermalCond(Pipe, T_Bulk, PStat, MassFlow, ThermalConductivity)

        ReynoldsNumber = Re_Fathom(Pipe, MassFlow, False)
        ' The friction factor is used only by the Gnielski form in case 1.
        FricFactor = f_factor(Pipe, MassFlow, ReynoldsNumber, False, -1, True, -1)

        ' Any setting other than 0 or 1 leaves both Nusselt values at zero, so the result is 0.
        Select Case NearInteger(PipeObj(Pipe).HTResistance(1).ConvectionCoeff, True)
            Case 0
                ' Under setting 0, the global NusseltCorrelation selects either constants 0.021,
                ' 0.8 and 0.5 or the 0.023 form with a temperature-dependent Prandtl exponent.
                If NusseltCorrelation = eCorrelationType.Gnielski Then
                    NusseltConstant = 0.021
                    NusseltReExponent = 0.8
                    NusseltPrExponent = 0.5
                Else
                    Dim Tamb As Double = PipeObj(Pipe).AmbientTemperatureDegR
                    ' Ambient more than 5 R hotter than the fluid means the fluid is heated
                    ' (exponent 0.4); more than 5 R colder means cooled (0.3). Between, the
                    ' exponent varies linearly, e.g. Tamb-T_Bulk = 2.5 gives 0.375, avoiding a
                    ' jump at equal temperatures.
                    If Tamb > T_Bulk + 5 Then
                        NusseltPrExponent = 0.4
                    ElseIf Tamb < T_Bulk - 5 Then
                        NusseltPrExponent = 0.3
                    Else
                        NusseltPrExponent = 0.35 + (0.05 * (Tamb - T_Bulk) / 5)
                    End If
                    NusseltConstant = 0.023
                    NusseltReExponent = 0.8
                End If
                If ReynoldsNumber > SystemData.ReTransLam Then
                    ' Computed only above ReTransLam. For example, Re 10000, Pr 5 and exponent 0.4
                    ' give 0.023*1584.9*1.904, about 69.4.
                    NusseltNumberHighRe = NusseltConstant * (ReynoldsNumber ^ NusseltReExponent) * (PrandtlNumber ^ NusseltPrExponent)
                End If
                If ReynoldsNumber < SystemData.ReTransTurb Then NusseltNumberLowRe = 3.66
            Case 1 'Gnielski
                If ReynoldsNumber > SystemData.ReTransLam Then
                    ' The (Re-1000) term and the Pr^(2/3) denominator use the friction factor
                    ' computed above.
                    NusseltNumberHighRe = (FricFactor / 8.0) * (ReynoldsNumber - 1000) * PrandtlNumber /
                                          (1 + 12.7 * Sqrt(FricFactor / 8.0) * ((PrandtlNumber ^ 0.6666666666666666) - 1))
                End If
                If ReynoldsNumber < SystemData.ReTransTurb Then NusseltNumberLowRe = 3.66
        End Select

        ' When Re lies between the two thresholds, both end values have been computed above, since
        ' each branch runs when Re is on its side of the opposite threshold. Interpolate_Y then
        ' blends them by Re.
        If ReynoldsNumber > SystemData.ReTransTurb Then
            NusseltNumber = NusseltNumberHighRe
        ElseIf ReynoldsNumber < SystemData.ReTransLam Then
            NusseltNumber = NusseltNumberLowRe
        Else
            NusseltNumber = Interpolate_Y(ReynoldsNumber, SystemData.ReTransLam, SystemData.ReTransTurb, NusseltNumberLowRe, NusseltNumberHighRe)
        End If

    End Sub
    Private Function Pr_Fathom_DEAD(ByRef Pipe As Integer, ByVal T1 As Double) As Single

    End Function

    ''' <summary>
    ''' Returns -1 when interior convection is not applied to the pipe. Otherwise it returns either
    ''' the user coefficient or Nu*k/ID, and both are scaled by the pipe's heat transfer design
    ''' factor. For example, Nu 69.4, k 0.35 and reduced ID 0.5 ft give 48.6 before the factor.
    ''' </summary>
    Public Function hc_internal(ByRef Pipe As Integer, ByVal MassFlow As Double, ByVal T_Bulk As Double, ByVal PStat As Double) As Single

        'Returns Btu/sec.F.sq.ft

        If Not PipeObj(Pipe).HTResistance(1).Applied Then Return -1.0#
        If PipeObj(Pipe).HTResistance(1).ConductivitySourceType = TCSourceEnum.User Then
            Return PipeObj(Pipe).InternalConvectionCoefUser * PipeObj(Pipe).DesignFactorHeatTransfer
        Else
            Dim Nu As Single
            Dim Pr As Single
            Dim ThermalConductivity As Single
            CalcInteriorNuPrAndThermCond(Pipe, T_Bulk, PStat, MassFlow, Nu, Pr, ThermalConductivity)

            Return Nu * ThermalConductivity / PipeObj(Pipe).IDFeet(diaChangeEnum.diaSolverReduced) *
                PipeObj(Pipe).DesignFactorHeatTransfer

        End If
    End Function
    ''' <summary>
    ''' Returns -1 when the outer convection resistance is not applied. User mode returns the
    ''' positive user value times the design factor, or 0. Correlation mode recomputes only when
    ''' Update_h_FromCorrelation is true; otherwise it returns the cached AmbientConvectionCoef.
    ''' </summary>
    Public Function hc_external(ByRef Pipe As Integer, ByVal T1 As Double, ByRef Update_h_FromCorrelation As Boolean) As Single

        Dim h As Single
        With PipeObj(Pipe)
            If Not .HTResistance(6).Applied Then Return -1.0#
            If .HTResistance(6).ConductivitySourceType = TCSourceEnum.User Then
                If .AmbientConvectionCoef > 0.0# Then
                    h = .AmbientConvectionCoef * .DesignFactorHeatTransfer
                Else
                    h = 0.0#
                End If
            Else
                If Update_h_FromCorrelation Then

                    ' Settings other than 0, 1 or 2 leave h at zero, which is then cached.
                    Select Case NearInteger(PipeObj(Pipe).HTResistance(6).ConvectionCoeff, True)
                        Case 0 'Churchill Berstein
                            h = hc_correlation_ChurchillBerstein(Pipe, T1, .AmbientTemperatureDegR)
                        Case 1 'Churchill Chu Horizontal
                            h = hc_correlation_ChurchillChu_Horizontal(Pipe, T1, .AmbientTemperatureDegR)
                        Case 2 'Churchill Chu Vertical
                            h = hc_correlation_ChurchillChu_Vertical(Pipe, T1, .AmbientTemperatureDegR)
                    End Select
                    h *= .DesignFactorHeatTransfer
                    ' The cached value already includes the design factor, which is why the
                    ' non-updating branch returns it without scaling again.
                    .AmbientConvectionCoef = h
                Else
                    h = .AmbientConvectionCoef
                End If
            End If
        End With
        Return h

    End Function

    ''' <summary>
    ''' Builds the outer diameter seen by ambient fluid: the reduced inner diameter plus twice each
    ''' applied layer's diaSolver value, taken in HTResistanceOrder positions 2 to 5. For example,
    ''' ID 0.5 with applied layers 0.05 and 0.1 gives 0.5+0.1+0.2 = 0.8.
    ''' </summary>
    Private Function Calc_ODAmb(ByRef LocalPipe As Pipe_Cls) As Single
        With LocalPipe
            Dim Calc_ODAmbLoc As Single
            Dim k As Integer
            Dim acc As Object
            acc = .IDFeet(diaChangeEnum.diaSolverReduced)
            For k = 2 To 5
                If .HTResistance(.HTResistanceOrder(k)).Applied Then acc += .HTResistance(.HTResistanceOrder(k))(diaChangeEnum.diaSolver) * 2.0#
            Next
            Calc_ODAmbLoc = acc
            Return Calc_ODAmbLoc
        End With
    End Function
    ''' <summary>
    ''' Fills ambient fluid density, viscosity, conductivity, specific heat and expansion
    ''' coefficient at the ambient pressure for the pipe's starting elevation. Only the Refprop P-T
    ''' flash option assigns the outputs; the other options leave the ByRef values as the caller
    ''' passed them.
    ''' </summary>
    Private Sub CalcAmbientFluidProps(ByRef Pipe As Integer, ByRef Temperature As Double, ByRef Density As Single,
                                      ByRef Viscosity As Single, ByRef ThermalCond As Single, ByRef SpecificHeat As Single,
                                      ByRef Beta As Single)

        Dim Pamb As Single = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, PipeObj(Pipe).BeginElevFeet, 0)
        ' A local copy is limited, so the caller's Temperature argument is not altered by the
        ' clamp.
        Dim TV As Double = Temperature

        TV = TemperatureLimit(TV)

        Select Case PipeObj(Pipe).AmbientFluidDB

            Case Is = AmbientFluidEnum.ChemPak

            Case Is = AmbientFluidEnum.SteamWater_IF97

            Case Is = AmbientFluidEnum.UserSpecified

            Case Is = AmbientFluidEnum.Refprop_P_T_flash
                Dim CompArray() As Double
                ' Builds a single-component composition array from the ambient fluid ID, which
                ' each property call then uses with the ambient phase.
                RefProp.ConfigCompositionArray_SingleFLuid(PipeObj(Pipe).AmbientFluidID, CompArray)
                Density = RefProp.GetProperty_FromPT(RefProp.DynamicPropertyEnum.Density, Pamb, TV, CompArray, PipeObj(Pipe).AmbientFluidPhase, False, False, "")
                Viscosity = RefProp.GetProperty_FromPT(RefProp.DynamicPropertyEnum.Viscosity, Pamb, TV, CompArray, PipeObj(Pipe).AmbientFluidPhase, False, False, "")
                SpecificHeat = RefProp.GetProperty_FromPT(RefProp.DynamicPropertyEnum.Cp, Pamb, TV, CompArray, PipeObj(Pipe).AmbientFluidPhase, False, False, "")
                ThermalCond = RefProp.GetProperty_FromPT(RefProp.DynamicPropertyEnum.ThermalConductivity, Pamb, TV, CompArray, PipeObj(Pipe).AmbientFluidPhase, False, False, "")
                Beta = RefProp.GetProperty_FromPT(RefProp.DynamicPropertyEnum.BETA, Pamb, TV, CompArray, PipeObj(Pipe).AmbientFluidPhase, False, False, "")

            Case Is = AmbientFluidEnum.Refprop_H_RHO_Flash

        End Select
    End Sub

    ''' <summary>
    ''' Free convection from a vertical surface: properties at the average temperature, Gr*Pr as the
    ''' Rayleigh number, then h = k*Nu/L. The characteristic length L is the pipe's total length
    ''' divided by its wall heat transfer sections.
    ''' </summary>
    Private Function hc_correlation_ChurchillChu_Vertical(ByRef PipeIndex As Integer, ByRef TSurf As Double, ByRef TAmb As Double)
        ' From Churchill, S.W., and Chu, H.H.S., "Correlating Equations for
        '   Laminar and Turbulent Free Convection From A Vertical Plate"
        '   Int. J. Heat Mass Transfer, 18, 1323(1975), and from
        '   Churchill, S.W., "Free Convection Around Immersed Bodies,"
        '   Heat Exchanger Design Handbook, Ed.:E. U. Schlunder,
        '   Hemisphere Publishing Corp., Washington, DC, 1983.
        Dim TAvg As Single
        Dim DynamicViscosity As Single
        Dim Density As Single
        Dim ThermalCond As Single
        Dim SpecificHeat As Single
        Dim L As Single
        Dim Beta As Single
        Dim GrashofNumber As Single
        Dim PrandtlNumber As Single
        Dim RaylieghNumber As Single
        Dim NusseltNumber As Single
        Dim hc As Single

        TAvg = Avg_D(TSurf, TAmb)
        ' A NumSections of zero would make L infinite or undefined, so callers rely on at least
        ' one section.
        L = PipeObj(PipeIndex).LengthTotalFeet / PipeObj(PipeIndex).PipeWallHT.NumSections
        CalcAmbientFluidProps(PipeIndex, TAvg, Density, DynamicViscosity, ThermalCond, SpecificHeat, Beta)

        'Grashof number. Note that (delta rho/rho)*g*beta*(L^3)/ny^2=
        '   rho^2*g*beta(delta temp)*L^3/mu^2 and no inherent (delta rho/rho) term
        GrashofNumber = CalcGrashofNum_Amb(L, DynamicViscosity, Density, Beta, TSurf, TAmb)

        PrandtlNumber = CalcPrandtlNum_Amb(DynamicViscosity, SpecificHeat, ThermalCond)

        RaylieghNumber = GrashofNumber * PrandtlNumber
        NusseltNumber = CalcNusseltNum_Amb(pipeExtConvectionEnum.FreeConvectionVert, 0, PrandtlNumber, RaylieghNumber)

        hc = ThermalCond * NusseltNumber / L
        Return hc

    End Function

    ''' <summary>
    ''' Free convection around a horizontal cylinder: same steps as the vertical form, but the
    ''' characteristic length is the outer diameter from Calc_ODAmb, including applied layers.
    ''' </summary>
    Private Function hc_correlation_ChurchillChu_Horizontal(ByRef PipeIndex As Integer, ByRef TSurf As Double, ByRef TAmb As Double)
        ' From Churchill,S.W. and Chu,H.H.S.,"Correlating Equations for
        '    Laminar and Turbulent Free Convection From A Horizontal
        '    Cylinder," Int.J.Heat Mass Transfer, 18,1049(1975), and from
        '    Incropera, Frank P. and DeWitt, David P. "Fundamentals of
        '    Heat and Mass Transfer," 4th Ed., 1996, John Wiley and sons, p488.
        Dim TAvg As Single
        Dim DynamicViscosity As Single
        Dim Density As Single
        Dim ThermalCond As Single
        Dim SpecificHeat As Single
        Dim L As Single
        Dim Beta As Single
        Dim GrashofNumber As Single
        Dim PrandtlNumber As Single
        Dim RaylieghNumber As Single
        Dim NusseltNumber As Single
        Dim hc As Single

        TAvg = Avg_D(TSurf, TAmb)
        CalcAmbientFluidProps(PipeIndex, TAvg, Density, DynamicViscosity, ThermalCond, SpecificHeat, Beta)
        L = Calc_ODAmb(PipeObj(PipeIndex))

        'Grashof number. Note that (delta rho/rho)*g*beta*(L^3)/ny^2=
        '   rho^2*g*beta(delta temp)*L^3/mu^2 and no inherent (delta rho/rho) term
        GrashofNumber = CalcGrashofNum_Amb(L, DynamicViscosity, Density, Beta, TSurf, TAmb)

        PrandtlNumber = CalcPrandtlNum_Amb(DynamicViscosity, SpecificHeat, ThermalCond)

        RaylieghNumber = GrashofNumber * PrandtlNumber
        NusseltNumber = CalcNusseltNum_Amb(pipeExtConvectionEnum.FreeConvectionHoriz, 0, PrandtlNumber, RaylieghNumber)

        hc = ThermalCond * NusseltNumber / L
        Return hc

    End Function
    ''' <summary>
    ''' Forced convection across the pipe: ambient velocity is converted to ft/s, Re is built on the
    ''' outer diameter, and h = k*Nu/D with the Churchill-Bernstein style Nusselt form.
    ''' </summary>
    Private Function hc_correlation_ChurchillBerstein(ByRef PipeIndex As Integer, ByRef TSurf As Double, ByRef TAmb As Double)
        Dim TAvg As Single
        Dim DynamicViscosity As Single
        Dim Density As Single
        Dim Velocity As Single
        Dim ThermalCond As Single
        Dim SpecificHeat As Single
        Dim D As Single
        Dim Beta As Single
        Dim PrandtlNumber As Single
        Dim ReynoldsNumber As Single
        Dim NusseltNumber As Single
        Dim hc As Single

        TAvg = Avg_D(TSurf, TAmb)
        CalcAmbientFluidProps(PipeIndex, TAvg, Density, DynamicViscosity, ThermalCond, SpecificHeat, Beta)
        Velocity = PipeObj(PipeIndex).AmbientFluidVelocity * Convert_to_FPS(PipeObj(PipeIndex).AmbientFluidVelocityUnits)

        D = Calc_ODAmb(PipeObj(PipeIndex))

        PrandtlNumber = CalcPrandtlNum_Amb(DynamicViscosity, SpecificHeat, ThermalCond)
        ReynoldsNumber = CalcReynoldsNum_Amb(Density, Velocity, D, DynamicViscosity)
        NusseltNumber = CalcNusseltNum_Amb(pipeExtConvectionEnum.ForcedConvection, ReynoldsNumber, PrandtlNumber, 0)
        hc = ThermalCond * NusseltNumber / D
        Return hc

    End Function
    ''' <summary>
    ''' The absolute temperature difference keeps Gr non-negative whether the surface is hotter or
    ''' colder than the ambient. For example, rho 0.075, beta 1/540, dT 50, L 0.5 and mu 1.2e-5 give
    ''' about 1.45e7.
    ''' </summary>
    Private Function CalcGrashofNum_Amb(ByRef CharacteristicLength As Single,
                                        ByRef DynViscosity As Single, ByRef Density As Single,
                                        ByRef Beta As Single, ByRef SurfaceTemp As Single, ByRef AmbientTemp As Single) As Single

        'Grashof number. Note that (delta rho/rho)*g*beta*(L^3)/ny^2=
        '   rho^2*g*beta(delta temp)*L^3/mu^2 and no inherent (delta rho/rho) term
        Dim GrashofNumber As Single = (Density ^ 2) * 32.17404 * Beta * Math.Abs(SurfaceTemp - AmbientTemp) * (CharacteristicLength ^ 3) / ((DynViscosity) ^ 2)
        Return GrashofNumber
    End Function

    ''' <summary>
    ''' Returns 0 for any convection type not handled below. Only the forced case uses ReynoldsNum,
    ''' and only the free cases use RayleighNum, so callers pass 0 for the unused one.
    ''' </summary>
    Private Function CalcNusseltNum_Amb(ByVal ExtConvectionType As pipeExtConvectionEnum, ByVal ReynoldsNum As Single,
                               ByVal PrandtlNum As Single, ByVal RayleighNum As Single) As Single

        'CALCULATES A NUSSELT NUMBER BASED ON THE REQUESTED FLOW TYPE
        'see Incroperra Pg874
        Dim NusseltNumber As Single

        Select Case ExtConvectionType
            Case Is = pipeExtConvectionEnum.ForcedConvection
                'This equation from Warrington, "Heat Transfer for Pipelines", NuD=0.3 +((.62*ReD^.5*PrD^.333)/(1+(.4/PrD)^.66667)^.25)*(1+(ReD/282000)^.625)^.8,
                '   from churchill stuart, and "A Comprehensive Equation for Forced Convection," Aerospace combustion and flow, AGARD-CP-422, North Atlantic Treaty Orgnaization, Advisory Group for Aerospace Research and Development, Paris, France, 1987. p 5-1 to 5-42.
                NusseltNumber = 0.3 + ((0.62 * ReynoldsNum ^ 0.5 * PrandtlNum ^ 0.3333333333333333) / (1 + (0.4 / PrandtlNum) ^ 0.6666666666666666) ^ 0.25) * (1 + (ReynoldsNum / 282000) ^ 0.625) ^ 0.8

            Case Is = pipeExtConvectionEnum.FreeConvectionHoriz
                'From Churchill, S.W., and Chu, H.H.S., "Correlating Equations for Laminar and Turbulent Free Conection from a Horizontal Cylinder" Int. J. Heat Mass transfer, 18, 1049(1975))
                NusseltNumber = (0.6 + (0.387 * RayleighNum ^ (1.0# / 6.0#)) / ((1 + (0.559 / PrandtlNum) ^ (9.0# / 16.0#)) ^ (8.0# / 27.0#))) ^ 2

            ' The vertical case switches forms at Rayleigh 1.0E+09; below it uses the simpler
            ' quarter-power expression, above it the squared sixth-power expression.
            Case Is = pipeExtConvectionEnum.FreeConvectionVert
                'From churchill, Str W. and Chu, Humbert H. S., Corralating Equation Fo Laminar and Turbulent Free Convection From A Vertical Plate, I J Heat Mass Transfer, 18, 1323-9 (1975)
                If RayleighNum < 1.0E+09 Then
                    'From Fixed Wall Temperature
                    NusseltNumber = 0.68 + (0.67 * RayleighNum ^ 0.25) / ((1 + (0.492 / PrandtlNum) ^ (9.0# / 16.0#)) ^ (4.0# / 9.0#))
                Else
                    'From Fixed Heat Flux
                    NusseltNumber = (0.825 + (0.387 * RayleighNum ^ (1.0# / 6.0#)) / ((1 + (0.492 / PrandtlNum) ^ (9.0# / 16.0#)) ^ (8.0# / 27.0#))) ^ 2
                End If
        End Select

        Return NusseltNumber
    End Function

    ''' <summary>
    ''' Same unit handling as the interior Prandtl number: the 3600 aligns per-second viscosity with
    ''' per-hour conductivity.
    ''' </summary>
    Private Function CalcPrandtlNum_Amb(ByRef DynViscosity As Single, ByRef SpecificHeat As Single, ByRef ThermalCond As Single) As Single
        Return Math.Abs(DynViscosity * SpecificHeat / ThermalCond * 3600.0#) 'Convert lbm/s-ft, Btu/lbm-R, Btu/hr-ft-R to consistent units

    End Function

    ''' <summary>
    ''' All inputs must share consistent units (lbm/ft3, ft/s, ft, lbm/s-ft) for the result to be
    ''' dimensionless.
    ''' </summary>
    Private Function CalcReynoldsNum_Amb(ByRef Density As Single, ByRef Velocity As Single, ByRef PipeOD As Single, ByRef DynViscosity As Single)
        Return (Density * Velocity * PipeOD / DynViscosity)
    End Function

    Private Function hc_correlation_DEAD(ByRef ReynoldsNumber As Single, ByRef Visc As Single,
                                         ByRef SpecHeat As Single, ByRef TCond As Single, ByRef diameter As Single,
                                         ByRef PrExponent As Single, ByRef ReExponent As Single,
                                         ByRef NuConstant As Single) As Single
    End Function

    ''' <summary>
    ''' Converts GPipe to pressure as density times GPipe times pCon. When GPipe is exactly zero and
    ''' OKZero is false, it returns density times a fixed small factor, so the result is non-zero.
    ''' </summary>
    Friend Function HToP(ByRef PipeIndex As Integer, ByVal GPipe As Single, Optional ByRef OKZero As Boolean = True,
                         Optional ByRef UsePartialPipe As Boolean = False) As Single

        If GPipe = 0.0# And Not OKZero Then
            Return PipeObj(PipeIndex).rho * 0.0069444438888889
        Else
            Return PipeObj(PipeIndex).rho * GPipe * pCon
        End If

    End Function


End Module
