' Supplies the solver's fluid property and friction calculations for pipes and tanks, and most of
' the code handles settling slurries. The tank routine visits every tank and takes a pressure and
' temperature from the tank's first connected pipe or from ambient conditions. In settling mode it
' then refreshes the solid fractions, and it evaluates a density through the property routine that
' matches the fluid type. The viscosity and Bingham routines turn non-Newtonian Reynolds numbers
' back into an apparent viscosity or into a friction factor. The slurry routine builds a
' clear-fluid friction factor, deposition velocities and a solids gradient, stores them as
' SLROutput values on the pipe, and returns an equivalent Darcy factor for the whole pipe.
Option Strict Off
Option Explicit On

Imports System.Math
Partial Module Solver3


#Region "Tank Updates"

    ''' <summary>
    ''' Recomputes each tank's density, and does nothing unless VariableProperties is at least 2. A
    ''' new density is taken only when heat transfer is modeled, DemoType is not 2, and either the
    ''' tank balances energy or the caller passes IgnoreBalanceEnergy. In settling mode, solid
    ''' fractions are refreshed for every tank even when no new density is taken.
    ''' </summary>
    Friend Sub UpdateTankDensities(Optional ByRef JctIndex As Integer = 0 _
                                   , Optional ByVal IgnoreBalanceEnergy As Boolean = False)

        'Tank density for a break tank is zero (or it could have fluid type of gas).
        If ComponentData.SystemData.VariableProperties < 2 Then Exit Sub
        ' Computed once per tank from global flags, so it has the same value for all tanks in one
        ' call.
        Dim AllowDensity As Boolean

        Dim TIndex As Integer
        Dim Jct As Integer
        Dim tmpTemperature As Single
        Dim PipeTemperature As Single
        ' Set only for fluid types 2 to 4 and 6 to 7, which are the same types whose density
        ' branches read it; the branches for fluid types 1 and 5 use PipeTemperature instead.
        Dim Temperature As Double
        ' Holds either the pipe-end and surface pressure pair or the ambient pressure at the tank
        ' elevation, depending on fluid type. In non-settling mode, fluid types other than 2 to 4
        ' and 6 to 7 leave it unset, but those types never read it.
        Dim TmpPressure As Double
        ' Never assigned in this routine, so it holds the Integer default of 0 when passed to the
        ' Chempak call.
        Dim L0 As Integer
        Dim PipeIndex As Integer
        Dim PipeEndpoint As Integer

        ' Tanks are stored 1-based, so the loop runs from 1 to this count; a count of zero skips
        ' the loop.
        Dim NumTanks As Integer = ComponentData.NumberOfComponentTypes(2)
        For TIndex = 1 To NumTanks

            With JctTank(TIndex).JTank
                Jct = .ParentJctIndex
                tmpTemperature = .TemperatureSolver

                ' Adjusts the solver temperature with the fluid's Temp_Prop setting before any
                ' property lookup. The adjusted value drives the solid fractions and every density
                ' branch.
                PipeTemperature = SolveMod.GetTemperatureForProperty(tmpTemperature, Temp_Prop(JctObj(Jct).FluidIndex))

                ' Only the first pipe attached to the tank's junction supplies pressure.
                ' FindPipeEndpoint reports which end of that pipe touches the junction, so the
                ' stagnation pressure is read at the correct end.
                PipeIndex = JctObj(Jct).PipeIndex(1)
                PipeEndpoint = FindPipeEndpoint(PipeIndex, Jct)

                Select Case ComponentData.SystemData.ProjectFluid(JctObj(Jct).FluidIndex).FluidType
                    Case 2 To 4, 6 To 7
                        'fluid is specified - cavitation ok

                        'Need tank density and surface average pressure to find motive energy of pipe input
                        Temperature = PipeTemperature
                        ' Avg_D combines the stagnation pressure at that pipe end with the tank
                        ' surface pressure. The result is the pressure used for the Chempak, steam
                        ' and RefProp densities below.
                        TmpPressure = Avg_D(PipeObj(PipeIndex).OutputPressureStag(PipeEndpoint), .SurfacePressureSolver)
                        If Workspace_Mod.SlurryMode = slurrymodeEnum.slurrymodeSettling Then
                            ' Solid fractions must be refreshed before the density lookup because
                            ' they depend on the same pressure and temperature. The pressure is
                            ' narrowed to Single here.
                            ComponentData.SystemData.ProjectFluid(JctObj(Jct).FluidIndex).SetSolidFractions(CSng(TmpPressure), PipeTemperature)
                        End If
                    Case Else
                        'non cavitation fluid types
                        If Workspace_Mod.SlurryMode = slurrymodeEnum.slurrymodeSettling Then
                            ' Fluid types without a pressure-dependent property path use ambient
                            ' pressure at the tank's first elevation entry. This only matters in
                            ' settling mode, where it feeds the solid fraction update.
                            TmpPressure = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctTank(TIndex).JctElevation(1), 0)
                            ComponentData.SystemData.ProjectFluid(JctObj(Jct).FluidIndex).SetSolidFractions(TmpPressure, PipeTemperature)
                        End If

                End Select

                '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                'Determine the required parameters to call DensityLiquid
                'or Chempak routine
                '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                AllowDensity = (Not (DemoType = 2)) And IsHeatTransferModeled()

                ' Both operands of And are always evaluated. The density block also runs for tanks
                ' with BalanceEnergy off when IgnoreBalanceEnergy is passed as True.
                If (AllowDensity) And (IgnoreBalanceEnergy Or .BalanceEnergy) Then
                    Dim tmpDens As Single
                    ' A ConstantDensity of 0 selects the property-routine density; any other value
                    ' uses the single system density, converted to lbm/ft3.
                    If ComponentData.SystemData.ConstantDensity = 0 Then
                        Select Case ComponentData.SystemData.ProjectFluid(JctObj(Jct).FluidIndex).FluidType
                            Case 1, 5
                                'tank density is used in the momentum equation,
                                'which requires a restricted density range.
                                With ComponentData.SystemData.ProjectFluid(JctObj(Jct).FluidIndex)
                                    ' The True argument asks the fluid object for its density at
                                    ' PipeTemperature alone. The result is in the fluid's own
                                    ' units, which is why the conversion factor follows.
                                    tmpDens = .GetDensityValue(PipeTemperature, True)
                                    'NOTE: Fluid_cls.GetDensityValue() now returns density in fluid's units.
                                    'We need units mult convert factor here: lbm/ft3 passed from project to solver.
                                    tmpDens = tmpDens * Convert_To_lbm_ft3(.DensityUnits)
                                End With 'clsF
                                .TankDensity = tmpDens


                            ' Gas-type fluids are evaluated by pressure and temperature through
                            ' Chempak; the last argument selects the property requested.
                            Case 2, 3
                                'chempak accepts monatomic perfect gas fluid type.
                                .TankDensity = Chempak.AFTGetChempakPropertyPT(2, TmpPressure, Temperature, 0, L0, 0, True, 1)

                            ' Steam density comes from pressure and temperature. The fluid index
                            ' is passed so the steam routine can use that fluid's settings.
                            Case 4
                                'steam accepts only FORTRAN calculations.
                                .TankDensity = SteamCalcProp(Fluid_Mod.stmcalcPropEnum.stmcalcPressure, Fluid_Mod.stmcalcPropEnum.stmcalcTemperature, Fluid_Mod.stmcalcPropEnum.stmcalcDensity, TmpPressure, Temperature, -1, True, JctObj(Jct).FluidIndex)
                            Case 6, 7
                                ' RefProp fluids use the project composition and the system-wide
                                ' phase selection, with pressure and temperature as inputs.
                                .TankDensity = RefProp.GetProperty_FromPT(RefProp.DynamicPropertyEnum.Density _
                                                                          , TmpPressure _
                                                                          , Temperature _
                                                                          , ComponentData.SystemData.ProjectFluid(JctObj(Jct).FluidIndex).RefPropComposition _
                                                                          , ComponentData.SystemData.ChempakPhase _
                                                                          , False _
                                                                          , False _
                                                                          , "")
                        End Select

                    Else
                        ' Each tank gets the same density when constant density is selected, so
                        ' the tank loop yields identical values.
                        .TankDensity = ComponentData.SystemData.Density * Convert_To_lbm_ft3(ComponentData.SystemData.DensityUnits)
                    End If

                    ' If a property call failed or produced no positive value, or the fluid type
                    ' matched no branch and the previous value was not positive, density falls
                    ' back to 100. This keeps later tank calculations away from zero or negative
                    ' density.
                    If .TankDensity <= 0.0# Then .TankDensity = 100
                    ' Refreshes the tank's pipe depth data after the density has changed; this
                    ' only happens when a density was computed in this pass.
                    .UpdatePipeDepthData(False)
                End If

            End With 'JctTank(TIndex).JTank
        Next TIndex

    End Sub

