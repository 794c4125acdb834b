' The partial Fluid class here handles Bayer-liquor fluids. It reads and writes the solids section
' of a fluid's comma-separated record. It computes liquor density and vapour pressure from the
' stored composition (BayerTA, BayerTC, BayerA, BayerCl, BayerSO4, BayerTOC), using either
' built-in correlations or the external BayerDensity_F and BayerPH2O_F routines.
' UseOldJalbeliaProps picks the path for both, so the old vapour-pressure path also gets its 25 °C
' density from the old density path. ParseSolidInfoString reads fields from DataString by moving
' IPos forward, and later fields depend on DataVersion. The remaining properties expose the held
' Solid, which properties each independent-variable type uses, and range-checked access to the
' curve-fit constant arrays.
Option Strict Off
Option Explicit On

Imports System.Text
Imports CodeBase.CommonFiles
Imports CodeBase.CommonMath
Imports CodeBase.CommonNumbers
Imports CodeBase.CommonStrings
Imports CodeBase.FthSumLevelState
Imports CodeBase.ModelFileRead_Mod
Imports CodeBase.UnitsOfMeasure_Mod

Partial Class Fluid

#Region "File Read-Write Methods"

#Region "   Reading File Data Methods"
	''==========================================================================
	''= Fluid string parsing routines
	''==========================================================================
	Private Sub ParseSolidInfoString(ByRef DataVersion As Integer, ByRef DataString As String, ByRef IPos As Integer)
	'--------------------------------------------------------------------------------
	' This routine parses the solids string from the stored data string
	' Created: 2/21/05
	'--------------------------------------------------------------------------------

		'Initialize the default values
		NumSolidsAdded = 0


		Dim sepType As sepTypeEnum
		Dim inError As Integer
		
		'Get the number of solids in the solid list
		GetIntegerData(DataString, IPos, sepType, NumSolidsAdded, inError)

		' NumSolidsAdded was reset to 0 above, so a count of zero or less reads nothing more. IPos
		' stays just past the count, and the existing mvarFluidSolid and override fields keep
		' their earlier values.
		If NumSolidsAdded > 0 Then
			' int1 is a scratch Integer. Each flag or enumeration is read into it and then
			' assigned to its target, which relies on Option Strict Off for the implicit
			' conversion.
			Dim int1 As Integer
			
			'Get the first solid on the list
			GetIntegerData(DataString, IPos, sepType, int1, inError)
			' The first field after the count is the solid source code. It is read before the
			' solid's own fields.
			FluidSolidSource = int1
			
			' A new Solid replaces any earlier one, so override values copied into it below belong
			' only to this parse.
			mvarFluidSolid = Nothing
			mvarFluidSolid = New Solid
            ' ParseSolidsString reads on from the same IPos. Every read after it depends on the
            ' position it leaves.
            mvarFluidSolid.ParseSolidsString(DataString, IPos)
			
			GetIntegerData(DataString, IPos, sepType, int1, inError)
            SolidConcentrationType = int1

            ' The concentration value is followed by its units string. Each string read in this
            ' routine passes True as its last argument.
            GetSingleData(DataString, IPos, sepType, SolidConcentration, inError)
			
			GetStringData(DataString, IPos, sepType, SolidConcentrationUnits, inError, True)
			
			
			' Each override uses the same layout: an integer flag, then, only when the flag is
			' nonzero, the value and, for dimensioned quantities, its units. With a zero flag, the
			' next field is the following flag.
			GetIntegerData(DataString, IPos, sepType, int1, inError)
			OverrideViscosity = int1
			' The viscosity override is kept only on the Fluid. Later overrides are also copied
			' into mvarFluidSolid.
			If OverrideViscosity Then
				GetSingleData(DataString, IPos, sepType, NewViscosity, inError)
				GetStringData(DataString, IPos, sepType, NewViscosityUnits, inError, True)
			End If
			
			GetIntegerData(DataString, IPos, sepType, int1, inError)
			OverrideSolidDensity = int1
			If OverrideSolidDensity Then
				GetSingleData(DataString, IPos, sepType, NewSolidDensityValue, inError)
				GetStringData(DataString, IPos, sepType, NewSolidDensityUnits, inError, True)
				' The density override is pushed into the new Solid, so the Solid uses the stored
				' value in its own calculations.
				mvarFluidSolid.OverrideDensityFlag = True
				mvarFluidSolid.OverrideDensityValue = NewSolidDensityValue
				mvarFluidSolid.OverrideDensityUnits = NewSolidDensityUnits
			End If
			
			GetIntegerData(DataString, IPos, sepType, int1, inError)
			OverrideD50 = int1
			' Unlike its neighbours, this flag is tested against True explicitly.
			If OverrideD50 = True Then
				GetSingleData(DataString, IPos, sepType, NewD50Value, inError)
				GetStringData(DataString, IPos, sepType, NewD50Units, inError, True)
				mvarFluidSolid.OverrideD50Units = NewD50Units
				mvarFluidSolid.OverrideD50 = True
				mvarFluidSolid.d50 = NewD50Value
			End If
			
			GetIntegerData(DataString, IPos, sepType, int1, inError)
			OverrideD85 = int1
			If OverrideD85 Then
				GetSingleData(DataString, IPos, sepType, NewD85Value, inError)
				GetStringData(DataString, IPos, sepType, NewD85Units, inError, True)
				mvarFluidSolid.OverrideD85Units = NewD85Units
				mvarFluidSolid.OverrideD85 = True
				mvarFluidSolid.d85 = NewD85Value
			End If
			
			GetIntegerData(DataString, IPos, sepType, int1, inError)
			OverrideVoVs = int1
			' VoVs and the M exponent have no units field, so only the value follows their flags.
			If OverrideVoVs Then
				GetSingleData(DataString, IPos, sepType, NewVoVsValue, inError)
				mvarFluidSolid.OverrideVoVs = True
				mvarFluidSolid.VoVs = NewVoVsValue
			End If
			
			GetIntegerData(DataString, IPos, sepType, int1, inError)
			OverrideMExponent = int1
			If OverrideMExponent Then
				GetSingleData(DataString, IPos, sepType, NewMExponentValue, inError)
				mvarFluidSolid.OverrideMExponent = True
				mvarFluidSolid.MExponent = NewMExponentValue
			End If
			
			
			' Fields added in later data versions are read only when DataVersion reaches that
			' version, so older strings stop earlier. For example, a version 5 string reads Vsm,
			' Mu_s and BedCb but not the bulk-modulus flag or anything after it. No block is gated
			' on version 7, so a version 7 string reads the same fields as version 6.
			If DataVersion >= 4 Then
				GetSingleData(DataString, IPos, sepType, VsmValue, inError)
				GetStringData(DataString, IPos, sepType, VsmUnits, inError, True)
				GetSingleData(DataString, IPos, sepType, Mu_s, inError)
			End If
			
			
			If DataVersion >= 5 Then
				GetSingleData(DataString, IPos, sepType, BedCb, inError)
				GetStringData(DataString, IPos, sepType, BedCbUnits, inError, True)
			End If
			
			If DataVersion >= 6 Then
				GetIntegerData(DataString, IPos, sepType, int1, inError)
				OverrideSolidBulkModulus = int1
				If OverrideSolidBulkModulus Then
					GetSingleData(DataString, IPos, sepType, NewSolidBulkModulusValue, inError)
					GetStringData(DataString, IPos, sepType, NewSolidBulkModulusUnits, inError, True)
					mvarFluidSolid.OverrideBulkModulusFlag = True
					mvarFluidSolid.OverrideBulkModulusValue = NewSolidBulkModulusValue
					mvarFluidSolid.OverrideBulkModulusUnits = NewSolidBulkModulusUnits
				End If
			End If
			
			' The D100 override follows the same flag, value, units layout as D50 and D85.
			If DataVersion >= 8 Then
				GetIntegerData(DataString, IPos, sepType, int1, inError)
				OverrideD100 = int1
				If OverrideD100 Then
					GetSingleData(DataString, IPos, sepType, NewD100Value, inError)
					GetStringData(DataString, IPos, sepType, NewD100Units, inError, True)
					mvarFluidSolid.OverrideD100Units = NewD100Units
					mvarFluidSolid.OverrideD100 = True
					mvarFluidSolid.d100 = NewD100Value
				End If
			End If
			
			If DataVersion >= 9 Then
				' From version 9 the two model selectors and the apparent-viscosity flag are read
				' straight into their targets rather than through int1.
				GetIntegerData(DataString, IPos, sepType, SedimentationVelocityModel, inError)
				GetIntegerData(DataString, IPos, sepType, GradientCalcModel, inError)
				ApplyApparentViscosity = CBool(0)
				GetIntegerData(DataString, IPos, sepType, ApplyApparentViscosity, inError)
				' The apparent-viscosity model, constant viscosity and Hanks flag appear only when
				' apparent viscosity is applied. The yield stress appears only when the Hanks flag
				' is also set.
				If ApplyApparentViscosity Then
					GetIntegerData(DataString, IPos, sepType, ApparentViscosityModel, inError)
					GetSingleData(DataString, IPos, sepType, ConstantApparentViscosity, inError)
					GetStringData(DataString, IPos, sepType, ConstantApparentViscosityUnits, inError, True)
					ApplyHanksFriction = CBool(0)
					GetIntegerData(DataString, IPos, sepType, ApplyHanksFriction, inError)
					If ApplyHanksFriction Then
						GetSingleData(DataString, IPos, sepType, ApparentYieldStress, inError)
						GetStringData(DataString, IPos, sepType, ApparentYieldStressUnits, inError, True)
					End If
				End If
			End If
		End If
		
	End Sub


	
	''==========================================================================
	''= Fluid string building routines
	''==========================================================================
	Private Function BuildBayerFluidString() As String
	' This is the routine that creates the data string
	Dim strToSave As StringBuilder = New StringBuilder
		' In EXE mode, an error in any Append is skipped and the build goes on with the next
		' field.
		If EXE_Mode Then On Error Resume Next
		
    ' The separator comes from GetSepTypeCharacter for the comma type. From FluidSolidSource
    ' onward, a literal comma is appended instead.
    Dim sepStr As String = GetSepTypeCharacter(sepTypeEnum.SepTypeComma)



    ' The header order is name, type, alias and version, then the Bayer units and six composition
    ' values, then the solids count. Name and alias pass through RemoveFluidComma because they are
    ' free text inside a comma-separated record.
    strToSave.Append(RemoveFluidComma(FluidName))
    strToSave.Append(sepStr & CDecimalWrite(ToSTR(FluidType)))
    strToSave.Append(sepStr & RemoveFluidComma(FluidNameAlias))
    strToSave.Append(sepStr & CDecimalWrite(ToSTR(FluidVersion)))

    strToSave.Append(sepStr & BayerLiquorUnits.Trim)
    strToSave.Append(sepStr & CDecimalWrite(ToSTR(BayerTA)))
    strToSave.Append(sepStr & CDecimalWrite(ToSTR(BayerTC)))
    strToSave.Append(sepStr & CDecimalWrite(ToSTR(BayerA)))
    strToSave.Append(sepStr & CDecimalWrite(ToSTR(BayerCl)))
    strToSave.Append(sepStr & CDecimalWrite(ToSTR(BayerSO4)))
    strToSave.Append(sepStr & CDecimalWrite(ToSTR(BayerTOC)))

    strToSave.Append(sepStr & CDecimalWrite(ToSTR(NumSolidsAdded)))
    ' The solids block is written only when the count is positive, matching the gate in
    ' ParseSolidInfoString.
    If NumSolidsAdded > 0 Then
        ' The Solid writes its own fields through BuildSolidsString, and that text is inserted
        ' whole at this point.
        strToSave.Append(sepStr & mvarFluidSolid.BuildSolidsString)
        ' The enumeration is cast to Integer so it is written as a number.
        strToSave.Append(sepStr & CDecimalWrite(ToSTR(CInt(SolidConcentrationType))))
        strToSave.Append(sepStr & CDecimalWrite(ToSTR(SolidConcentration)))
        strToSave.Append(sepStr & SolidConcentrationUnits.Trim)
        ' Each override flag is written through ToSTR. Its value follows only when the flag is
        ' set, which gives the same flag-then-value layout the reader expects.
        strToSave.Append(sepStr & CDecimalWrite(ToSTR(OverrideViscosity)))
        If OverrideViscosity Then
            strToSave.Append(sepStr & CDecimalWrite(ToSTR(NewViscosity)))
            strToSave.Append(sepStr & NewViscosityUnits.Trim)
        End If
        strToSave.Append(sepStr & CDecimalWrite(ToSTR(OverrideD50)))
        If OverrideD50 = True Then
            strToSave.Append(sepStr & CDecimalWrite(ToSTR(NewD50Value)))
        End If
        strToSave.Append(sepStr & CDecimalWrite(ToSTR(OverrideD85)))
        If OverrideD85 Then
            strToSave.Append(sepStr & CDecimalWrite(ToSTR(NewD85Value)))
        End If
        strToSave.Append(sepStr & CDecimalWrite(ToSTR(OverrideVoVs)))
        If OverrideVoVs Then
            strToSave.Append(sepStr & CDecimalWrite(ToSTR(NewVoVsValue)))
        End If
        strToSave.Append("," & CDecimalWrite(ToSTR(FluidSolidSource)))
        strToSave.Append("," & CDecimalWrite(ToSTR(OverrideMExponent)))
        If OverrideMExponent Then
            strToSave.Append("," & CDecimalWrite(ToSTR(NewMExponentValue)))
        End If


        ' Vsm, Mu_s and BedCb are written unconditionally once solids exist.
        strToSave.Append("," & CDecimalWrite(ToSTR(VsmValue)))
        strToSave.Append("," & VsmUnits)
        strToSave.Append("," & CDecimalWrite(ToSTR(Mu_s)))


        strToSave.Append("," & CDecimalWrite(ToSTR(BedCb)))
        strToSave.Append("," & BedCbUnits)


        ' A literal 0 is the last field of the solids block.
        strToSave.Append("," & CDecimalWrite(ToSTR(0)))
    End If


    Return strToSave.ToString
    End Function

