' Stores and returns curve-fit settings for each kind of fluid property through three indexed
' properties keyed by the property type: the number of fit constants, the units string and the fit
' type code. Each property type is routed to its own backing field. Setting the constant count
' also resizes that property's constant array with ReDim Preserve, so coefficients already stored
' are kept. A second pair of routines detects a stored raw data set with four Y groups in a
' particular unit layout and rebuilds it into six groups. The two new groups, filled with zeros,
' go in positions 3 and 4, and the rebuilt set is copied back over the stored one.
' CheckandConvertI4Fluid changes data only when IsI4FluidFormat returns True.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Partial Friend Class Fluid
	
	'possible default unit type -----------------------------------
	
	'new for version 4
	
    'New for version 5 is temperature dependent density -
	
	Friend Property NumCurveFitConsts(ByVal PropertyType As GlobalDeclarations.fluidPropertyTypeEnum, Optional ByVal CurveIndex As Integer = -1) As Integer
		Get
			
			' The getter reads through the Num...CurveFitConstants members rather than the mvar
			' fields. A property type matched by no Case returns the Integer default of 0.
			' CurveIndex is read by neither accessor.
			Select Case PropertyType
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyBulkModulus
					NumCurveFitConsts = NumBulkModulusCurveFitConstants
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyConductivity
					NumCurveFitConsts = NumThermalConductivityCurveFitConstants
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyDensity
					NumCurveFitConsts = NumDensityCurveFitConstants
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyDensityTable
					NumCurveFitConsts = NumDensityTableCurveFitConstants
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyEnthalpy
					NumCurveFitConsts = NumEnthalpyCurveFitConstants
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyRigidityCoef
					NumCurveFitConsts = NumRigidityCoefCurveFitConstants
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertySpecificHeat
					NumCurveFitConsts = NumSpecificHeatCurveFitConstants
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyVaporPressure
					NumCurveFitConsts = NumVaporPressureCurveFitConstants
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyViscosity
					NumCurveFitConsts = NumViscosityCurveFitConstants
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyYieldStress
					NumCurveFitConsts = NumYieldStressCurveFitConstants
			End Select
			
		End Get
		Set(ByVal Value As Integer)
			
			' Each array is redimensioned with Value as its upper bound, so it holds Value + 1
			' slots. For example, setting 4 gives indices 0 to 4. An unmatched property type
			' changes nothing.
			Select Case PropertyType
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyBulkModulus
					mvarNumBulkModulusCurveFitConstants = Value
					ReDim Preserve mvarBulkModulusConstant(mvarNumBulkModulusCurveFitConstants)
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyConductivity
					mvarNumThermalConductivityCurveFitConstants = Value
					ReDim Preserve mvarThermalConductivityConstant(mvarNumThermalConductivityCurveFitConstants)
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyDensity
					mvarNumDensityCurveFitConstants = Value
					ReDim Preserve mvarDensityConstant(mvarNumDensityCurveFitConstants)
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyDensityTable
					mvarNumDensityTableCurveFitConstants = Value
					' ReDim Preserve can change only the last dimension of a two-dimensional
					' array. The first bound passed here must therefore equal the array's current
					' first bound. That bound comes from the current count of pressure density
					' curves, so that count must not have changed since the array was last sized.
					ReDim Preserve mvarDensityTableConstant(mvarNumPressure_DensityCurves, mvarNumDensityTableCurveFitConstants)
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyEnthalpy
					mvarNumEnthalpyCurveFitConstants = Value
					' Enthalpy constants follow the same two-dimensional rule: the first bound
					' comes from the current number of pressure enthalpy curves and must match the
					' existing array.
					ReDim Preserve mvarEnthalpyConstant(mvarNumPressure_EnthalpyCurves, mvarNumEnthalpyCurveFitConstants)
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyRigidityCoef
					mvarNumRigidityCoefCurveFitConstants = Value
					ReDim Preserve mvarRigidityCoefConstant(mvarNumRigidityCoefCurveFitConstants)
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertySpecificHeat
					mvarNumSpecificHeatCurveFitConstants = Value
					ReDim Preserve mvarSpecificHeatConstant(mvarNumSpecificHeatCurveFitConstants)
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyVaporPressure
					mvarNumVaporPressureCurveFitConstants = Value
					ReDim Preserve mvarVaporPressureConstant(mvarNumVaporPressureCurveFitConstants)
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyViscosity
					mvarNumViscosityCurveFitConstants = Value
					ReDim Preserve mvarViscosityConstant(mvarNumViscosityCurveFitConstants)
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyYieldStress
					mvarNumYieldStressCurveFitConstants = Value
					ReDim Preserve mvarYieldStressConstant(mvarNumYieldStressCurveFitConstants)
			End Select
			
		End Set
	End Property
	
	''' <summary>
	''' The getter returns Nothing, the String default, for a property type with no Case. The setter
	''' silently ignores such a type.
	''' </summary>
	Friend Property PropertyUnits(ByVal PropertyType As GlobalDeclarations.fluidPropertyTypeEnum) As String
		Get
			
			Select Case PropertyType
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyBulkModulus
					PropertyUnits = BulkModulusUnits
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyConductivity
					PropertyUnits = ThermalConductivityUnits
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyDensity
					PropertyUnits = DensityUnits
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyDensityTable
					PropertyUnits = DensityTableUnits
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyEnthalpy
					PropertyUnits = EnthalpyUnits
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyRigidityCoef
					PropertyUnits = RigidityCoefUnits
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertySpecificHeat
					PropertyUnits = SpecificHeatUnits
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyVaporPressure
					PropertyUnits = VaporPressureUnits
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyViscosity
					PropertyUnits = ViscosityUnits
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyYieldStress
					PropertyUnits = YieldStressUnits
			End Select
			
		End Get
		Set(ByVal Value As String)
			
			Select Case PropertyType
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyBulkModulus
					BulkModulusUnits = Value
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyConductivity
					ThermalConductivityUnits = Value
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyDensity
					DensityUnits = Value
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyDensityTable
					DensityTableUnits = Value
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyEnthalpy
					EnthalpyUnits = Value
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyRigidityCoef
					RigidityCoefUnits = Value
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertySpecificHeat
					SpecificHeatUnits = Value
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyVaporPressure
					VaporPressureUnits = Value
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyViscosity
					ViscosityUnits = Value
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyYieldStress
					YieldStressUnits = Value
			End Select
			
		End Set
	End Property
	
	''' <summary>
	''' Returns the stored integer fit code for the given property type, or 0 when the type is not
	''' matched. The codes are stored as given and are not checked against any range.
	''' </summary>
	Friend Property CurveFitType(ByVal PropertyType As GlobalDeclarations.fluidPropertyTypeEnum) As Integer
		Get
			
			Select Case PropertyType
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyBulkModulus
					CurveFitType = mvarBulkModulusCurveFitType
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyConductivity
					CurveFitType = mvarThermalConductivityCurveFitType
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyDensity
					CurveFitType = mvarDensityCurveFitType
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyDensityTable
					CurveFitType = mvarDensityTableCurveFitType
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyEnthalpy
					CurveFitType = mvarEnthalpyCurveFitType
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyRigidityCoef
					CurveFitType = mvarRigidityCoefCurveFitType
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertySpecificHeat
					CurveFitType = mvarSpecificHeatCurveFitType
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyVaporPressure
					CurveFitType = mvarVaporPressureCurveFitType
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyViscosity
					CurveFitType = mvarViscosityCurveFitType
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyYieldStress
					CurveFitType = mvarYieldStressCurveFitType
			End Select
			
		End Get
		Set(ByVal Value As Integer)
			
			Select Case PropertyType
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyBulkModulus
					mvarBulkModulusCurveFitType = Value
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyConductivity
					mvarThermalConductivityCurveFitType = Value
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyDensity
					mvarDensityCurveFitType = Value
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyDensityTable
					mvarDensityTableCurveFitType = Value
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyEnthalpy
					mvarEnthalpyCurveFitType = Value
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyRigidityCoef
					mvarRigidityCoefCurveFitType = Value
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertySpecificHeat
					mvarSpecificHeatCurveFitType = Value
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyVaporPressure
					mvarVaporPressureCurveFitType = Value
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyViscosity
					mvarViscosityCurveFitType = Value
				Case GlobalDeclarations.fluidPropertyTypeEnum.fluidPropertyYieldStress
					mvarYieldStressCurveFitType = Value
			End Select
			
		End Set
	End Property
	
	''' <summary>
	''' The six-group set is built apart from the stored one and copied in only after every point is
	''' added, so the stored set is replaced in one step at the end.
	''' </summary>
	Friend Sub CheckandConvertI4Fluid()
		
		If IsI4FluidFormat() Then
			Dim Result As Integer
			Dim PointIndex As Integer
			Dim NewData As New RawDataSet
			
			' The rebuilt set keeps the original reference key and object type, so it stays
			' attached to the same owner.
			With NewData
				.RefKey = mvarRawDataSet.RefKey
				.RefObjType = mvarRawDataSet.RefObjType
				' Old groups 1 and 2 keep their positions, new groups 3 and 4 are inserted, and
				' old groups 3 and 4 move to 5 and 6. The unit assignments below follow that
				' mapping.
				.ResetNumYGroups(6)
				.XUnits = mvarRawDataSet.XUnits
				.YUnits(1) = mvarRawDataSet.YUnits(1)
				.YUnits(2) = mvarRawDataSet.YUnits(2)
				' The inserted groups get the units string "None", and the loop below fills them
				' with zero values.
				.YUnits(3) = "None"
				.YUnits(4) = "None"
				.YUnits(5) = mvarRawDataSet.YUnits(3)
				.YUnits(6) = mvarRawDataSet.YUnits(4)
				
				' Each source point is written six times, once per group, with the same X value.
				' For a point with X = 10 and Y values a, b, c, d, the groups receive a, b, 0, 0,
				' c, d. The fourth argument is 0 only for the first group. The AddXYData results
				' are assigned to Result but never examined.
				For PointIndex = 1 To mvarRawDataSet.NumDataPoints
					Result = .AddXYData(mvarRawDataSet.XValue(PointIndex), mvarRawDataSet.YValue(PointIndex, 1), 1, 0, False)
					Result = .AddXYData(mvarRawDataSet.XValue(PointIndex), mvarRawDataSet.YValue(PointIndex, 2), 2, -1, False)
					Result = .AddXYData(mvarRawDataSet.XValue(PointIndex), 0, 3, -1, False)
					Result = .AddXYData(mvarRawDataSet.XValue(PointIndex), 0, 4, -1, False)
					Result = .AddXYData(mvarRawDataSet.XValue(PointIndex), mvarRawDataSet.YValue(PointIndex, 3), 5, -1, False)
					Result = .AddXYData(mvarRawDataSet.XValue(PointIndex), mvarRawDataSet.YValue(PointIndex, 4), 6, -1, False)
				Next PointIndex
			End With
			
			' CopyMeFrom overwrites the stored raw data set with the six-group copy. After this,
			' NumYGroups is 6, so IsI4FluidFormat returns False and a second call does not convert
			' the data again.
			mvarRawDataSet.CopyMeFrom(NewData)
		End If
		
	End Sub
	
	''' <summary>
	''' Returns True only when all of these hold: FluidType is 1, IndependentVariableType is not 2,
	''' a raw data set exists, it has exactly four Y groups, and the units of groups 3 and 4 both
	''' exist and both belong to unit family 6.
	''' </summary>
	Friend Function IsI4FluidFormat() As Boolean
		Dim Units3InFamily As Boolean
		Dim Units4InFamily As Boolean
		
		IsI4FluidFormat = False
		
		' VB And does not short-circuit, so this Nothing test cannot guard a dereference within
		' the same condition. The nested Ifs are what keep mvarRawDataSet from being used when it
		' is Nothing.
		If FluidType = 1 And Not (IndependentVariableType = 2) And Not mvarRawDataSet Is Nothing Then
			If mvarRawDataSet.NumYGroups = 4 Then
				' Unit existence is confirmed before the family lookup. A group with unknown units
				' therefore makes the result False and never reaches IsUnitsInFamily.
				If CommonStrings.UnitsExist(mvarRawDataSet.YUnits(3)) And CommonStrings.UnitsExist(mvarRawDataSet.YUnits(4)) Then
					Units3InFamily = Units_Mod.IsUnitsInFamily(6, mvarRawDataSet.YUnits(3))
					Units4InFamily = Units_Mod.IsUnitsInFamily(6, mvarRawDataSet.YUnits(4))
					If Units3InFamily And Units4InFamily Then IsI4FluidFormat = True
				End If
			End If
		End If
		
	End Function
	
End Class