#End Region

    ''' <summary>
    ''' Returns an apparent viscosity for the pipe. With VariableProperties 0 the system-wide adh
    ''' code selects the model, with 1 the pipe's own code does, and with 2 or 3 the pipe's mu is
    ''' used directly. Any other VariableProperties value leaves the result at the Double default of
    ''' 0.
    ''' </summary>
    Friend Function PipeViscosity(ByRef PipeIndex As Integer) As Double
        Select Case ComponentData.SystemData.VariableProperties
            Case 2, 3
                ' Variable-property modes already keep mu current on each pipe, so it is returned
                ' as is.
                PipeViscosity = PipeObj(PipeIndex).mu
            Case 0
                Select Case ComponentData.SystemData.ViscosityData.adh
                    Case 0 To 2, 5, 7, 9 To 10
                        PipeViscosity = PipeObj(PipeIndex).mu
                    Case 3
                        Dim tmp As Single
                        With PipeObj(PipeIndex)
                            ' For power-law code 3 the Reynolds number is inverted through Re =
                            ' flow·D/(A·μ). For example, flow 10, D 0.5 and A 0.196 with Re 2000
                            ' give μ = 10·0.5/(0.196·2000) ≈ 0.0128.
                            tmp = RePowerLaw(PipeIndex, -1, False)
                            ' A zero Reynolds number, such as at zero flow, would divide by zero,
                            ' so the stored mu is returned instead.
                            If tmp = 0.0# Then
                                PipeViscosity = PipeObj(PipeIndex).mu
                            Else
                                PipeViscosity = Abs(.OutputFlowPipe * .IDFeet(diaChangeEnum.diaSolverReduced) / (.Area(diaChangeEnum.diaSolverReduced) * tmp))
                            End If
                        End With 'PipeObj(PipeIndex)
                    Case 4
                        Dim tmp As Single
                        With PipeObj(PipeIndex)
                            ' Bingham plastic code 4 follows the same inversion using the Bingham
                            ' Reynolds number.
                            tmp = ReBinghamPlastic(PipeIndex, -1)
                            If tmp = 0.0# Then
                                PipeViscosity = PipeObj(PipeIndex).mu
                            Else
                                PipeViscosity = Abs(.OutputFlowPipe * .IDFeet(diaChangeEnum.diaSolverReduced) / (.Area(diaChangeEnum.diaSolverReduced) * tmp))
                            End If
                        End With 'PipeObj(PipeIndex)
                    Case 6
                        With PipeObj(PipeIndex)
                            PipeViscosity = PipeObj(PipeIndex).mu
                        End With 'PipeObj(PipeIndex)
                    Case 8
                        Dim tmp As Single
                        With PipeObj(PipeIndex)
                            ' Code 8 uses the same power-law inversion as code 3, but passes True
                            ' to RePowerLaw instead of False.
                            tmp = RePowerLaw(PipeIndex, -1, True)
                            If tmp = 0.0# Then
                                PipeViscosity = PipeObj(PipeIndex).mu
                            Else
                                PipeViscosity = Abs(.OutputFlowPipe * .IDFeet(diaChangeEnum.diaSolverReduced) / (.Area(diaChangeEnum.diaSolverReduced) * tmp))
                            End If
                        End With 'PipeObj(PipeIndex)
                    Case Else
                        ' An unrecognized viscosity code is logged and the function returns 0.
                        WriteLog()
                End Select
            Case 1
                ' Per-pipe codes follow the system-wide branch, except that code 6 is grouped with
                ' the codes that return mu directly; the result is the same.
                Select Case PipeObj(PipeIndex).ViscosityData.adh
                    Case 0 To 2, 5 To 7, 9 To 10
                        PipeViscosity = PipeObj(PipeIndex).mu
                    Case 3
                        Dim tmp As Single
                        With PipeObj(PipeIndex)
                            tmp = RePowerLaw(PipeIndex, -1, False)
                            If tmp = 0.0# Then
                                PipeViscosity = PipeObj(PipeIndex).mu
                            Else
                                PipeViscosity = Abs(.OutputFlowPipe * .IDFeet(diaChangeEnum.diaSolverReduced) / (.Area(diaChangeEnum.diaSolverReduced) * tmp))
                            End If
                        End With 'PipeObj(PipeIndex)
                    Case 4
                        Dim tmp As Single
                        With PipeObj(PipeIndex)
                            tmp = ReBinghamPlastic(PipeIndex, -1)
                            If tmp = 0.0# Then
                                PipeViscosity = PipeObj(PipeIndex).mu
                            Else
                                PipeViscosity = Abs(.OutputFlowPipe * .IDFeet(diaChangeEnum.diaSolverReduced) / (.Area(diaChangeEnum.diaSolverReduced) * tmp))
                            End If
                        End With 'PipeObj(PipeIndex)
                    Case 8
                        Dim tmp As Single
                        With PipeObj(PipeIndex)
                            tmp = RePowerLaw(PipeIndex, -1, True)
                            If tmp = 0.0# Then
                                PipeViscosity = PipeObj(PipeIndex).mu
                            Else
                                PipeViscosity = Abs(.OutputFlowPipe * .IDFeet(diaChangeEnum.diaSolverReduced) / (.Area(diaChangeEnum.diaSolverReduced) * tmp))
                            End If
                        End With 'PipeObj(PipeIndex)
                    Case Else
                        ' As in the system-wide branch, an unknown per-pipe code is logged and
                        ' returns 0.
                        WriteLog()
                End Select
        End Select
    End Function

    ''' <summary>
    ''' Reports whether any pump holds a fixed flow or is controlling. The loop checks every pump
    ''' without stopping early, and returns False when there are no pumps.
    ''' </summary>
    Friend Function ControlledPumpsExist() As Boolean

        Dim PumpIndex As Integer
        ControlledPumpsExist = False
        Dim NumPumps = ComponentData.NumberOfComponentTypes(17)
        For PumpIndex = 1 To NumPumps
            With JctPump(PumpIndex).JPump
                If .IsFixedFlowPump Then
                    ControlledPumpsExist = True
                ElseIf .IsPumpControlling Then
                    ControlledPumpsExist = True
                End If
            End With 'JctPump(PumpIndex).JPump
        Next PumpIndex

    End Function

    ''' <summary>
    ''' Returns the Bingham plastic friction factor for a given mass flow. The pipe density is used
    ''' when it is positive; otherwise the system density is converted to lbm/ft3.
    ''' </summary>
    Friend Function fBinghamPlastic(ByRef PipeIndex As Integer, ByRef mdot As Double) As Single
        Dim rhoCents As Single
        Dim VelocitySolver As Single
        Dim NRe_BinghamPlastic As Double
        Dim HNumber As Double

        With PipeObj(PipeIndex)
            If .rho > 0.0# Then
                rhoCents = .rho
            Else
                rhoCents = ComponentData.SystemData.Density * Convert_To_lbm_ft3(ComponentData.SystemData.DensityUnits)
            End If

            ' Velocity uses the magnitude of the flow, so reverse flow gives the same friction
            ' factor as forward flow.
            VelocitySolver = Abs(mdot) / (rhoCents * .Area(diaChangeEnum.diaSolverReduced))

            If VelocitySolver > 0 Then
                ' The Reynolds and Hedstrom numbers together select the friction factor in
                ' fBinghamPlasticCalc.
                NRe_BinghamPlastic = ReBinghamPlastic(PipeIndex, Abs(mdot))
                HNumber = HedstromNumber(PipeIndex)
                fBinghamPlastic = fBinghamPlasticCalc(NRe_BinghamPlastic, HNumber)
            Else
                ' At zero velocity the Reynolds number would be zero, so a fixed factor of 1 is
                ' returned instead.
                fBinghamPlastic = 1.0# 'ok for down the hatch.
            End If
        End With 'PipeObj(PipeIndex)

    End Function

    ''' <summary>
    ''' Returns an equivalent Darcy friction factor for a settling slurry in the pipe. It first
    ''' finds the clear-fluid factor and the deposition velocities, then the solids gradient, which
    ''' is weighted by segment angle. It writes all intermediate SLROutput values to the pipe and
    ''' then converts the total gradient back into a Darcy factor in feet-based units.
    ''' </summary>
    Friend Function fWilsonAddieClift(ByVal PipeIndex As Integer, ByVal mdot As Double) As Single
        ''Compute f (Darcy friction factor) for water pipe flow including sediment.
        ''Call f_factor() if there is no slurry fluid in PipeIndex.
        If EXE_Mode Then
            ' In EXE_Mode a failing statement, such as a log of a non-positive value, is skipped
            ' and execution continues with whatever values are already held.
            On Error Resume Next
        End If

        If Workspace_Mod.SlurryMode() = slurrymodeEnum.slurrymodeNone Then
            ' Without slurry mode, or without solids in the pipe's fluid, the ordinary friction
            ' factor is used and no slurry outputs are touched.
            Return f_factor(PipeIndex, mdot, -1, True, -1, True, -1)
        Else
            If ComponentData.SystemData.ProjectFluid(PipeObj(PipeIndex).FluidIndex).SolidVolFraction <= 0.0# Then
                Return f_factor(PipeIndex, mdot, -1, True, -1, True, -1)
            End If
        End If

        Dim fNaught As Single 'Darcy friction without sediment.
        Dim Vp As Single
        Dim fp As Single
        Dim Re_p As Single
        Dim mc As Single
        Dim jc As Single
        Dim is1 As Single
        Dim VsAst As Single
        Dim VsAst_NaughtSed As Single
        Dim eeA As Single
        Dim eeB As Single
        Dim fC1 As Single
        Dim VsAstNomo As Single
        Dim Vs As Single
        Dim es As Single
        Dim iai As Single
        Dim mynp As Pipe_Cls

        Dim deltaDSlurry As Single
        Dim BetaAngleCos As Single
        Dim pgHydraulic As Single
        Dim pgStaticDelta As Single

        ' At practically zero flow the slurry outputs are reset to their no-flow values and a
        ' factor of 1 is returned. This avoids dividing by the velocity later.
        If Abs(mdot) < 1.0E-13 Then
            With PipeObj(PipeIndex)
                .SLROutput_Vsm50 = 0.0#
                .SLROutput_Vsm85 = 0.0#
                .SLROutput_V50 = 0.0#
                .SLROutput_fw = 1.0#
                .SLROutput_if = 0.0#
                .SLROutput_im = 0.0#
                .SLROutput_jm = 0.0#
                .SLROutput_imif_SmSf = 0.0#
                .SLROutput_Rew = 0.0#
                .SLROutput_BetaAngle = GetSpecialOutputFlags(3, False)
                .SLROutput_V1 = GetSpecialOutputFlags(3, False)
                .SLROutput_V2 = GetSpecialOutputFlags(3, False)
            End With 'PipeObj(PipeIndex) 
            Return 1.0#
        End If
        mynp = PipeObj(PipeIndex)

        With mynp
            If .IDMeters = 0 Then
                ' Nothing has been assigned to the function result yet, so a zero diameter returns
                ' 0.
                Return fWilsonAddieClift
            End If
            ' Mixture velocity in ft/s, converted to m/s. For example, 62.4 lbm/s at 62.4 lbm/ft3
            ' through 0.5 ft² gives 2 ft/s, or 0.6096 m/s.
            Vp = Abs(mdot) / (.rho * .Area(diaChangeEnum.diaSolverReduced)) / 3.28084

            ' The Reynolds number uses the pure carrier fluid's density and viscosity, not the
            ' mixture's, so the clear-fluid factor reflects the liquid alone.
            Re_p = Vp * .IDMeters * ComponentData.SystemData.ProjectFluid(.FluidIndex).DensityPureFluid / ComponentData.SystemData.ProjectFluid(.FluidIndex).ViscosityPureFluid
            ' A velocity this small would blow up the velocity ratios below, so the same no-flow
            ' outputs and factor of 1 are used.
            If Abs(Vp) < 0.0000001 Then
                With PipeObj(PipeIndex)
                    .SLROutput_Vsm50 = 0.0#
                    .SLROutput_Vsm85 = 0.0#
                    .SLROutput_V50 = 0.0#
                    .SLROutput_fw = 1.0#
                    .SLROutput_if = 0.0#
                    .SLROutput_im = 0.0#
                    .SLROutput_jm = 0.0#
                    .SLROutput_imif_SmSf = 0.0#
                    .SLROutput_Rew = 0.0#
                    .SLROutput_BetaAngle = GetSpecialOutputFlags(3, False)
                    .SLROutput_V1 = GetSpecialOutputFlags(3, False)
                    .SLROutput_V2 = GetSpecialOutputFlags(3, False)
                End With 'PipeObj(PipeIndex) 
                Return 1.0#
            End If

            If PipeObj(PipeIndex).RoughnessTypeSelect(diaChangeEnum.diaSolver) = 4 Then
                ' Roughness type 4 supplies the clear-fluid factor directly as design factor times
                ' roughness, ahead of either slurry mode.
                fNaught = PipeObj(PipeIndex).DesignFactor(diaChangeEnum.diaSolver) * PipeObj(PipeIndex).RoughnessSelect(diaChangeEnum.diaSolver)
            ElseIf Workspace_Mod.SlurryMode() = slurrymodeEnum.slurrymodeAlcoa Then

                ' Explicit factor from relative roughness and Re_p. For example, ε/D = 0.0001 and
                ' Re = 1e5 give fp ≈ 2.085e-4 and log10 ≈ -3.681, so fNaught = 1/(4·13.55) ≈
                ' 0.0185.
                fp = .epsMeters / 3.7 / .IDMeters + 5.74 / (Re_p ^ 0.9)
                fNaught = 1 / (4 * (log10(fp) ^ 2))
            ElseIf Workspace_Mod.SlurryMode() = slurrymodeEnum.slurrymodeSettling Then
                fNaught = f_factor(PipeIndex, mdot, -1, True, Re_p, False, -1)
            End If
            ' Clear-fluid head gradient f·V²/(2·9.81·D). With f = 0.0185, Vp = 2 and D = 0.2 it is
            ' 0.074/3.924 ≈ 0.0189.
            Vs = fNaught * Vp ^ 2 / (19.62 * .IDMeters)
            es = Vs * 9.81 * ComponentData.SystemData.ProjectFluid(.FluidIndex).DensityPureFluid 'running horz, pf = 0.

            Select Case ComponentData.SystemData.SlurryCalcMethod
                Case slurrycalcEnum.slurrycalcDetailed
                    ' Velocity scale V50, which later sets the solids term through (V50/Vp)^Mwac.
                    ' The Detailed method builds it from w50, the clear-fluid factor and
                    ' cosh60d50D.
                    VsAst_NaughtSed = ComponentData.SystemData.ProjectFluid(.FluidIndex).w50 * Sqrt(8 / fNaught) * .cosh60d50D
                Case slurrycalcEnum.slurrycalcSimplified
                    ' Carrier viscosity expressed as a ratio to 0.0010016; it enters the
                    ' Simplified V50 to the power -0.25.
                    mc = ComponentData.SystemData.ProjectFluid(.FluidIndex).ViscosityPureFluid / 0.0010016
                    ' V50 is only positive when Ss exceeds 1. Otherwise, and for any method other
                    ' than Detailed or Simplified, it is 0, which sends the non-Minimal solids
                    ' terms to zero or an undefined power.
                    If .SLROutput_Ss > 1.0# Then
                        VsAst_NaughtSed = 3.93 *
                                        .SLROutput_d50 ^ 0.35 * ((.SLROutput_Ss - 1) / 1.65) ^ 0.45 * mc ^ -0.25
                    Else
                        VsAst_NaughtSed = 0.0#
                    End If
                Case Else
                    VsAst_NaughtSed = 0.0#
            End Select

            deltaDSlurry = 0.0#
            Dim UseDSlurry As Boolean = False
            ' Calculate average slurry angle by using length weighted mean
            If Workspace_Mod.SlurryMode() <> slurrymodeEnum.slurrymodeAlcoa Then
                ' The inclination correction is a length-weighted mean over segments. Horizontal
                ' and vertical orientations add nothing and leave UseDSlurry False.
                Select Case .PipeOrientation

                    Case pipeorientationEnum.pipeorientationAngled
                        If .NumLengthSegments = 1 Then
                            UseDSlurry = True
                            deltaDSlurry = GetSlurryDeltaD(.PipeAngle)
                        Else
                            UseDSlurry = True

                            For i As Integer = 1 To .NumLengthSegments

                                .GetPipeAngleValues(i, pgHydraulic, pgStaticDelta, BetaAngleCos)
                                ' For example, 60 ft at correction 0.2 and 40 ft at 0.5 over 100
                                ' ft give (12 + 20)/100 = 0.32.
                                deltaDSlurry = deltaDSlurry + GetSlurryDeltaD(pgHydraulic) * .LengthSegmentLengthFeet(i)
                            Next i
                            deltaDSlurry = deltaDSlurry / .LengthTotalFeet
                        End If
                    Case pipeorientationEnum.pipeorientationMixed
                        For i As Integer = 1 To .NumLengthSegments


                            .GetPipeAngleValues(i, pgHydraulic, pgStaticDelta, BetaAngleCos)
                            ' Segments that are near-horizontal or near-vertical are skipped, but
                            ' the sum is still divided by the total length, so those segments
                            ' dilute the average.
                            If NearRealNumbers(pgStaticDelta, 0, 0.99999) Then
                            ElseIf NearRealNumbers(Abs(pgStaticDelta), 1, 0.99999) Then
                            Else
                                UseDSlurry = True
                                deltaDSlurry = deltaDSlurry + GetSlurryDeltaD(pgHydraulic) * .LengthSegmentLengthFeet(i)
                            End If
                        Next i
                        deltaDSlurry = deltaDSlurry / .LengthTotalFeet

                End Select

            End If
            If ComponentData.SystemData.ProjectFluid(.FluidIndex).FluidSolid Is Nothing Then
                .SLROutput_Vsm50 = 0.0#
                .SLROutput_Vsm85 = 0.0#
            Else
                ' A positive user VsmValue overrides the correlation for both d50 and d85,
                ' converted from its own units to m/s.
                If ComponentData.SystemData.ProjectFluid(.FluidIndex).VsmValue > 0 Then
                    .SLROutput_Vsm50 = ComponentData.SystemData.ProjectFluid(.FluidIndex).VsmValue _
                                            * Convert_to_FPS(ComponentData.SystemData.ProjectFluid(.FluidIndex).VsmUnits) _
                                            * Convert_From_FPS("meters/sec")
                    .SLROutput_Vsm85 = ComponentData.SystemData.ProjectFluid(.FluidIndex).VsmValue _
                                           * Convert_to_FPS(ComponentData.SystemData.ProjectFluid(.FluidIndex).VsmUnits) _
                                           * Convert_From_FPS("meters/sec")
                Else
                    ' Base velocity sqrt(2·9.81·D·(Sm−Sf)/C). For D = 0.2, Sm−Sf = 0.3 and C =
                    ' 0.15 it is sqrt(7.848) ≈ 2.80.
                    eeB = Sqrt(19.62 * .IDMeters * (.SLROutput_Sm - .SLROutput_Sf) / ComponentData.SystemData.ProjectFluid(.FluidIndex).SolidVolFraction)
                    If Not UseDSlurry Then
                        deltaDSlurry = 0.0#
                        VsAst = 0.0#
                    Else
                        ' The inclination term raises the deposition velocity only for angled or
                        ' mixed pipes outside Alcoa mode.
                        VsAst = eeB * deltaDSlurry
                    End If

                    If .SLROutput_d50 > 0 Then
                        If .SLROutput_d50 < 0.15 Then
                            fC1 = .SLROutput_d50 / (.IDMeters * 1000 * .SLROutput_Cd50)
                            ' Fine particles use the log correlation on d50 scaled by ID·1000 and
                            ' Cd50. Coarser particles use (0.018/fNaught)^0.13, which is about
                            ' 0.996·eeB for f = 0.0185.
                            VsAstNomo = (2.0# + 0.3 * log10(fC1)) * eeB
                        Else
                            VsAstNomo = ((0.018 / fNaught) ^ 0.13) * eeB 'experimental data - nomograph solve.
                        End If
                    Else
                        VsAstNomo = ((0.018 / fNaught) ^ 0.13) * eeB 'experimental data - nomograph solve.
                    End If

                    ' A positive nomograph value is used unless VsmValue is -1.5 or lower; the
                    ' smaller of the nomograph value and the correlation is taken before adding
                    ' the inclination term.
                    If .SLROutput_VsmNomograph > 0 And ComponentData.SystemData.ProjectFluid(.FluidIndex).VsmValue > -1.5 Then ' Only, then nomograph
                        If .SLROutput_VsmNomograph > VsAstNomo Then
                            .SLROutput_Vsm50 = VsAstNomo + VsAst
                        Else
                            .SLROutput_Vsm50 = .SLROutput_VsmNomograph + VsAst
                        End If
                    Else
                        .SLROutput_Vsm50 = VsAstNomo + VsAst
                    End If
                    ' Negative results, such as a large negative log term for very fine particles,
                    ' are clamped to zero.
                    If .SLROutput_Vsm50 < 0.0 Then
                        .SLROutput_Vsm50 = 0.0
                    End If

                    ' The d85 velocity repeats the d50 logic without the nomograph comparison, and
                    ' is zero when no d85 is given.
                    If .SLROutput_d85 > 0 Then
                        If .SLROutput_d85 < 0.15 Then
                            fC1 = .SLROutput_d85 / (.IDMeters * 1000 * .SLROutput_Cd85)
                            .SLROutput_Vsm85 = (2.0# + 0.3 * log10(fC1)) * eeB
                        Else
                            .SLROutput_Vsm85 = ((0.018 / fNaught) ^ 0.13) * eeB 'experimental data - nomograph solve.
                        End If
                        .SLROutput_Vsm85 = .SLROutput_Vsm85 + VsAst
                    Else
                        .SLROutput_Vsm85 = 0.0#
                    End If
                    If .SLROutput_Vsm85 < 0.0 Then
                        .SLROutput_Vsm85 = 0.0
                    End If
                End If
            End If

            If Workspace_Mod.SlurryMode() = slurrymodeEnum.slurrymodeAlcoa Then
                ' Alcoa mode uses its own solids gradient,
                ' 0.15·SolidsDensityRatioFunction·(Vp/V50)^−Mwac, for every orientation.
                is1 = 0.15 * .SolidsDensityRatioFunction * (Vp / VsAst_NaughtSed) ^ -.Mwac
                eeA = is1 * 9.81 * ComponentData.SystemData.ProjectFluid(.FluidIndex).DensityPureFluid
                ' Total loss over the pipe length, combining the fluid and solids gradients and
                ' scaled by 0.0001450377. The same scaling is used in the non-Alcoa path.
                jc = (es + eeA) * .LengthTotalMeters * 0.0001450377

            Else
                Select Case .PipeOrientation

                    Case pipeorientationEnum.pipeorientationHorizontal
                        If ComponentData.SystemData.SlurryCalcMethod = slurrycalcEnum.slurrycalcMinimal Then
                            ' The Minimal method scales the solids term by (0.55·Vsm50/Vp)^0.25
                            ' and by Mu_s/0.4. Other methods use 0.22·(Sm−Sf)·(V50/Vp)^Mwac.
                            is1 = (.SLROutput_Sm - .SLROutput_Sf) * ((0.55 * .SLROutput_Vsm50 / Vp) ^ 0.25) * (ComponentData.SystemData.ProjectFluid(.FluidIndex).Mu_s / 0.4)
                        Else
                            is1 = 0.22 * (.SLROutput_Sm - .SLROutput_Sf) * (VsAst_NaughtSed / Vp) ^ .Mwac
                        End If

                    Case pipeorientationEnum.pipeorientationVertical
                        ' Vertical pipes get no solids term (is1 stays 0); for fine d50 the fluid
                        ' gradient is instead scaled by Sm/Sf.
                        If .SLROutput_d50 <= 0.15 Then
                            Vs *= .SLROutput_Sm / .SLROutput_Sf
                            es = Vs * 9.81 * ComponentData.SystemData.ProjectFluid(.FluidIndex).DensityPureFluid
                        End If

                    Case pipeorientationEnum.pipeorientationAngled
                        If .NumLengthSegments = 1 Then

                            If ComponentData.SystemData.SlurryCalcMethod = slurrycalcEnum.slurrycalcMinimal Then
                                iai = (.SLROutput_Sm - .SLROutput_Sf) * ((0.55 * .SLROutput_Vsm50 / Vp) ^ 0.25) * (ComponentData.SystemData.ProjectFluid(.FluidIndex).Mu_s / 0.4)
                            Else
                                iai = 0.22 * (.SLROutput_Sm - .SLROutput_Sf) * (VsAst_NaughtSed / Vp) ^ .Mwac
                            End If

                            ' A single-segment angled pipe scales the horizontal solids term by
                            ' the pipe's cosine value.
                            iai = .PipeCosineValue * iai
                            is1 = iai
                        Else

                            is1 = 0.0F
                            For llp As Integer = 1 To .NumLengthSegments

                                .GetPipeAngleValues(llp, pgHydraulic, pgStaticDelta, BetaAngleCos)
                                If ComponentData.SystemData.SlurryCalcMethod = slurrycalcEnum.slurrycalcMinimal Then
                                    iai = (.SLROutput_Sm - .SLROutput_Sf) * ((0.55 * .SLROutput_Vsm50 / Vp) ^ 0.25) * (ComponentData.SystemData.ProjectFluid(.FluidIndex).Mu_s / 0.4)
                                Else
                                    iai = 0.22 * (.SLROutput_Sm - .SLROutput_Sf) * (VsAst_NaughtSed / Vp) ^ .Mwac
                                End If
                                ' Each segment's term is weighted by its own angle cosine and
                                ' length, then averaged over the total length.
                                iai = BetaAngleCos * iai
                                is1 = is1 + iai * .LengthSegmentLengthFeet(llp)
                            Next llp 'length segment
                            is1 = is1 / .LengthTotalFeet
                        End If 'For Angled 1 length segment versus multiple.

                    Case pipeorientationEnum.pipeorientationMixed
                        'computer average of horiz, vert and angled segments.
                        is1 = 0.0F
                        ' deltaDSlurry is reused here to total the vertical length; its
                        ' inclination value was already consumed by the deposition velocity above.
                        deltaDSlurry = 0.0F
                        For llp As Integer = 1 To .NumLengthSegments 'length segment

                            .GetPipeAngleValues(llp, pgHydraulic, pgStaticDelta, BetaAngleCos)
                            ' Near-horizontal segments take the full solids term, near-vertical
                            ' segments take none but add their length to the vertical total, and
                            ' sloped segments take the term times their cosine.
                            If NearRealNumbers(pgStaticDelta, 0, 0.99999) Then
                                If ComponentData.SystemData.SlurryCalcMethod = slurrycalcEnum.slurrycalcMinimal Then
                                    iai = (.SLROutput_Sm - .SLROutput_Sf) * ((0.55 * .SLROutput_Vsm50 / Vp) ^ 0.25) * (ComponentData.SystemData.ProjectFluid(.FluidIndex).Mu_s / 0.4)
                                Else
                                    iai = 0.22 * (.SLROutput_Sm - .SLROutput_Sf) * (VsAst_NaughtSed / Vp) ^ .Mwac
                                End If
                            ElseIf NearRealNumbers(Abs(pgStaticDelta), 1, 0.99999) Then
                                iai = 0.0F
                                deltaDSlurry = deltaDSlurry + .LengthSegmentLengthFeet(llp)
                            Else
                                If ComponentData.SystemData.SlurryCalcMethod = slurrycalcEnum.slurrycalcMinimal Then
                                    iai = (.SLROutput_Sm - .SLROutput_Sf) * ((0.55 * .SLROutput_Vsm50 / Vp) ^ 0.25) * (ComponentData.SystemData.ProjectFluid(.FluidIndex).Mu_s / 0.4)
                                Else
                                    iai = 0.22 * (.SLROutput_Sm - .SLROutput_Sf) * (VsAst_NaughtSed / Vp) ^ .Mwac
                                End If
                                iai = BetaAngleCos * iai
                            End If
                            is1 = is1 + iai * .LengthSegmentLengthFeet(llp)
                        Next llp 'length segment
                        is1 = is1 / .LengthTotalFeet 'Average
                        If deltaDSlurry > 0 Then
                            If .SLROutput_d50 <= 0.15 Then
                                ' Vertical length raises the fluid gradient in proportion to its
                                ' share. For example, L = 100, a vertical length of 30 and Sm−Sf =
                                ' 0.2 give a factor of (70 + 36)/100 = 1.06.
                                Vs = Vs / .LengthTotalFeet * (.LengthTotalFeet - deltaDSlurry + deltaDSlurry * (1 + .SLROutput_Sm - .SLROutput_Sf))
                                es = Vs * 9.81 * ComponentData.SystemData.ProjectFluid(.FluidIndex).DensityPureFluid
                            End If
                        End If

                End Select
                eeA = is1 * 9.81 * ComponentData.SystemData.ProjectFluid(.FluidIndex).DensityPureFluid
                jc = (es + eeA) * .LengthTotalMeters * 0.0001450377

            End If

            .SLROutput_V50 = VsAst_NaughtSed
            .SLROutput_fw = fNaught
            .SLROutput_if = Vs
            ' Mixture gradient im is the fluid gradient plus the solids term; jm divides it by Sm,
            ' and the last ratio divides the solids term by Sm−Sf.
            .SLROutput_im = Vs + is1
            .SLROutput_jm = (Vs + is1) / .SLROutput_Sm
            .SLROutput_imif_SmSf = is1 / (.SLROutput_Sm - .SLROutput_Sf)
            .SLROutput_BetaAngle = GetSpecialOutputFlags(3, False)
            .SLROutput_V1 = GetSpecialOutputFlags(3, False)
            .SLROutput_V2 = GetSpecialOutputFlags(3, False)
            .SLROutput_Vm = Vp
            ' A velocity below 0.01 ft/s is raised to 0.003048 m/s, which is 0.01 ft/s, so the
            ' factor below cannot divide by a near-zero velocity squared.
            If Vp * 3.28084 < 0.01F Then
                Vp = 0.003048
            End If
            ' Turns the total loss back into a Darcy factor of the form f = 2·Δp·D/(L·ρ·V²), using
            ' the pipe's feet-based diameter, length, density and velocity.
            .SLROutput_fm = 2 * jc / 0.0069444438888889 * 32.17404 * .IDFeet(diaChangeEnum.diaSolverReduced) / .LengthTotalFeet / .rho / (Vp * 3.28084) ^ 2 ' 3.28084 converts meters to feet.

            Return .SLROutput_fm
        End With 'PipeObj(PipeIndex)

    End Function

End Module
