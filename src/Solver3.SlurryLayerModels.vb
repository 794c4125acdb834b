' Computes slurry friction factors for a pipe with three models: a two-layer sliding-bed force
' balance, a four-component model, and a WASP method. Each public function falls back to the plain
' f_factor when slurry mode is off or there are no solids. Each one writes fixed outputs when the
' mass flow is near zero and returns 1. Otherwise it works out a pressure drop and converts it to
' a Darcy-type friction factor in English units. The functions read values that must already be
' stored on PipeObj(PipeIndex), such as SLROutput_d50, the component fractions and
' SLROutput_Sm/Sf, and they write their results back into its SLROutput_* members.
Imports System.Math

Partial Module Solver3

#Region "SRC"
    ''' <summary>
    ''' Estimates the volume concentration of solids carried in the bed. The value rises with the
    ''' square of a hindered settling velocity relative to the mixture velocity, scaled by the
    ''' delivered solids fraction.
    ''' </summary>
    Private Function CalcSolidBedConc(ByRef PipeIndex As Integer, ByRef Vmix As Single, ByRef fClean As Single) As Single
        ' If the diameter is zero, or if any exception is swallowed by the empty Catch, the
        ' function returns the Single default of 0.
        Try
            Dim f As Single, Sum_fvt2 As Single, fvti As Single
            Dim i As Integer
            With PipeObj(PipeIndex)
                If .IDMeters = 0 Then Exit Function
                Sum_fvt2 = 0
                For i = 1 To 1
                    ' Settling term: 0.6·Vt50·√(2/fClean), enlarged by exp(45·d/D). d50 is divided
                    ' by 1000 so it has the same units as IDMeters.
                    fvti = 0.6 * ComponentData.SystemData.ProjectFluid(.FluidIndex).Vt50 * CommonNumbers.Sqrt(2 / fClean) * Math.Exp(45 * (.SLROutput_d50 / 1000) / .IDMeters)
                    Sum_fvt2 = Sum_fvt2 + (fvti / Vmix) ^ 2
                Next i
                ' For example, if fvti equals Vmix the ratio is 1, and a solids fraction of 0.2
                ' gives a bed concentration of 0.2.
                f = (Sum_fvt2 / 1) * ComponentData.SystemData.ProjectFluid(.FluidIndex).SolidVolFraction
            End With
            Return f
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Two-layer model. It solves for the bed half-angle theta_m at which the forces on the sliding
    ''' bed balance. It then turns the upper layer's pressure gradient C1 into a pressure drop over
    ''' the pipe length and returns the equivalent Darcy friction factor.
    ''' </summary>
    Friend Function fSRC2LayerModel(ByRef PipeIndex As Integer, ByRef mdot As Double) As Single
        Dim newTheta As Single, fw As Single

        ' Without slurry or solids, the ordinary single-phase friction factor is returned
        ' unchanged.
        If SlurryMode() = slurrymodeEnum.slurrymodeNone Then
            Return f_factor(PipeIndex, mdot, -1.0#, True, -1.0F, True, -1.0F)
        ElseIf ComponentData.SystemData.ProjectFluid(PipeObj(PipeIndex).FluidIndex).SolidVolFraction <= 0 Then
            Return f_factor(PipeIndex, mdot, -1.0#, True, -1.0F, True, -1.0F)
        End If

        Dim Cb As Single, Multiplier As Single, Vo As Single
        Dim A As Single, d50 As Single, rho_m As Single, mu_m As Single, fhoriz As Single, Ps As Single, theta_m As Single
        Dim I1 As Single, I2 As Single, I3 As Single, I4 As Single, I5 As Single, D1 As Single
        Dim V1 As Single, V2 As Single, a1 As Single, tau_w As Single, B1 As Single, Re1 As Single
        Dim f1 As Single, tau1 As Single, C1 As Single, Fbed As Single, Fnormal As Single
        Dim Re2 As Single, f2 As Single, tau2 As Single, Fwall2 As Single, residual As Single, logArg As Single
        Dim maxIter As Integer, iter As Integer
        Dim residTol As Single, posResid As Single, posTheta As Single, negResid As Single, negTheta As Single, relax As Single
        Dim Rew As Single, lambda As Single, DP As Single

        ' With essentially no flow, all layer outputs are reset and 1 is returned, so the caller's
        ' product of friction factor and velocity head stays finite.
        If Abs(mdot) < 1.0E-13 Then
            With PipeObj(PipeIndex)
                .SLROutput_Vsm50 = 0
                .SLROutput_Vsm85 = 0
                .SLROutput_V50 = 0
                .SLROutput_fw = 1
                .SLROutput_if = 0
                .SLROutput_im = 0
                .SLROutput_jm = 0
                .SLROutput_imif_SmSf = 0
                .SLROutput_Rew = 0
                .SLROutput_BetaAngle = 0
                .SLROutput_V1 = 0
                .SLROutput_V2 = 0
            End With

            Return 1
        End If

        With PipeObj(PipeIndex)

            If .IDMeters = 0 Then Exit Function

            'bulk flow velocity m/s
            Vo = Abs(mdot) / (.rho * .Area(diaChangeEnum.diaSolverReduced)) / 3.28084
            ' The water Reynolds number uses the pure carrier fluid's density and viscosity, not
            ' the mixture's.
            Rew = Vo * .IDMeters * ComponentData.SystemData.ProjectFluid(.FluidIndex).DensityPureFluid / ComponentData.SystemData.ProjectFluid(.FluidIndex).ViscosityPureFluid

            ' Guards the divisions by Vo and Vmix further down.
            If Abs(Vo) < 1.0E-07 Then
                With PipeObj(PipeIndex)
                    .SLROutput_Vsm50 = 0
                    .SLROutput_Vsm85 = 0
                    .SLROutput_V50 = 0
                    .SLROutput_fw = 1
                    .SLROutput_if = 0
                    .SLROutput_im = 0
                    .SLROutput_jm = 0
                    .SLROutput_imif_SmSf = 0
                    .SLROutput_Rew = 0
                    .SLROutput_BetaAngle = 0
                    .SLROutput_V1 = 0
                    .SLROutput_V2 = 0
                End With

                Return 1
            End If

            ' A hydraulic roughness selection gives fw directly as design factor times roughness.
            ' Settling mode instead asks f_factor for the clean-fluid factor at Rew.
            If PipeObj(PipeIndex).RoughnessTypeSelect(diaChangeEnum.diaSolver) = RoughnessTypeEnum.roughnessHydraulic Then
                fw = PipeObj(PipeIndex).DesignFactor(diaChangeEnum.diaInput) * PipeObj(PipeIndex).RoughnessSelect(diaChangeEnum.diaSolver)
            ElseIf SlurryMode() = slurrymodeEnum.slurrymodeSettling Then
                fw = f_factor(PipeIndex, mdot, -1.0#, True, Rew, False, -1.0F)
            End If
            ' Clean-fluid head gradient i_f = f·V²/(2g), where 19.62 is 2·9.81.
            lambda = fw * Vo ^ 2 / (19.62 * .IDMeters)

            Cb = CalcSolidBedConc(PipeIndex, Vo, fw)

            ' Bed packing concentration: 0.6 when no BedCb is given, otherwise BedCb converted to
            ' a fraction.
            If ComponentData.SystemData.ProjectFluid(.FluidIndex).BedCb <= 0 Then
                Multiplier = 0.6
            Else
                Multiplier = ComponentData.SystemData.ProjectFluid(.FluidIndex).BedCb * Units_Mod.Convert_To_Decimal(ComponentData.SystemData.ProjectFluid(.FluidIndex).BedCbUnits)
            End If

            ' 10.7639111056 is the number of square feet in a square meter.
            A = .Area(diaChangeEnum.diaSolverReduced) / 10.7639111056 'convert to square meters
            d50 = .SLROutput_d50 / 1000
            Vo = Abs(mdot) / (.rho * .Area(diaChangeEnum.diaSolverReduced)) / 3.28084 'bulk flow velocity m/s
            rho_m = ComponentData.SystemData.ProjectFluid(.FluidIndex).DensityPureFluid
            mu_m = ComponentData.SystemData.ProjectFluid(.FluidIndex).ViscosityPureFluid
            fhoriz = 0.5

            ' Ps is the submerged-weight coefficient of the packed bed per unit length. Fnormal
            ' later multiplies it by a function of the bed angle.
            Ps = 9.81 * fhoriz * (ComponentData.SystemData.ProjectFluid(.FluidIndex).DensitySolids - rho_m) * Multiplier * (.IDMeters ^ 2 / 2)

            ' Bisection-style search on theta_m, the half-angle the bed subtends at the pipe
            ' centre. It starts at 45° and stops at residual 0.001 or after 1000 passes.
            theta_m = 3.1415927 / 4
            iter = 0
            maxIter = 1000
            residTol = 0.001
            posResid = Single.PositiveInfinity
            posTheta = 0
            negResid = Single.NegativeInfinity
            negTheta = 0
            relax = 0.5

            ' Each pass rebuilds the geometry, velocities and shear stresses for the current
            ' theta_m, then moves theta_m toward a zero force residual.
            Do
                iter = iter + 1

                'bed geometry
                I1 = .IDMeters * (3.1415927 - theta_m)
                ' I1 (above) is the wall perimeter of the upper layer, I2 the bed's wall
                ' perimeter, I3 the interface chord D·sinθ, and I4 the circular-segment bed area
                ' (D²/4)(θ − sinθcosθ). D1 is the upper layer's hydraulic diameter.
                I2 = .IDMeters * theta_m
                I3 = .IDMeters * Sin(theta_m)
                I4 = .IDMeters ^ 2 / 4 * (theta_m - Sin(theta_m) * Cos(theta_m))
                I5 = A - I4
                'hydraulic diameter of the upper layer
                D1 = 4 * I5 / (I1 + I3)

                'velocities of the bed and of the upper layer
                V2 = Vo * A * Cb / (Multiplier * I4)
                ' V2 follows from the solids flux: all delivered solids (Vo·A·Cb) move in the bed
                ' at packing concentration Multiplier. V1 then closes the total volume flow Vo·A.
                V1 = (Vo * A - V2 * I4) / I5

                'interfacial shear
                a1 = (4 * Log10(3.7 * D1 / d50)) ^ -2
                ' a1 is an interface friction factor based on roughness d50. The interfacial
                ' stress is driven by the velocity difference between the layers.
                tau_w = a1 * rho_m * (V1 - V2) ^ 2 / 2
                B1 = 2 * I3 * tau_w

                'wall shear of the upper layer
                Re1 = rho_m * V1 * D1 / mu_m
                logArg = d50 / (3.7 * D1) + 5.74 / Re1 ^ 0.9
                ' Explicit Swamee–Jain approximation with d50 as roughness. The constant 0.33125 =
                ' 1.325/4 gives a Fanning factor, hence τ = f·ρV²/2.
                f1 = 0.33125 / Log(logArg) ^ 2
                tau1 = f1 * rho_m * V1 ^ 2 / 2

                'pressure gradient
                C1 = (tau1 * I1 + 2 * tau_w * I3) / I5
                ' C1 is the pressure gradient from the force balance on the upper layer, wall
                ' shear plus interfacial shear over its area. Fbed is that gradient acting on the
                ' bed cross-section.
                Fbed = C1 * I4
                ' Normal force of the bed on the wall. It grows with θ, scaled by the submerged
                ' weight coefficient Ps.
                Fnormal = Ps * (Sin(theta_m) - theta_m * Cos(theta_m))

                'wall shear of the bed
                Re2 = rho_m * V2 * .IDMeters / mu_m
                logArg = d50 / (3.7 * .IDMeters) + 5.74 / Re2 ^ 0.9
                f2 = 0.33125 / Log(logArg) ^ 2
                tau2 = f2 * rho_m * V2 ^ 2 / 2
                Fwall2 = I2 * tau2

                'force balance on the bed
                residual = B1 + Fbed - Fnormal - Fwall2

                ' The residual is driving force (interfacial shear plus pressure) minus resisting
                ' force (normal-force term plus bed wall shear). A positive residual therefore
                ' moves theta_m down on the next step.
                If Abs(residual) <= residTol Then Exit Do
                If Not (iter < maxIter) Then Exit Do

                ' The first pass has no history, so theta_m steps 1% toward balance.
                If iter = 1 Then
                    If residual > 0 Then
                        newTheta = 0.99 * theta_m
                    Else
                        newTheta = 1.01 * theta_m
                    End If
                Else
                    ' When both signs have been seen and theta_m lies strictly between them,
                    ' linear interpolation runs toward the opposite-sign point. For example, θ=0.7
                    ' with residual 2 and negTheta=0.8 with negResid −2 gives (−0.1/4)·2+0.8 =
                    ' 0.75.
                    If posResid < 1.0E+99 And negResid > -1.0E+99 Then
                        If negTheta < posTheta And theta_m > negTheta And theta_m < posTheta Or negTheta > posTheta And theta_m < negTheta And theta_m > posTheta Then
                            If residual > 0 Then
                                newTheta = (theta_m - negTheta) / (residual - negResid) * -negResid + negTheta
                            Else
                                newTheta = (theta_m - posTheta) / (residual - posResid) * -posResid + posTheta
                            End If
                        End If
                    ElseIf posResid < 1.0E+99 Then
                        ' With only positive residuals seen, a secant step is taken through the
                        ' best one and then halved. For example, posTheta 0.785/4 and θ 0.777/2
                        ' give a secant of 0.769, relaxed to 0.773.
                        newTheta = (theta_m - posTheta) / (residual - posResid) * -posResid + posTheta
                        newTheta = (newTheta - theta_m) * relax + theta_m
                    ElseIf negResid > -1.0E+99 Then
                        newTheta = (theta_m - negTheta) / (residual - negResid) * -negResid + negTheta
                        newTheta = (newTheta - theta_m) * relax + theta_m
                    Else
                        ' Reached only when no nonzero residual has been recorded yet, in which
                        ' case theta_m shrinks by 10%.
                        newTheta = 0.9 * theta_m
                    End If
                End If

                ' Keeps the angle positive; a negative value would make the bed area and its
                ' perimeter meaningless.
                If newTheta < 0 Then newTheta = 0.99 * theta_m

                ' The closest residual of each sign is recorded only after newTheta is chosen, so
                ' the current point first serves as a bracket on the next pass.
                If residual > 0 And residual < posResid Then
                    posResid = residual
                    posTheta = theta_m
                ElseIf residual < 0 And residual > negResid Then
                    negResid = residual
                    negTheta = theta_m
                End If

                theta_m = newTheta
            Loop

            ' C1 in Pa/m times length in meters gives Pa; 0.0001450377 converts Pa to psi.
            DP = C1 * .LengthTotalMeters * 0.0001450377
            .SLROutput_V50 = GetSpecialOutputFlags(3, False)
            .SLROutput_fw = fw
            .SLROutput_if = lambda
            ' Mixture head gradient in meters of carrier per meter, i.e. C1/(ρg).
            .SLROutput_im = C1 / (9.81 * ComponentData.SystemData.ProjectFluid(.FluidIndex).DensityPureFluid)
            .SLROutput_jm = .SLROutput_im / .SLROutput_Sm
            ' Relative excess gradient: the rise in hydraulic gradient over clean fluid divided by
            ' the rise in relative density.
            .SLROutput_imif_SmSf = (.SLROutput_im - .SLROutput_if) / (.SLROutput_Sm - .SLROutput_Sf)
            .SLROutput_Rew = Rew 'Reynold's number

            .SLROutput_BetaAngle = theta_m
            .SLROutput_V1 = V1
            .SLROutput_V2 = V2

            ' 0.003048 m/s equals 0.01 ft/s, so slow flow is lifted to the same floor the other
            ' models use.
            If Vo * 3.28084 < 0.01F Then Vo = 0.003048
            ' Darcy relation solved for f: f = 2·ΔP·gc·D/(L·ρ·V²). DP/0.00694… turns psi into
            ' lbf/ft², and 32.17404 is gc.
            Return 2 * DP / 0.0069444438888889 * 32.17404 * .IDFeet(diaChangeEnum.diaSolverReduced) / .LengthTotalFeet / .rho / (Vo * 3.28084) ^ 2

        End With
    End Function
#End Region

#Region "FourComponentModel"
#Region "four component model"
    ''' <summary>
    ''' Four-component model entry. It reads fluid properties and the pipe's stored component
    ''' fractions, lets FourComponentModel_PipeDP sum the drop over segments, and converts that drop
    ''' to a Darcy friction factor stored in SLROutput_fm.
    ''' </summary>
    Friend Function fFourComponentModel(ByVal pipeIndex As Integer, ByVal mdot As Double) As Double
        If SlurryMode() = slurrymodeEnum.slurrymodeNone Then
            Return f_factor(pipeIndex, mdot, -1.0#, True, -1.0F, True, -1.0F)
        ElseIf ComponentData.SystemData.ProjectFluid(PipeObj(pipeIndex).FluidIndex).SolidVolFraction <= 0 Then
            Return f_factor(pipeIndex, mdot, -1.0#, True, -1.0F, True, -1.0F)
        End If

        ' Zero flow resets the outputs. BetaAngle, V1 and V2 get the GetSpecialOutputFlags(3,
        ' False) value because this model has no layer geometry.
        If Math.Abs(mdot) < 1.0E-13 Then
            With PipeObj(pipeIndex)
                .SLROutput_Vsm50 = 0
                .SLROutput_Vsm85 = 0
                .SLROutput_V50 = 0
                .SLROutput_fw = 1
                .SLROutput_if = 0
                .SLROutput_im = 0
                .SLROutput_jm = 0
                .SLROutput_imif_SmSf = 0
                .SLROutput_Rew = 0
                .SLROutput_BetaAngle = GetSpecialOutputFlags(3, False)
                .SLROutput_V1 = GetSpecialOutputFlags(3, False)
                .SLROutput_V2 = GetSpecialOutputFlags(3, False)
            End With

            Return 1
        End If

        Dim rl As Single, rho_l As Single, rho_s As Single, Ch As Single, Cv As Single, dm As Single
        With ComponentData.SystemData.ProjectFluid(PipeObj(pipeIndex).FluidIndex)
            ' The sub expects viscosity in mPa·s, hence the factor 1000.
            rl = .ViscosityPureFluid * 1000 'mPa-s
            rho_l = .DensityPureFluid
            rho_s = .DensitySolids
            Ch = .Mu_s
            Cv = .SolidVolFraction
            dm = .FluidSolid.maxParticleDiameter_micrometers
        End With
        Dim X_f As Single, X_ph As Single, X_h As Single, X_fs As Single, d_50h As Single, d_fs As Single, Vsmh As Single, Vsms As Single, mwac As Single
        Dim fm As Single, rho_m As Single, lex As Single, D As Single
        Dim Vo As Double, q As Double, DP As Double
        With PipeObj(pipeIndex)
            X_f = .SLROutput_X_Fines
            X_ph = .SLROutput_X_Pseudohomogenous
            X_h = .SLROutput_X_Heterogenous
            X_fs = .SLROutput_X_FullyStratified
            d_50h = .SLROutput_d_50Heterogenous
            d_fs = .SLROutput_d_FullyStratified
            Vsmh = .SLROutput_Vsm_Heterogenous
            Vsms = .SLROutput_Vsm_FullyStratified
            ' Mwac is passed through as the exponent M of the heterogeneous term.
            mwac = .Mwac
            rho_m = .rho
            D = .IDFeet(diaChangeEnum.diaSolverReduced)
            lex = .LengthTotalFeet
            ' Vo is the flow speed regardless of direction; the clamp below lifts slow flow to
            ' 0.01 ft/s before the division.
            Vo = Math.Abs(mdot) / (.Area(diaChangeEnum.diaSolverReduced) * rho_m)
            ' The velocity is handed over in m/s.
            q = Vo * Units_Mod.Convert_From_Feet("meters")
            ' DP comes back in psi, and the A″, B″, C″ fractions come back into the pipe's
            ' SLROutput members.
            FourComponentModel_PipeDP(pipeIndex, X_f, X_ph, X_h, X_fs, q,
                                      rl, rho_l, rho_s, Ch, dm, Cv, mwac, d_50h, d_fs, Vsmh, Vsms, DP, .SLROutput_A_DblPrime, .SLROutput_B_DblPrime, .SLROutput_C_DblPrime)

            If Vo < 0.01F Then Vo = 0.01F
            ' Same Darcy inversion as the two-layer model, with Vo already in ft/s.
            globalDeclarations.PipeObj(pipeIndex).SLROutput_fm = 2.0# * DP / 0.0069444438888889 * 32.17404 * D / (lex * rho_m * Vo ^ 2)
            Return globalDeclarations.PipeObj(pipeIndex).SLROutput_fm
        End With
    End Function

    ''' <summary>
    ''' Walks the pipe's length segments and adds four parts to each segment's head gradient:
    ''' carrier with fines, pseudohomogeneous, heterogeneous, and fully stratified. Each gradient is
    ''' weighted by segment length into i_f and i_m and converted to pressure for the DP total.
    ''' Densities are taken relative to water at 998.23 kg/m³.
    ''' </summary>
    Private Sub FourComponentModel_PipeDP(ByVal pipeIndex As Integer, ByVal X_Fines As Single, ByVal X_Pseudohomogenous As Single, ByVal X_Heterogenous As Single, ByVal X_FullyStratified As Single, ByVal velocityOfFlow As Double, ByVal pureLiquidViscosity_mPa_s As Double, ByVal pureLiquidDensity As Double, ByVal solidsDensity As Double, ByVal slidingFrictionCoeff As Single, ByVal maxParticleDiameter_micrometers As Double, ByVal Cv As Double, ByVal M As Double, ByVal d_h As Double, ByVal d_s As Double, ByVal V_smh As Double, ByVal V_sms As Double, ByRef DP As Double, ByRef A_doublePrime As Double, ByRef B_DoublePrime As Double, ByRef C_DoublePrime As Double)
        'Variable declaration
        '------------------------------------------------'
        Dim gravity As Double = SolveMod.G * Units_Mod.Convert_From_Feet("meters")
        Dim Cs As Single
        ' Sum of the three coarser fractions, used in place of X_Pseudohomogenous in the branch
        ' where |beta| is near 1.
        Dim X_Fines_Pseudohomogeneous_Heterogeneous_Fullystraitfied As Single = X_Pseudohomogenous + X_Heterogenous + X_FullyStratified
        Dim theta As Single = 0
        Dim beta As Single = 0

        'Output variables
        DP = 0
        Dim i_m As Double = 0
        Dim i_f As Double = 0
        Dim DP_f As Double
        Dim DP_heterogeneous As Double
        Dim DP_Fullystratified As Double

        Dim relativeDensity_mixed As Double
        Dim f_mixed As Double
        Dim f_fake_mixed As Double
        Dim V_minh As Double
        Dim newV_smh As Single
        Dim newV_sms As Single

        With PipeObj(pipeIndex)
            ' Each segment gets its own angle values. Theta is converted from degrees to radians
            ' for GetSlurryDeltaD_4CM.
            For s As Integer = 1 To .NumLengthSegments
                .GetPipeAngleValues(s, theta, beta, Cs)
                theta = theta * 3.1415927 / 180
                Dim lex As Single = .LengthSegmentLengthFeet(s)
                Dim D As Single = .IDFeet(diaChangeEnum.diaSolverReduced)
                Dim D_meters As Double = D * Units_Mod.Convert_From_Feet("meters")
                Dim eps_mixture_net_density As Single = .eps(diaChangeEnum.diaSolver)

                ' Relative densities of the liquid and of the solids against water.
                Dim relativeDensity_f As Double = pureLiquidDensity / 998.23
                Dim ksolids_heterogeneous As Double = solidsDensity / 998.23
                ' Fines volume fraction within the carrier. For example, X_Fines 0.2 and Cv 0.3
                ' give 0.06/(1−0.3·0.8) = 0.079.
                Dim X_fines_Cv As Double = X_Fines * Cv / (1 - Cv * (1 - X_Fines))
                relativeDensity_mixed = relativeDensity_f + X_fines_Cv * (ksolids_heterogeneous - relativeDensity_f)
                ' Carrier viscosity grows with fines concentration through a polynomial plus
                ' exponential correlation.
                Dim mu_mixed As Double = pureLiquidViscosity_mPa_s * (1 + 2.5 * X_fines_Cv + 10 * X_fines_Cv ^ 2 + 0.0019 * Math.Exp(20 * X_fines_Cv))
                Dim Reynolds_m As Double = relativeDensity_mixed * 998.23 * Abs(velocityOfFlow) * D_meters / (mu_mixed / 1000)
                f_fake_mixed = SolveMod.f_darcy_weisbach(Reynolds_m, eps_mixture_net_density, D)

                ' Carrier head gradient S_m·(f/D)·V²/(2g) in meters per meter; the pure-liquid
                ' part of every segment.
                f_mixed = relativeDensity_mixed * (f_fake_mixed / D_meters) * velocityOfFlow ^ 2 / (2 * gravity)
                ' When |beta| is near 1, all non-fines solids go into the single
                ' pseudohomogeneous-style term and the heterogeneous and stratified terms are
                ' skipped.
                If CommonNumbers.NearRealNumbers(Abs(beta), 1, 0.99999) Then
                    ' The size threshold scales with solids density; for example, relative density
                    ' 2.65 gives about 40 µm.
                    If maxParticleDiameter_micrometers >= 106 / ksolids_heterogeneous Then
                        A_doublePrime = 1 - (X_Fines + 0.5 * X_Fines_Pseudohomogeneous_Heterogeneous_Fullystraitfied)
                        DP_f = A_doublePrime * (X_Fines_Pseudohomogeneous_Heterogeneous_Fullystraitfied * Cv) / (1 - Cv * (1 - X_Fines - X_Fines_Pseudohomogeneous_Heterogeneous_Fullystraitfied)) * (ksolids_heterogeneous - relativeDensity_mixed) * f_mixed / relativeDensity_mixed
                    Else
                        DP_f = 0
                    End If
                Else
                    ' Otherwise only the pseudohomogeneous fraction contributes here. A″ is one
                    ' minus the fines fraction minus half the pseudohomogeneous fraction.
                    If maxParticleDiameter_micrometers >= 106 / ksolids_heterogeneous Then
                        A_doublePrime = 1 - (X_Fines + 0.5 * X_Pseudohomogenous)

                        DP_f = A_doublePrime * (X_Pseudohomogenous * Cv) / (1 - Cv * (1 - X_Fines - X_Pseudohomogenous)) * (ksolids_heterogeneous - relativeDensity_mixed) * f_mixed / relativeDensity_mixed
                    Else
                        DP_f = 0
                    End If
                End If

                'Heterogeneous layer
                Dim relativeDensity_heterogenous As Double
                Dim kf_heterogeneous As Double
                Dim Reynolds_heterogeneous As Double
                ' The heterogeneous term applies only when the largest particle is at least 200
                ' µm.
                If Not CommonNumbers.NearRealNumbers(Abs(beta), 1, 0.99999) Then
                    If maxParticleDiameter_micrometers >= 200 Then
                        relativeDensity_heterogenous = relativeDensity_f + (X_Fines + X_Pseudohomogenous) * Cv / (1 - Cv * (1 - X_Fines - X_Pseudohomogenous)) * (ksolids_heterogeneous - relativeDensity_f)
                        ' Kinematic viscosity relative to water, with water's viscosity taken as
                        ' 1.0016 mPa·s.
                        kf_heterogeneous = mu_mixed / 1.0016 * (1 / relativeDensity_mixed)
                        ' Velocity scale for the heterogeneous particle size d_h. The next line
                        ' builds the same expression for d_s and uses it in the minimum-velocity
                        ' iteration.
                        Reynolds_heterogeneous = 44.1 * d_h ^ 0.35 * (ksolids_heterogeneous - relativeDensity_heterogenous) / 1.65 * (kf_heterogeneous ^ -0.25)
                        Dim kreynolds_settling_s As Double = 44.1 * d_s ^ 0.35 * (ksolids_heterogeneous - relativeDensity_heterogenous) / 1.65 * (kf_heterogeneous ^ -0.25)
                        ' When Cs is not near zero, the deposition velocity is raised by
                        ' GetSlurryDeltaD_4CM(theta) times a 2g·(S_s/S_m−1)·D term.
                        If Not CommonNumbers.NearRealNumbers(Abs(Cs), 0, 0.99999) Then
                            Dim m_slurry As Single = Pipe_Mod.GetSlurryDeltaD_4CM(theta)
                            newV_smh = V_smh + m_slurry * (19.62 * (ksolids_heterogeneous / relativeDensity_mixed - 1) * .IDMeters)
                        Else
                            newV_smh = V_smh
                        End If

                        ' Starting guess for the minimum velocity, built from a d_s-based drag
                        ' velocity CD_h.
                        Dim CD_h As Double = 0.6920000000000001 * d_s ^ -0.04 * (gravity * d_s * (ksolids_heterogeneous - relativeDensity_mixed)) ^ 0.5
                        Dim fmax_7_6 As Double = (1800 * gravity * D_meters * CD_h) ^ 0.3333333333333333

                        Dim error_diff As Double = 1
                        Dim iter2 As Integer = 0
                        Const n As Integer = 100
                        Dim rem_2 As Double
                        ' Fixed-point iteration: the Reynolds number and friction factor are
                        ' re-evaluated at the current velocity, and the velocity is then
                        ' recomputed from the sliding friction, A″ and that factor. It stops at a
                        ' relative change below 0.001 or after 100 passes.
                        Do Until error_diff < 0.001 Or iter2 = n
                            'determine reynolds number and f value for previous f value
                            Dim temp_fmax8_fmax7Comparer As Double = fmax_7_6
                            rem_2 = relativeDensity_mixed * 998.23 * fmax_7_6 * D_meters / (mu_mixed / 1000)
                            Dim f_max_7_7 As Double = SolveMod.f_darcy_weisbach(rem_2, eps_mixture_net_density, D)
                            fmax_7_6 = (slidingFrictionCoeff * gravity * D_meters * kreynolds_settling_s / (A_doublePrime * f_max_7_7 * relativeDensity_mixed)) ^ 0.3333333333333333
                            'relative change between iterations
                            error_diff = Abs(fmax_7_6 - temp_fmax8_fmax7Comparer) / fmax_7_6
                            iter2 = iter2 + 1
                        Loop

                        ' Without convergence, the explicit 1800-constant estimate based on
                        ' kreynolds_settling_s is used instead.
                        If iter2 < n Then
                            'Iterations have converged
                            V_minh = fmax_7_6
                        Else
                            V_minh = (1800.0# * gravity * D_meters * kreynolds_settling_s) ^ 0.3333333333333333
                        End If

                        'If velocity of flow is higher than the minimum velocity then the fractional concentration value is 1
                        If velocityOfFlow > V_minh Then
                            C_DoublePrime = 1
                        Else
                            ' Below V_minh, C″ drops with the square root of how far the flow is
                            ' below it. For example, X_f 0.1, X_ph 0.2, V_minh 3, V 2, Vsm 1 give
                            ' 1 − 0.2·√0.5 ≈ 0.86.
                            C_DoublePrime = 1 - (X_Fines + 0.5 * X_Pseudohomogenous) * ((V_minh - velocityOfFlow) / (V_minh - newV_smh)) ^ 0.5
                        End If

                        ' Heterogeneous gradient: concentration of that fraction in the carrier
                        ' times sliding friction and density difference, falling as (velocity
                        ' scale / V)^M.
                        DP_heterogeneous = C_DoublePrime * (slidingFrictionCoeff / 2) * (X_Heterogenous * Cv) / (1 - Cv * (1 - X_Fines - X_Pseudohomogenous - X_Heterogenous)) * (ksolids_heterogeneous - relativeDensity_heterogenous) * (Reynolds_heterogeneous / velocityOfFlow) ^ M
                    Else
                        'If the diameter of the particle is too small then the hetero solids are lumped into the fines and Pseudo Homogeneous
                        DP_heterogeneous = 0
                    End If
                End If
                ''----------------------------------------'

                'Stratified Layer
                If Not CommonNumbers.NearRealNumbers(Abs(beta), 1, 0.99999) Then
                    ' The stratified term applies only when the largest particle exceeds 1.5% of
                    ' the pipe diameter in microns.
                    If maxParticleDiameter_micrometers > 0.015 * D * Units_Mod.Convert_From_Feet("microns") Then
                        Dim relativeDensity_heterogeneousFS As Double = relativeDensity_f + (X_Fines + X_Pseudohomogenous + X_Heterogenous) * Cv / (1 - Cv * (1 - X_Fines - X_Pseudohomogenous - X_Heterogenous)) * (ksolids_heterogeneous - relativeDensity_f)

                        If Not CommonNumbers.NearRealNumbers(Abs(Cs), 0, 0.99999) Then
                            Dim m_slurry As Single = Pipe_Mod.GetSlurryDeltaD_4CM(theta)
                            newV_sms = V_sms + m_slurry * (19.62 * (ksolids_heterogeneous / relativeDensity_mixed - 1) * .IDMeters)
                        Else
                            newV_sms = V_sms
                        End If

                        'Use the V_min value generated when solving for the fractional concentration of the horizontal component
                        If velocityOfFlow > V_minh Then
                            B_DoublePrime = 1
                        Else
                            ' B″ follows the C″ rule but subtracts fines, pseudohomogeneous and
                            ' half the heterogeneous fraction, measured against the stratified
                            ' deposition velocity.
                            B_DoublePrime = 1 - (X_Fines + X_Pseudohomogenous + 0.5 * X_Heterogenous) * ((V_minh - velocityOfFlow) / (V_minh - newV_sms)) ^ 0.5
                        End If

                        ' Stratified gradient falls with the quarter power of velocity relative to
                        ' 0.55·newV_sms.
                        DP_Fullystratified = B_DoublePrime * (slidingFrictionCoeff / 0.44) * X_FullyStratified * Cv * (ksolids_heterogeneous - relativeDensity_heterogeneousFS) * (0.55 * newV_sms / velocityOfFlow) ^ 0.25
                    Else
                        DP_Fullystratified = 0
                    End If
                End If

                ' Weighting by lex over total length makes i_f and i_m length-averaged gradients
                ' over the whole pipe.
                i_f += f_mixed * (lex / .LengthTotalFeet)
                ' Cs scales only the heterogeneous and stratified parts, not the carrier or
                ' pseudohomogeneous parts.
                Dim i_seg As Double = f_mixed + DP_f + (DP_heterogeneous + DP_Fullystratified) * Cs
                i_m += i_seg * (lex / .LengthTotalFeet)

                'converts the head loss to pressure
                Dim l As Double = i_seg * lex * Units_Mod.Convert_From_Feet("meters") * gravity * 998.23 * Units_Mod.Convert_To_psid("Pascals")
                ' Head in meters times g times 998.23 gives Pa, which is converted to psid; the
                ' sum over segments is the pipe's drop.
                DP = DP + l
            Next

            ' SLROutput_fw keeps the last segment's carrier friction factor.
            .SLROutput_fw = f_fake_mixed
            .SLROutput_if = i_f
            .SLROutput_im = i_m
            .SLROutput_jm = i_m / .SLROutput_Sm
            .SLROutput_imif_SmSf = (.SLROutput_im - .SLROutput_if) / (.SLROutput_Sm - .SLROutput_Sf)
            ' The larger of the two adjusted deposition velocities is reported; both come from the
            ' last segment that set them.
            .SLROutput_Vsm50 = CommonNumbers.Maximum(newV_smh, newV_sms)
            .SLROutput_BetaAngle = GetSpecialOutputFlags(3, False)
            .SLROutput_V1 = GetSpecialOutputFlags(3, False)
            .SLROutput_V2 = GetSpecialOutputFlags(3, False)
            .SLROutput_Vm = velocityOfFlow
        End With
    End Sub
#End Region

#End Region

#Region "WASP METHOD"
    ''' <summary>
    ''' WASP entry point. It gathers fluid properties, the particle size distribution and model
    ''' choices, gets the pipe's pressure drop in psi from WaspMethod_PipeDP, and converts it to a
    ''' Darcy friction factor stored in SLROutput_fm.
    ''' </summary>
    Friend Function fWASPMethod(ByVal pipeIndex As Integer, ByVal mdot As Double) As Double
        Dim Vsm1 As List(Of Double) = New List(Of Double)
        Dim Vsm2 As List(Of Double) = New List(Of Double)
        Dim viscType As Fluid_Mod.WaspViscType
        Dim vsmModel As Fluid_Mod.WaspSedimentationVelocityModel
        Dim gradModel As Fluid_Mod.WaspGradientCalcMethod

        Dim includeHanksMod As Boolean = False

        If SlurryMode() = slurrymodeEnum.slurrymodeNone Then
            Return f_factor(pipeIndex, mdot, -1.0#, True, -1.0F, True, -1.0F)
        ElseIf ComponentData.SystemData.ProjectFluid(PipeObj(pipeIndex).FluidIndex).SolidVolFraction <= 0 Then
            Return f_factor(pipeIndex, mdot, -1.0#, True, -1.0F, True, -1.0F)
        End If

        ' Zero flow resets the outputs the same way as the four-component model and returns 1.
        If Math.Abs(mdot) < 1.0E-13 Then
            With PipeObj(pipeIndex)
                .SLROutput_Vsm50 = 0
                .SLROutput_Vsm85 = 0
                .SLROutput_V50 = 0
                .SLROutput_fw = 1
                .SLROutput_if = 0
                .SLROutput_im = 0
                .SLROutput_jm = 0
                .SLROutput_imif_SmSf = 0
                .SLROutput_Rew = 0
                .SLROutput_BetaAngle = GetSpecialOutputFlags(3, False)
                .SLROutput_V1 = GetSpecialOutputFlags(3, False)
                .SLROutput_V2 = GetSpecialOutputFlags(3, False)
            End With

            Return 1

        Else

            Dim rl As Single, rho_l As Single, rho_s As Single, Cv As Single, Cita As Single, tau_min As Single
            Dim rho_m As Single, D As Single, lex As Single
            Dim Vo As Double, q As Double, DP As Double
            With ComponentData.SystemData.ProjectFluid(PipeObj(pipeIndex).FluidIndex)
                ' Viscosity is kept in the fluid's own units here, not scaled to mPa·s as in the
                ' four-component model.
                rl = .ViscosityPureFluid
                rho_l = .DensityPureFluid
                rho_s = .DensitySolids
                Cv = .SolidVolFraction
                ' The size distribution is copied into two lists: mesh sizes into Vsm1 and mesh
                ' percentages into Vsm2, in mesh-point order starting at 1.
                For w As Integer = 1 To .FluidSolid.NumMeshPoints
                    Vsm1.Add(.FluidSolid.MeshSize(w))
                    Vsm2.Add(.FluidSolid.MeshPct(w))
                Next
                viscType = .ApparentViscosityModel
                Cita = .ApparentViscosity_Pa_s
                vsmModel = .SedimentationVelocityModel
                gradModel = .GradientCalcModel
                includeHanksMod = .ApplyHanksFriction
                tau_min = .ApparentYieldStress_Pa
            End With


            With PipeObj(pipeIndex)
                rho_m = .rho
                D = .IDFeet(diaChangeEnum.diaSolverReduced)
                lex = .LengthTotalFeet
                Vo = Math.Abs(mdot) / (.Area(diaChangeEnum.diaSolverReduced) * rho_m)
                q = Vo * Units_Mod.Convert_From_Feet("meters")
                ' Signed mdot goes to WaspMethod_PipeDP, while Vo used for the conversion below is
                ' the magnitude.
                DP = WaspMethod_PipeDP(pipeIndex, mdot, Cv, rho_l, rl, rho_s, tau_min, Cita, Vsm1, Vsm2, viscType, includeHanksMod, vsmModel, gradModel)

                If Vo < 0.01F Then Vo = 0.01F
                ' Same Darcy inversion as the other models, with the 0.01 ft/s floor applied
                ' first.
                globalDeclarations.PipeObj(pipeIndex).SLROutput_fm = 2.0# * DP / 0.0069444438888889 * 32.17404 * D / (lex * rho_m * Vo ^ 2)
                Return globalDeclarations.PipeObj(pipeIndex).SLROutput_fm
            End With
        End If
    End Function
#End Region

End Module