#End Region


#End Region

#Region "   BAYER Liquor Methods"
	''' <summary>
	''' Returns the liquor density in kg/m3 at TempDegC. Both branches produce a value C that is
	''' multiplied by 1000 at the end. The old branch evaluates a polynomial in temperature and the
	''' six composition values. Example: with all concentrations zero at 25 °C, C = 1.0001 −
	''' 0.00350625 + 0.00027 − 0.0000120 ≈ 0.99685, giving about 996.85 kg/m3. The other branch
	''' takes C from BayerDensity_F.
	''' </summary>
	Private Function CalcBayerDensity(ByRef TempDegC As Single) As Single
	' Calculate the fluid density
	Dim A As Single, C As Single
	Dim TempC As Double, TAgpL As Double, TCgpL As Double
	Dim Al2O3gpL As Double, TOCgpL As Double, Na2SO4gpL As Double, NaClgpL As Double
	Dim lDensity As Double, lDebugStr As String, lStatusStr As String
	
		Try
			
			If UseOldJalbeliaProps Then
				' A is total minus caustic (BayerTA − BayerTC). It enters C through linear,
				' squared and cross terms with BayerA.
				A = BayerTA - BayerTC
				C = 1.0001
				C = C - 0.00000561 * TempDegC ^ 2
				C = C + 0.00000001728 * TempDegC ^ 3
				C = C - 0.0000000000308 * TempDegC ^ 4
				C = C + 0.000797 * BayerTC
				C = C - 0.0000003087 * BayerTC ^ 2
				C = C - 0.0000004082 * BayerTC * TempDegC
				C = C + 0.0006455 * BayerA
				C = C + 0.0000009582 * BayerA ^ 2
				C = C - 0.0000006208 * BayerA * BayerTC
				C = C + 0.001008 * A
				C = C - 0.0000005589 * A ^ 2
				C = C - 0.000001759 * BayerA * A
				C = C + 0.000554 * BayerCl
				C = C + 0.00052 * BayerSO4
				C = C + 0.00167 * BayerTOC
			Else
				' The composition is copied into Double locals because BayerDensity_F is called
				' with Doubles.
				TempC = TempDegC
				TAgpL = BayerTA
				TCgpL = BayerTC
				Al2O3gpL = BayerA
				TOCgpL = BayerTOC
				Na2SO4gpL = BayerSO4
				NaClgpL = BayerCl
				
				' Inputs and results are logged only when GeneralDebugFlag is set to the Jalbelia
				' property value.
				If GeneralDebugFlag = gendebugEnum.gendebugJalbeliaProps Then
					' Debug text is built up in lDebugStr and written once before the call and
					' once after it, to the same debug file.
					lDebugStr = lDebugStr & vbCrLf & "*** Calling Density DLL ***"
					lDebugStr = lDebugStr & vbCrLf & "  TempC     = " & ToSTR(TempC)
					lDebugStr = lDebugStr & vbCrLf & "  TAgpL     = " & ToSTR(TAgpL)
					lDebugStr = lDebugStr & vbCrLf & "  TCgpL     = " & ToSTR(TCgpL)
					lDebugStr = lDebugStr & vbCrLf & "  Al2O3gpL  = " & ToSTR(Al2O3gpL)
					lDebugStr = lDebugStr & vbCrLf & "  TOCgpL    = " & ToSTR(TOCgpL)
					lDebugStr = lDebugStr & vbCrLf & "  Na2SO4gpL = " & ToSTR(Na2SO4gpL)
					lDebugStr = lDebugStr & vbCrLf & "  NaClgpL   = " & ToSTR(NaClgpL)
					WriteDebugLineToFile(lDebugStr, 0, "Jalbelia Property Debug.txt", 7, 0, False)
				End If
				
				' lStatusStr is pre-sized to 20 spaces before the call. Afterwards it is only
				' written to the debug log and does not affect the result.
				lStatusStr = New String(CChar(" "), 20)
				BayerDensity_F(TempC, TAgpL, TCgpL, Al2O3gpL, TOCgpL, Na2SO4gpL, NaClgpL, lDensity, lStatusStr)
				
				If GeneralDebugFlag = gendebugEnum.gendebugJalbeliaProps Then
					lDebugStr = "Returned"
					lDebugStr = lDebugStr & vbCrLf & "  Density = " & ToSTR(lDensity) & " " & lStatusStr
					WriteDebugLineToFile(lDebugStr, 0, "Jalbelia Property Debug.txt", 7, 0, False)
				End If
				
				' The Double result is narrowed to Single by formatting it with ToSTR and parsing
				' it back through the two-flag CSingle call.
				C = CSingle(ToSTR(lDensity), False, False)
			End If
			
			'Convert density to kg/m3
			CalcBayerDensity = C * 1000
			
		Catch ex As Exception
            ' On an exception the message is shown and the function returns the unassigned Single,
            ' which is 0.
            ShowMessage(ex, Nothing, "")
		End Try
		
	End Function

	''' <summary>
	''' Returns the liquor vapour pressure at TempDegC. The old branch first computes a base value F
	''' from temperature. It then scales F by (1 − R) and by exp(−exp(FF)·R^Y), where R is a
	''' fraction built from the dissolved components. Example: with every composition value zero, X
	''' = 0 and R = 0, so both factors are 1 and Pv equals F. The other branch takes Pv from
	''' BayerPH2O_F.
	''' </summary>
	Private Function CalcBayerVaporPressure(ByRef TempDegC As Single) As Single
		' Calculate the fluid vapor pressure
		Dim Pv As Single
		
		Dim A As Single, C As Single, S As Single, F As Single, FF As Single
		Dim R As Single, AW As Single, X As Single, Y As Single, z As Single
		
		Dim TempC As Double, TAgpL As Double, TCgpL As Double
		Dim Al2O3gpL As Double, TOCgpL As Double, Na2SO4gpL As Double, NaClgpL As Double
		Dim lPH2O As Double, lDebugStr As String, lStatusStr As String
		
		Try
			
			If UseOldJalbeliaProps Then
				A = BayerTA - BayerTC
				' S is the absolute temperature (TempDegC + 273.15) divided by 647.3. It is
				' clamped before Log, which needs a positive argument. Values above 1 become
				' 0.9999, values below 0.0001 become 0.0001, and values between 0.9999 and 1 pass
				' unchanged.
				C = TempDegC + 273.15
				S = C / 647.3
				If S > 1 Then S = 0.9999
				If S < 0.0001 Then S = 0.0001
				
				FF = 16.1805
				FF = FF + 10.518 * S
				FF = FF - 19.237 * System.Math.Log(S)
				FF = FF - 17.329 / (S + 0.03756)
				
				F = System.Math.Exp(FF)
				' z is the liquor density at 25 °C from CalcBayerDensity, in kg/m3, which is
				' numerically g/L. This call always takes the old-correlation branch, because this
				' branch only runs when UseOldJalbeliaProps is set.
				z = CalcBayerDensity(25)
				
				' This first sum, Y, is a per-litre mass total built from the composition. The 25
				' °C density z minus Y, divided by 18.015, gives AW.
				FF = 79.994 * (BayerTC / 105.988 - BayerA / 101.961)
				FF = FF + BayerA * 163.94 / 101.961
				FF = FF + A
				
				' The TOC terms are added only for positive BayerTOC. Part of BayerTA is counted
				' here, and that share is then subtracted inside the BayerTOC bracket.
				If BayerTOC > 0 Then
					FF = FF + 0.0125 * BayerTA
					FF = FF + 3.16 * (BayerTOC - 0.0125 * BayerTA * 24.022 / 133.998)
				End If
				
				' The extra BayerTA term applies only when BayerTOC, BayerSO4 and BayerCl are all
				' positive. And evaluates every comparison here, which is harmless because they
				' are plain comparisons.
				If BayerTOC > 0 And BayerSO4 > 0 And BayerCl > 0 Then FF = FF + 0.0237 * BayerTA
				
				FF = FF + BayerSO4
				
				Y = FF + BayerCl
				
				AW = (z - Y) / 18.015
				
				' The second sum has the same structure as the first but divides each component by
				' its own divisor. X is twice this sum.
				FF = 2 * (BayerTC / 105.988 - BayerA / 101.961)
				FF = FF + BayerA * 163.94 / 8357.74317
				FF = FF + A / 105.988
				
				If BayerTOC > 0 Then
					FF = FF + 0.0125 * BayerTA / 133.998
					FF = FF + 0.0158 * (BayerTOC - 0.0125 * BayerTA * 24.022 / 133.998)
				End If
				
				If BayerTOC > 0 And BayerSO4 > 0 And BayerCl > 0 Then FF = FF + 0.0003976510067114094 * BayerTA
				
				FF = FF + BayerSO4 / 142.042
				FF = FF + BayerCl / 58.443
				
				X = 2 * FF
				
				' R is X's share of X + AW, so it lies between 0 and 1 when both are positive.
				R = X / (X + AW)
				
				' FF and Y are reused here as temperature-dependent terms for the activity factor.
				' FF sets the scale inside the double exponential, and Y is the power applied to
				' R.
				FF = 3.3697 - 0.2166 * ((TempDegC / 375.8) + 1) ^ 5.17
				Y = 2.961 + 0.001856 * TempDegC
				
				z = System.Math.Exp(-System.Math.Exp(FF) * R ^ Y)
				Pv = F * (1 - R) * z
			Else
				TempC = TempDegC
				TAgpL = BayerTA
				TCgpL = BayerTC
				Al2O3gpL = BayerA
				TOCgpL = BayerTOC
				Na2SO4gpL = BayerSO4
				NaClgpL = BayerCl
				
				If GeneralDebugFlag = gendebugEnum.gendebugJalbeliaProps Then
					lDebugStr = lDebugStr & vbCrLf & "*** Calling Vapor Pressure DLL ***"
					lDebugStr = lDebugStr & vbCrLf & "  TempC     = " & ToSTR(TempC)
					lDebugStr = lDebugStr & vbCrLf & "  TAgpL     = " & ToSTR(TAgpL)
					lDebugStr = lDebugStr & vbCrLf & "  TCgpL     = " & ToSTR(TCgpL)
					lDebugStr = lDebugStr & vbCrLf & "  Al2O3gpL  = " & ToSTR(Al2O3gpL)
					lDebugStr = lDebugStr & vbCrLf & "  TOCgpL    = " & ToSTR(TOCgpL)
					lDebugStr = lDebugStr & vbCrLf & "  Na2SO4gpL = " & ToSTR(Na2SO4gpL)
					lDebugStr = lDebugStr & vbCrLf & "  NaClgpL   = " & ToSTR(NaClgpL)
					WriteDebugLineToFile(lDebugStr, 0, "Jalbelia Property Debug.txt", 7, 0, False)
				End If
				
				' As in CalcBayerDensity, the status text is only used in the debug log.
				lStatusStr = New String(CChar(" "), 20)
				BayerPH2O_F(TempC, TAgpL, TCgpL, Al2O3gpL, TOCgpL, Na2SO4gpL, NaClgpL, lPH2O, lStatusStr)
				
				If GeneralDebugFlag = gendebugEnum.gendebugJalbeliaProps Then
					lDebugStr = "Returned"
					lDebugStr = lDebugStr & vbCrLf & "  Vapor Pressure = " & ToSTR(lPH2O) & " " & lStatusStr
					WriteDebugLineToFile(lDebugStr, 0, "Jalbelia Property Debug.txt", 7, 0, False)
				End If
				
				' The Double result is narrowed to Single by the same ToSTR-then-CSingle round
				' trip used for density.
				Pv = CSingle(ToSTR(lPH2O), False, False)
			End If
			
			CalcBayerVaporPressure = Pv
			
		Catch ex As Exception
            ' On an exception the message is shown and the function returns 0.
            ShowMessage(ex, Nothing, "")
		End Try
		
	End Function
	
