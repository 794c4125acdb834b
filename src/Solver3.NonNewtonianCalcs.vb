' Computes friction factors for Bingham plastic, power-law and Herschel-Bulkley fluids, slurry
' deposition velocity estimates, friction derived from measured resistance data and weir loss
' coefficients, and runs post-solution checks that post warnings through
' GlobalDeclarations.MessageManager. All routines read shared state in GlobalDeclarations.PipeObj
' and JctObj, fluid and system data in ComponentData, and solver results such as OutputFlowPipe,
' the SLROutput fields and leg flows, so the checks rely on those results already being filled.
' The friction routines take Reynolds and Hedstrom numbers from callers, and HedstromNumber and
' HedstromNumberHB supply the latter from pipe or system viscosity data. The iterative ones report
' non-convergence by setting SolveMod.SolverError rather than throwing. Internal values are mostly
' foot-based, and conversion to the user's preferred units happens only when message text is
' built.
Partial Friend Module Solver3
	''' <summary>
	''' Posts one PipeVelocityBelowDiposition message for each open, flowing pipe whose fluid has
	''' solids added and whose mean velocity is below its SLROutput_Vsm50 limit.
	''' </summary>
	Friend Sub CheckDepositionVelocity()
		Dim ipipe As Integer
        Dim Vs, vsm As Single
		Dim s As String
		Dim s2 As String
		Dim Factor As Single

		For ipipe = 1 To GlobalDeclarations.MaxPipeIndex
            With GlobalDeclarations.PipeObj(ipipe)
                ' VB's And does not short-circuit, so the fluid lookup runs even for closed or
                ' zero-flow pipes.
                If ComponentData.SystemData.ProjectFluid(.FluidIndex).NumSolidsAdded >= 1 And .PipeClosedBy = "" And Math.Abs(.OutputFlowPipe) > 0.0 Then
                    ' Mean velocity from mass flow is |mdot| / (A·rho), taken on the
                    ' solver-reduced area so it matches the area the solver used.
                    Vs = Math.Abs(.OutputFlowPipe) / (.Area(GlobalDeclarations.diaChangeEnum.diaSolverReduced) * .rho)
                    ' The limit is converted with 3.28084 so both sides are compared in feet per
                    ' second; for example, a limit of 2 would become 6.56 and a pipe at 5 ft/s
                    ' would be reported.
                    vsm = .SLROutput_Vsm50 * 3.28084 'FT
                    If Vs < vsm Then
                        'Unit conversion
                        Factor = Units_Mod.Convert_From_FPS(ComponentData.ParameterData.PreferredUnits(3))
                        ' Both values share one conversion factor to preferred-unit slot 3, so the
                        ' message shows the actual and limiting velocity in the same units.
                        Vs = Vs * Factor
                        s = CommonNumbers.FormattedNumber(Vs, Vs, Vs, ComponentData.OutputData.Digits) & " " & ComponentData.ParameterData.PreferredUnits(3)
                        vsm = vsm * Factor
                        s2 = CommonNumbers.FormattedNumber(vsm, vsm, vsm, ComponentData.OutputData.Digits) & " " & ComponentData.ParameterData.PreferredUnits(3)
                        Dim args As New List(Of String)
                        args.Add(.NumberAndName(False, 1, True))
                        args.Add(s)
                        args.Add(s2)
                        GlobalDeclarations.MessageManager.addMessage(MessageMgr.messageTypeEnum.PipeVelocityBelowDiposition, args, .Number, False)
                    End If
                End If
            End With
		Next
	End Sub
	''' <summary>
	''' Estimates a limiting settling velocity for a pipe, in feet per second. It returns 0 when the
	''' fluid has no solids, returns a user-entered value directly when one exists, and otherwise
	''' evaluates a correlation from the SLROutput results.
	''' </summary>
	Friend Function SSLVsmEstimate(ByVal PipeIndex As Integer) As Single
        Dim f As Single
        Dim d50m As Double
        Dim Cd50 As Single
        Dim f1 As Double

        With GlobalDeclarations.PipeObj(PipeIndex)
            ' Either a non-positive volume fraction or no added solids means nothing can settle,
            ' so the estimate is 0.
            If ComponentData.SystemData.ProjectFluid(.FluidIndex).SolidVolFraction <= 0.0 Or ComponentData.SystemData.ProjectFluid(GlobalDeclarations.PipeObj(PipeIndex).FluidIndex).NumSolidsAdded = 0 Then
                SSLVsmEstimate = 0.0
                Exit Function
            End If
            ' A user value is converted to FPS here and returns before the final 3.28084 scaling,
            ' because that scaling applies only to the correlation result.
            If ComponentData.SystemData.ProjectFluid(.FluidIndex).VsmValue > 0 And CommonStrings.UnitsExist(ComponentData.SystemData.ProjectFluid(.FluidIndex).VsmUnits) Then
                SSLVsmEstimate = ComponentData.SystemData.ProjectFluid(.FluidIndex).VsmValue * Units_Mod.Convert_to_FPS(ComponentData.SystemData.ProjectFluid(.FluidIndex).VsmUnits)
                Exit Function
            End If
            ' The friction factor comes from the pipe's design factor times roughness for
            ' roughness type 4, or from SolveMod.f_factor in settling slurry mode; in any other
            ' case the function exits with its default return value of 0.
            If .RoughnessTypeSelect(GlobalDeclarations.diaChangeEnum.diaSolver) = 4 Then
                f = .DesignFactor(GlobalDeclarations.diaChangeEnum.diaSolver) * .RoughnessSelect(GlobalDeclarations.diaChangeEnum.diaSolver)
            ElseIf Workspace_Mod.SlurryMode() = GlobalDeclarations.slurrymodeEnum.slurrymodeSettling Then
                ' The mass flow passed to f_factor is the one that gives a velocity of 10 through
                ' the solver-reduced area.
                d50m = 10 * .rho * .Area(GlobalDeclarations.diaChangeEnum.diaSolverReduced)
                f = SolveMod.f_factor(PipeIndex, d50m, -1, True, -1, False, -1)
            Else
                Exit Function
            End If
            If .SLROutput_d50 > 0.0 Then
                ' Below a d50 of 0.15 the particle-size ratio term is used; otherwise, and when
                ' d50 is unset, the friction-based factor (0.018/f)^0.13 applies, which equals 1
                ' when f is 0.018.
                If .SLROutput_d50 < 0.15 Then 'Fine particles, heterogeneous suppension
                    ' Example: d50 = 0.1, IDMeters = 0.1 and SLROutput_Cd50 = 0.01 give Cd50 = 0.1
                    ' / (100 × 0.01) = 0.1, so f1 = 2 + 0.3 × (−1) = 1.7.
                    Cd50 = .SLROutput_d50 / (.IDMeters * 1000 * .SLROutput_Cd50)
                    f1 = 2 + 0.3 * CommonNumbers.log10(Cd50)
                    SSLVsmEstimate = f1 * CommonNumbers.Sqrt(19.62 * .IDMeters * (.SLROutput_Sm - .SLROutput_Sf) / ComponentData.SystemData.ProjectFluid(.FluidIndex).SolidVolFraction)
                Else 'Coarse particles, heterogeneous suspension
                    f1 = (0.018 / f) ^ 0.13
                    SSLVsmEstimate = f1 * CommonNumbers.Sqrt(19.62 * .IDMeters * (.SLROutput_Sm - .SLROutput_Sf) / ComponentData.SystemData.ProjectFluid(.FluidIndex).SolidVolFraction)
                End If
            Else
                f1 = (0.018 / f) ^ 0.13
                SSLVsmEstimate = f1 * CommonNumbers.Sqrt(19.62 * .IDMeters * (.SLROutput_Sm - .SLROutput_Sf) / ComponentData.SystemData.ProjectFluid(.FluidIndex).SolidVolFraction)
            End If
            ' A very small size ratio can make f1 negative, and this clamp keeps the estimate at 0
            ' instead.
            If SSLVsmEstimate < 0.0 Then SSLVsmEstimate = 0.0
        End With
        ' The correlation uses IDMeters, so its result is scaled by 3.28084 from metres to feet.
        SSLVsmEstimate = SSLVsmEstimate * 3.28084
	End Function
	''' <summary>
	''' With variable properties on, flags each junction whose open pipes disagree in density. If
	''' any junction is flagged, it adds one further message naming the application.
	''' </summary>
	Friend Sub CheckVariableDensityUse()
		Dim ijct, ipipe As Integer
		Dim bad, bad_density, bad_Fluids As Boolean
        Dim last_density As Single
		Dim last_Fluid As String
		Dim first_open As Boolean

		' The check is meaningful only when densities can vary, so it does nothing otherwise.
		If ComponentData.SystemData.VariableProperties <> VariablePropertiesEnum.varpropOn Then Exit Sub
		bad = False
		For ijct = 1 To GlobalDeclarations.MaxJctIndex
			bad_density = False
			' bad_Fluids starts True and stays True only while every open pipe carries the same
			' FluidName as the first open pipe.
			bad_Fluids = True
			first_open = False
			With GlobalDeclarations.JctObj(ijct)
				For ipipe = 1 To .NumberOfPipes
                    ' Closed pipes carry no flow into the junction, so they are skipped. Every
                    ' open pipe is compared with the first open pipe, not with the previous one.
                    If String.IsNullOrEmpty(GlobalDeclarations.PipeObj(.PipeIndex(ipipe)).PipeClosedBy) Then
                        If Not first_open Then
                            last_density = GlobalDeclarations.PipeObj(.PipeIndex(ipipe)).rho
                            last_Fluid = GlobalDeclarations.PipeObj(.PipeIndex(ipipe)).FluidName
                            first_open = True
                        Else
                            If first_open Then
                                With GlobalDeclarations.PipeObj(.PipeIndex(ipipe))
                                    ' NearRealNumbers is called with a closeness of 1 − 0.00001,
                                    ' so only a relative difference larger than about that
                                    ' tolerance sets bad_density.
                                    If CommonNumbers.NearRealNumbers(last_density, .rho, 1 - 0.00001) = False Then bad_density = True
                                End With
                                If last_Fluid <> GlobalDeclarations.PipeObj(.PipeIndex(ipipe)).FluidName Then bad_Fluids = False
                            End If
                        End If
                    End If
				Next
				' A gas property change junction is never flagged, and a splitter is exempt when
				' all its open pipes share one fluid name.
				If .JctType = CompTypeEnum.cInstGasPropChange Then
					bad_density = False
				ElseIf .JctType = CompTypeEnum.cSpliter And bad_Fluids Then
					bad_density = False
				End If
				If bad_density Then
                    Dim msg As New List(Of String)()
                    msg.Add(.NumberAndName(False, 1, True))
                    GlobalDeclarations.MessageManager.addMessage(MessageMgr.messageTypeEnum.JctDensityChange, msg, .Number, False)
					bad = True
				End If
			End With
		Next
		' The AppPerformsMassBalance message is added once, after the loop, no matter how many
		' junctions were flagged.
		If bad Then
            Dim message As New List(Of String)()
			message.Add(GlobalDeclarations.AFTAppName)
            GlobalDeclarations.MessageManager.addMessage(MessageMgr.messageTypeEnum.AppPerformsMassBalance, message, -1, False)
		End If
	End Sub

	''' <summary>
	''' Solves the laminar Bingham plastic friction relation by fixed-point iteration, multiplies it
	''' by 4, and blends in a turbulent term. Example: NRe = 2000 and NHe = 0 give a laminar value
	''' of 0.008 → 0.032, a turbulent term ≈ 0.019 and n = 21.7, so the blend stays ≈ 0.032.
	''' </summary>
	Friend Function fBinghamPlasticCalc(ByVal NRe As Double, ByVal NHe As Double) As Single
		Dim f1, F2, f, f0 As Double
		Dim relErr, eps As Single
		Dim count, max_count As Long
		Dim fbp As Double

		eps = 1E-06
		max_count = 10000

		' The initial guess is the relation with the quartic NHe term dropped, so with NHe = 0 the
		' first iteration already reproduces it and the loop ends.
		f = 16 / NRe * (1 + 1 / 6 * (NHe / NRe)) 'Initial guess
		relErr = 1
		count = 0
		' The iteration is capped at 10000 passes; because the test is count > max_count, it stops
		' after 10001.
		Do Until relErr < eps Or count > max_count
			count = count + 1
			f0 = f
			f = 16 / NRe * (1 + 1 / 6 * (NHe / NRe) - 1 / 3 * (NHe ^ 4 / (f0 ^ 3 * NRe ^ 7)))
			' The relative change is used when the previous value exceeds 1 and the absolute
			' change otherwise, which keeps the test from blowing up for small f.
			If f0 > 1 Then
				relErr = Math.Abs((f - f0) / f0)
			Else
				relErr = Math.Abs(f - f0)
			End If
		Loop
		' Hitting the cap is reported only if the last change is still above 10 × eps; otherwise
		' the nearly converged value is accepted silently.
		If count > max_count Then
			If relErr > eps * 10 Then SolveMod.SolverError = SolveMod.SolverErrorEnum.FRICTION_FACTOR_CONVERGENCE_ERROR
		End If

		f = f * 4 'Fanning

		' The turbulent term falls as NRe^0.193, and its exponent depends on NHe through
		' exp(−0.000029·NHe).
		f1 = -1.47 * (1 + 0.146 * Math.Exp(-0.000029 * NHe))
		F2 = 4 * 10 ^ f1 / (NRe ^ 0.193)
		' The blending exponent grows as NRe falls (for example 1.7 + 40000/2000 = 21.7), so at
		' low NRe the larger of the two terms dominates the blend.
		Dim n As Double = 1.7 + 40000 / NRe
		' A turbulent share below 0.1% is negligible, so the laminar value is returned directly.
		If (F2 / (f + F2)) < 0.001 Then 'Ignore turbulent contribution
			fBinghamPlasticCalc = f
			Exit Function
		End If
		Err.Clear()
		' Raising to a large n can overflow; both an infinite result and an exception fall back to
		' the laminar value.
		Try
			fbp = (f ^ n + F2 ^ n) ^ (1 / n)
			If Double.IsInfinity(fbp) Then
				fbp = f
			End If
		Catch ex As Exception
			fbp = f
		End Try
		fBinghamPlasticCalc = fbp
	End Function
	''' <summary>
	''' Blends a laminar value of 64/NRePL with a turbulent/transitional value, using a logistic
	''' weight centred on a critical Reynolds number that rises as n falls.
	''' </summary>
	Friend Function fPowerLawCalc(ByVal NRePL As Single, ByVal n As Single) As Single
		Dim f1 As Double
		Dim F2, Fpl, fc As Single
		Dim delta As Single
		Dim gamma As Single
		Dim nb As Single

		Fpl = 64 / NRePL
		f1 = 0.0682 * n ^ -0.5
		F2 = 4 * f1 / (NRePL ^ (1 / (1.87 + 2.39 * n)))
		f1 = 0.000716 * Math.Exp(-5.24 * n)
		fc = f1 * (NRePL ^ (0.414 + 0.757 * n))
		' The critical Reynolds number is 2100 at n = 1 and, for example, 2537.5 at n = 0.5.
		nb = 2100 + 875 * (1 - n)
		gamma = NRePL - nb
		' More than 500 below the critical value, the weight is effectively zero, so the laminar
		' value is returned without evaluating 4^−gamma.
		If gamma < -500 Then
			fPowerLawCalc = Fpl
			Exit Function
		End If
		' The weight delta is 0.5 exactly at the critical value and approaches 1 within a few
		' units above it, so the switch is sharp but continuous.
		delta = 1 / (1 + 4 ^ -gamma)
		' Combining with the −8 power makes the smaller of F2 and fc govern the non-laminar part.
		fPowerLawCalc = (1 - delta) * Fpl + delta / (F2 ^ -8 + fc ^ -8) ^ 0.125
	End Function
	''' <summary>
	''' Finds the Herschel-Bulkley friction factor with a bracketed Newton root finder, using a
	''' turbulent implicit equation above NReHBCr and the laminar yield-stress relation otherwise.
	''' The result is the last evaluated point times 4, even when the root finder reports an error.
	''' </summary>
	Friend Function fHerschelBulkleyCalc(ByVal NReHB As Double, ByVal n As Single, ByVal NHeHB As Double, ByVal NReHBCr As Double, ByVal Rho1 As Single, ByVal V As Single, ByVal Sy As Single) As Single
		Dim y, f As Double
		Dim i As Integer
		Dim err As CommonRootFinders.RootFinderErrorEnum
		Dim tolerance As Double
		Dim NewX As Double
		Dim fb As Double
		Dim ftb As Double
		Dim a, b, x0 As Double
		Dim sigma As Double
		Dim B1 As Double
		tolerance = 0.00001
		i = 10000
		' The bracket scales with 1/NReHB. For NReHB = 1000 it is [0.0128, 12.8] with a start of
		' 0.16 and a tolerance of 1e-5.
		a = 12.8 / NReHB
		b = 1000 * a
		x0 = 160 / NReHB
		Dim n1 As New CommonRootFinders.NewtonBracketed(a, b, x0, i, tolerance)
		' Both branches report residual y and its derivative ftb. Any exception, such as a log of
		' a non-positive number, is recorded as an errored evaluation instead of aborting.
		If NReHB > NReHBCr Then 'Use modified friction factor formula
			Do
				NewX = n1.GetNextEvaluation(False)
				Try
					f = 16 * (2 * NHeHB) ^ (n / (2 - n)) * (n / (3 * n + 1)) ^ (2 * n / (2 - n)) / (NewX * NReHB ^ (2 / (2 - n)))
					fb = 0.45 - 2.75 / n + 1.97 * Math.Log(1 - f) / n + 1.97 * Math.Log(NReHB * ((3 * n + 1) / (4 * n)) ^ n * NewX ^ (1 - n / 2)) / n
					' ftb is the derivative of the residual with respect to NewX; the trailing −1
					' is the derivative of the −NewX term.
					ftb = -2 * fb ^ -3 * (1.97 / n) * ((1 - f) ^ -1 * (16 * (2 * NHeHB) ^ (n / (2 - n)) * (n / (3 * n + 1)) ^ (2 * n / (2 - n)) / NReHB ^ (2 / (2 - n))) / NewX ^ 2 + (1 - n / 2 / NewX)) - 1
					y = fb ^ -2 - NewX
					n1.AddEvaluation(NewX, y, ftb)
				Catch ex As Exception
					n1.AddErroredEvaluation(NewX)
				End Try
			Loop Until n1.IterationComplete(err)
			' A failed first search is retried below the original bracket, on [a/1000, 0.95·a],
			' with the same start point and limits. For NReHB = 1000 this is about [1.28e-5,
			' 0.01216].
			If err Then
				err = CommonRootFinders.RootFinderErrorEnum.None
                b = 0.95 * a : a = a / 1000
				Dim n2 As New CommonRootFinders.NewtonBracketed(a, b, x0, i, tolerance)
				Do
					NewX = n2.GetNextEvaluation(False)
					Try
						f = 16 * (2 * NHeHB) ^ (n / (2 - n)) * (n / (3 * n + 1)) ^ (2 * n / (2 - n)) / (NewX * NReHB ^ (2 / (2 - n)))
						fb = 0.45 - 2.75 / n + 1.97 * Math.Log(1 - f) / n + 1.97 * Math.Log(NReHB * ((3 * n + 1) / (4 * n)) ^ n * NewX ^ (1 - n / 2)) / n
						ftb = -2 * fb ^ -3 * (1.97 / n) * ((1 - f) ^ -1 * (16 * (2 * NHeHB) ^ (n / (2 - n)) * (n / (3 * n + 1)) ^ (2 * n / (2 - n)) / NReHB ^ (2 / (2 - n))) / NewX ^ 2 + (1 - n / 2 / NewX)) - 1
						y = fb ^ -2 - NewX
						n2.AddEvaluation(NewX, y, ftb)
					Catch ex As Exception
						n2.AddErroredEvaluation(NewX)
					End Try
				Loop Until n2.IterationComplete(err)
			End If
			If err Then SolveMod.SolverError = SolveMod.SolverErrorEnum.FRICTION_FACTOR_CONVERGENCE_ERROR
		Else
			' The laminar branch reuses n1. It runs only when the turbulent branch does not, so n1
			' is never shared between the two.
			Do
				NewX = n1.GetNextEvaluation(False)
				Try
					' B1 is the yield stress divided by the wall stress implied by the trial
					' friction factor, NewX·rho·V²/2.
					B1 = Sy / (NewX * Rho1 * V ^ 2 / 2)
					sigma = ((3 * n + 1) ^ n * (1 - B1) ^ (1 + n) * ((1 - B1) ^ 2 / (3 * n + 1) + 2 * B1 * (1 - B1) / (2 * n + 1) + B1 ^ 2 / (1 + n)) ^ n)
					f = (1 - B1) ^ 2 / (3 * n + 1) + 2 * B1 * (1 - B1) / (2 * n + 1) + B1 ^ 2 / (1 + n)
					ftb = -16 / sigma ^ 2 / NReHB * (3 * n + 1) ^ n * (-Sy / (0.5 * NewX ^ 2 * Rho1 * V ^ 2)) * (1 - B1) ^ n * f ^ n * ((1 - B1) * 2 * n * f ^ -1 * (B1 - 1 / (3 * n + 1) + (-2 * B1 + 1 / (2 * n + 1)) + B1 / (1 + n)) - (1 + n)) - 1
					' The residual is zero when NewX equals 16/(sigma·NReHB).
					y = 16 / (sigma * NReHB) - NewX
					n1.AddEvaluation(NewX, y, ftb)
				Catch ex As Exception
					n1.AddErroredEvaluation(NewX)
				End Try
			Loop Until n1.IterationComplete(err)
			If err Then
				err = CommonRootFinders.RootFinderErrorEnum.None
                b = 0.95 * a : a = a / 1000
				Dim n2 As New CommonRootFinders.NewtonBracketed(a, b, x0, i, tolerance)
				Do
					NewX = n2.GetNextEvaluation(False)
					Try
						B1 = Sy / (NewX * Rho1 * V ^ 2 / 2)
						sigma = ((3 * n + 1) ^ n * (1 - B1) ^ (1 + n) * ((1 - B1) ^ 2 / (3 * n + 1) + 2 * B1 * (1 - B1) / (2 * n + 1) + B1 ^ 2 / (1 + n)) ^ n)
						f = (1 - B1) ^ 2 / (3 * n + 1) + 2 * B1 * (1 - B1) / (2 * n + 1) + B1 ^ 2 / (1 + n)
						ftb = -16 / sigma ^ 2 / NReHB * (3 * n + 1) ^ n * (-Sy / (0.5 * NewX ^ 2 * Rho1 * V ^ 2)) * (1 - B1) ^ n * f ^ n * ((1 - B1) * 2 * n * f ^ -1 * (B1 - 1 / (3 * n + 1) + (-2 * B1 + 1 / (2 * n + 1)) + B1 / (1 + n)) - (1 + n)) - 1
						y = 16 / (sigma * NReHB) - NewX
						n2.AddEvaluation(NewX, y, ftb)
					Catch ex As Exception
						n2.AddErroredEvaluation(NewX)
					End Try
				Loop Until n2.IterationComplete(err)
			End If
			If err Then SolveMod.SolverError = SolveMod.SolverErrorEnum.FRICTION_FACTOR_CONVERGENCE_ERROR
		End If
		fHerschelBulkleyCalc = NewX * 4 'Fanning
	End Function
	''' <summary>
	''' Bingham Hedstrom number D²·rho·Sy/Rc², using the solver-reduced diameter in feet. Example: D
	''' = 0.5, rho = 62.4, Sy = 0.1 and Rc = 0.01 give 15600.
	''' </summary>
	Friend Function HedstromNumber(ByVal PipeIndex As Integer) As Double
		Dim Sy As Single
		Dim Rce As Single
		Dim rho1 As Single

		With GlobalDeclarations.PipeObj(PipeIndex)
			If .rho > 0.0 Then
				rho1 = .rho
			Else
				rho1 = ComponentData.SystemData.Density * Units_Mod.Convert_To_lbm_ft3(ComponentData.SystemData.DensityUnits)
			End If
			' VariableProperties 1 takes yield stress and coefficient from the pipe's own
			' viscosity data, and 0 takes them from the system-wide data.
			Select Case ComponentData.SystemData.VariableProperties
				Case 1
					Sy = .ViscosityData.SyBinghamSolver
					Rce = .ViscosityData.RcBinghamSolver
				Case 0
					With ComponentData.SystemData.ViscosityData
						Sy = .SyBinghamSolver
						Rce = .RcBinghamSolver
					End With
			End Select
			HedstromNumber = (.IDFeet(GlobalDeclarations.diaChangeEnum.diaSolverReduced) ^ 2) * rho1 * Sy / (Rce ^ 2)
		End With
	End Function
	''' <summary>
	''' The Herschel-Bulkley form raises Sy to (2−n)/n and K to 2/n. With n = 1 it reduces to the
	''' Bingham expression, and the density and property sources are the same as in HedstromNumber.
	''' </summary>
	Friend Function HedstromNumberHB(ByVal PipeIndex As Integer) As Double
		Dim Sy As Single
		Dim RceHB As Single
		Dim rho1 As Single
		Dim nHB As Single

		With GlobalDeclarations.PipeObj(PipeIndex)
			If .rho > 0.0 Then
				rho1 = .rho
			Else
				rho1 = ComponentData.SystemData.Density * Units_Mod.Convert_To_lbm_ft3(ComponentData.SystemData.DensityUnits)
			End If
			Select Case ComponentData.SystemData.VariableProperties
				Case 1
					Sy = .ViscosityData.SyHerschelBulkleySolver
					RceHB = .ViscosityData.KHerschelBulkleySolver
					nHB = .ViscosityData.nHerschelBulkleySolver
				Case 0
					With ComponentData.SystemData.ViscosityData
						Sy = .SyHerschelBulkleySolver
						RceHB = .KHerschelBulkleySolver
						nHB = .nHerschelBulkleySolver
					End With
			End Select
			HedstromNumberHB = (.IDFeet(GlobalDeclarations.diaChangeEnum.diaSolverReduced) ^ 2) * rho1 * Sy ^ ((2 - nHB) / nHB) / (RceHB ^ (2 / nHB))
		End With
	End Function
	''' <summary>
	''' Posts InitialCostDesignReqViolated when a non-monetary optimization has a maximum initial
	''' cost set and the original design's cost, converted from US dollars to the limit's units,
	''' exceeds that limit.
	''' </summary>
	Private Sub DispGenCostConstraintWarning(ByVal LocalList As System.Windows.Forms.ListBox)
		Dim Ic As Double
		Dim test, test2 As Double
		Dim unitstyle As ComponentData.unitstyleEnum

        ' A limit of 0 counts as set, because the test is >= 0.
        If Optimization_Mod.CostSettings.MaxInitialCost >= 0.0 And Optimization_Mod.OptimizationData.ObjectiveCategory = Optimization_Mod.optobjCategoryEnum.optobjCatNonMonetary Then
            Ic = Optimization_Mod.OriginalDesignInitalCost * Units_Mod.Convert_From_USDollars(Optimization_Mod.CostSettings.MaxInitialCostUnits)
            test = Ic
            test2 = Optimization_Mod.CostSettings.MaxInitialCost
            If test > test2 Then
                unitstyle = ComponentData.OutputData.UnitStyle
                Dim formatstring As String
                formatstring = CommonStrings.BuildFormatString(ComponentData.OutputData.SubtotalNumDecimal)
                Dim args As New List(Of String)
                args.Add(CommonStrings.FormatCostValue(CSng(Ic), unitstyle, -1, formatstring) & " " & Optimization_Mod.CostSettings.MaxInitialCostUnits)
                args.Add(CommonStrings.FormatCostValue(Optimization_Mod.CostSettings.MaxInitialCost, unitstyle, -1, formatstring) & " " & Optimization_Mod.CostSettings.MaxInitialCostUnits)
                GlobalDeclarations.MessageManager.addMessage(MessageMgr.messageTypeEnum.InitialCostDesignReqViolated, args, -1, False)
            End If
        End If
	End Sub
	''' <summary>
	''' Returns the friction factor at mdot divided by a reference factor taken at the mass flow a
	''' velocity of 1,000,000 would give through the input-reduced area. The two f_factor calls
	''' differ in their sixth argument.
	''' </summary>
	Private Function EquivalentLengthMultiplier(ByVal ipipe As Integer, ByVal mdot As Double) As Single
		Dim fcomp As Double
        Dim fQ As Double
        Dim rho1 As Single
        Dim v As Single

        With GlobalDeclarations.PipeObj(ipipe)
            If .rho > 0.0 Then
                rho1 = .rho
            Else
                rho1 = 62.375
            End If
            v = 1000000
            fcomp = rho1 * .Area(GlobalDeclarations.diaChangeEnum.diaInputReduced) * v
            fQ = SolveMod.f_factor(ipipe, fcomp, -1, False, -1, False, -1)
            EquivalentLengthMultiplier = SolveMod.f_factor(ipipe, mdot, -1, False, -1, True, -1) / fQ
        End With
	End Function
    ''' <summary>
    ''' Derives a friction factor from interpolated resistance data at the pipe's current velocity
    ''' by rearranging the Darcy relation with g = 32.17404, so f = fc·2·g·D/V². Zero flow returns
    ''' 1.
    ''' </summary>
    Friend Function fNSLScaleUp(ByVal PipeIndex As Integer, mdot As Double) As Single
        ' Only in EXE mode does a runtime error in the rest of the function resume at the next
        ' statement.
        If GlobalDeclarations.EXE_Mode Then On Error Resume Next

        Dim rho As Single
        Dim vel As Single
        Dim fc As Single

        With GlobalDeclarations.PipeObj(PipeIndex)
            If .rho > 0 Then
                rho = .rho
            Else
                rho = ComponentData.SystemData.Density * Units_Mod.Convert_To_lbm_ft3(ComponentData.SystemData.DensityUnits)
            End If

            vel = Math.Abs(mdot / (rho * .Area(GlobalDeclarations.diaChangeEnum.diaSolverReduced)))
            If vel > 0 Then
                ' Velocities below 0.01 are raised to 0.01 before the lookup and the division by
                ' V², so a velocity of 0.005 is evaluated as 0.01.
                If vel < 0.01 Then vel = 0.01
                fc = .NSLResistanceData.GetInterpolatedValue(vel, 1, True, False, 0) / 100
                fNSLScaleUp = fc * 2 * 32.17404 * .IDFeet(GlobalDeclarations.diaChangeEnum.diaSolverReduced) / (vel ^ 2)
            Else
                fNSLScaleUp = 1
            End If
        End With
    End Function
	''' <summary>
	''' ByRef is only read here. It returns True only for a pump with at least two configurations in
	''' which every flag below is set.
	''' </summary>
	Friend Function IsPumpOKForReliability(ByRef JctIndex As Integer) As Boolean
        'Checks to see if the pump is setup to use the Pump Module. This goes beyond just pump operation.
        'For example, having an impellar size outside of range is okay for normal operation, but is
        'a problem for optimization or Monte Carlo.  Some essential data is missing as well, such as
        'RPM.  Here, we check to see if everything is there and that all variables are inside the
        'range of the data.
        Dim bad_imp_dia As Boolean
        Dim bad_eff As Boolean
        Dim bad_rpm As Boolean
        Dim icfg As Integer
        Dim ImpDia As Single

        With GlobalDeclarations.JctObj(JctIndex)
            bad_imp_dia = False
            bad_eff = False
            bad_rpm = False
            IsPumpOKForReliability = False
            If .JctType <> CompTypeEnum.cPump Then
                Exit Function
            End If
            With .JPump
                'If - only one configuration (either one pump configuration or curves), not enough information
                If .NumConfigs >= 2 Then

                    For icfg = 1 To .NumConfigs
                        If icfg = 1 Then
                            ImpDia = .PumpConfig(icfg).ImpellerDia
                        Else
                            If ImpDia <> .PumpConfig(icfg).ImpellerDia Then
                                bad_imp_dia = True
                            End If
                        End If
                        'Check that one efficiency system has been selected for at least ONE pump configuration
                        If .PumpConfig(icfg).BEPUser > 0.0 And CommonStrings.UnitsExist(.PumpConfig(icfg).BEPUserUnits) Then
                            'Efficincy data has been selected for this pump configuration
                            bad_eff = True
                        Else
                            If .PowerType = pumppowerEnum.pumppowerCurves Then
                                If .EfficiencyDataExists(icfg) Then
                                    'User has used power curves, so at least one efficiency curve
                                    'must exist
                                    bad_eff = True
                                End If
                            End If
                        End If
                        'Check that at least one pump configuration has an RPM entry
                        'Note: not every configuration needs an RPM entry
                        If .PumpConfig(icfg).RPM > 0.0 Then
                            bad_rpm = True
                        End If
                    Next
                End If
            End With
            'The pump configurations flagged in bad_xxx are okay for Monte Carlo or optimization simulation
            If bad_imp_dia And bad_eff And bad_rpm Then
                IsPumpOKForReliability = True
            End If
        End With
    End Function
	''' <summary>
	''' Returns a loss coefficient for a weir junction from the pressure difference across it and
	''' the flow in its positive-signed pipe, or −1 when UseDownstreamAreaData is negative.
	''' </summary>
	Friend Function GetWeirKValue(ByVal JctIndex As Integer) As Single
		Dim dPWeir As Double
		Dim ipipe, ipipe1 As Integer
		Dim LegsAtJct As Integer
		Dim iLeg As Integer

		If GlobalDeclarations.JctObj(JctIndex).JWeir.UseDownstreamAreaData < 0 Then
			GetWeirKValue = -1
			Exit Function
		End If
		ipipe = 0
		ipipe1 = 0
		With GlobalDeclarations.JctObj(JctIndex)
			' ipipe takes a positive-signed pipe and ipipe1 a negative-signed one from the first
			' two connections. If both are positive, the second connection wins.
			If .PipeIndexSigned(1) > 0 Then
				ipipe = .PipeIndex(1)
			ElseIf .PipeIndexSigned(1) < 0 Then
				ipipe1 = .PipeIndex(1)
			End If
			If .PipeIndexSigned(2) > 0 Then
				ipipe = .PipeIndex(2)
			ElseIf .PipeIndexSigned(2) < 0 Then
				ipipe1 = .PipeIndex(2)
			End If
		End With
		' The first leg is used when its signed index is negative, otherwise the second. With no
		' leg, dPWeir keeps its default of 0 and the result is 0.
		If GlobalDeclarations.JctObj(JctIndex).LegsAtJctSigned(1) < 0 Then
			LegsAtJct = GlobalDeclarations.JctObj(JctIndex).LegsAtJct(1)
		Else
			LegsAtJct = GlobalDeclarations.JctObj(JctIndex).LegsAtJct(2)
		End If
		If LegsAtJct > 0 Then
			With SolveMod.SolverLegObj(LegsAtJct)
				iLeg = .LastJctIndex
				' The difference uses InOutJctPress slot 3 against the stagnation pressure at the
				' leg's LastJctIndex, adjusted by the leg's added pressure and its resistance
				' times flow squared.
				dPWeir = SolveMod.InOutJctPress(JctIndex, 3) - GlobalDeclarations.JctObj(iLeg).OutputPressureStag + .dPAddLeg - .RLeg * (Math.Abs(.FlowLeg) ^ 2)
				' An elevation head between the weir's first pipe elevation and the downstream
				' liquid level is added, using the density of the negative-signed pipe.
				dPWeir = dPWeir + (GlobalDeclarations.JctObj(JctIndex).JWeir.PipeElevFt(1, False) - GlobalDeclarations.JctObj(JctIndex).JWeir.LiquidDownElevationFt) * SolveMod.G * 0.0002158399718807119 * GlobalDeclarations.PipeObj(ipipe1).rho
			End With
		End If
		' A negative difference is clamped so the coefficient is never negative.
		If dPWeir < 0 Then dPWeir = 0
		' K = 2·ΔP·rho·A²/mdot², which is 2·ΔP/(rho·V²) written with mass flow, followed by the
		' fixed unit scaling.
		GetWeirKValue = 2 * dPWeir * (GlobalDeclarations.PipeObj(ipipe).rho * (GlobalDeclarations.PipeObj(ipipe).Area(GlobalDeclarations.diaChangeEnum.diaSolverReduced) ^ 2)) / (GlobalDeclarations.PipeObj(ipipe).OutputFlowPipe ^ 2) * 32.17404 / 0.0069444438888889
	End Function

End Module
