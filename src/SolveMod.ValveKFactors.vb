' Computes the loss factor K for swing check, translating check and relief valve junctions from
' the current mass flow. The two check-valve routines first test whether the flow is large enough
' to hold the disk fully open. If it is not, they solve the disk's torque or force balance by a
' damped Newton iteration clamped to the travel range, and they re-read the Cv-versus-position
' line constants from the valve object at every trial position. The relief routine picks its Cv
' from the nozzle state, a blowdown-to-overpressure line, data interpolation with relaxation, or a
' cubic solved on a linear Cv segment. The check-valve routines convert Cv to K through
' K_From_Cv_Fathom and divide by BaseAreaRatio squared, and the relief routine does the same
' unless it returns early for a closed or open nozzle. They also write the chosen Cv back to the
' junction object, where the relief relaxation reads it on the next call.
Option Strict Off
Option Explicit On
Imports System.Math
Partial Module SolveMod

	''' <summary>
	''' Returns 0 for a junction that is not a check valve, and also when the iteration fails away
	''' from the closed end. Position is an angle in degrees: ThetaMin is the fully open end and
	''' ThetaMax the closed end.
	''' </summary>
	Private Function FindKFactorSwingCheckValve(ByRef JctIndex As Integer, ByRef LossType As Integer, ByRef mdot As Double, ByRef PipeIndex As Integer, Optional ByRef PipeAreaForLoss As Single = -1) As Double

		'----------------------------------------------------------------------------------------------------
		' Name: FindKFactorSwingCheckValve
		'
		' Description:
		'   This function determines the disk angle of the swing check valve for the given flow
		'  and from it the loss factor of the valve.
		'
		' Output:  KFactor
		'
		' 9/13/99 previously, the Swing Check Valve was solved with no regard to whether
		'  it was open or closed; to save time, first determine the radicals, then find the
		'  kfactor based on this.
		'----------------------------------------------------------------------------------------------------

		Dim phi1, phi2 As Single
		Dim ConnectingPipe As Integer
		Dim posC, CVpos, cvNeg, LastCV, Theta As Single
		Dim DiskWeight, DiskArea, LengthToCG, SpringConst, LeverCGLocation, LeverTotalWeight As Single
		Dim ThetaMin, ThetaMax, ValveOrientationAngle, LeverAngleWhenClosed As Single
		Dim ThetaS, ThetaSpring As Single
		Dim StepSizeReversals As Integer
		Dim iIter As Integer
		Dim Converged As Boolean
		Dim radPerDegree As Single
		Dim LossCoeff, Tolerance, StepForward, Rho, CVSqrtMinTheta As Single
		Dim LastThetaSwingCheck, LastCVSwingCheck, KFactor As Single

		radPerDegree = Pi / 180

		If Not (GlobalDeclarations.JctObj(JctIndex).JctType = JunctionTypes.CheckValve) Then Return Nothing

		With GlobalDeclarations.JctObj(JctIndex).JCheckValve
			DiskWeight = .DiskWeightLbf
			DiskArea = .DiskAreaFt2
			LengthToCG = .LengthToCGFt
			SpringConst = .SpringConstant
			ThetaSpring = .ThetaS
			ThetaMin = .ThetaMin
			ThetaMax = .ThetaMax
			ValveOrientationAngle = .ValveOrientationAngle
			LeverCGLocation = .LeverCGLocationFt
			LeverTotalWeight = .LeverTotalWeightlbf
			LeverAngleWhenClosed = .LeverAngle

			' LossType 0 takes the user value directly as Cv, and LossType 7 converts it from Kv.
			Select Case .LossType
				Case 0
					LossCoeff = .LossValueUser
				Case 7
					LossCoeff = Units_Mod.Kv_To_Cv(.LossValueUser)
			End Select

		End With

		With GlobalDeclarations.JctObj(JctIndex)
			' The first connecting pipe is used when its signed index is positive, otherwise the
			' second; the density comes from this pipe.
			If .PipeIndexSigned(1) > 0 Then
				ConnectingPipe = .PipeIndex(1)
			Else
				ConnectingPipe = .PipeIndex(2)
			End If
		End With

		iIter = 0
		Tolerance = 0.00001

		' The Newton start is the middle of the travel, e.g. ThetaMin 0 and ThetaMax 80 give 40.
		ThetaS = (ThetaMax + ThetaMin) / 2

		Rho = GetRhoAtJct(JctIndex, ConnectingPipe)

		' The ByRef outputs describe the valve at the given angle: Cv = cvNeg*Theta + LastCV, and
		' CVpos*Theta + posC adds a linear torque term.
		Call GlobalDeclarations.JctObj(JctIndex).JCheckValve.GetCvThetaLineConstants(JctIndex, ThetaMin, LastCV, cvNeg, posC, CVpos)

		' phi1 is the disk weight moment; phi2 scales mdot*|mdot|/Cv^2 into the same torque units,
		' using the density Rho.
		phi1 = DiskWeight * LengthToCG
		phi2 = 144 * LengthToCG * DiskArea / (0.0022280100000000003 ^ 2 * Rho * 62.375)

		' Setting the torque balance to zero at ThetaMin with Cv = LossCoeff gives mdot^2 =
		' LossCoeff^2/phi2 * (sum of torques), so its root is the least flow that pins the disk
		' fully open.
		Dim RadicandCvMinTheta As Object = ((LossCoeff ^ 2) / phi2) * ((phi1 * Cos((ThetaMin - ValveOrientationAngle) * radPerDegree)) + (LeverTotalWeight * LeverCGLocation * Cos((ThetaMin - ValveOrientationAngle - LeverAngleWhenClosed) * radPerDegree)) + SpringConst * (ThetaSpring - ThetaMin) + (CVpos * ThetaMin) + posC)
		CVSqrtMinTheta = CommonNumbers.Sqrt(RadicandCvMinTheta)

		' Negative flows never pass this test and always go to the iteration.
		If mdot >= CVSqrtMinTheta Then
			'   Valve completely open
			LastCVSwingCheck = LossCoeff
			LastThetaSwingCheck = ThetaMin

		Else

			Dim DeriveResult, DeriveDerivative As Single

			StepSizeReversals = 0
			StepForward = 1
			Converged = False

			Call GlobalDeclarations.JctObj(JctIndex).JCheckValve.GetCvThetaLineConstants(JctIndex, ThetaS, LastCV, cvNeg, posC, CVpos)

			' The residual is disk gravity torque plus lever torque plus spring torque plus the
			' linear term, minus the flow torque. The derivative carries radPerDegree because the
			' angles are in degrees; Sin(V - Theta) here equals -Sin(Theta - V) in the loop form.
			DeriveResult = (phi1 * Cos(((ThetaS - ValveOrientationAngle) * radPerDegree)) + LeverTotalWeight * LeverCGLocation * Cos((ThetaS - ValveOrientationAngle - LeverAngleWhenClosed) * radPerDegree) + SpringConst * (ThetaSpring - ThetaS) + CVpos * ThetaS + posC - phi2 * mdot * Abs(mdot) / ((cvNeg * ThetaS + LastCV) ^ 2))
			DeriveDerivative = ((2 * phi2 * cvNeg * mdot * (Abs(mdot))) / ((LastCV + cvNeg * ThetaS) ^ 3)) + (phi1 * Sin(((ValveOrientationAngle - ThetaS) * radPerDegree)) * radPerDegree) + (LeverTotalWeight * LeverCGLocation * radPerDegree * Sin((ValveOrientationAngle + LeverAngleWhenClosed - ThetaS) * radPerDegree)) - SpringConst + CVpos

			' When the midpoint already balances within tolerance, the loop is skipped and iIter
			' stays 0.
			If Abs(DeriveResult) >= Tolerance Then  ' if we need to --------------------------------------------------
				Do While Not Converged  'derivative must be computed once before loop is entered

					iIter = iIter + 1
					' StepForward damps the Newton step; it starts at 1 and is cut tenfold after
					' each block of 10000 iterations.
					Theta = ThetaS - ((DeriveResult / DeriveDerivative) * StepForward)

					'check limits of x and, if necessary, modify x and flags so loop will not be exited
					If Theta < ThetaMin Then 'x is below lower limit
						Theta = (ThetaS + ThetaMin) / 2
						If Abs(ThetaS - ThetaMin) < 0.001 Then Converged = True
					ElseIf Theta > ThetaMax Then 'x is above upper limit
						Theta = (ThetaMax + ThetaS) / 2
						If Abs(ThetaS - ThetaMax) < 0.001 Then Converged = True
					End If

					' The constants are re-read at the new angle because they depend on the angle.
					Call GlobalDeclarations.JctObj(JctIndex).JCheckValve.GetCvThetaLineConstants(JctIndex, Theta, LastCV, cvNeg, posC, CVpos)

					'----------------------------------------------------------------
					DeriveResult = (phi1 * Cos(((Theta - ValveOrientationAngle) * radPerDegree)) _
								+ LeverTotalWeight * LeverCGLocation * Cos((Theta - ValveOrientationAngle - LeverAngleWhenClosed) * radPerDegree) _
								+ SpringConst * (ThetaSpring - Theta) _
								- phi2 * mdot * Abs(mdot) / ((cvNeg * Theta + LastCV) ^ 2) _
								+ CVpos * Theta + posC)
					'----------------------------------------------------------------
					DeriveDerivative = ((2 * phi2 * cvNeg * mdot * (Abs(mdot))) _
										/ ((LastCV + cvNeg * Theta) ^ 3)) _
										- phi1 * radPerDegree * Sin(((Theta - ValveOrientationAngle) * radPerDegree)) _
										- LeverTotalWeight * LeverCGLocation * radPerDegree * Sin((Theta - ValveOrientationAngle - LeverAngleWhenClosed) * radPerDegree) _
										- SpringConst + CVpos
					ThetaS = Theta

					' Each block of more than 10000 iterations cuts the step tenfold and restarts
					' the count. After four cuts (step 0.0001) the next block ends the loop with
					' iIter still above 10000, which the checks below read as non-convergence.
					If (iIter > 10000) Then
						If (StepSizeReversals > 3) Then
							Converged = True
						Else
							StepForward = StepForward * 0.1
							StepSizeReversals = StepSizeReversals + 1
							iIter = 0
						End If
					ElseIf Abs(DeriveResult) <= Tolerance Then
						Converged = True
					ElseIf Abs(ThetaS) > 1 Then
						If Abs(DeriveResult / ThetaS) <= Tolerance Then
							Converged = True
						End If
					End If

				Loop
			End If

			LastThetaSwingCheck = ThetaS

			' A non-converged angle within 0.01 of ThetaMax is taken as closed and given the small
			' Cv 0.01.
			If (iIter > 10000) Then
				If Abs(LastThetaSwingCheck - ThetaMax) < 0.01 Then
					'		converged on a theta very close to maximum --> assume closed
					GlobalDeclarations.JctObj(JctIndex).JCheckValve.SwingCheckValveClosedOnTorque = True
					GlobalDeclarations.JctObj(JctIndex).JCheckValve.SteadyTheta = ThetaMax
					LastCVSwingCheck = 0.01
				Else
					' The warning is suppressed in EXE mode. Either way the function leaves with
					' its default value 0 and without storing a new Cv or Kv.
					If Not GlobalDeclarations.EXE_Mode Then
						Call ErrorReport("modSolve-FindKFactorCheckValve",
							"Swing Check Valve Iteration Error",
							"Swing Check Valve Iteration Error with Numerical Method.  OK to switch to parabolic solver",
							ErrorReportErrorSeverity.WarningMessage,
							"Junction Index", CStr(JctIndex),
							"LossType", CStr(LossType),
							"Mass Flow (lb/s)", CStr(mdot),
							"PipeIndex", CStr(PipeIndex),
							"Iteration Number ", CStr(iIter))
					End If
					Exit Function
				End If

			ElseIf Abs(LastThetaSwingCheck - ThetaMax) < 0.001 Then
				GlobalDeclarations.JctObj(JctIndex).JCheckValve.SwingCheckValveClosedOnTorque = True
				GlobalDeclarations.JctObj(JctIndex).JCheckValve.SteadyTheta = 0.0#
				LastCVSwingCheck = 0.01
			ElseIf Abs(LastThetaSwingCheck - ThetaMin) < 0.001 Then
				GlobalDeclarations.JctObj(JctIndex).JCheckValve.SteadyTheta = ThetaMin
				LastCVSwingCheck = LossCoeff
			Else


				' The Cv is evaluated on the line at the final angle, e.g. cvNeg -2, LastCV 200
				' and angle 30 give 140.
				Call GlobalDeclarations.JctObj(JctIndex).JCheckValve.GetCvThetaLineConstants(JctIndex, ThetaS, LastCV, cvNeg, posC, CVpos)
				GlobalDeclarations.JctObj(JctIndex).JCheckValve.SteadyTheta = LastThetaSwingCheck
				LastCVSwingCheck = cvNeg * LastThetaSwingCheck + LastCV

			End If

		End If

		' Dividing by BaseAreaRatio^2 scales K to the base area, e.g. a ratio of 0.5 multiplies K
		' by 4.
		KFactor = Solver3.K_From_Cv_Fathom(PipeIndex, LastCVSwingCheck)

		KFactor = KFactor / (GlobalDeclarations.JctObj(JctIndex).BaseAreaRatio ^ 2) 'account for difference in base pipe area and intermediate pipe area

		FindKFactorSwingCheckValve = KFactor

		' SteadyTheta ends as LastThetaSwingCheck whatever the branches above assigned.
		With GlobalDeclarations.JctObj(JctIndex).JCheckValve
			.LastCv = LastCVSwingCheck
			.SteadyCV = LastCVSwingCheck '-----------------------------------------
			.LastKv = Units_Mod.Cv_To_Kv(LastCVSwingCheck)
			.SteadyKv = Units_Mod.Cv_To_Kv(LastCVSwingCheck) '---------------------------------
			.SteadyTheta = LastThetaSwingCheck
		End With

		Return KFactor
	End Function

	''' <summary>
	''' Returns 0 for a junction that is not a check valve, and also when the iteration fails away
	''' from the closed end. Position X runs from 0 (fully open) to CloseLength (closed), in feet.
	''' </summary>
	Private Function FindKFactorTranslatingCheckValve(ByRef JctIndex As Integer, ByRef LossType As Integer, ByRef mdot As Double, ByRef PipeIndex As Integer, Optional ByRef PipeAreaForLoss As Single = -1) As Double

		'----------------------------------------------------------------------------------------------------
		' Name: FindKFactorTranslatingCheckValve
		'
		' Description:
		'   This function determines the disk position of the translating check valve for the given
		'  flow and from it the loss factor of the valve.
		'
		' Calls:
		'   K_From_Cv_Fathom
		'
		' Output:  KFactor
		'----------------------------------------------------------------------------------------------------

		Dim phi2 As Single
		Dim ConnectingPipe As Integer
		Dim posC, cvNeg, X As Single
		Dim DiskWeight, DiskArea, CloseLength, SpringConst, ZeroForceLength As Single
		Dim ValveOrientationAngle As Single
		Dim ThetaS As Single
		Dim StepSizeReversals As Integer
		Dim iIter As Integer
		Dim Converged As Boolean
		Dim LossCoeff As Single
		Dim Rho_Renamed As Single
		Dim radPerDegree As Single
		Dim Tolerance, StepForward, CVSqrtFullyOpen As Single
		Dim LastXTransCheckValve, LastCVTransCheckValve, KFactor As Single

		radPerDegree = Pi / 180

		If Not (GlobalDeclarations.JctObj(JctIndex).JctType = JunctionTypes.CheckValve) Then Return Nothing

		With GlobalDeclarations.JctObj(JctIndex).JCheckValve
			DiskWeight = .DiskWeightLbf
			DiskArea = .DiskAreaFt2
			CloseLength = .FullCloseLengthFt
			SpringConst = .SpringConstant
			ZeroForceLength = .ZeroForceLengthFt
			ValveOrientationAngle = .ValveOrientationAngle

			Select Case .LossType
				Case 0
					LossCoeff = .LossValueUser
				Case 7
					LossCoeff = Units_Mod.Kv_To_Cv(.LossValueUser)
			End Select
		End With

		With GlobalDeclarations.JctObj(JctIndex)
			If .PipeIndexSigned(1) > 0 Then
				ConnectingPipe = .PipeIndex(1)
			Else
				ConnectingPipe = .PipeIndex(2)
			End If
		End With


		Tolerance = 1 / 10000 'changed from 1/1000
		iIter = 0

		Rho_Renamed = GetRhoAtJct(JctIndex, ConnectingPipe)
		' The Newton start is the middle of the stroke.
		X = CloseLength / 2

		' phi2 has no lever length because this balance is in force units rather than torque.
		phi2 = 144 * DiskArea / (0.0022280100000000003 ^ 2 * Rho_Renamed * 62.375)

		' The force holding the disk open at X = 0 is the disk weight component along the
		' orientation plus the spring preload SpringConst*ZeroForceLength; solving the force
		' balance with Cv = LossCoeff gives the least flow that holds the disk fully open.
		Dim RadicandCvSquared As Object = ((LossCoeff ^ 2) / phi2) * (DiskWeight * System.Math.Sin(ValveOrientationAngle * radPerDegree) + (SpringConst * ZeroForceLength))
		CVSqrtFullyOpen = CommonNumbers.Sqrt(RadicandCvSquared)

		If mdot >= CVSqrtFullyOpen Then
			'   Valve completely open
			LastCVTransCheckValve = LossCoeff
			LastXTransCheckValve = 0
		Else  'calculate LastXTransCheckValve

			Dim DeriveResult, DeriveDerivative As Single

			StepSizeReversals = 0
			StepForward = 1
			Converged = False

			' In this routine the outputs give Cv = posC*X + cvNeg, so posC is the slope and cvNeg
			' the intercept.
			Call GlobalDeclarations.JctObj(JctIndex).JCheckValve.GetCvLengthLineConstants(JctIndex, X, cvNeg, posC)

			' The residual is weight component plus spring force minus flow force; the derivative
			' is taken with respect to X.
			DeriveResult = DiskWeight * System.Math.Sin(ValveOrientationAngle * radPerDegree) + SpringConst * (ZeroForceLength - X) - phi2 * mdot * (System.Math.Abs(mdot)) / ((posC * X + cvNeg) ^ 2)
			DeriveDerivative = (2 * (phi2 * posC * mdot ^ 2) / (cvNeg + posC * X) ^ 3) - SpringConst

			If Abs(DeriveResult) >= Tolerance Then  ' if we need to --------------------------------------------------
				Do While Not Converged  'derivative must be computed once before loop is entered

					iIter = iIter + 1
					ThetaS = X - ((DeriveResult / DeriveDerivative) * StepForward)

					'check limits of x and, if necessary, modify x and flags so loop will not be exited
					If ThetaS < 0 Then 'x is below lower limit
						ThetaS = X / 2
						If Abs(X) < 0.001 Then Converged = True
					ElseIf ThetaS > CloseLength Then 'x is above upper limit
						ThetaS = (CloseLength + X) / 2
						If Abs(X - CloseLength) < 0.001 Then Converged = True
					End If

					Call GlobalDeclarations.JctObj(JctIndex).JCheckValve.GetCvLengthLineConstants(JctIndex, ThetaS, cvNeg, posC)

					DeriveResult = DiskWeight * System.Math.Sin(ValveOrientationAngle * radPerDegree) + SpringConst * (ZeroForceLength - ThetaS) - phi2 * mdot * (System.Math.Abs(mdot)) / ((posC * ThetaS + cvNeg) ^ 2)
					DeriveDerivative = (2 * (phi2 * posC * mdot ^ 2) / ((cvNeg + posC * ThetaS) ^ 3)) - SpringConst
					X = ThetaS
					' This limit allows six tenfold step cuts, two more than the swing routine,
					' before giving up.
					If (iIter > 10000) Then
						If (StepSizeReversals > 5) Then
							Converged = True
						Else
							StepForward = StepForward * 0.1
							StepSizeReversals = StepSizeReversals + 1
							iIter = 0
						End If
					ElseIf Abs(DeriveResult) <= Tolerance Then
						Converged = True
					ElseIf Abs(X) > 1 Then
						If Abs(DeriveResult / X) <= Tolerance Then
							Converged = True
						End If
					End If

				Loop
			End If

			LastXTransCheckValve = X

			If (iIter > 10000) Then
				' Here "near closed" means within 10% of the stroke, e.g. a 0.2 ft stroke accepts
				' X within 0.02 ft.
				If Abs(LastXTransCheckValve - CloseLength) < CloseLength * 0.1 Then
					'		converged on a X very close to maximum --> assume closed
					GlobalDeclarations.JctObj(JctIndex).JCheckValve.TransCheckValveClosedOnForce = True
					LastCVTransCheckValve = 0.01
				Else
					' Unlike the swing routine, this sets SolverError and reports the warning
					' whatever the EXE mode, then returns 0 with nothing stored.
					SolverError = SolverErrorEnum.CHKVLV_SWINGCHK_ITERATION_ERROR
					Call ErrorReport("modSolve-FindKFactorTranslatingCheckValve",
						"Transing Check Valve Iteration Error",
						"Translating Check Valve Iteration Error with Numerical Method  OK to switch to parabloic solver",
						ErrorReportErrorSeverity.WarningMessage,
						"Junction Index ", CStr(JctIndex),
						"LossType", CStr(LossType),
						"Mass Flow (lb/s)", CStr(mdot),
						"PipeIndex", CStr(PipeIndex),
						"Iteration Number ", CStr(iIter))
					Exit Function
				End If
			ElseIf Abs(LastXTransCheckValve - CloseLength) < 0.001 Then
				GlobalDeclarations.JctObj(JctIndex).JCheckValve.TransCheckValveClosedOnForce = True
				GlobalDeclarations.JctObj(JctIndex).JCheckValve.SteadyXPos = CloseLength
				LastCVTransCheckValve = 0.01
			ElseIf Abs(LastXTransCheckValve) < 0.001 Then
				GlobalDeclarations.JctObj(JctIndex).JCheckValve.SteadyXPos = 0.0
				LastCVTransCheckValve = LossCoeff
			Else
				Call GlobalDeclarations.JctObj(JctIndex).JCheckValve.GetCvLengthLineConstants(JctIndex, ThetaS, cvNeg, posC)
				GlobalDeclarations.JctObj(JctIndex).JCheckValve.SteadyXPos = LastXTransCheckValve
				' Cv is read from the line at the final position, with slope posC and intercept
				' cvNeg.
				LastCVTransCheckValve = posC * LastXTransCheckValve + cvNeg
			End If

		End If

		KFactor = Solver3.K_From_Cv_Fathom(PipeIndex, LastCVTransCheckValve)

		KFactor = KFactor / (GlobalDeclarations.JctObj(JctIndex).BaseAreaRatio ^ 2) 'account for difference in base pipe area and intermediate pipe area

		FindKFactorTranslatingCheckValve = KFactor

		With GlobalDeclarations.JctObj(JctIndex).JCheckValve
			.LastCv = LastCVTransCheckValve
			.SteadyCV = LastCVTransCheckValve '-----------------------------------------
			.LastKv = Units_Mod.Cv_To_Kv(LastCVTransCheckValve)
			.SteadyKv = Units_Mod.Cv_To_Kv(LastCVTransCheckValve) '---------------------------------
			.SteadyXPos = LastXTransCheckValve
		End With

		Return KFactor

	End Function
	''' <summary>
	''' The parameters are passed by value, so the recomputed DP and the defaulted PipeAreaForLoss
	''' stay local.
	''' </summary>
	Private Function FindKFactorReliefValve(JctIndex As Integer, LossType As Integer, mdot As Double, DP As Double, PipeIndex As Integer, Optional PipeAreaForLoss As Single = -1) As Double

		Dim SpecGrav As Single
		Dim VolumeFlow As Single
		Dim KFactor As Double
		Dim LastCV As Single
		Dim Q1, Q2, Q3 As Double
		Dim X_Renamed As Double
		Dim nonnewtcorrection As Single
		Dim CV_Prev, CV_Next As Double
		Dim PressureDrop_Prev, PressureDrop_Next As Double
		Dim SegPresDrop2 As Double
		Dim CVForGivenDP_Prev, CVForGivenDP_Next As Double
		Dim iPts As Integer
		Dim yy(3) As Single
		Dim nr As Integer

		If Not (GlobalDeclarations.JctObj(JctIndex).JctType = JunctionTypes.ReliefValve) Then Return Nothing

		With ComponentData.SystemData
			' The non-Newtonian correction is computed only for variable properties or a
			' non-Newtonian model; otherwise it is 1.
			If .VariableProperties = 1 Or .ViscosityData.NonNewtNum <> 0 Then
				With GlobalDeclarations.JctObj(JctIndex).JReliefValve
					nonnewtcorrection = GetKCorrectForNonnewtonian(JctIndex _
					, PipeIndex _
					, .LossType _
					, -1 _
					, -1.2201901E+20F _
					, False)
				End With
			Else
				nonnewtcorrection = 1
			End If
		End With

		With GlobalDeclarations.JctObj(JctIndex).JReliefValve
			' Other loss types return 0.
			If Not (.LossType = ReliefValveLossTypes.CurrentLossCoeff Or .LossType = ReliefValveLossTypes.Kv) Then
				Return Nothing
			End If

			' A negative PipeAreaForLoss means "not given" and is replaced by the pipe's
			' solver-reduced area.
			If PipeAreaForLoss < 0 Then
				PipeAreaForLoss = GlobalDeclarations.PipeObj(PipeIndex).Area(GlobalDeclarations.diaChangeEnum.diaSolverReduced)
			End If

			' A closed nozzle returns -1 at once, skipping the area-ratio scaling and leaving the
			' stored LastCv unchanged.
			If GlobalDeclarations.JctObj(JctIndex).SpecialCondition = NozzleType.ClosedNozzle Then
				'       Relief valve closed
				LastCV = 0
				KFactor = -1 'negative KFactor indicates that there was no pressure drop across the relief valve
				Return KFactor
			End If
			' An open nozzle uses the maximum Cv divided by the square root of DesignFactor, e.g.
			' MaxCv 100 and DesignFactor 4 give 50. It returns without area-ratio scaling and
			' without storing LastCv.
			If GlobalDeclarations.JctObj(JctIndex).SpecialCondition = NozzleType.OpenThrustNoseNozzle Then
				'       Flow potential non-negative; consequently, valve must be open
				LastCV = .MaxCv / GlobalDeclarations.JctObj(JctIndex).DesignFactor ^ 0.5
				KFactor = Solver3.K_From_Cv_Fathom(PipeIndex, LastCV)
				Return KFactor
			End If

			' The divisor is the same constant used in phi2 of the check-valve routines, and
			' SpecGrav divides density by the constant used there.
			VolumeFlow = FindFlowVariable(JctIndex, PipeIndex, 0, mdot, PipeAreaForLoss, -1) / 0.0022280100000000003
			SpecGrav = GetRhoAtJct(JctIndex, PipeIndex) / 62.375
			' For a balanced valve of ValveType 1, DP is replaced by the static pressure derived
			' from the junction's stagnation output pressure.
			If .ValveType = 1 And .Balanced = True Then
				'Balanced Relief Valve discharging to atmosphere
				Dim ConnectingPipe2, ConnectingPipeEnd2 As Integer
				With GlobalDeclarations.JctObj(JctIndex)
					If .PipeIndexSigned(1) > 0 Then
						ConnectingPipe2 = .PipeIndex(1)
					Else
						ConnectingPipe2 = .PipeIndex(2)
					End If
				End With
				ConnectingPipeEnd2 = FindPipeEndpoint(ConnectingPipe2, JctIndex)
				DP = StaticPress(GlobalDeclarations.JctObj(JctIndex).OutputPressureStag, mdot, GlobalDeclarations.PipeObj(PipeIndex).Area(GlobalDeclarations.diaChangeEnum.diaSolverReduced), GetRhoAtJct(JctIndex, PipeIndex))
				If DP > .PrOverpressure Then
					'       Relief valve open
					LastCV = .MaxCv / GlobalDeclarations.JctObj(JctIndex).DesignFactor ^ 0.5
				Else
					If .VariableDataType = DPSetPtDefnType_Enum.DischargeCoeff_Exists_AsFunctionOfDP Then
						CV_Prev = 0
						CV_Next = .MaxCv / GlobalDeclarations.JctObj(JctIndex).DesignFactor ^ 0.5
						' Cv rises linearly from 0 at PrBlowdown to the scaled maximum at
						' PrOverpressure; the outputs are slope and intercept. For example,
						' blowdown 10, overpressure 20, max 50 and DP 15 give 25.
						CommonNumbers.GetStraightLineEqn(.PrBlowdown, CV_Prev, .PrOverpressure, CV_Next, CVForGivenDP_Prev, CVForGivenDP_Next)
						LastCV = DP * CVForGivenDP_Prev + CVForGivenDP_Next
					Else
						'interpolate in data
						LastCV = .RawDataSetCv.GetInterpolatedValueSolverUnits(DP, 1, False, 0, False, False, False) / GlobalDeclarations.JctObj(JctIndex).DesignFactor ^ 0.5
					End If

					' A negative Cv halves the previously stored Cv and halves the relaxation
					' factor. Otherwise the stored Cv moves toward the new one by that factor,
					' e.g. old 40, new 30 and factor 0.5 give 35.
					If LastCV < 0 Then
						'    dp is in neighborhood of, but less than dp where valve starts to open
						LastCV = GlobalDeclarations.JctObj(JctIndex).JReliefValve.LastCv / 2
						GlobalDeclarations.JctObj(JctIndex).JReliefValve.InternalBalancedRelaxation = GlobalDeclarations.JctObj(JctIndex).JReliefValve.InternalBalancedRelaxation / 2
					Else
						LastCV = GlobalDeclarations.JctObj(JctIndex).JReliefValve.LastCv - GlobalDeclarations.JctObj(JctIndex).JReliefValve.InternalBalancedRelaxation * (GlobalDeclarations.JctObj(JctIndex).JReliefValve.LastCv - LastCV)
					End If
				End If

			Else
				' In this balanced case the pressure drops are measured above BackPressureSolver.
				If .Balanced = True Then
					SegPresDrop2 = .PrBlowdown - .BackPressureSolver
					If .VariableDataType = DPSetPtDefnType_Enum.DischargeCoeff_Exists_AsFunctionOfDP Then
						CV_Prev = 0
						CV_Next = .MaxCv / GlobalDeclarations.JctObj(JctIndex).DesignFactor ^ 0.5
						PressureDrop_Prev = .PrBlowdown - .BackPressureSolver
						PressureDrop_Next = .PrOverpressure - .BackPressureSolver
					ElseIf .VariableDataType = DPSetPtDefnType_Enum.CurveOf_Pressure_V_Flowrate_Exists Then
						With GlobalDeclarations.JctObj(JctIndex).JReliefValve.RawDataSetCv
							' The scan stops at the first segment whose upper end passes more than
							' the current flow, Cv*sqrt(dP/SG); if none does, the last segment is
							' kept.
							For iPts = 1 To .NumDataPoints - 1
								CV_Prev = .YValueSolverUnits(iPts, 1) / GlobalDeclarations.JctObj(JctIndex).DesignFactor ^ 0.5
								CV_Next = .YValueSolverUnits(iPts + 1, 1) / GlobalDeclarations.JctObj(JctIndex).DesignFactor ^ 0.5
								PressureDrop_Prev = .XValueSolverUnits(iPts) - GlobalDeclarations.JctObj(JctIndex).JReliefValve.BackPressureSolver
								PressureDrop_Next = .XValueSolverUnits(iPts + 1) - GlobalDeclarations.JctObj(JctIndex).JReliefValve.BackPressureSolver
								If VolumeFlow < CV_Next * (PressureDrop_Next / SpecGrav) ^ 0.5 Then
									'              Q/SG <(P2-P1)/SG
									Exit For
								End If
							Next
						End With
					End If
				Else 'if .Balanced = False Then
					SegPresDrop2 = .PrBlowdownDiff
					If .VariableDataType = DPSetPtDefnType_Enum.DischargeCoeff_Exists_AsFunctionOfDP Then
						CV_Prev = 0
						CV_Next = .MaxCv / GlobalDeclarations.JctObj(JctIndex).DesignFactor ^ 0.5
						PressureDrop_Prev = .PrBlowdownDiff
						PressureDrop_Next = .PrOverpressureDiff
					ElseIf .VariableDataType = DPSetPtDefnType_Enum.CurveOf_Pressure_V_Flowrate_Exists Then
						With GlobalDeclarations.JctObj(JctIndex).JReliefValve.RawDataSetCv
							For iPts = 1 To .NumDataPoints - 1
								CV_Prev = .YValueSolverUnits(iPts, 1) / GlobalDeclarations.JctObj(JctIndex).DesignFactor ^ 0.5
								CV_Next = .YValueSolverUnits(iPts + 1, 1) / GlobalDeclarations.JctObj(JctIndex).DesignFactor ^ 0.5
								PressureDrop_Prev = .XValueSolverUnits(iPts)
								PressureDrop_Next = .XValueSolverUnits(iPts + 1)
								If VolumeFlow < CV_Next * (PressureDrop_Next / SpecGrav) ^ 0.5 Then
									'            Q/SG <(P2-P1)/SG
									Exit For
								End If
							Next
						End With
					End If
				End If

				CommonNumbers.GetStraightLineEqn(PressureDrop_Prev, CV_Prev, PressureDrop_Next, CV_Next, CVForGivenDP_Prev, CVForGivenDP_Next)
				' When the segment ends have equal Cv, the slope is zero and the cubic would
				' divide by it, so the constant Cv is used directly.
				If CV_Prev = CV_Next Then
					LastCV = CV_Prev
				Else
					' With slope a, the segment Cv is taken as CV_Prev + a*(x - SegPresDrop2). The
					' coefficients expand Cv(x)^2 * x = Q^2 * SG divided by a^2, so the root x is
					' the pressure drop at which this Cv passes the current flow.
					yy(3) = 1
					yy(2) = 2 * (CV_Prev - CVForGivenDP_Prev * SegPresDrop2) / CVForGivenDP_Prev
					yy(1) = (CV_Prev - CVForGivenDP_Prev * SegPresDrop2) ^ 2 / CVForGivenDP_Prev ^ 2
					yy(0) = -VolumeFlow ^ 2 * SpecGrav / CVForGivenDP_Prev ^ 2
					PolynomialRoot_Mod.CUBIC(yy(3), yy(2), yy(1), yy(0), Q1, Q2, Q3, nr)
					' With a single real root the first is used; otherwise the second.
					If nr = 1 Then
						X_Renamed = Q1
					Else
						X_Renamed = Q2
					End If
					LastCV = CVForGivenDP_Prev * (X_Renamed - SegPresDrop2) + CV_Prev
					If LastCV > .MaxCv / GlobalDeclarations.JctObj(JctIndex).DesignFactor ^ 0.5 Then
						'       Check to make sure LastCV is not greater than maximum CV
						LastCV = .MaxCv / GlobalDeclarations.JctObj(JctIndex).DesignFactor ^ 0.5
					End If
				End If
			End If
		End With

		' At zero flow K comes from density, area squared and G instead of Cv.
		If mdot <> 0.0# Then
			KFactor = Solver3.K_From_Cv_Fathom(PipeIndex, LastCV)
		Else
			KFactor = 2 * GetRhoAtJct(JctIndex, PipeIndex) * (PipeAreaForLoss ^ 2) * G
		End If

		KFactor = KFactor / (GlobalDeclarations.JctObj(JctIndex).BaseAreaRatio ^ 2) 'account for difference in base pipe area and intermediate pipe area
		FindKFactorReliefValve = KFactor

		' Stored so the relaxation step in the next call starts from this Cv.
		GlobalDeclarations.JctObj(JctIndex).JReliefValve.LastCv = LastCV

	End Function

End Module
