' Fills TempArray with one chosen slurry output variable, one slot per requested row. It first
' settles which time step the lookups should use and which row range to fill. A single Select Case
' on OutType then picks a unit factor and loops over that range. For each row,
' GetSlurryPipeIndexOrValueFromOutFile supplies either a positive pipe index, so the value is
' built from that pipe's fields in PipeObj and its fluid in SystemData.ProjectFluid, or a
' non-positive index plus a ready value that is copied or scaled. GetSpecialOutputFlags numbers
' are written wherever a pipe gives no usable result, and results at or below
' GetSpecialOutputFlags(0, True) are usually left unscaled.
Option Explicit On
Imports System.Drawing.Printing
Imports DevExpress.XtraSpreadsheet.Model

Imports C1.C1FlexGrid
Partial Module SolveMod

	Friend Sub GetSlurryOutputVars(ByRef NumDataObjs As Integer, ByRef RowPipeIndex() As Integer, ByRef TempArray() As Double, ByRef OutType As SlurryOutputEnum, ByRef Units As String, ByRef Index As Integer, Optional ByRef ConvertUnits As Boolean = True, Optional ByVal TimeStep As Integer = -1, Optional ByVal UseOutputFile As Boolean = False)
		'------------------------------------------------------------------
		'PURPOSE: Returns the specified slurry output variable, either for all rows or at the specified index
		'  Input: Index                             -1; returns all rows of the slurry output
		'                                           > 0; returns only the row Index
		'                                           Otherwise returns rows 1 to NumDataObjs
		'    NumDataObjs                            Number of rows when Index is neither -1 nor > 0
		'    RowPipeIndex() as integer              One row for each pipe
		'    TempArray() as double
		'    OutType as  SlurryOutputEnum           Variable to obtain
		'    Units as string                        For use in the Convert_From functions
		'  Output: TempArray()                      The specified output
		'Date: 9/2/15
		'Modifications:
		'   01/21/16 - Added ViscosityData.adh = 9... advanced numerical integration method
		'------------------------------------------------------------------


		Dim Start As Integer
		' Start and Last form the inclusive row range shared by every loop in the Select Case.
		Dim Last As Integer

		' Conversion is a Single and starts at zero. When ConvertUnits is True it is set only
		' inside cases that scale, and the cases that never assign it also never multiply by it.
		Dim Conversion As Single
		Dim I As Integer
		' ppci receives the pipe index for the current row. A positive value means the row maps to
		' an entry of PipeObj, and anything else means Value is used instead.
		Dim ppci As Integer
		' FLI indexes SystemData.ProjectFluid with the fluid assigned to the current pipe.
		Dim FLI As Integer
		' Value holds the ready-made number from the lookup. It is read only when ppci is not
		' positive.
		Dim Value As Double
		' TransientWH ends up True for both analysisTypeSteady and analysisTypeTransientWH. Every
		' other analysis type takes the else branch below.
		Dim TransientWH = False
		' WHRequestTransingWH is passed to every lookup along with TimeStep. It starts equal to
		' UseOutputFile and can be forced True below.
		Dim WHRequestTransingWH = UseOutputFile
		' Solver3_Sm keeps one pipe's CalcSSLVs result so it can be tested before it is used as a
		' divisor.
		Dim Solver3_Sm As Double

		'get current time index
		TransientWH = FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Or FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH
		' For these analysis types the caller's TimeStep is discarded.
		If TransientWH Then
			' Only a full-table request read from the output file gets step 0, and everything else
			' gets -1. For example, Index = -1 with UseOutputFile True gives TimeStep = 0, while
			' the same call with Index = 3 gives -1.
			If Index = -1 Then
				If UseOutputFile Then
					TimeStep = 0 'return results for the current summary step
				Else
					TimeStep = -1 'special case, use the stored results variable
				End If
			Else
				TimeStep = -1 'special case, use the stored results variable
			End If
		Else
			' For other analysis types, a caller that asks for the output file without naming a
			' step is given FORMOutput.CurrentStep. For example, TimeStep = -1, UseOutputFile =
			' True and a current step of 12 give TimeStep = 12.
			If TimeStep = -1 And WHRequestTransingWH Then TimeStep = FORMOutput.CurrentStep
			' Any non-negative step, whether passed in or taken from the current step, forces the
			' file flag on. So TimeStep = 7 with UseOutputFile = False still sets
			' WHRequestTransingWH to True.
			If TimeStep >= 0 Then WHRequestTransingWH = True
		End If

		' Index = 5 gives Start = Last = 5. Index = -1 gives 1 to MSSlurryOutput.NumItems. Index =
		' 0, or any value below -1, gives 1 to NumDataObjs. If Last ends up below Start, for
		' example NumDataObjs = 0, no loop body runs and TempArray is left untouched.
		If Index > 0 Then
			Start = Index
			Last = Index
		ElseIf Index = -1 Then
			Start = 1
			Last = MSSlurryOutput.NumItems
		Else
			Start = 1
			Last = NumDataObjs
		End If

		' With ConvertUnits False every scaling case multiplies by 1 and all the per-case "If
		' ConvertUnits" assignments are skipped, so results come back unscaled.
		If Not ConvertUnits Then Conversion = 1.0F    'Conversion is set to 1

		' Most cases follow the same steps. They set Conversion, then look up each row's pipe.
		' They write flag 4 when the pipe's SolutionStatus is True and flag 3 when the quantity
		' does not apply. Otherwise they write Conversion times a pipe or fluid field. Which of
		' these checks a case makes varies, so read each case on its own before changing it.
		Select Case OutType	'Convert the values in TempArray to the proper units and put results in TempArray
			' The solids volume fraction comes from the fluid definition, not from the pipe's
			' solver fields, so every pipe sharing a FluidIndex gets the same number.
			Case SlurryOutputEnum.cSlurryFineSolidsConc_Sm
				If ConvertUnits Then Conversion = Convert_From_decimal(Units)
				For I = Start To Last
					' OutType is passed as an integer type code. The call fills ppci and Value for
					' row I, and the branches below read them straight after.
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						' A True SolutionStatus stops this pipe's field from being read, and
						' GetSpecialOutputFlags(4, False) is written instead.
						If PipeObj(ppci).SolutionStatus Then
							TempArray(I) = GetSpecialOutputFlags(4, False)
						Else
							FLI = PipeObj(ppci).FluidIndex
							TempArray(I) = Conversion * SystemData.ProjectFluid(FLI).SolidVolFraction 'bin % v
						End If
					Else
						' A non-pipe row uses Value. It is multiplied by Conversion only when it
						' exceeds GetSpecialOutputFlags(0, True), so any number at or under that
						' threshold reaches the caller unchanged.
						If Value > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * Value Else TempArray(I) = Value
					End If
				Next I

			' Same as the previous case, but reads the fluid's SolidMassFraction, so pipes sharing
			' a fluid again report identical numbers.
			Case SlurryOutputEnum.cSlurryFineSolidsConc_Cm
				If ConvertUnits Then Conversion = Convert_From_decimal(Units)
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						If PipeObj(ppci).SolutionStatus Then
							TempArray(I) = GetSpecialOutputFlags(4, False)
						Else
							FLI = PipeObj(ppci).FluidIndex
							TempArray(I) = Conversion * SystemData.ProjectFluid(FLI).SolidMassFraction 'bin % m
						End If
					Else
						If Value > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * Value Else TempArray(I) = Value
					End If
				Next I

			Case SlurryOutputEnum.cSlurrySpGr_Sm
				' The factor chains two conversions, Convert_To_lbm_ft3("S.G. water") and
				' Convert_From_lbm_ft3(Units). SLROutput_Sm is therefore taken as a specific
				' gravity and returned in the requested density units.
				If ConvertUnits Then Conversion = Convert_From_lbm_ft3(Units) * Convert_To_lbm_ft3("S.G. water")
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						If PipeObj(ppci).SolutionStatus Then
							TempArray(I) = GetSpecialOutputFlags(4, False)
						Else
							TempArray(I) = Conversion * PipeObj(ppci).SLROutput_Sm
						End If
					Else
						If Value > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * Value Else TempArray(I) = Value
					End If
				Next I

			' Solids density is scaled from CP_DENSITY_UNITS into the requested units through the
			' lbm/ft3 base.
			Case SlurryOutputEnum.cSlurryDensTDSolid_Sm
				If ConvertUnits Then
					Conversion = Convert_From_lbm_ft3(Units) * Convert_To_lbm_ft3(CP_DENSITY_UNITS)
				End If
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						If PipeObj(ppci).SolutionStatus Then
							TempArray(I) = GetSpecialOutputFlags(4, False)
						Else
							FLI = PipeObj(ppci).FluidIndex
							' A fluid with NumSolidsAdded = 0 has no solids density to report, so
							' flag 3 is written instead of DensitySolids.
							If SystemData.ProjectFluid(FLI).NumSolidsAdded = 0 Then
								TempArray(I) = GetSpecialOutputFlags(3, False)
							Else
								TempArray(I) = Conversion * SystemData.ProjectFluid(FLI).DensitySolids 'overall tds with user defined vs sg
							End If
						End If
					Else
						If Value > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * Value Else TempArray(I) = Value
					End If
				Next I

			' Same specific-gravity scaling as cSlurrySpGr_Sm, applied here to SLROutput_Sf.
			Case SlurryOutputEnum.cSlurrySpGr_Sf
				If ConvertUnits Then Conversion = Convert_From_lbm_ft3(Units) * Convert_To_lbm_ft3("S.G. water")
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						If PipeObj(ppci).SolutionStatus Then
							TempArray(I) = GetSpecialOutputFlags(4, False)
						Else
							TempArray(I) = Conversion * PipeObj(ppci).SLROutput_Sf
						End If
					Else
						If Value > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * Value Else TempArray(I) = Value
					End If
				Next I

			' SLROutput_if is reported for every solved pipe, whether or not its fluid has solids.
			Case SlurryOutputEnum.cSlurryFrictLoss_if
				If ConvertUnits Then Conversion = Convert_From_FtPerFt(Units)
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						If PipeObj(ppci).SolutionStatus Then
							TempArray(I) = GetSpecialOutputFlags(4, False)
						Else
							TempArray(I) = Conversion * PipeObj(ppci).SLROutput_if
						End If
					Else
						If Value > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * Value Else TempArray(I) = Value
					End If
				Next I

			' This case reads SLROutput_im and gives flag 3 for a fluid with no solids.
			Case SlurryOutputEnum.cSlurryFrictLoss_jm
				If ConvertUnits Then Conversion = Convert_From_FtPerFt(Units)
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						If PipeObj(ppci).SolutionStatus Then
							TempArray(I) = GetSpecialOutputFlags(4, False)
						Else
							FLI = PipeObj(ppci).FluidIndex
							If SystemData.ProjectFluid(FLI).NumSolidsAdded = 0 Then
								TempArray(I) = GetSpecialOutputFlags(3, False)
							Else
								TempArray(I) = Conversion * PipeObj(ppci).SLROutput_im
							End If
						End If
					Else
						If Value > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * Value Else TempArray(I) = Value
					End If
				Next I

			' This case reads SLROutput_jm, with the same no-solids rule as the case above.
			Case SlurryOutputEnum.cSlurryFrictLoss_jf
				If ConvertUnits Then Conversion = Convert_From_FtPerFt(Units)
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						If PipeObj(ppci).SolutionStatus Then
							TempArray(I) = GetSpecialOutputFlags(4, False)
						Else
							FLI = PipeObj(ppci).FluidIndex
							If SystemData.ProjectFluid(FLI).NumSolidsAdded = 0 Then
								TempArray(I) = GetSpecialOutputFlags(3, False)
							Else
								TempArray(I) = Conversion * PipeObj(ppci).SLROutput_jm
							End If
						End If
					Else
						If Value > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * Value Else TempArray(I) = Value
					End If
				Next I

			' The pipe's own mu field is read here, scaled by Convert_From_lbm_p_sec_ft.
			Case SlurryOutputEnum.cSlurryFluidViscosityDynamic_Cm
				If ConvertUnits Then Conversion = Convert_From_lbm_p_sec_ft(Units)
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						If PipeObj(ppci).SolutionStatus Then
							TempArray(I) = GetSpecialOutputFlags(4, False)
						Else
							FLI = PipeObj(ppci).FluidIndex
							TempArray(I) = Conversion * PipeObj(ppci).mu
						End If
					Else
						If Value > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * Value Else TempArray(I) = Value
					End If
				Next I
			' The fluid's ViscosityPureFluid is taken as Pa-sec and moved to the requested units
			' through the lbm/(sec ft) base, so the value is shared by all pipes using that fluid.
			Case SlurryOutputEnum.cSlurryFluidViscosityDynamic_Cp
				If ConvertUnits Then Conversion = Convert_From_lbm_p_sec_ft(Units) * Convert_To_lbm_p_sec_ft("Pa-sec")
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						If PipeObj(ppci).SolutionStatus Then
							TempArray(I) = GetSpecialOutputFlags(4, False)
						Else
							FLI = PipeObj(ppci).FluidIndex
							TempArray(I) = Conversion * SystemData.ProjectFluid(FLI).ViscosityPureFluid
						End If
					Else
						If Value > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * Value Else TempArray(I) = Value
					End If
				Next I
			' SLROutput_V50 is taken as meters/sec and converted through feet per second.
			Case SlurryOutputEnum.cSlurryDepoVel_V50

				If ConvertUnits Then Conversion = Convert_From_FPS(Units) * Convert_to_FPS("meters/sec")
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						If PipeObj(ppci).SolutionStatus Then
							TempArray(I) = GetSpecialOutputFlags(4, False)
						Else
							' Both slurrycalcMinimal and a fluid with no solids give flag 3, and
							' the method test runs first.
							If SystemData.SlurryCalcMethod = slurrycalcEnum.slurrycalcMinimal Then
								TempArray(I) = GetSpecialOutputFlags(3, False)
							Else
								FLI = PipeObj(ppci).FluidIndex
								If SystemData.ProjectFluid(FLI).NumSolidsAdded = 0 Then
									TempArray(I) = GetSpecialOutputFlags(3, False)
								Else
									TempArray(I) = Conversion * PipeObj(ppci).SLROutput_V50
								End If
							End If
						End If
					Else
						If Value > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * Value Else TempArray(I) = Value
					End If
				Next I

			' This case is stricter than V50: any SlurryCalcMethod other than slurrycalcDetailed
			' gives flag 3.
			Case SlurryOutputEnum.cSlurryDepoVel_Vt50
				If ConvertUnits Then Conversion = Convert_From_FPS(Units) * Convert_to_FPS("meters/sec")
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						If PipeObj(ppci).SolutionStatus Then
							TempArray(I) = GetSpecialOutputFlags(4, False)
						Else
							If SystemData.SlurryCalcMethod <> slurrycalcEnum.slurrycalcDetailed Then
								TempArray(I) = GetSpecialOutputFlags(3, False)
							Else
								FLI = PipeObj(ppci).FluidIndex
								If SystemData.ProjectFluid(FLI).NumSolidsAdded = 0 Then
									TempArray(I) = GetSpecialOutputFlags(3, False)
								Else
									TempArray(I) = Conversion * PipeObj(ppci).SLROutput_Vt50
								End If
							End If
						End If
					Else
						If Value > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * Value Else TempArray(I) = Value
					End If
				Next I

			' Vsm50 has no SlurryCalcMethod test here, so only SolutionStatus and the no-solids
			' check can replace it with a flag.
			Case SlurryOutputEnum.cSlurryDepoVel_Vsm50
				If ConvertUnits Then Conversion = Convert_From_FPS(Units) * Convert_to_FPS("meters/sec")
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						If PipeObj(ppci).SolutionStatus Then
							TempArray(I) = GetSpecialOutputFlags(4, False)
						Else
							FLI = PipeObj(ppci).FluidIndex
							If SystemData.ProjectFluid(FLI).NumSolidsAdded = 0 Then
								TempArray(I) = GetSpecialOutputFlags(3, False)
							Else
								TempArray(I) = Conversion * PipeObj(ppci).SLROutput_Vsm50
							End If
						End If
					Else
						If Value > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * Value Else TempArray(I) = Value
					End If
				Next I
			' No unit factor is used in this case. SLROutput_M and the lookup's Value are copied
			' as they are, and ConvertUnits has no effect.
			Case SlurryOutputEnum.cSlurryTDSolidDiamMax_M

				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						If PipeObj(ppci).SolutionStatus Then
							TempArray(I) = GetSpecialOutputFlags(4, False)
						Else
							' This case uses the same gating as V50: slurrycalcMinimal or a
							' solids-free fluid gives flag 3.
							If SystemData.SlurryCalcMethod = slurrycalcEnum.slurrycalcMinimal Then
								TempArray(I) = GetSpecialOutputFlags(3, False)
							Else
								FLI = PipeObj(ppci).FluidIndex
								If SystemData.ProjectFluid(FLI).NumSolidsAdded = 0 Then
									TempArray(I) = GetSpecialOutputFlags(3, False)
								Else
									TempArray(I) = PipeObj(ppci).SLROutput_M
								End If
							End If
						End If
					Else
						TempArray(I) = Value
					End If
				Next I

			' d50 is taken as millimetres and converted through feet with Convert_To_Feet("mm")
			' and Convert_From_Feet(Units). Only slurrycalcMinimal is excluded.
			Case SlurryOutputEnum.cSlurryDepoVel_d50
				If ConvertUnits Then Conversion = Convert_From_Feet(Units) * Convert_To_Feet("mm")
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						If PipeObj(ppci).SolutionStatus Then
							TempArray(I) = GetSpecialOutputFlags(4, False)
						Else
							If SystemData.SlurryCalcMethod = slurrycalcEnum.slurrycalcMinimal Then
								TempArray(I) = GetSpecialOutputFlags(3, False)
							Else
								FLI = PipeObj(ppci).FluidIndex
								If SystemData.ProjectFluid(FLI).NumSolidsAdded = 0 Then
									TempArray(I) = GetSpecialOutputFlags(3, False)
								Else
									TempArray(I) = Conversion * PipeObj(ppci).SLROutput_d50
								End If
							End If
						End If
					Else
						If Value > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * Value Else TempArray(I) = Value
					End If
				Next I

			' Like Vt50, d85 needs slurrycalcDetailed, and every other method gives flag 3.
			Case SlurryOutputEnum.cSlurryDepoVel_d85
				If ConvertUnits Then Conversion = Convert_From_Feet(Units) * Convert_To_Feet("mm")
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						If PipeObj(ppci).SolutionStatus Then
							TempArray(I) = GetSpecialOutputFlags(4, False)
						Else
							If SystemData.SlurryCalcMethod <> slurrycalcEnum.slurrycalcDetailed Then
								TempArray(I) = GetSpecialOutputFlags(3, False)
							Else
								FLI = PipeObj(ppci).FluidIndex
								If SystemData.ProjectFluid(FLI).NumSolidsAdded = 0 Then
									TempArray(I) = GetSpecialOutputFlags(3, False)
								Else
									TempArray(I) = Conversion * PipeObj(ppci).SLROutput_d85
								End If
							End If
						End If
					Else
						If Value > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * Value Else TempArray(I) = Value
					End If
				Next I

			' The input diameter is reported for every pipe row with no SolutionStatus or solids
			' check. A non-pipe Value is scaled without the threshold test.
			Case SlurryOutputEnum.cSlurryIDOD
				If ConvertUnits Then Conversion = Convert_From_Feet(Units)
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						TempArray(I) = Conversion * PipeObj(ppci).IDFeet(diaChangeEnum.diaInput)
					Else
						TempArray(I) = Conversion * Value
					End If
				Next I

			' The gradient is multiplied by total length plus fitting equivalent length. For
			' example, 0.02 × (400 + 100) = 10 before conversion.
			Case SlurryOutputEnum.cSlurryFrictLen_if
				If ConvertUnits Then Conversion = Convert_From_Feet(Units)
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						If PipeObj(ppci).SolutionStatus Then
							TempArray(I) = GetSpecialOutputFlags(4, False)
						Else
							FLI = PipeObj(ppci).FluidIndex
							If SystemData.ProjectFluid(FLI).NumSolidsAdded = 0 Then
								' With no solids the fluid-only gradient SLROutput_if is used.
								' Otherwise the next line uses SLROutput_im, so this output never
								' falls back to a flag for a solids-free fluid.
								TempArray(I) = Conversion * PipeObj(ppci).SLROutput_if * (PipeObj(ppci).LengthTotalFeet + PipeObj(ppci).PipeTotalEquivLengthFeet)
							Else
								TempArray(I) = Conversion * PipeObj(ppci).SLROutput_im * (PipeObj(ppci).LengthTotalFeet + PipeObj(ppci).PipeTotalEquivLengthFeet)
							End If
						End If
					Else
						If Value > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * Value Else TempArray(I) = Value
					End If
				Next I

			' SLROutput_jm is multiplied by the same total-plus-equivalent length. Unlike the case
			' above, a solids-free fluid gives flag 3.
			Case SlurryOutputEnum.cSlurryFrictLen_jm
				If ConvertUnits Then Conversion = Convert_From_Feet(Units)
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						If PipeObj(ppci).SolutionStatus Then
							TempArray(I) = GetSpecialOutputFlags(4, False)
						Else
							FLI = PipeObj(ppci).FluidIndex
							If SystemData.ProjectFluid(FLI).NumSolidsAdded = 0 Then
								TempArray(I) = GetSpecialOutputFlags(3, False)
							Else
								' The physical pipe length and the fitting equivalent length are
								' both used here.
								TempArray(I) = Conversion * PipeObj(ppci).SLROutput_jm * (PipeObj(ppci).LengthTotalFeet + PipeObj(ppci).PipeTotalEquivLengthFeet)
							End If
						End If
					Else
						If Value > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * Value Else TempArray(I) = Value
					End If
				Next I

			' The pressure drop is OutputRPipe × OutputFlowPipe² + DP_PipeHydro(ppci). For
			' example, R = 0.001 and flow = 50 give 2.5 plus the hydrostatic term. Squaring the
			' flow drops its sign from the resistance part.
			Case SlurryOutputEnum.cSlurryPipeDeltaP
				If ConvertUnits Then Conversion = Convert_From_psid(Units)
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						'uses only pipe resistance and dp hydrostatic head loss
						If PipeObj(ppci).SolutionStatus Then
							TempArray(I) = GetSpecialOutputFlags(4, False)
						Else
							TempArray(I) = Conversion * (PipeObj(ppci).OutputRPipe * PipeObj(ppci).OutputFlowPipe ^ 2 + DP_PipeHydro(ppci))
						End If
					Else
						If Value > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * Value Else TempArray(I) = Value
					End If
				Next I

			' Velocity is OutputFlowPipe divided by (solver-reduced Area × rho), and the flow's
			' sign is kept. For example, 12 / (0.5 × 8) = 3. This case has no SolutionStatus
			' check.
			Case SlurryOutputEnum.cSlurryPipeV1
				If ConvertUnits Then Conversion = Convert_From_FPS(Units)
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						TempArray(I) = Conversion * PipeObj(ppci).OutputFlowPipe / (PipeObj(ppci).Area(diaChangeEnum.diaSolverReduced) * PipeObj(ppci).rho)
					Else
						TempArray(I) = Conversion * Value
					End If
				Next I

			' The whole pipe flow is returned, scaled as a mass rate by Convert_from_lbm_s.
			Case SlurryOutputEnum.cSlurryPipeSolidsFlow
				If ConvertUnits Then Conversion = Convert_from_lbm_s(Units, -1, -1.0F, -1.0F)
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						TempArray(I) = Conversion * PipeObj(ppci).OutputFlowPipe
					Else
						TempArray(I) = Conversion * Value
					End If
				Next I

			' The solids share of the flow is flow × SolidMassFraction, and the next case takes
			' flow × (1 − SolidMassFraction). For example, a flow of 40 with a fraction of 0.25
			' gives 10 and 30, which add back up to the total.
			Case SlurryOutputEnum.cSlurryPipeSolidsMassFlow
				If ConvertUnits Then Conversion = Convert_from_lbm_s(Units, -1, -1.0F, -1.0F)
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						FLI = PipeObj(ppci).FluidIndex
						' A fluid with no solids gives flag 3 instead of a zero solids flow. The
						' liquid case below does the same rather than returning the whole flow.
						If SystemData.ProjectFluid(FLI).NumSolidsAdded = 0 Then
							TempArray(I) = GetSpecialOutputFlags(3, False)
						Else
							TempArray(I) = Conversion * PipeObj(ppci).OutputFlowPipe * SystemData.ProjectFluid(FLI).SolidMassFraction
						End If
					Else
						TempArray(I) = Conversion * Value
					End If
				Next I

			Case SlurryOutputEnum.cSlurryPipeLiquidMassFlow
				If ConvertUnits Then Conversion = Convert_from_lbm_s(Units, -1, -1.0F, -1.0F)
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						FLI = PipeObj(ppci).FluidIndex
						If SystemData.ProjectFluid(FLI).NumSolidsAdded = 0 Then
							TempArray(I) = GetSpecialOutputFlags(3, False)
						Else
							TempArray(I) = Conversion * PipeObj(ppci).OutputFlowPipe * (1.0F - SystemData.ProjectFluid(FLI).SolidMassFraction)
						End If
					Else
						TempArray(I) = Conversion * Value
					End If
				Next I

			' The volume rate is OutputFlowPipe / rho, converted by Convert_From_CFS.
			Case SlurryOutputEnum.cSlurryPipeFluidFlow
				If ConvertUnits Then Conversion = Convert_From_CFS(Units)
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						TempArray(I) = Conversion * PipeObj(ppci).OutputFlowPipe / PipeObj(ppci).rho
					Else
						TempArray(I) = Conversion * Value
					End If
				Next I

			' The volume rate is split by SolidVolFraction. For example, flow 100 and rho 50 give
			' 2, and a fraction of 0.25 gives 0.5 here and 1.5 in the liquid case below.
			Case SlurryOutputEnum.cSlurryPipeSolidsFluidFlow
				If ConvertUnits Then Conversion = Convert_From_CFS(Units)
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						FLI = PipeObj(ppci).FluidIndex
						If SystemData.ProjectFluid(FLI).NumSolidsAdded = 0 Then
							TempArray(I) = GetSpecialOutputFlags(3, False)
						Else
							TempArray(I) = Conversion * PipeObj(ppci).OutputFlowPipe / PipeObj(ppci).rho * SystemData.ProjectFluid(FLI).SolidVolFraction
						End If
					Else
						TempArray(I) = Conversion * Value
					End If
				Next I

			Case SlurryOutputEnum.cSlurryPipeLiquidFluidFlow
				If ConvertUnits Then Conversion = Convert_From_CFS(Units)
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						FLI = PipeObj(ppci).FluidIndex
						If SystemData.ProjectFluid(FLI).NumSolidsAdded = 0 Then
							TempArray(I) = GetSpecialOutputFlags(3, False)
						Else
							TempArray(I) = Conversion * PipeObj(ppci).OutputFlowPipe / PipeObj(ppci).rho * (1.0F - SystemData.ProjectFluid(FLI).SolidVolFraction)
						End If
					Else
						TempArray(I) = Conversion * Value
					End If
				Next I

			' HazenWilliamsEffective receives the resistance head, OutputRPipe × flow² divided by
			' HToP, together with the flow. Its result is returned with no unit factor even when
			' ConvertUnits is True.
			Case SlurryOutputEnum.cSlurryEquivQhcGpm
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						With PipeObj(ppci)
							TempArray(I) = HazenWilliamsEffective(ppci, (.OutputRPipe * .OutputFlowPipe ^ 2.0) / .HToP, .OutputFlowPipe)
						End With
					Else
						TempArray(I) = Value
					End If
				Next I

			' An angle is given only when the pipe has exactly one length segment. Pipes with
			' several segments get flag 4.
			Case SlurryOutputEnum.cSlurryFrictAngle
				If ConvertUnits Then Conversion = Convert_From_DegreesAngle(Units)
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						With PipeObj(ppci)
							If .NumLengthSegments = 1 Then
								TempArray(I) = Conversion * .PipeAngle
							Else
								TempArray(I) = GetSpecialOutputFlags(4, False)
							End If
						End With
					Else
						TempArray(I) = Conversion * Value
					End If
				Next I

			' The Reynolds number is returned unscaled, with flag 4 when SolutionStatus is True.
			Case SlurryOutputEnum.cSlurryReynoldsWater
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						If PipeObj(ppci).SolutionStatus Then
							TempArray(I) = GetSpecialOutputFlags(4, False)
						Else
							TempArray(I) = PipeObj(ppci).SLROutput_Rew
						End If
					Else
						TempArray(I) = Value
					End If
				Next I

			' In a steady analysis every row gets flag 3. Otherwise step 0 gives 0.0, pipe rows
			' read OutputSolidMassFlowAcc, and non-pipe rows use Value. Both are scaled only above
			' the threshold.
			Case SlurryOutputEnum.cSlurryTotalSolidsMassFlow
				If ConvertUnits Then Conversion = Convert_From_lbm(Units)
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
						TempArray(I) = GetSpecialOutputFlags(3, False)
					Else
						' With analysisTypeTransientWH, Index = -1 and UseOutputFile True,
						' TimeStep was set to 0 above, so every row of that request comes back as
						' 0.0.
						If TimeStep = 0 Then
							TempArray(I) = 0.0
						ElseIf ppci > 0 Then
							TempArray(I) = PipeObj(ppci).OutputSolidMassFlowAcc 'Use the member var directly so TR only accrues at the end of a successful step
							If TempArray(I) > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * TempArray(I)
						ElseIf Value > GetSpecialOutputFlags(0, True) Then
							TempArray(I) = Conversion * Value
						Else
							TempArray(I) = Value
						End If
					End If
				Next I

			' SLROutput_fm is copied unscaled for any pipe, without a SolutionStatus check.
			Case SlurryOutputEnum.cSLRfm		'-fm set to 0 for horizontal pipes so this should be ok
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						TempArray(I) = PipeObj(ppci).SLROutput_fm
					Else
						TempArray(I) = Value
					End If
				Next I

			' SLROutput_fw is copied unscaled, with flag 4 when SolutionStatus is True.
			Case SlurryOutputEnum.cSLRfw
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						If PipeObj(ppci).SolutionStatus Then
							TempArray(I) = GetSpecialOutputFlags(4, False)
						Else
							TempArray(I) = PipeObj(ppci).SLROutput_fw
						End If
					Else
						TempArray(I) = Value
					End If
				Next I

			' SLROutput_imif_SmSf is copied unscaled, with flag 3 for a solids-free fluid.
			Case SlurryOutputEnum.cSLRi_24 'affected by roughness and density
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						If PipeObj(ppci).SolutionStatus Then
							TempArray(I) = GetSpecialOutputFlags(4, False)
						Else
							FLI = PipeObj(ppci).FluidIndex
							If SystemData.ProjectFluid(FLI).NumSolidsAdded = 0 Then
								TempArray(I) = GetSpecialOutputFlags(3, False)
							Else
								TempArray(I) = PipeObj(ppci).SLROutput_imif_SmSf
							End If
						End If
					Else
						TempArray(I) = Value
					End If
				Next I

			' The difference between the two gradients is computed per pipe. For example, 0.05 −
			' 0.03 = 0.02. It is returned unscaled.
			Case SlurryOutputEnum.cSLRim_ji
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						If PipeObj(ppci).SolutionStatus Then
							TempArray(I) = GetSpecialOutputFlags(4, False)
						Else
							FLI = PipeObj(ppci).FluidIndex
							If SystemData.ProjectFluid(FLI).NumSolidsAdded = 0 Then
								TempArray(I) = GetSpecialOutputFlags(3, False)
							Else
								TempArray(I) = PipeObj(ppci).SLROutput_im - PipeObj(ppci).SLROutput_if
							End If
						End If
					Else
						TempArray(I) = Value
					End If
				Next I

			' The ratio is |OutputFlowPipe| / (solver-reduced Area × rho), then divided by
			' SLROutput_Vsm50 and by 3.28084. For example, 9.84252 / 1.5 / 3.28084 = 2. Abs makes
			' the result the same for either flow direction.
			Case SlurryOutputEnum.cSLREquivQhgpm 'Hydraulics
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						With PipeObj(ppci)
							' Requiring Vsm50 > 0 keeps the division below from hitting zero. A
							' solids-free fluid also gets flag 3.
							If SystemData.ProjectFluid(.FluidIndex).NumSolidsAdded >= 1 And .SLROutput_Vsm50 > 0 Then
								TempArray(I) = Math.Abs(.OutputFlowPipe) / (.Area(diaChangeEnum.diaSolverReduced) * .rho)
								TempArray(I) = TempArray(I) / .SLROutput_Vsm50 / 3.28084
							Else
								TempArray(I) = GetSpecialOutputFlags(3, False)
							End If
						End With
					Else
						TempArray(I) = Value
					End If
				Next I

			' The quotient is SLROutput_im / SLROutput_Ss / SLROutput_Cvd, scaled by
			' Convert_From_DecimalSEC. For example, 0.3 / 1.5 / 0.2 = 1.
			Case SlurryOutputEnum.cSLRFpi_Vsm50
				If ConvertUnits Then Conversion = Convert_From_DecimalSEC(Units)
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						With PipeObj(ppci)
							' Both divisors must be positive, and any other combination gives flag
							' 3.
							If SystemData.ProjectFluid(.FluidIndex).NumSolidsAdded >= 1 And .SLROutput_Ss > 0 And .SLROutput_Cvd > 0.0 Then
								TempArray(I) = Conversion * .SLROutput_im / .SLROutput_Ss / .SLROutput_Cvd
							Else
								TempArray(I) = GetSpecialOutputFlags(3, False)
							End If
						End With
					Else
						TempArray(I) = Conversion * Value
					End If
				Next I


			' FindSlurryVelocityAtMinimum(ppci) is called for each pipe row, so a full-table
			' request runs it once per pipe. This case has no SolutionStatus check.
			Case SlurryOutputEnum.cSlurryVelocity_Sm_Min
				If ConvertUnits Then Conversion = Convert_From_FPS(Units)
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						If SystemData.SlurryCalcMethod = slurrycalcEnum.slurrycalcMinimal Then
							TempArray(I) = GetSpecialOutputFlags(3, False)
						Else
							FLI = PipeObj(ppci).FluidIndex()
							If SystemData.ProjectFluid(FLI).NumSolidsAdded = 0 Then
								TempArray(I) = GetSpecialOutputFlags(3, False)
							Else
								TempArray(I) = FindSlurryVelocityAtMinimum(ppci)
								' Only a result above the threshold is converted, so a lower
								' return from the search reaches the caller as returned.
								If TempArray(I) > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * TempArray(I)
							End If
						End If
					Else
						If Value > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * Value Else TempArray(I) = Value
					End If
				Next I

			' Gated like V50, plus SolutionStatus. The slot ends up holding SLROutput_ImMin, read
			' after FindSlurryVelocityAtMinimum runs for the same pipe.
			Case SlurryOutputEnum.cSLRim_ji_min
				If ConvertUnits Then Conversion = Convert_From_FtPerFt(Units)
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						If PipeObj(ppci).SolutionStatus Then
							TempArray(I) = GetSpecialOutputFlags(4, False)
						Else
							If SystemData.SlurryCalcMethod = slurrycalcEnum.slurrycalcMinimal Then
								TempArray(I) = GetSpecialOutputFlags(3, False)
							Else
								FLI = PipeObj(ppci).FluidIndex
								If SystemData.ProjectFluid(FLI).NumSolidsAdded = 0 Then
									TempArray(I) = GetSpecialOutputFlags(3, False)
								Else
									TempArray(I) = FindSlurryVelocityAtMinimum(ppci)
									TempArray(I) = PipeObj(ppci).SLROutput_ImMin
									If TempArray(I) > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * TempArray(I)
								End If
							End If
						End If
					Else
						If Value > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * Value Else TempArray(I) = Value
					End If
				Next I

			' The velocity at the minimum times the solver-reduced area gives a volume rate. Area
			' and Conversion are both applied only above the threshold.
			Case SlurryOutputEnum.cSLRq_Sq_min
				If ConvertUnits Then Conversion = Convert_From_CFS(Units)
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						If SystemData.SlurryCalcMethod = slurrycalcEnum.slurrycalcMinimal Then
							TempArray(I) = GetSpecialOutputFlags(3, False)
						Else
							FLI = PipeObj(ppci).FluidIndex()
							If SystemData.ProjectFluid(FLI).NumSolidsAdded = 0 Then
								TempArray(I) = GetSpecialOutputFlags(3, False)
							Else
								TempArray(I) = FindSlurryVelocityAtMinimum(ppci)
								If TempArray(I) > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * TempArray(I) * PipeObj(ppci).Area(diaChangeEnum.diaSolverReduced)
							End If
						End If
					Else
						If Value > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * Value Else TempArray(I) = Value
					End If
				Next I

			' Zero pipe flow also gives flag 3 here, before any search. Otherwise velocity × rho ×
			' area gives a mass rate.
			Case SlurryOutputEnum.cSLRMsm150_Min
				If ConvertUnits Then Conversion = Convert_from_lbm_s(Units, -1, -1.0F, -1.0F)
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						If SystemData.SlurryCalcMethod = slurrycalcEnum.slurrycalcMinimal Or PipeObj(ppci).OutputFlowPipe = 0.0 Then
							TempArray(I) = GetSpecialOutputFlags(3, False)
						Else
							FLI = PipeObj(ppci).FluidIndex()
							If SystemData.ProjectFluid(FLI).NumSolidsAdded = 0 Then
								TempArray(I) = GetSpecialOutputFlags(3, False)
							Else
								TempArray(I) = FindSlurryVelocityAtMinimum(ppci)
								' For example, a velocity of 4, rho of 2 and area of 0.5 give 4
								' before Conversion.
								If TempArray(I) > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * TempArray(I) * PipeObj(ppci).rho * PipeObj(ppci).Area(diaChangeEnum.diaSolverReduced)
							End If
						End If
					Else
						If Value > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * Value Else TempArray(I) = Value
					End If
				Next I

			' This case searches with FindSlurryVelocityAtJmEqualsIw instead. Zero flow or
			' slurrycalcMinimal gives flag 3.
			Case SlurryOutputEnum.cSlurryVelocity_Sf_Min
				If ConvertUnits Then Conversion = Convert_From_FPS(Units)
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						If SystemData.SlurryCalcMethod = slurrycalcEnum.slurrycalcMinimal Or PipeObj(ppci).OutputFlowPipe = 0.0 Then
							TempArray(I) = GetSpecialOutputFlags(3, False)
						Else
							FLI = PipeObj(ppci).FluidIndex()
							If SystemData.ProjectFluid(FLI).NumSolidsAdded = 0 Then
								TempArray(I) = GetSpecialOutputFlags(3, False)
							Else
								TempArray(I) = FindSlurryVelocityAtJmEqualsIw(ppci)
								If TempArray(I) > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * TempArray(I)
							End If
						End If
					Else
						If Value > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * Value Else TempArray(I) = Value
					End If
				Next I

			' This case runs FindSlurryVelocityAtJmEqualsIw, then stores SLROutput_JmStandard,
			' scaled by Convert_From_FtPerFt only above the threshold.
			Case SlurryOutputEnum.cSLRim_jf_min
				If ConvertUnits Then Conversion = Convert_From_FtPerFt(Units)
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						If PipeObj(ppci).SolutionStatus Then
							TempArray(I) = GetSpecialOutputFlags(4, False)
						Else
							If SystemData.SlurryCalcMethod = slurrycalcEnum.slurrycalcMinimal Then
								TempArray(I) = GetSpecialOutputFlags(3, False)
							Else
								FLI = PipeObj(ppci).FluidIndex
								If SystemData.ProjectFluid(FLI).NumSolidsAdded = 0 Then
									TempArray(I) = GetSpecialOutputFlags(3, False)
								Else
									TempArray(I) = FindSlurryVelocityAtJmEqualsIw(ppci)
									TempArray(I) = PipeObj(ppci).SLROutput_JmStandard
									If TempArray(I) > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * TempArray(I)
								End If
							End If
						End If
					Else
						If Value > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * Value Else TempArray(I) = Value
					End If
				Next I

			' The velocity from FindSlurryVelocityAtJmEqualsIw times the solver-reduced area gives
			' a volume rate, using the same gating as the velocity case above.
			Case SlurryOutputEnum.cSLRq_Sf_min
				If ConvertUnits Then Conversion = Convert_From_CFS(Units)
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						If SystemData.SlurryCalcMethod = slurrycalcEnum.slurrycalcMinimal Or PipeObj(ppci).OutputFlowPipe = 0.0 Then
							TempArray(I) = GetSpecialOutputFlags(3, False)
						Else
							FLI = PipeObj(ppci).FluidIndex()
							If SystemData.ProjectFluid(FLI).NumSolidsAdded = 0 Then
								TempArray(I) = GetSpecialOutputFlags(3, False)
							Else
								'NOTE: Also runs slow when only slurry output in use
								TempArray(I) = FindSlurryVelocityAtJmEqualsIw(ppci)
								If TempArray(I) > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * TempArray(I) * PipeObj(ppci).Area(diaChangeEnum.diaSolverReduced)
							End If
						End If
					Else
						If Value > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * Value Else TempArray(I) = Value
					End If
				Next I

			' Velocity × rho × area from the same search gives a mass rate. Zero flow or
			' slurrycalcMinimal gives flag 3.
			Case SlurryOutputEnum.cSLRMsf150_Min
				If ConvertUnits Then Conversion = Convert_from_lbm_s(Units, -1, -1.0F, -1.0F)
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						If SystemData.SlurryCalcMethod = slurrycalcEnum.slurrycalcMinimal Or PipeObj(ppci).OutputFlowPipe = 0.0 Then
							TempArray(I) = GetSpecialOutputFlags(3, False)
						Else
							FLI = PipeObj(ppci).FluidIndex()
							If SystemData.ProjectFluid(FLI).NumSolidsAdded = 0 Then
								TempArray(I) = GetSpecialOutputFlags(3, False)
							Else
								TempArray(I) = FindSlurryVelocityAtJmEqualsIw(ppci)
								If TempArray(I) > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * TempArray(I) * PipeObj(ppci).rho * PipeObj(ppci).Area(diaChangeEnum.diaSolverReduced)
							End If
						End If
					Else
						If Value > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * Value Else TempArray(I) = Value
					End If
				Next I

			' The Solver3.CalcSSLVs(ppci) result is taken as meters/sec. It is converted only when
			' above the threshold.
			Case SlurryOutputEnum.cSlurryLambdaV1
				If ConvertUnits Then Conversion = Convert_From_FPS(Units) * Convert_to_FPS("meters/sec")
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						If PipeObj(ppci).SolutionStatus Then
							TempArray(I) = GetSpecialOutputFlags(4, False)
						Else
							FLI = PipeObj(ppci).FluidIndex
							If SystemData.ProjectFluid(FLI).NumSolidsAdded = 0 Then
								TempArray(I) = GetSpecialOutputFlags(3, False)
							Else
								TempArray(I) = Solver3.CalcSSLVs(ppci) 'just lambda
								If TempArray(I) > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * TempArray(I)
							End If
						End If
					Else
						If Value > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * Value Else TempArray(I) = Value
					End If
				Next I

			' The mean velocity is divided by the CalcSSLVs result and by 3.28084, and returned
			' unscaled.
			Case SlurryOutputEnum.cSlurryVelocity_Sm_Max
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						With PipeObj(ppci)
							If .SolutionStatus Then
								TempArray(I) = GetSpecialOutputFlags(4, False)
							Else
								If SystemData.ProjectFluid(.FluidIndex).NumSolidsAdded >= 1 And .SLROutput_Vsm50 > 0 Then
									Solver3_Sm = Solver3.CalcSSLVs(ppci) 'just lambda
									' The CalcSSLVs result must be both above the threshold and
									' nonzero before it is used as a divisor. Otherwise flag 3 is
									' written.
									If Solver3_Sm > GetSpecialOutputFlags(0, True) And Solver3_Sm <> 0.0 Then
										TempArray(I) = Math.Abs(.OutputFlowPipe) / (.Area(diaChangeEnum.diaSolverReduced) * .rho)
										TempArray(I) = TempArray(I) / Solver3_Sm / 3.28084
									Else
										TempArray(I) = GetSpecialOutputFlags(3, False)
									End If
								Else
									TempArray(I) = GetSpecialOutputFlags(3, False)
								End If
							End If
						End With
					Else
						TempArray(I) = Value
					End If
				Next I

			' SLROutput_BetaAngle is scaled by Convert_From_DegreesAngle times 57.29577866666166.
			' Zero flow or a solids-free fluid gives flag 3, and there is no SolutionStatus check.
			Case SlurryOutputEnum.cSLRFp_Vsm50
				If ConvertUnits Then Conversion = Convert_From_DegreesAngle(Units) * 57.29577866666166
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						If PipeObj(ppci).OutputFlowPipe = 0.0 Then
							TempArray(I) = GetSpecialOutputFlags(3, False)
						Else
							FLI = PipeObj(ppci).FluidIndex()
							If SystemData.ProjectFluid(FLI).NumSolidsAdded = 0 Then
								TempArray(I) = GetSpecialOutputFlags(3, False)
							Else
								TempArray(I) = PipeObj(ppci).SLROutput_BetaAngle
								If TempArray(I) > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * TempArray(I)
							End If
						End If
					Else
						If Value > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * Value Else TempArray(I) = Value
					End If
				Next I

			' SLROutput_V1 is taken as meters/sec. Zero pipe flow or no solids gives flag 3.
			Case SlurryOutputEnum.cSLRV1
				If ConvertUnits Then Conversion = Convert_From_FPS(Units) * Convert_to_FPS("meters/sec")
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						If PipeObj(ppci).OutputFlowPipe = 0.0 Then
							TempArray(I) = GetSpecialOutputFlags(3, False)
						Else
							FLI = PipeObj(ppci).FluidIndex()
							If SystemData.ProjectFluid(FLI).NumSolidsAdded = 0 Then
								TempArray(I) = GetSpecialOutputFlags(3, False)
							Else
								TempArray(I) = PipeObj(ppci).SLROutput_V1 'velocity for plotting
								If TempArray(I) > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * TempArray(I)
							End If
						End If
					Else
						If Value > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * Value Else TempArray(I) = Value
					End If
				Next I
			' This case matches cSLRV1 but reads SLROutput_V2.
			Case SlurryOutputEnum.cSLRV2
				If ConvertUnits Then Conversion = Convert_From_FPS(Units) * Convert_to_FPS("meters/sec")
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						If PipeObj(ppci).OutputFlowPipe = 0.0 Then
							TempArray(I) = GetSpecialOutputFlags(3, False)
						Else
							FLI = PipeObj(ppci).FluidIndex()
							If SystemData.ProjectFluid(FLI).NumSolidsAdded = 0 Then
								TempArray(I) = GetSpecialOutputFlags(3, False)
							Else
								TempArray(I) = PipeObj(ppci).SLROutput_V2 'velocity for plotting var 2
								If TempArray(I) > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * TempArray(I)
							End If
						End If
					Else
						If Value > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * Value Else TempArray(I) = Value
					End If
				Next I

			' The four cSLRX cases share one gate. Zero flow or no solids gives flag 3. Conversion
			' is forced to 1, so the value is never rescaled.
			Case SlurryOutputEnum.cSLRXfine
				If ConvertUnits Then Conversion = 1.0F
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						If PipeObj(ppci).OutputFlowPipe = 0.0 Then
							TempArray(I) = GetSpecialOutputFlags(3, False)
						Else
							FLI = PipeObj(ppci).FluidIndex()
							If SystemData.ProjectFluid(FLI).NumSolidsAdded = 0 Then
								TempArray(I) = GetSpecialOutputFlags(3, False)
							Else
								' With VariableProperties = 0 the system-wide ViscosityData.adh
								' must equal 9. With 1, the pipe's own setting must. Any other
								' VariableProperties value skips both tests and reads the field.
								If SystemData.VariableProperties = 0 AndAlso SystemData.ViscosityData.adh <> 9 Then
									TempArray(I) = GetSpecialOutputFlags(3, False)
								ElseIf SystemData.VariableProperties = 1 AndAlso PipeObj(ppci).ViscosityData.adh <> 9 Then
									TempArray(I) = GetSpecialOutputFlags(3, False)
								Else
									TempArray(I) = PipeObj(ppci).SLROutput_X_Fines
									If TempArray(I) > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * TempArray(I)
								End If
							End If
						End If
					Else
						TempArray(I) = Value
					End If
				Next I

			' This case uses the same gate as cSLRXfine and reads SLROutput_X_Pseudohomogenous.
			Case SlurryOutputEnum.cSLRXpseudoph
				If ConvertUnits Then Conversion = 1.0F
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						If PipeObj(ppci).OutputFlowPipe = 0.0 Then
							TempArray(I) = GetSpecialOutputFlags(3, False)
						Else
							FLI = PipeObj(ppci).FluidIndex()
							If SystemData.ProjectFluid(FLI).NumSolidsAdded = 0 Then
								TempArray(I) = GetSpecialOutputFlags(3, False)
							Else
								If SystemData.VariableProperties = 0 AndAlso SystemData.ViscosityData.adh <> 9 Then
									TempArray(I) = GetSpecialOutputFlags(3, False)
								ElseIf SystemData.VariableProperties = 1 AndAlso PipeObj(ppci).ViscosityData.adh <> 9 Then
									TempArray(I) = GetSpecialOutputFlags(3, False)
								Else
									TempArray(I) = PipeObj(ppci).SLROutput_X_Pseudohomogenous
									If TempArray(I) > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * TempArray(I)
								End If
							End If
						End If
					Else
						TempArray(I) = Value
					End If
				Next I

			' This case uses the same gate as cSLRXfine and reads SLROutput_X_Heterogenous.
			Case SlurryOutputEnum.cSLRXhetero
				If ConvertUnits Then Conversion = 1.0F
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						If PipeObj(ppci).OutputFlowPipe = 0.0 Then
							TempArray(I) = GetSpecialOutputFlags(3, False)
						Else
							FLI = PipeObj(ppci).FluidIndex()
							If SystemData.ProjectFluid(FLI).NumSolidsAdded = 0 Then
								TempArray(I) = GetSpecialOutputFlags(3, False)
							Else
								If SystemData.VariableProperties = 0 AndAlso SystemData.ViscosityData.adh <> 9 Then
									TempArray(I) = GetSpecialOutputFlags(3, False)
								ElseIf SystemData.VariableProperties = 1 AndAlso PipeObj(ppci).ViscosityData.adh <> 9 Then
									TempArray(I) = GetSpecialOutputFlags(3, False)
								Else
									TempArray(I) = PipeObj(ppci).SLROutput_X_Heterogenous
									If TempArray(I) > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * TempArray(I)
								End If
							End If
						End If
					Else
						TempArray(I) = Value
					End If
				Next I

			' This case uses the same gate as cSLRXfine and reads SLROutput_X_FullyStratified.
			Case SlurryOutputEnum.cSLRXstrat
				If ConvertUnits Then Conversion = 1.0F
				For I = Start To Last
					GetSlurryPipeIndexOrValueFromOutFile(Index, I, RowPipeIndex, CommonNumbers.CInteger(OutType, False), TimeStep, WHRequestTransingWH, ppci, Value)
					If ppci > 0 Then
						If PipeObj(ppci).OutputFlowPipe = 0.0 Then
							TempArray(I) = GetSpecialOutputFlags(3, False)
						Else
							FLI = PipeObj(ppci).FluidIndex()
							If SystemData.ProjectFluid(FLI).NumSolidsAdded = 0 Then
								TempArray(I) = GetSpecialOutputFlags(3, False)
							Else
								If SystemData.VariableProperties = 0 AndAlso SystemData.ViscosityData.adh <> 9 Then
									TempArray(I) = GetSpecialOutputFlags(3, False)
								ElseIf SystemData.VariableProperties = 1 AndAlso PipeObj(ppci).ViscosityData.adh <> 9 Then
									TempArray(I) = GetSpecialOutputFlags(3, False)
								Else
									TempArray(I) = PipeObj(ppci).SLROutput_X_FullyStratified
									If TempArray(I) > GetSpecialOutputFlags(0, True) Then TempArray(I) = Conversion * TempArray(I)
								End If
							End If
						End If
					Else
						TempArray(I) = Value
					End If
				Next I

			' Any OutType not listed fills the whole row range with flag 3 without calling the
			' lookup, so ppci and Value are not used.
			Case Else
				For I = Start To Last
					TempArray(I) = GetSpecialOutputFlags(3, False)
				Next I
		End Select

	End Sub


End Module
