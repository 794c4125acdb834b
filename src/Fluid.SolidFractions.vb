' Computes, for this Fluid, the carrier-fluid density and viscosity at a given pressure and
' temperature, the solids density, the solids mass and volume fractions, the mixture density, and
' settling values for the d50 and d85 particle sizes. SetSolidFractions picks a property source by
' FluidType. When no solid is attached it takes a short path that zeroes the solid values.
' Otherwise it converts SolidConcentration, according to its concentration type, into both
' fractions before deriving terminal velocities, drag coefficients and the w50/w85 values. Three
' Bayer-liquor routines return viscosity, thermal conductivity and specific heat, either from
' in-code correlations or from external routines, selected by UseOldJalbeliaProps. The remaining
' members keep a nozzle scale diameter with its units and feet equivalent, and route curve-fit
' constants to each property type's array.
Option Strict Off
Option Explicit On

Partial Friend Class Fluid

#Region " Fluid Properties Public Members "

#End Region

#Region " Fluid Properties Public Methods "

    ''' <summary>
    ''' Results go only to member fields: densities in kg/m3 (lbm/ft3 values divided by
    ''' 0.06242796548856326, the step the RefProp comment below describes as converting to kg/m3),
    ''' viscosities in Pa-s, and the fractions as decimals. Both ByRef parameters are only read.
    ''' Under EXE_Mode a failing statement is skipped, so a field whose assignment fails keeps its
    ''' earlier value.
    ''' </summary>
    Friend Sub SetSolidFractions(ByRef InputPressure As Single, ByRef InputTemperature As Single)

        'Purpose: To set the solid mass fractions Cv, Cw, the solid volume fractions Cv, Cs, the densities of solids, fluids and suspensions, and the viscosity of fluids.
        'Inputs:  Resident properties, and input pressure (psig or bara) and Temperature (F or C) as dictated by settings.
        'Returns: Member variables as listed above
        'Revisions: 13.0 Rev 1004 - added equations for setting the volume fractions when the input mode is solids ration.  Was only doing the mass fraction

        If EXE_Mode Then On Error Resume Next

        ' Holds the input temperature so that the same value feeds every fluid lookup and the
        ' solids-density lookup.
        Dim dblTemp As Single
        Dim CvConc As Single        'Solids volume fraction as expresed by concentration on a volume basis
        Dim CwConc As Single        'Solids mass fraction as expressed by concentration on a mass basis
        Dim Vs As Single            'apparent volume of solids
        Dim Vf As Single            'apparent volume of fluid
        Dim OutputTemp As Single

#Region " Initialize Mass and Volume Fractions to Zero "

        'If the fluid is selected but the solid is not, then the apparent concentrations are zero.

        If NumSolidsAdded = 0 Or mvarFluidSolid Is Nothing Then

            ' With no solid counted or none attached, both fractions are zero and the mixture is
            ' the pure fluid, but the fluid properties are still refreshed below.
            SolidMassFraction = 0
            SolidVolFraction = 0

            dblTemp = InputTemperature

            ' A FluidType not matched in this Select leaves DensityPureFluid and
            ' ViscosityPureFluid at whatever they held before the call.
            Select Case FluidType

                Case fluidtypeEnum.Tabular, fluidtypeEnum.Constant

                    'All property values must be calculate dor taken from input values.  Use the same temperature for all props.

                    If CommonStrings.UnitsExist(DensityUnits) Then DensityPureFluid = CSng(GetDensityValue(dblTemp, False) * Units_Mod.Convert_To_lbm_ft3(DensityUnits) / 0.06242796548856326) Else DensityPureFluid = 0
                    ' A missing units string sets the property to 0 instead of converting it.
                    ' Viscosity goes from ViscosityUnits to lbm/sec-ft and then to Pa-sec.
                    If CommonStrings.UnitsExist(ViscosityUnits) Then ViscosityPureFluid = GetViscosityValue(dblTemp, False) * Units_Mod.Convert_To_lbm_p_sec_ft(ViscosityUnits) * Units_Mod.Convert_From_lbm_p_sec_ft("Pa-sec") Else ViscosityPureFluid = 0

                Case Fluid.fluidtypeEnum.Steam

                    Dim dblDeltaP As Double = InputPressure
                    Dim dbltDelta As Double = InputTemperature

                    ' Steam density and viscosity both come from SteamCalcProp with pressure and
                    ' temperature as the two known inputs, and are then scaled to kg/m3 and Pa-s.
                    DensityPureFluid = CSng(Fluid_Mod.SteamCalcProp(Fluid_Mod.stmcalcPropEnum.stmcalcPressure, Fluid_Mod.stmcalcPropEnum.stmcalcTemperature, Fluid_Mod.stmcalcPropEnum.stmcalcDensity, dblDeltaP, dbltDelta, -1, False, 1))
                    DensityPureFluid /= 0.06242796548856326
                    ViscosityPureFluid = CSng(Fluid_Mod.SteamCalcProp(Fluid_Mod.stmcalcPropEnum.stmcalcPressure, Fluid_Mod.stmcalcPropEnum.stmcalcTemperature, Fluid_Mod.stmcalcPropEnum.stmcalcViscosity, dblDeltaP, dbltDelta, -1, False, 1))
                    ViscosityPureFluid *= Units_Mod.Convert_From_lbm_p_sec_ft("Pa-sec")

                Case Fluid.fluidtypeEnum.Ammonia, Fluid.fluidtypeEnum.Freon

                    Dim dblDeltaP As Double = InputPressure
                    Dim dbltDelta As Double = InputTemperature
                    Dim ChemPakWarning As Integer

                    DensityPureFluid = CSng(Chempak.AFTGetChempakPropertyPT(Chempak.ChemPakPropEnum.prPH, dblDeltaP, dbltDelta, Chempak.ChemPakPhaseEnum.LiquidPhase, ChemPakWarning, 0, False, 1))
                    DensityPureFluid /= 0.06242796548856326
                    ViscosityPureFluid = CSng(Chempak.AFTGetChempakPropertyPT(Chempak.ChemPakPropEnum.prVis, dblDeltaP, dbltDelta, Chempak.ChemPakPhaseEnum.LiquidPhase, ChemPakWarning, 0, False, 1))
                    ' A zero viscosity from the first query is retried with 1 in place of 0 in
                    ' that argument, and whichever result stands is then scaled to Pa-s.
                    If ViscosityPureFluid = 0 Then ViscosityPureFluid = CSng(Chempak.AFTGetChempakPropertyPT(Chempak.ChemPakPropEnum.prVis, dblDeltaP, dbltDelta, Chempak.ChemPakPhaseEnum.LiquidPhase, ChemPakWarning, 1, False, 1))
                    ViscosityPureFluid *= Units_Mod.Convert_From_lbm_p_sec_ft("Pa-sec")

                Case fluidtypeEnum.RefPropGas, fluidtypeEnum.RefPropLiquid

                    Dim dblDeltaP As Double = InputPressure
                    Dim dbltDelta As Double = InputTemperature

                    ' Outside settling slurry mode this branch leaves the density and viscosity
                    ' unchanged. Like the solids branch, it uses this instance's
                    ' RefPropComposition and converts to kg/m3 and Pa-s.
                    If Workspace_Mod.SlurryMode() = GlobalDeclarations.slurrymodeEnum.slurrymodeSettling Then
                        DensityPureFluid = CSng(RefProp.GetProperty_FromPT(RefProp.DynamicPropertyEnum.Density, dblDeltaP, dbltDelta, RefPropComposition, SystemData.ChempakPhase, False, False, "") / 0.06242796548856326)
                        ViscosityPureFluid = CSng(RefProp.GetProperty_FromPT(RefProp.DynamicPropertyEnum.Viscosity, dblDeltaP, dbltDelta, RefPropComposition, SystemData.ChempakPhase, False, False, "") * Units_Mod.Convert_From_lbm_p_sec_ft("Pa-sec"))
                    End If

            End Select

            ' Solids density and the settling values are zeroed so that nothing from an earlier
            ' call with solids survives into the no-solids state.
            DensitySolids = 0
            DensityMixture = DensityPureFluid

            Vt50 = 0
            Vt85 = 0
            w50 = 0
            w85 = 0
            ' Returning here skips the concentration, mixture-density, yield-stress and
            ' apparent-viscosity steps below.
            Exit Sub

        End If

#End Region

#Region " Set Mass and Volume Fractions and Solid and Fluid Densities.  Continue only if Solids are Present. "

        dblTemp = InputTemperature

        ' Uses the same sources as the no-solids path, except that Tabular/Constant fluids are
        ' converted without checking that their unit strings exist, and RefProp fluids are
        ' evaluated in every slurry mode.
        Select Case FluidType

            Case fluidtypeEnum.Tabular, fluidtypeEnum.Constant

                'All property values must be calculate dor taken from input values.  Use the same temperature for all props.

                DensityPureFluid = CSng(GetDensityValue(dblTemp, False) * Units_Mod.Convert_To_lbm_ft3(DensityUnits) / 0.06242796548856326)
                ViscosityPureFluid = GetViscosityValue(dblTemp, False) * Units_Mod.Convert_To_lbm_p_sec_ft(ViscosityUnits) * Units_Mod.Convert_From_lbm_p_sec_ft("Pa-sec")

            Case Fluid.fluidtypeEnum.Steam

                Dim dblDeltaP As Double = InputPressure
                Dim dbltDelta As Double = InputTemperature

                DensityPureFluid = CSng(Fluid_Mod.SteamCalcProp(Fluid_Mod.stmcalcPropEnum.stmcalcPressure, Fluid_Mod.stmcalcPropEnum.stmcalcTemperature, Fluid_Mod.stmcalcPropEnum.stmcalcDensity, dblDeltaP, dbltDelta, -1, False, 1))
                DensityPureFluid /= 0.06242796548856326
                ViscosityPureFluid = CSng(Fluid_Mod.SteamCalcProp(Fluid_Mod.stmcalcPropEnum.stmcalcPressure, Fluid_Mod.stmcalcPropEnum.stmcalcTemperature, Fluid_Mod.stmcalcPropEnum.stmcalcViscosity, dblDeltaP, dbltDelta, -1, False, 1))
                ViscosityPureFluid *= Units_Mod.Convert_From_lbm_p_sec_ft("Pa-sec")

            Case Fluid.fluidtypeEnum.Ammonia, Fluid.fluidtypeEnum.Freon

                Dim dblDeltaP As Double = InputPressure
                Dim dbltDelta As Double = InputTemperature
                Dim ChemPakWarning As Integer

                DensityPureFluid = CSng(Chempak.AFTGetChempakPropertyPT(Chempak.ChemPakPropEnum.prPH, dblDeltaP, dbltDelta, Chempak.ChemPakPhaseEnum.LiquidPhase, ChemPakWarning, 0, False, 1))
                DensityPureFluid /= 0.06242796548856326
                ViscosityPureFluid = CSng(Chempak.AFTGetChempakPropertyPT(Chempak.ChemPakPropEnum.prVis, dblDeltaP, dbltDelta, Chempak.ChemPakPhaseEnum.LiquidPhase, ChemPakWarning, 0, False, 1))
                If ViscosityPureFluid = 0 Then ViscosityPureFluid = CSng(Chempak.AFTGetChempakPropertyPT(Chempak.ChemPakPropEnum.prVis, dblDeltaP, dbltDelta, Chempak.ChemPakPhaseEnum.LiquidPhase, ChemPakWarning, 1, False, 1))
                ViscosityPureFluid *= Units_Mod.Convert_From_lbm_p_sec_ft("Pa-sec")

            Case fluidtypeEnum.RefPropGas, fluidtypeEnum.RefPropLiquid

                Dim dblDeltaP As Double = InputPressure
                Dim dbltDelta As Double = InputTemperature

                DensityPureFluid = CSng(RefProp.GetProperty_FromPT(RefProp.DynamicPropertyEnum.Density, dblDeltaP, dbltDelta, RefPropComposition, SystemData.ChempakPhase, False, False, "") / 0.06242796548856326)
                ViscosityPureFluid = CSng(RefProp.GetProperty_FromPT(RefProp.DynamicPropertyEnum.Viscosity, dblDeltaP, dbltDelta, RefPropComposition, SystemData.ChempakPhase, False, False, "") * Units_Mod.Convert_From_lbm_p_sec_ft("Pa-sec"))

        End Select


            'The density of the solids depends on the solids selected, and their temperature.

            If CommonStrings.UnitsExist(TemperatureUnits) Then OutputTemp = Units_Mod.ConvertTemperature(dblTemp, TemperatureUnits, "deg. C") Else OutputTemp = dblTemp

            ' Solids density is read from the solid's own curve at the temperature converted to
            ' deg. C when TemperatureUnits exists, otherwise at the raw input, and is then put in
            ' kg/m3 like the fluid. It must precede the fractions, which all divide or multiply by
            ' it.
            DensitySolids = CSng(mvarFluidSolid.GetDensityValue(OutputTemp) * Units_Mod.Convert_To_lbm_ft3(mvarFluidSolid.DensityUnits) / 0.06242796548856326)

            ' A concentration type not listed here leaves SolidMassFraction and SolidVolFraction
            ' at their earlier values.
            Select Case SolidConcentrationType

                Case conctypeEnum.conctypeGramsPerLiter     'g per L is the same as GN for SV

                    ' With DensitySolids 2650 and DensityPureFluid 1000, 100 g/L gives CvConc
                    ' 0.03774, Vs 0.96226, Vf 962.26 and mass fraction 100/1062.26 = 0.0941. The
                    ' volume fraction equals CvConc because CvConc + Vs is 1.
                    CwConc = SolidConcentration
                    CvConc = CwConc / DensitySolids
                    Vs = 1 - CvConc
                    Vf = Vs * DensityPureFluid
                    SolidMassFraction = CwConc / (CwConc + Vf)
                    SolidVolFraction = CvConc / (CvConc + Vs)

                Case conctypeEnum.conctypeVolFraction

                    ' With 2650/1000 and a decimal of 0.2: CwConc 530, Vs 0.8, Vf 800, mass
                    ' fraction 530/1330 = 0.398, and volume fraction 0.2 as given.
                    CvConc = SolidConcentration * Units_Mod.Convert_To_Decimal(SolidConcentrationUnits)
                    CwConc = CvConc * DensitySolids
                    Vs = 1 - CvConc
                    Vf = Vs * DensityPureFluid
                    SolidMassFraction = CwConc / (CwConc + Vf)
                    SolidVolFraction = CvConc

                Case conctypeEnum.conctypeMassFraction

                    ' With 2650/1000 and a decimal of 0.4: CvConc 0.000151, Vf 0.6, Vs 0.0006, so
                    ' the volume fraction is 0.000151/0.000751 = 0.201.
                    CwConc = SolidConcentration * Units_Mod.Convert_To_Decimal(SolidConcentrationUnits)
                    CvConc = CwConc / DensitySolids
                    Vf = 1 - CwConc
                    Vs = Vf / DensityPureFluid
                    SolidMassFraction = CwConc
                    SolidVolFraction = CvConc / (CvConc + Vs)

                Case conctypeEnum.conctypeSolidsRatio

                    ' Since the mass fraction is r/(r+1), SolidConcentration acts here as solids
                    ' mass per fluid mass, and SolidConcentrationUnits is not applied. With a
                    ' ratio of 0.5 and 2650/1000: mass fraction 0.333, CvConc 0.000126, Vs
                    ' 0.000667, volume fraction 0.159.
                    SolidMassFraction = SolidConcentration / (SolidConcentration + 1)
                    Vf = 1 - SolidMassFraction
                    CvConc = SolidMassFraction / DensitySolids
                    Vs = Vf / DensityPureFluid
                    SolidVolFraction = CvConc / (CvConc + Vs)

            End Select

            ' Cleared first so that any value skipped by the Vt guards below ends at zero rather
            ' than at a figure from a previous call.
            Vt50 = 0
            Vt85 = 0
            Cd50 = 0
            Cd85 = 0
            w50 = 0
            w85 = 0

            ' Volume-weighted average, so it must follow the fraction step. For example, a 0.2
            ' volume fraction gives 1000 × 0.8 + 2650 × 0.2 = 1330 kg/m3.
            DensityMixture = (DensityPureFluid * (1 - SolidVolFraction)) + (DensitySolids * SolidVolFraction)
            ' Terminal velocities for the d50 and d85 sizes in meters. The drag and w values below
            ' use them only when they are positive, which also keeps Vt² out of a zero
            ' denominator.
            Vt50 = GetSolidTerminalVelocity(CSng(mvarFluidSolid.d50Meters))
            Vt85 = GetSolidTerminalVelocity(CSng(mvarFluidSolid.d85Meters))
            ' Rearranges the force balance at terminal velocity for the drag coefficient. A solid
            ' lighter than the fluid makes the density difference, and therefore Cd, negative.
            If Vt50 > 0 Then Cd50 = (4 * mvarFluidSolid.d50Meters * (DensitySolids - DensityPureFluid) * 9.81) / (3 * (Vt50 ^ 2) * DensityPureFluid)
            If Vt85 > 0 Then Cd85 = (4 * mvarFluidSolid.d85Meters * (DensitySolids - DensityPureFluid) * 9.81) / (3 * (Vt85 ^ 2) * DensityPureFluid)

            Dim w_ns As Single

            ' Only a positive density difference goes into the cube root. A negative base under ^
            ' with exponent 1/3 gives NaN, so zero and negative differences both take the fixed
            ' 2.7 instead.
            If (DensitySolids - DensityPureFluid) > 0 Then

                w_ns = CSng(2.7 * (((DensitySolids - DensityPureFluid) * 9.81 * ViscosityPureFluid) / (DensityPureFluid ^ 2)) ^ (1 / 3))

            Else

                w_ns = 2.7

            End If

            ' Each w is 0.9 × its terminal velocity plus w_ns. For example, Vt50 0.02 and w_ns
            ' 0.05 give 0.068. It stays 0 when the velocity is not positive.
            If Vt50 > 0 Then w50 = CSng(0.9 * Vt50 + w_ns)
            If Vt85 > 0 Then w85 = CSng(0.9 * Vt85 + w_ns)

            ' Yield stress is converted to Pascals only when Hanks friction is on and its units
            ' exist; otherwise it is 0.
            If ApplyHanksFriction And CommonStrings.UnitsExist(ApparentYieldStressUnits) Then
                ApparentYieldStress_Pa = CSng(Units_Mod.ConvertPressure(ApparentYieldStress, ApparentYieldStressUnits, "Pascals", -1))
            Else
                ApparentYieldStress_Pa = 0
            End If

            ' With apparent viscosity off, a model other than constant, or no units, the value
            ' falls back to ViscosityPureFluid, so this step must come after the FluidType block.
            If ApplyApparentViscosity And (ApparentViscosityModel = Fluid_Mod.WaspViscType.wvConstant) And CommonStrings.UnitsExist(ConstantApparentViscosityUnits) Then
                ApparentViscosity_Pa_s = CSng(ConstantApparentViscosity * Units_Mod.Convert_To_lbm_p_sec_ft(ConstantApparentViscosityUnits) * Units_Mod.Convert_From_lbm_p_sec_ft("Pa-sec"))
            Else
                ApparentViscosity_Pa_s = ViscosityPureFluid
            End If

#End Region

    End Sub

    ''' <summary>
    ''' UseOldJalbeliaProps selects the in-code correlation. Otherwise the external BayerViscosity_F
    ''' call computes the value. In the in-code path, a concentration correction multiplies the base
    ''' viscosity through Exp.
    ''' </summary>
    Private Function CalcBayerViscosity(ByRef TempDegC As Single) As Single

        'Purpose:  Calculates Bayer viscosity
        'Inputs:   Temperature (C), TCgpL, TAgpL, Al2O3,TOC, SO4, Cl
        'Returns:  viscosity (Pa-s)

        If EXE_Mode Then On Error Resume Next

        Dim ValueEq1 As Single 'bayer visc EQ26
        Dim TCcorr As Single
        Dim TK As Single
        Dim TR As Single
        Dim TYPE2 As Single
        Dim TVIS As Single 'bayer visc
        Dim IVALUE As Single 'bayer visc

        ' The old path evaluates a temperature-only base viscosity and multiplies it by Exp of a
        ' concentration term. TCcorr is BayerTA − BayerTC; for example, 250 and 200 give 50.
        If UseOldJalbeliaProps Then

            'From Fortran.  For old jalbelia.  5/29/2008

            TCcorr = BayerTA - BayerTC
            TK = CSng(TempDegC + 273.15)
            TR = CSng(TK / 647.3)
            ' Clamps TR to at most 0.9999 when above 1 and to at least 0.0001, keeping 1 − TR
            ' non-negative for its fractional power and TR positive for Math.Log and the negative
            ' exponent. For example, 25 °C gives TK 298.15 and TR 0.4606.
            If TR > 1 Then TR = 0.9999
            If TR < 0.0001 Then TR = 0.0001

            'Calculate conventional viscosity by Bayer Jalbelia EQ 26

            TVIS = -16.173
            TVIS = CSng(TVIS + 8.12 * ((1 - TR) ^ 0.68))
            TVIS = CSng(TVIS + 13.02 * (TR ^ 1.44))
            TVIS = CSng(TVIS + 0.0000714 / (TR ^ 10.07))
            TVIS = CSng(TVIS - 8.115 * Math.Log(TR))
            ' IVALUE depends on temperature alone, through TR.
            IVALUE = CSng(Math.Exp(TVIS))

            'Calculate correcting viscosity by Bayer Jalbelia EQ. 29

            ValueEq1 = CSng(0.596 * BayerTC / TK)     'TC = conc of Na2CO3 gpL
            ValueEq1 = CSng(ValueEq1 + 222.2 * BayerTC / (TK ^ 2))
            ValueEq1 = CSng(ValueEq1 + 2.832 * BayerA / TK)      'A = conc of Na2AlO3 gpL
            ValueEq1 = CSng(ValueEq1 - 320.6 * BayerA / (TK ^ 2))
            ValueEq1 = CSng(ValueEq1 + 1.507 * TCcorr / TK)
            ValueEq1 = CSng(ValueEq1 + 0.725 * BayerSO4 / TK)      'SO4 = conc of Na2SO4 gpL
            ValueEq1 = CSng(ValueEq1 + 0.373 * BayerCl / TK)      'Cl = conc of NaCl gpL
            ValueEq1 = CSng(ValueEq1 + 1850 * BayerTOC / (TK ^ 2))

            'Calculate chosen viscosity by Bayer Jalbelia EQ 27

            TYPE2 = CSng(Math.Exp(ValueEq1) * IVALUE)

            CalcBayerViscosity = TYPE2

        Else 'Use DLL

            ' Inputs are widened to Double for BayerViscosity_F, which hands its answer back
            ' through ResultValue and ResultUnits.
            Dim TempC As Double = TempDegC
            Dim TAgpL As Double = BayerTA
            Dim TCgpL As Double = BayerTC
            Dim Al2O3gpL As Double = BayerA
            Dim TOCgpL As Double = BayerTOC
            Dim Na2SO4gpL As Double = BayerSO4
            Dim NaClgpL As Double = BayerCl
            Dim DebugString As String

            ' Text is written to the debug file only when GeneralDebugFlag selects these
            ' properties. Appending to the unassigned DebugString starts from an empty string.
            If GeneralDebugFlag = gendebugEnum.gendebugJalbeliaProps Then
                DebugString &= vbNewLine & "*** Calling Viscosity DLL ***"
                DebugString &= vbNewLine & "  TempC     = " & CommonStrings.ToSTR(TempC)
                DebugString &= vbNewLine & "  TAgpL     = " & CommonStrings.ToSTR(TAgpL)
                DebugString &= vbNewLine & "  TCgpL     = " & CommonStrings.ToSTR(TCgpL)
                DebugString &= vbNewLine & "  Al2O3gpL  = " & CommonStrings.ToSTR(Al2O3gpL)
                DebugString &= vbNewLine & "  TOCgpL    = " & CommonStrings.ToSTR(TOCgpL)
                DebugString &= vbNewLine & "  Na2SO4gpL = " & CommonStrings.ToSTR(Na2SO4gpL)
                DebugString &= vbNewLine & "  NaClgpL   = " & CommonStrings.ToSTR(NaClgpL)
                CommonFiles.WriteDebugLineToFile(DebugString, 0, "Jalbelia Property Debug.txt", 7, 0, False)
            End If

            Dim ResultValue As Double
            ' Starts as 20 spaces and is read back only for the debug line.
            Dim ResultUnits As String = "".PadLeft(20)

            BayerViscosity_F(TempC, TAgpL, TCgpL, Al2O3gpL, TOCgpL, Na2SO4gpL, NaClgpL, ResultValue, ResultUnits)

            If GeneralDebugFlag = gendebugEnum.gendebugJalbeliaProps Then
                DebugString = "Returned"
                DebugString &= vbNewLine & "  Viscosity = " & CommonStrings.ToSTR(ResultValue) & " " & ResultUnits
                CommonFiles.WriteDebugLineToFile(DebugString, 0, "Jalbelia Property Debug.txt", 7, 0, False)
            End If
            ' The Double result is turned into text and parsed with CSingle to give the Single
            ' return value.
            CalcBayerViscosity = CommonNumbers.CSingle(CommonStrings.ToSTR(ResultValue), False, False)

        End If

    End Function

    Private Function CalcBayerThermalConductivity(ByRef TempDegC As Single) As Single

        'Purpose:  Calculates Thermal Conductivity for Bayer liquor in units of J/s-m-C
        'Inputs:   Temperature (C), TCgpL, TAgpL, Al2O3,TOC, SO4, Cl
        'Returns:  Thermal conductivity (J/s-m-C)

        If EXE_Mode Then On Error Resume Next

        Dim TCorr As Single
        Dim TK As Single
        Dim TR As Single
        Dim Value3C As Single
        Dim Value4C As Single
        Dim ValueEq2 As Single
        Dim Density_25C As Single

        If UseOldJalbeliaProps Then

            'From Fortran.  For old jalbelia.  5/29/2008

            'This function has been highly modified and documented from the original fortran program

            Density_25C = CSng(0.60320187)

            ' Same reduced-temperature setup and clamp as the viscosity correlation; TCorr is
            ' BayerTA − BayerTC.
            TCorr = BayerTA - BayerTC
            TK = CSng(TempDegC + 273.15)
            TR = CSng(TK / 647.3)     'Reduced temperature (Tr = T/Tc). 647.3 = critical temperature of pure water
            If TR > 1 Then TR = 0.9999
            If TR < 0.0001 Then TR = 0.0001

            ' Value4C depends on temperature alone. The clamp keeps 1 − TR positive for TR up to
            ' 0.9999, so the negative power of 1 − TR stays finite.
            Value4C = -2.092
            Value4C = CSng(Value4C - 1.864 * (TR ^ 1.7))
            Value4C = CSng(Value4C + 4.41 * (TR ^ 0.4))
            Value4C = CSng(Value4C - 0.027 / ((1 - TR) ^ 0.3))

            ValueEq2 = Value4C                      'Value4C = (TKcorrect / RhoCorrect) * DensityCL * 1000 in BAIER's Eq 1

            ' Each concentration is scaled by its own divisor and weight, and the terms are summed
            ' into one correction.
            Value3C = CSng(-0.01 * BayerA / 51.0)
            Value3C = CSng(Value3C + 0.020934 * (BayerTC / 53 - BayerA / 51))
            Value3C = CSng(Value3C - 0.00756 * TCorr / 106.0)
            Value3C = CSng(Value3C - 0.02 * BayerTOC / 68.0)
            Value3C = CSng(Value3C + 0.001163 * BayerSO4 / 142.0)
            Value3C = CSng(Value3C - 0.005466 * BayerCl / 58.4)

            ' Equivalent to Value4C × (1 + Value3C / Density_25C). With all concentrations zero,
            ' Value3C is 0 and the result is Value4C alone.
            ValueEq2 = ValueEq2 + Value4C / Density_25C * Value3C

            CalcBayerThermalConductivity = ValueEq2

        Else 'Use DLL

            Dim TempC As Double = TempDegC
            Dim TAgpL As Double = BayerTA
            Dim TCgpL As Double = BayerTC
            Dim Al2O3gpL As Double = BayerA
            Dim TOCgpL As Double = BayerTOC
            Dim Na2SO4gpL As Double = BayerSO4
            Dim NaClgpL As Double = BayerCl
            Dim ResultValue As Double
            Dim ResultUnits As String = "".PadLeft(20)
            Dim DebugString As String

            If GeneralDebugFlag = gendebugEnum.gendebugJalbeliaProps Then
                DebugString &= vbNewLine & "*** Calling Thermal Conductivity DLL ***"
                DebugString &= vbNewLine & "  TempC     = " & CommonStrings.ToSTR(TempC)
                DebugString &= vbNewLine & "  TAgpL     = " & CommonStrings.ToSTR(TAgpL)
                DebugString &= vbNewLine & "  TCgpL     = " & CommonStrings.ToSTR(TCgpL)
                DebugString &= vbNewLine & "  Al2O3gpL  = " & CommonStrings.ToSTR(Al2O3gpL)
                DebugString &= vbNewLine & "  TOCgpL    = " & CommonStrings.ToSTR(TOCgpL)
                DebugString &= vbNewLine & "  Na2SO4gpL = " & CommonStrings.ToSTR(Na2SO4gpL)
                DebugString &= vbNewLine & "  NaClgpL   = " & CommonStrings.ToSTR(NaClgpL)
                CommonFiles.WriteDebugLineToFile(DebugString, 0, "Jalbelia Property Debug.txt", 7, 0, False)
            End If

            ' Same call pattern as the viscosity routine, with BayerThermCond_F returning through
            ' ResultValue and ResultUnits.
            BayerThermCond_F(TempC, TAgpL, TCgpL, Al2O3gpL, TOCgpL, Na2SO4gpL, NaClgpL, ResultValue, ResultUnits)

            If GeneralDebugFlag = gendebugEnum.gendebugJalbeliaProps Then
                DebugString = "Returned"
                DebugString &= vbNewLine & "  Conductivity = " & CommonStrings.ToSTR(ResultValue) & " " & ResultUnits
                CommonFiles.WriteDebugLineToFile(DebugString, 0, "Jalbelia Property Debug.txt", 7, 0, False)
            End If
            CalcBayerThermalConductivity = CommonNumbers.CSingle(CommonStrings.ToSTR(ResultValue), False, False)

        End If

    End Function

    Private Function CalcBayerSpecificHeat(ByRef TempDegC As Single) As Single

        'Purpose:  Calculates heat capacity Cp
        'Inputs:   Temperature (C), TCgpL, TAgpL, Al2O3,TOC, SO4, Cl
        'Returns:  heat capacity (J/g-C)

        If EXE_Mode Then On Error Resume Next

        Dim TCcorr As Single 'bayer vis
        Dim TK As Single 'bayer vis
        Dim TR As Single
        Dim Value1C As Single
        Dim Value2C As Single
        Dim ValueEq3 As Single

        If UseOldJalbeliaProps Then

            'From Fortran.  For old jalbelia.  5/29/2008

            TCcorr = BayerTA - BayerTC
            TK = CSng(TempDegC + 273.15)

            Dim Tc As Single = 647.3
            TR = CSng(TK / Tc)     'Reduced temperature (Tr = T/Tc). 647.3 = critical temperature of pure water
            If TR > 1 Then TR = 0.9999
            If TR < 0.0001 Then TR = 0.0001

            ' Value1C sums four temperature-only terms, each divided by Tc. The TR clamp keeps
            ' TR^-0.15 and (1 − TR)^-1.19 finite for TR up to 0.9999.
            Value1C = CSng(2323.73 / Tc * (TR ^ -0.15000000000000002))
            Value1C = CSng(Value1C + 1360.5 / Tc * (TR ^ 4))
            Value1C = CSng(Value1C + 1762.0 / Tc * (TR ^ 19))
            Value1C = CSng(Value1C + 19.361 / Tc * ((1 - TR) ^ -1.19))

            ValueEq3 = Value1C            'Value1C = (RhoCl * TKcorrect) / 1000C  ie the whole equation

            ' Value2C is quadratic in BayerTC and BayerA, with cross terms, and linear in Cl, SO4
            ' and TOC. It is added to, not multiplied with, Value1C, so zero concentrations leave
            ' Value1C as the result.
            Value2C = CSng(0.000002971 * BayerTC ^ 2)
            Value2C = CSng(Value2C - 0.002826 * BayerTC)
            Value2C = CSng(Value2C - 0.001209 * BayerA)
            Value2C = CSng(Value2C - 0.00001961 * BayerA ^ 2)
            Value2C = CSng(Value2C + 0.00001296 * BayerA * BayerTC)
            Value2C = CSng(Value2C - 0.002777 * TCcorr)
            Value2C = CSng(Value2C + 0.00001415 * TCcorr * BayerA)
            Value2C = CSng(Value2C - 0.004928 * BayerCl)
            Value2C = CSng(Value2C - 0.002141 * BayerSO4)
            Value2C = CSng(Value2C - 0.003536 * BayerTOC)

            ValueEq3 = CSng(ValueEq3 + Value2C)

            CalcBayerSpecificHeat = ValueEq3 'SH = Cp solut, J per gram per C

        Else 'Use DLL

            Dim TempC As Double = TempDegC
            Dim TAgpL As Double = BayerTA
            Dim TCgpL As Double = BayerTC
            Dim Al2O3gpL As Double = BayerA
            Dim TOCgpL As Double = BayerTOC
            Dim Na2SO4gpL As Double = BayerSO4
            Dim NaClgpL As Double = BayerCl
            Dim DebugString As String

            If GeneralDebugFlag = gendebugEnum.gendebugJalbeliaProps Then
                DebugString &= vbNewLine & "*** Calling Specific Heat DLL ***"
                DebugString &= vbNewLine & "  TempC     = " & CommonStrings.ToSTR(TempC)
                DebugString &= vbNewLine & "  TAgpL     = " & CommonStrings.ToSTR(TAgpL)
                DebugString &= vbNewLine & "  TCgpL     = " & CommonStrings.ToSTR(TCgpL)
                DebugString &= vbNewLine & "  Al2O3gpL  = " & CommonStrings.ToSTR(Al2O3gpL)
                DebugString &= vbNewLine & "  TOCgpL    = " & CommonStrings.ToSTR(TOCgpL)
                DebugString &= vbNewLine & "  Na2SO4gpL = " & CommonStrings.ToSTR(Na2SO4gpL)
                DebugString &= vbNewLine & "  NaClgpL   = " & CommonStrings.ToSTR(NaClgpL)
                CommonFiles.WriteDebugLineToFile(DebugString, 0, "Jalbelia Property Debug.txt", 7, 0, False)
            End If

            Dim ResultValue As Double
            Dim ResultUnits As String = "".PadLeft(20)

            ' Same call pattern as the other two routines, with BayerSpecHeat_F filling
            ' ResultValue and ResultUnits.
            BayerSpecHeat_F(TempC, TAgpL, TCgpL, Al2O3gpL, TOCgpL, Na2SO4gpL, NaClgpL, ResultValue, ResultUnits)

            If GeneralDebugFlag = gendebugEnum.gendebugJalbeliaProps Then
                DebugString = "Returned"
                DebugString &= vbNewLine & "  Specific Heat = " & CommonStrings.ToSTR(ResultValue) & " " & ResultUnits
                CommonFiles.WriteDebugLineToFile(DebugString, 0, "Jalbelia Property Debug.txt", 7, 0, False)
            End If
            CalcBayerSpecificHeat = CommonNumbers.CSingle(CommonStrings.ToSTR(ResultValue), False, False)

        End If

    End Function

#Region " Nozzle-Specific Items "

    ''' <summary>
    ''' Scale diameter in NSLScaleIDUnits, with its feet equivalent cached in mvarNSLScaleIDFeet.
    ''' </summary>
    Friend Property NSLScaleID() As Single
        Get
            Return mvarNSLScaleID
        End Get
        Set(ByVal Value As Single)
            If EXE_Mode Then On Error Resume Next
            ' Setting the same value returns early, so the feet value is not recomputed.
            If mvarNSLScaleID = Value Then Exit Property
            ' Zero and negative inputs are stored as 0, and the recompute below then resets the
            ' units to "None".
            If Value > 0 Then mvarNSLScaleID = Value Else mvarNSLScaleID = 0
            NSLScaleIDChange()
        End Set
    End Property

    Friend Property NSLScaleIDUnits() As String
        Get
            Return mvarNSLScaleIDUnits
        End Get
        Set(ByVal Value As String)
            If EXE_Mode Then On Error Resume Next
            If mvarNSLScaleIDUnits <> Value Then mvarNSLScaleIDUnits = Value
            ' Units that do not exist are stored without recomputing feet. Valid units set while
            ' the diameter is 0 are replaced by "None", so a positive diameter must be set before
            ' its units.
            If CommonStrings.UnitsExist(mvarNSLScaleIDUnits) Then NSLScaleIDChange()
        End Set
    End Property

    Friend ReadOnly Property NSLScaleIDFeet() As Single
        Get
            Return mvarNSLScaleIDFeet
        End Get
    End Property
    Private Sub NSLScaleIDChange()
        ' Feet = Convert_To_Feet factor × diameter, only when units exist and the diameter is
        ' positive. Otherwise the units become "None" and feet 0.
        If CommonStrings.UnitsExist(mvarNSLScaleIDUnits) And mvarNSLScaleID > 0 Then
            mvarNSLScaleIDFeet = CSng(Units_Mod.Convert_To_Feet(mvarNSLScaleIDUnits) * mvarNSLScaleID)
        Else
            mvarNSLScaleIDUnits = "None"
            mvarNSLScaleIDFeet = 0
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Routes to the constant array for PropertyType; CurveIndex is used only by the density-table
    ''' and enthalpy arrays. Enthalpy indexes outside 0 to NumEnthalpyCurveFitConstants − 1 read as
    ''' 0 and are ignored on set, as is any unmatched PropertyType.
    ''' </summary>
    Friend Property CurveFitConstant(ByVal PropertyType As GlobalDeclarations.fluidPropertyTypeEnum, ByVal index As Integer, Optional ByVal CurveIndex As Integer = 1) As Single
        Get
            Select Case PropertyType
                Case fluidPropertyTypeEnum.fluidPropertyBulkModulus : Return BulkModulusConstant(index)
                Case fluidPropertyTypeEnum.fluidPropertyConductivity : Return ThermalConductivityConstant(index)
                Case fluidPropertyTypeEnum.fluidPropertyDensity : Return DensityConstant(index)
                Case fluidPropertyTypeEnum.fluidPropertyDensityTable : Return DensityTableConstant(CurveIndex, index)
                Case fluidPropertyTypeEnum.fluidPropertyEnthalpy : If index >= 0 And index < NumEnthalpyCurveFitConstants Then Return EnthalpyConstant(CurveIndex, index)
                Case fluidPropertyTypeEnum.fluidPropertyRigidityCoef : Return RigidityCoefConstant(index)
                Case fluidPropertyTypeEnum.fluidPropertySpecificHeat : Return SpecificHeatConstant(index)
                Case fluidPropertyTypeEnum.fluidPropertyVaporPressure : Return VaporPressureConstant(index)
                Case fluidPropertyTypeEnum.fluidPropertyViscosity : Return ViscosityConstant(index)
                Case fluidPropertyTypeEnum.fluidPropertyYieldStress : Return YieldStressConstant(index)
            End Select
        End Get
        Set(ByVal value As Single)
            Select Case PropertyType
                Case fluidPropertyTypeEnum.fluidPropertyBulkModulus : BulkModulusConstant(index) = value
                Case fluidPropertyTypeEnum.fluidPropertyConductivity : ThermalConductivityConstant(index) = value
                Case fluidPropertyTypeEnum.fluidPropertyDensity : DensityConstant(index) = value
                Case fluidPropertyTypeEnum.fluidPropertyDensityTable : DensityTableConstant(CurveIndex, index) = value
                Case fluidPropertyTypeEnum.fluidPropertyEnthalpy : If index >= 0 And index < NumEnthalpyCurveFitConstants Then EnthalpyConstant(CurveIndex, index) = value
                Case fluidPropertyTypeEnum.fluidPropertyRigidityCoef : RigidityCoefConstant(index) = value
                Case fluidPropertyTypeEnum.fluidPropertySpecificHeat : SpecificHeatConstant(index) = value
                Case fluidPropertyTypeEnum.fluidPropertyVaporPressure : VaporPressureConstant(index) = value
                Case fluidPropertyTypeEnum.fluidPropertyViscosity : ViscosityConstant(index) = value
                Case fluidPropertyTypeEnum.fluidPropertyYieldStress : YieldStressConstant(index) = value
            End Select
        End Set
    End Property

#End Region

End Class