#End Region
		
#Region "   Solids Browsing Methods"
		''==========================================================================
		''= Methods for Browsing Solids Data
		''==========================================================================
		Friend Property FluidSolid() As Solid
			Get
				' In EXE mode any error jumps to ErrHandler, which leaves the property with
				' whatever had been assigned so far.
				If EXE_Mode Then On Error GoTo ErrHandler
			
			
				' When no solid is held, the getter assigns nothing and so returns Nothing.
				If Not (mvarFluidSolid Is Nothing) Then
					FluidSolid = mvarFluidSolid
				End If
				Exit Property
				
ErrHandler: 
				Exit Property
			End Get
			Set(ByVal Value As Solid)
				If EXE_Mode Then On Error GoTo ErrHandler
			
				mvarFluidSolid = Value
				Exit Property
ErrHandler: 
				Exit Property
			End Set
		End Property
		
#End Region		

#Region " Variable Descriptor Methods "

    Friend ReadOnly Property NumRawDataSets() As Integer
        Get
            '--------------------------------------------------------------------------------
            ' returns the number of data sets (either T vs P curve or Tc points) for the fluid
            ' created: 05SEP03
            '-------------------------------------------------------------------------------- 
            Return mvarNumRawDataSets
        End Get
    End Property


    ''' <summary>
    ''' As the Default property, a Fluid can be indexed directly with a property descriptor value.
    ''' Any index not listed in the Select returns False. Thermal conductivity and viscosity are
    ''' available only when the fluid is not concentration-based, while vapour pressure and vapour
    ''' partial pressure are available only when it is.
    ''' </summary>
    Default Public ReadOnly Property PhysicalPropertyIsUsed(ByVal propertyIndex As Integer) As Boolean
        Get
            ' returns whether the physical property is used in this model type
            ' created: 07DEC02

            Dim lIndex As Integer

            lIndex = CInt(propertyIndex)
            Select Case lIndex
                Case fluidPhysicalPropertyDescriptorEnum.fluidDensity
                    ' density always available
                    Return True
                Case fluidPhysicalPropertyDescriptorEnum.fluidSpecificHeat
                    ' sp ht always available
                    Return True
                Case fluidPhysicalPropertyDescriptorEnum.fluidThermalConductivity
                    ' thermal conductivity available if independent variable is not concentration
                    If CInt(Me.IndependentVariableType) <> concentrationBased Then
                        Return True
                    Else
                        Return False
                    End If
                Case fluidPhysicalPropertyDescriptorEnum.fluidViscosity
                    ' viscosity available if independent variable is not concentration
                    If CInt(Me.IndependentVariableType) = concentrationBased Then
                        Return False
                    Else
                        Return True
                    End If
                   
                ' Both branches return True, so the independent-variable type has no effect on
                ' surface tension.
                Case fluidPhysicalPropertyDescriptorEnum.fluidSurfaceTension
                    ' surface tension always available
                    If CInt(Me.IndependentVariableType) <> concentrationBased Then
                        Return True
                    Else
                        Return True
                    End If

                Case fluidPhysicalPropertyDescriptorEnum.fluidGasViscosity
                    ' gas properties never used
                    Return False
                Case fluidPhysicalPropertyDescriptorEnum.fluidVaporPressure
                    'For concentration surface only!
                    If CInt(Me.IndependentVariableType) = concentrationBased Then
                        Return True
                    Else
                        Return False
                    End If
                Case fluidPhysicalPropertyDescriptorEnum.fluidVaporPartialPressure
                    'For concentration surface only!
                    If CInt(Me.IndependentVariableType) = concentrationBased Then
                        Return True
                    Else
                        Return False
                    End If

                Case fluidPhysicalPropertyDescriptorEnum.fluidSoundVelocity
                    ' gas properties never used
                    Return False
                Case fluidPhysicalPropertyDescriptorEnum.fluidVaporQuality
                    ' gas properties never used
                    Return False
            End Select
        End Get
    End Property
    ''' <summary>
    ''' An index not listed in the Select returns False, the same as the gas-only properties.
    ''' </summary>
    Public ReadOnly Property PhysicalPropertyIsPolynomial(ByVal propertyIndex As Integer) As Boolean
        Get
            ' returns whether the physical property is polynomial type 
            ' if false, the physical property is a straight line
            ' created: 07DEC02

            Dim lIndex As Integer

            lIndex = CInt(propertyIndex)
            Select Case lIndex
                Case fluidPhysicalPropertyDescriptorEnum.fluidDensity
                    ' density is polynomial
                    Return True
                Case fluidPhysicalPropertyDescriptorEnum.fluidSpecificHeat
                    ' sp ht is polynomial
                    Return True
                Case fluidPhysicalPropertyDescriptorEnum.fluidThermalConductivity
                    ' thermal conductivity is polynomial
                    Return True
                Case fluidPhysicalPropertyDescriptorEnum.fluidViscosity
                    ' viscosity is polynomial
                    Return True
                Case fluidPhysicalPropertyDescriptorEnum.fluidSurfaceTension
                    ' surface tension is polynomial
                    Return True
                Case fluidPhysicalPropertyDescriptorEnum.fluidGasViscosity
                    ' gas properties never used - polynomial/linear doesn't matter
                    Return False
                Case fluidPhysicalPropertyDescriptorEnum.fluidVaporPressure
                    ' vapor pressure is polynomial for hydrocarbon fluids
                    Return True
                Case fluidPhysicalPropertyDescriptorEnum.fluidVaporPartialPressure
                    ' vapor pressure is polynomial for hydrocarbon fluids
                    Return True
                Case fluidPhysicalPropertyDescriptorEnum.fluidSoundVelocity
                    ' gas properties never used - polynomial/linear doesn't matter
                    Return False
                Case fluidPhysicalPropertyDescriptorEnum.fluidVaporQuality
                    ' gas properties never used - polynomial/linear doesn't matter
                    Return False
            End Select
        End Get
    End Property

#End Region

#Region " Curve-Fit Constant Methods "

    '==========================================================================
    '= Access to curve-fit coefficients
    '==========================================================================
    Friend Property DensityConstant(ByVal Index As Integer) As Single
        Get
            ' In EXE mode, a runtime error inside the accessor is skipped instead of being raised
            ' to the caller.
            If EXE_Mode Then On Error Resume Next

            ' Valid indexes run from 0 to NumDensityCurveFitConstants − 1. The getter returns 0
            ' outside that range, and the setter does nothing.
            If Index >= 0 And Index < NumDensityCurveFitConstants Then
                DensityConstant = mvarDensityConstant(Index)
            Else
                DensityConstant = 0
            End If
        End Get
        Set(ByVal Value As Single)
            If EXE_Mode Then On Error Resume Next

            If Index >= 0 And Index < NumDensityCurveFitConstants Then
                mvarDensityConstant(Index) = Value
            End If
        End Set
    End Property

    Friend Property BulkModulusConstant(ByVal Index As Integer) As Single
        Get
            ' There is no Else branch here, but an out-of-range index still returns 0 because the
            ' property value is never assigned.
            If EXE_Mode Then On Error Resume Next

            If Index >= 0 And Index < NumBulkModulusCurveFitConstants Then
                BulkModulusConstant = mvarBulkModulusConstant(Index)
            End If
        End Get
        Set(ByVal Value As Single)
            If EXE_Mode Then On Error Resume Next

            ' The setter ignores any index outside 0 to NumBulkModulusCurveFitConstants − 1, as
            ' the other constant setters do.
            If Index >= 0 And Index < NumBulkModulusCurveFitConstants Then
                mvarBulkModulusConstant(Index) = Value
            End If
        End Set
    End Property

    Friend Property SpecificHeatConstant(ByVal Index As Integer) As Single
        Get
            If EXE_Mode Then On Error Resume Next

            ' Valid indexes run from 0 to NumSpecificHeatCurveFitConstants − 1, and anything else
            ' reads as 0.
            If Index >= 0 And Index < NumSpecificHeatCurveFitConstants Then
                SpecificHeatConstant = mvarSpecificHeatConstant(Index)
            Else
                SpecificHeatConstant = 0
            End If
        End Get
        Set(ByVal Value As Single)
            If EXE_Mode Then On Error Resume Next

            If Index >= 0 And Index < NumSpecificHeatCurveFitConstants Then
                mvarSpecificHeatConstant(Index) = Value
            End If
        End Set
    End Property

    Friend Property ThermalConductivityConstant(ByVal Index As Integer) As Single
        Get
            If EXE_Mode Then On Error Resume Next

            ' Valid indexes run from 0 to NumThermalConductivityCurveFitConstants − 1, and
            ' anything else reads as 0.
            If Index >= 0 And Index < NumThermalConductivityCurveFitConstants Then
                ThermalConductivityConstant = mvarThermalConductivityConstant(Index)
            Else
                ThermalConductivityConstant = 0
            End If
        End Get
        Set(ByVal Value As Single)
            If EXE_Mode Then On Error Resume Next

            If Index >= 0 And Index < NumThermalConductivityCurveFitConstants Then
                mvarThermalConductivityConstant(Index) = Value
            End If
        End Set
    End Property

    Friend Property VaporPressureConstant(ByVal Index As Integer) As Single
        Get
            If EXE_Mode Then On Error Resume Next

            ' Valid indexes run from 0 to NumVaporPressureCurveFitConstants − 1, and anything else
            ' reads as 0.
            If Index >= 0 And Index < NumVaporPressureCurveFitConstants Then
                VaporPressureConstant = mvarVaporPressureConstant(Index)
            Else
                VaporPressureConstant = 0
            End If
        End Get
        Set(ByVal Value As Single)
            If EXE_Mode Then On Error Resume Next

            ' A write outside the valid range is dropped silently, so the array contents are
            ' unchanged.
            If Index >= 0 And Index < NumVaporPressureCurveFitConstants Then
                mvarVaporPressureConstant(Index) = Value
            End If
        End Set
    End Property

#End Region

End Class
