' The Fluid class here turns its property curves into one comma-separated record, keeps a list of
' mixture entries, works out rigidity coefficient, yield stress and bulk modulus values, and reads
' a Bayer-type record. BuildStandardFluidString writes its fields in a fixed order. Each property
' block starts with its fit type and units, and only some fit types add a count followed by that
' many constants, so any reader must decide from the fit type whether a count follows.
' CopyMeFromFluidData copies another fluid by building that fluid's record and parsing it back
' into this one. The mixture methods keep mvarCPNumFluidsInMixture equal to the upper bound of
' mvarCPMixture, and slot 0 is left unused.
Option Strict Off
Option Explicit On

Imports AFT


Partial Friend Class Fluid

    'Solids Variables

    Private Function BuildStandardFluidString(ByRef ExcludeSolidData As Boolean) As String

        'Builds Main Fluid Data String ****

        Dim Temp As System.Text.StringBuilder
        Dim I As Integer
        Dim J As Integer

        ' The record is built in one StringBuilder, and every field after the first is written
        ' with its own leading comma, so the result has no trailing comma.
        Temp = New System.Text.StringBuilder

        ' Free-text names go through RemoveFluidComma, because commas separate the fields;
        ' ParseBayerFluidString passes names back through AddFluidComma when reading.
        Temp.Append(RemoveFluidComma(FluidName, "", True))
        ' Numeric values go through ToSTR and then CDecimalWrite, while unit strings are appended
        ' exactly as stored.
        Temp.Append("," & CDecimalWrite(ToSTR(FluidType)))
        Temp.Append("," & RemoveFluidComma(FluidNameAlias, "", True))
        Temp.Append("," & CDecimalWrite(ToSTR(IndependentVariableType)))
        Temp.Append("," & TemperatureUnits)
        Temp.Append("," & CDecimalWrite(ToSTR(MaxTemp)))
        Temp.Append("," & CDecimalWrite(ToSTR(MinTemp)))
        Temp.Append("," & CDecimalWrite(ToSTR(MolecularWeight)))
        Temp.Append("," & CDecimalWrite(ToSTR(Z)))
        Temp.Append("," & CDecimalWrite((ToSTR(TC))))
        Temp.Append("," & TcUnits)
        Temp.Append("," & CDecimalWrite((ToSTR(PC))))
        Temp.Append("," & PcUnits)
        Temp.Append("," & CDecimalWrite((ToSTR(AcentricFactor))))
        ' These two fixed zeros hold the positions of the retired fields, so every later field
        ' keeps its index in the record.
        Temp.Append("," & CDecimalWrite(ToSTR(0))) 'Old Bulk Modulus
        Temp.Append("," & CDecimalWrite(ToSTR(0))) 'Old Rigidity Coef
        Temp.Append("," & CDecimalWrite(ToSTR(DensityCurveFitType)))
        Temp.Append("," & DensityUnits)
        ' Only fit types -7 and -3 write a constant count and the constants; for example, type -3
        ' with three constants gives ",-3,units,3,c0,c1,c2". Any other type writes nothing after
        ' the units.
        Select Case DensityCurveFitType
            Case -7, -3
                Temp.Append("," & CDecimalWrite(ToSTR(NumDensityCurveFitConstants)))
                For I = 0 To NumDensityCurveFitConstants - 1
                    Temp.Append("," & CDecimalWrite(ToSTR(mvarDensityConstant(I))))
                Next
            Case Else
        End Select

        Temp.Append("," & CDecimalWrite(ToSTR(ViscosityCurveFitType))) 'Viscosity Curve Fit Constants
        Temp.Append("," & ViscosityUnits)
        Select Case ViscosityCurveFitType
            Case -7, -3
                Temp.Append("," & CDecimalWrite(ToSTR(NumViscosityCurveFitConstants)))
                For I = 0 To NumViscosityCurveFitConstants - 1
                    Temp.Append("," & CDecimalWrite(ToSTR(mvarViscosityConstant(I))))
                Next
            ' Viscosity adds type -6 to the types that write a count and constants, with the same
            ' layout as -7 and -3.
            Case -6
                Temp.Append("," & CDecimalWrite(ToSTR(NumViscosityCurveFitConstants)))
                For I = 0 To NumViscosityCurveFitConstants - 1
                    Temp.Append("," & CDecimalWrite(ToSTR(mvarViscosityConstant(I))))
                Next
                Exit Select
            Case Else
        End Select
        Temp.Append("," & CDecimalWrite(ToSTR(VaporPressureCurveFitType))) 'VP Curve Fit Constants
        Temp.Append("," & VaporPressureUnits)
        Select Case VaporPressureCurveFitType
            Case -7, -3
                Temp.Append("," & CDecimalWrite(ToSTR(NumVaporPressureCurveFitConstants)))
                For I = 0 To NumVaporPressureCurveFitConstants - 1
                    Temp.Append("," & CDecimalWrite(ToSTR(mvarVaporPressureConstant(I))))
                Next
            ' Vapor pressure adds type -5 to the types that write a count and constants.
            Case -5
                Temp.Append("," & CDecimalWrite(ToSTR(NumVaporPressureCurveFitConstants)))
                For I = 0 To NumVaporPressureCurveFitConstants - 1
                    Temp.Append("," & CDecimalWrite(ToSTR(mvarVaporPressureConstant(I))))
                Next
                Exit Select
            Case Else
        End Select
        ' Specific heat and thermal conductivity below follow the plain pattern: count and
        ' constants appear only for types -7 and -3.
        Temp.Append("," & CDecimalWrite(ToSTR(SpecificHeatCurveFitType))) 'Cp Curve Fit Constants
        Temp.Append("," & SpecificHeatUnits)
        Select Case SpecificHeatCurveFitType
            Case -7, -3
                Temp.Append("," & CDecimalWrite(ToSTR(NumSpecificHeatCurveFitConstants)))
                For I = 0 To NumSpecificHeatCurveFitConstants - 1
                    Temp.Append("," & CDecimalWrite(ToSTR(mvarSpecificHeatConstant(I))))
                Next
            Case Else
        End Select
        Temp.Append("," & CDecimalWrite(ToSTR(ThermalConductivityCurveFitType))) 'K Curve Fit Constants
        Temp.Append("," & ThermalConductivityUnits)
        Select Case ThermalConductivityCurveFitType
            Case -7, -3
                Temp.Append("," & CDecimalWrite(ToSTR(NumThermalConductivityCurveFitConstants)))
                For I = 0 To NumThermalConductivityCurveFitConstants - 1
                    Temp.Append("," & CDecimalWrite(ToSTR(mvarThermalConductivityConstant(I))))
                Next
            Case Else
        End Select
        Temp.Append("," & CDecimalWrite(ToSTR(EnthalpyCurveFitType))) '****
        Temp.Append("," & EnthalpyUnits)
        Select Case EnthalpyCurveFitType
            ' Every enthalpy type writes the pressure units, the constant count, the curve count,
            ' then one block per curve, as ParseStandardFluidString reads them.
            Case Else
                Temp.Append("," & Pressure_EnthalpyUnits)
                Temp.Append("," & CDecimalWrite(ToSTR(NumEnthalpyCurveFitConstants)))
                Temp.Append("," & CDecimalWrite(ToSTR(NumPressure_EnthalpyCurves)))
                ' The outer loop runs over curves, and the inner bound is inclusive, so each curve
                ' writes NumEnthalpyCurveFitConstants+1 values. With 4 constants and 3 curves, 15
                ' values follow the two counts.
                For J = 0 To NumPressure_EnthalpyCurves - 1
                    For I = 0 To NumEnthalpyCurveFitConstants
                        Temp.Append("," & CDecimalWrite(ToSTR(mvarEnthalpyConstant(J, I))))
                    Next
                Next
        End Select
        Temp.Append("," & FileName)
        Temp.Append("," & CDecimalWrite(ToSTR(RefTemp)))
        Temp.Append("," & CDecimalWrite(ToSTR(RefEnthalpy)))
        Temp.Append("," & RefEnthalpyUnits)
        ' With no raw data set object, the count is forced to 0 before it is written, so the count
        ' field and the presence of the data block always agree, and BuildDataSetData is never
        ' called on Nothing.
        If mvarRawDataSet Is Nothing Then mvarNumRawDataSets = 0 'Raw Data ******
        Temp.Append("," & CDecimalWrite(ToSTR(mvarNumRawDataSets)))
        If mvarNumRawDataSets > 0 Then
            ' The raw data set writes its own block right after this comma; its layout comes from
            ' that object, not from this method.
            Temp.Append("," & mvarRawDataSet.BuildDataSetData(True))
        End If
        Temp.Append("," & CDecimalWrite(ToSTR(BulkModulusCurveFitType))) 'Bulk Modulus Constants
        Temp.Append("," & BulkModulusUnits)
        Select Case BulkModulusCurveFitType
            Case -7, -3
                Temp.Append("," & CDecimalWrite(ToSTR(NumBulkModulusCurveFitConstants)))
                For I = 0 To NumBulkModulusCurveFitConstants - 1
                    Temp.Append("," & CDecimalWrite(ToSTR(mvarBulkModulusConstant(I))))
                Next
            Case Else
        End Select
        Temp.Append("," & CDecimalWrite(ToSTR(RigidityCoefCurveFitType))) 'Rigidity Coef Constants
        Temp.Append("," & RigidityCoefUnits)
        ' Rigidity coefficient and yield stress write constants only for type -3; type -7 writes
        ' no count here, unlike the blocks above.
        Select Case RigidityCoefCurveFitType
            Case -3
                Temp.Append("," & CDecimalWrite(ToSTR(NumRigidityCoefCurveFitConstants)))
                For I = 0 To NumRigidityCoefCurveFitConstants - 1
                    Temp.Append("," & CDecimalWrite(ToSTR(mvarRigidityCoefConstant(I))))
                Next
            Case Else
        End Select
        Temp.Append("," & CDecimalWrite(ToSTR(YieldStressCurveFitType))) 'Yield Stress Constants
        Temp.Append("," & YieldStressUnits)
        Select Case YieldStressCurveFitType
            Case -3
                Temp.Append("," & CDecimalWrite(ToSTR(NumYieldStressCurveFitConstants)))
                For I = 0 To NumYieldStressCurveFitConstants - 1
                    Temp.Append("," & CDecimalWrite(ToSTR(mvarYieldStressConstant(I))))
                Next
            Case Else
        End Select
        ' The density table block is written whatever its fit type is. It uses the same inclusive
        ' inner bound as the enthalpy table, so each pressure curve writes
        ' NumDensityTableCurveFitConstants+1 values.
        Temp.Append("," & CDecimalWrite(ToSTR(DensityTableCurveFitType))) 'Solids Weight Conc Table
        Temp.Append("," & DensityTableUnits)
        Temp.Append("," & Pressure_DensityUnits)
        Temp.Append("," & CDecimalWrite(ToSTR(NumDensityTableCurveFitConstants)))
        Temp.Append("," & CDecimalWrite(ToSTR(NumPressure_DensityCurves)))
        For J = 0 To NumPressure_DensityCurves - 1
            For I = 0 To NumDensityTableCurveFitConstants
                Temp.Append("," & CDecimalWrite(ToSTR(mvarDensityTableConstant(J, I))))
            Next
        Next
        Temp.Append("," & CDecimalWrite(ToSTR(FluidVersion))) 'Current Version ****************************
        ' The pressure point value and its units are written only when FluidVersion is 7 or more,
        ' so a reader must check the version just read before expecting them.
        If FluidVersion >= 7 Then
            Temp.Append("," & CDecimalWrite(ToSTR(PressurePointForData)))
            Temp.Append("," & PressurePointForDataUnits)
        End If

        'Builds Fluid Solids String ***
        If ExcludeSolidData = False Then
            ' The solid info string is appended with no comma added here, so its own output
            ' decides how it joins the record.
            Temp.Append(BuildSolidInfoString)
        End If

        BuildStandardFluidString = Temp.ToString

        Temp = Nothing

    End Function

    Friend Sub ClearAllMixtures()
        '********************************************************************************************************
        'Routine clears all mixture information and deletes the associated CPMixture Objects
        '********************************************************************************************************

        If EXE_Mode Then On Error Resume Next

        Dim I As Integer

        ' Entries are released from the highest index down to 1. When the count is 0 the loop does
        ' not run, and only the array reference and count are reset.
        For I = mvarCPNumFluidsInMixture To 1 Step -1
            mvarCPMixture(I) = Nothing
        Next I
        mvarCPMixture = Nothing
        mvarCPNumFluidsInMixture = 0

    End Sub

    Friend Sub AddMixtureItem()
        '********************************************************************************************************
        'Routine adds another mixture item to the current mixture
        '********************************************************************************************************

        If EXE_Mode Then On Error Resume Next

        ' The count goes up before the resize, so the new item lands at the new upper bound. For
        ' example, with 2 items the count becomes 3, the array is resized to bound 3, and slot 3
        ' gets the new CCPMixture; existing items keep their slots.
        mvarCPNumFluidsInMixture = mvarCPNumFluidsInMixture + 1
        ReDim Preserve mvarCPMixture(mvarCPNumFluidsInMixture)
        mvarCPMixture(mvarCPNumFluidsInMixture) = New CCPMixture

    End Sub

    Friend Sub RemoveMixtureItem(ByRef IndexToRemove As Integer)
        '********************************************************************************************************
        'Routine removes one mixture item
        '********************************************************************************************************

        If EXE_Mode Then On Error Resume Next

        Dim I As Integer

        ' Each later item moves down one slot over the removed one. For example, with count 4 and
        ' IndexToRemove 2, slots 2 and 3 take items 3 and 4, slot 4 is cleared, and the count
        ' drops to 3.
        For I = IndexToRemove To mvarCPNumFluidsInMixture - 1
            mvarCPMixture(I) = mvarCPMixture(I + 1)
        Next I
        mvarCPMixture(mvarCPNumFluidsInMixture) = Nothing
        mvarCPNumFluidsInMixture = mvarCPNumFluidsInMixture - 1

        ' When the last item goes, the array is set to Nothing rather than resized to bound 0,
        ' matching the state ClearAllMixtures leaves.
        If mvarCPNumFluidsInMixture > 0 Then
            ReDim Preserve mvarCPMixture(mvarCPNumFluidsInMixture)
        Else
            mvarCPMixture = Nothing
        End If

    End Sub

    ''' <summary>
    ''' The copy is a round trip through the text record, so only the data the record carries is
    ''' copied. The record is always built with its solid block, which the parse steps over when
    ''' ExcludeSolidData is set; the NSL exclusion applies both when building and when parsing.
    ''' </summary>
    Friend Sub CopyMeFromFluidData(ByRef OtherFluidObj As Fluid,
                            Optional ByRef ExcludeSolidData As Boolean = False,
                            Optional ExcludeNSLData As Boolean = False,
                            Optional ViaAnalysisSetup As Boolean = False)
        '********************************************************************************************************
        'Routine sets me equal to the data in the OtherFluidObj
        '********************************************************************************************************
        If EXE_Mode Then On Error Resume Next

        Dim DataString As String

        'I AM SETTING ME EQUAL TO THE OTHER FluidDataObject SO BUILD THE STRING FROM IT
        DataString = OtherFluidObj.BuildData(False, ExcludeNSLData)

        'NOW PARSE ME FROM THE STRING
        Call ParseData(DataString, ExcludeSolidData, ExcludeNSLData)

        ' These unit strings are copied after the parse, so for FluidType 4 and FluidType 0 they
        ' overwrite whatever the parse set for this object.
        If OtherFluidObj.FluidType = 4 Then TemperatureUnits = OtherFluidObj.TemperatureUnits
        If OtherFluidObj.FluidType = 0 Then
            DensityUnits = OtherFluidObj.DensityUnits
            ViscosityUnits = OtherFluidObj.ViscosityUnits
            BulkModulusUnits = OtherFluidObj.BulkModulusUnits
            VaporPressureUnits = OtherFluidObj.VaporPressureUnits
        End If

        ' Solids data is copied by a separate call only when ViaAnalysisSetup is set.
        If ViaAnalysisSetup = True Then
            Call CopyMeFromSolidsData(OtherFluidObj)
        End If

    End Sub

    ''' <summary>
    ''' Runs ClearAllMixtures first, releasing the mixture array and resetting its count, and then
    ''' DestroyRawDataSet.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        'Called when new changed to nothing or removed from Object Library

        Call ClearAllMixtures()
        Call DestroyRawDataSet()

    End Sub

    Friend Function GetRigidityCoefValue(ByRef SolidConc As Single) As Single
        '************************************************************************************************
        '* Procedure: GetRigidityCoefValue
        '* Purpose: Called to get the current Rigidity Coef Value for a specifed solid conc.
        '*     Called in Fldslid.frm
        '*     Called in CalcModeMod
        '* Inputs:
        '*
        '* Outputs:
        '*
        '************************************************************************************************

        If EXE_Mode Then On Error Resume Next

        Dim I As Integer

        Select Case RigidityCoefCurveFitType
            Case -3
                GetRigidityCoefValue = 0.0#
                For I = 0 To mvarNumRigidityCoefCurveFitConstants - 1
                    GetRigidityCoefValue = GetRigidityCoefValue + mvarRigidityCoefConstant(I) * (SolidConc ^ I)
                Next I
            ' Type 2 reads the raw data set at the column InterpolatedColumn gives for index 6,
            ' which is column 3 when IndependentVariableType is 2.
            Case 2
                'I AM USING THE SOLID CONCENTRATION TO GET GOOD DATA AT POINTS I CARE ABOUT AND NOT THROUGHT THE ENTIRE RANGE.
                GetRigidityCoefValue = mvarRawDataSet.GetInterpolatedValue(SolidConc, InterpolatedColumn(6), True, False, 0)
            ' Any other fit type leaves the result at the Single default of 0.
            Case Else
                Exit Function
        End Select

    End Function


    ''' <summary>
    ''' Works like GetRigidityCoefValue: type -3 gives a polynomial in SolidConc, type 2
    ''' interpolates the column for index 7 (column 4 when IndependentVariableType is 2), and any
    ''' other type returns 0.
    ''' </summary>
    Friend Function GetYieldStressValue(ByVal SolidConc As Single) As Single

        If EXE_Mode Then On Error Resume Next

        Dim I As Integer

        Select Case YieldStressCurveFitType
            Case -3
                GetYieldStressValue = 0.0#
                For I = 0 To mvarNumYieldStressCurveFitConstants - 1
                    GetYieldStressValue = GetYieldStressValue + mvarYieldStressConstant(I) * (SolidConc ^ I)
                Next I
            Case 2
                GetYieldStressValue = mvarRawDataSet.GetInterpolatedValue(SolidConc, InterpolatedColumn(7), True, False, 0)
            Case Else
                Exit Function
        End Select

    End Function

    Friend Function GetBulkModulusValue(ByRef Temperature As Single, Optional ByRef IncludeSolids As Boolean = True) As Single
        '************************************************************************************************
        '* Procedure: GetBulkModulusValue
        '* Purpose: Called to perform calculations to get the current Bulk Modulus Value
        '* Input:  Temperature in deg. K or T(units)
        '* Output:
        '*
        '* Called in CalcModeMod   .
        '*
        '************************************************************************************************

        If EXE_Mode Then On Error Resume Next

        Dim I As Integer
        Dim Temp As Single

        Select Case BulkModulusCurveFitType
            ' The polynomial uses Temperature in whatever units the caller passes; only type -7
            ' converts it to deg. K.
            Case -3
                GetBulkModulusValue = 0.0#
                For I = 0 To mvarNumBulkModulusCurveFitConstants - 1
                    GetBulkModulusValue = GetBulkModulusValue + mvarBulkModulusConstant(I) * (Temperature ^ CDbl(I))
                Next I
            Case 2
                GetBulkModulusValue = mvarRawDataSet.GetInterpolatedValue(Temperature, InterpolatedColumn(5), True, False, 0)
            Case -7
                If TemperatureUnits <> "deg. K" Then
                    Temp = ConvertTemperature(Temperature, TemperatureUnits, "deg. K")
                Else
                    Temp = Temperature
                End If
                ' A temperature at or below zero returns 0, which keeps the division and Log10
                ' away from non-positive values.
                If Temp > 0.0# Then
                    ' The bracketed sum is the base-10 logarithm of the result and needs at least
                    ' five constants. For example, constants 2,0,0,0,0 give 2, and the next line
                    ' turns that into 10^2=100.
                    GetBulkModulusValue = mvarBulkModulusConstant(0) + mvarBulkModulusConstant(1) / Temp + mvarBulkModulusConstant(2) * CDbl(Math.Log10(Temp)) + mvarBulkModulusConstant(3) * Temp + mvarBulkModulusConstant(4) * Temp ^ 2
                    GetBulkModulusValue = 10 ^ CDbl(GetBulkModulusValue)
                Else
                    GetBulkModulusValue = 0.0#
                End If
            Case Else
                Exit Function
        End Select

        ' The solid effect is applied only after types -3, 2 and -7, because every other type
        ' leaves through Exit Function first. It receives the unconverted Temperature and
        ' TemperatureUnits.
        If IncludeSolids = True And SolidMassFraction > 0.0# Then
            GetBulkModulusValue = GetSolidEffect(fluidPropertyTypeEnum.fluidPropertyBulkModulus, GetBulkModulusValue, BulkModulusUnits, Temperature, TemperatureUnits)
        End If

    End Function

    Friend Function GetDensityTableRawDataFirstCol() As Integer

        ' The density table columns start right after the enthalpy table columns. With 3 enthalpy
        ' curves they start at 6+3=9.
        GetDensityTableRawDataFirstCol = GetEnthalpyTableRawDataFirstCol() + mvarNumPressure_EnthalpyCurves

    End Function

    Friend Function InterpolatedColumn(ByRef propertyIndex As Integer) As Integer
        '************************************************************************************************
        '* Procedure: InterpolatedColumn
        '* Purpose:
        '*
        '*    Function returns the column which will be used for each of the raw
        '*      data calculations based on the Independent Variable Type selected
        '*
        '*Called By  RawDataSet.GetInterpolateValue
        '*  AddFluidPropertyGrid to load property grids with data from
        '*      Raw Data Set
        '* Inputs:
        '*
        '*      Column = property index for which you are clculating interpolated value.
        '*         Column = PropertyIndex
        '*          0 - Density
        '*          1 - Viscosity
        '*          2 - Specific Heat
        '*          3 - Thermal Conductivity
        '*          4 - Vapor Pressure
        '*          5 - Bulk Modulus
        '*          6 - Rigidity Coef
        '*          7 - Yield Stress
        '*          8 - Wt Percent
        '*
        '* Outputs:
        '*
        '************************************************************************************************

        Select Case IndependentVariableType
            ' For independent variable types 0 and 1, property indexes 0 to 4 map to columns 1 to
            ' 5. Any index or type without a case returns 0, the Integer default.
            Case 0, 1
                Select Case propertyIndex
                    Case 0
                        InterpolatedColumn = 1
                    Case 1
                        InterpolatedColumn = 2
                    Case 2
                        InterpolatedColumn = 3
                    Case 3
                        InterpolatedColumn = 4
                    Case 4
                        InterpolatedColumn = 5
                End Select
            ' For type 2, only indexes 0, 1, 6 and 7 have columns, mapped to 1 through 4.
            Case 2 'CONSTANT P
                Select Case propertyIndex
                    Case 0
                        InterpolatedColumn = 1
                    Case 1
                        InterpolatedColumn = 2
                    Case 6
                        InterpolatedColumn = 3
                    Case 7
                        InterpolatedColumn = 4
                End Select

        End Select

    End Function

    Friend Function GetEnthalpyTableRawDataFirstCol() As Integer

        ' The enthalpy table starts at column 6, one past the highest column InterpolatedColumn
        ' returns.
        GetEnthalpyTableRawDataFirstCol = 6

    End Function

    Private Sub ParseBayerFluidString(ByRef DataString As String, ByRef IPos As Integer)

        '*****************************************************************************
        '******************* BAYER  FLUID STRING  PARSE CODE *************************
        '*****************************************************************************

        If EXE_Mode Then On Error Resume Next

        Dim Str1 As String
        Dim NumSolidsInThisFile As Integer
        Dim iData As Integer
        Dim Sep As Integer = 0
        Dim dummymessage As Integer

        ' IPos is reset to 1 whatever the caller passed. Each Get call then reads the next field
        ' and moves IPos past it, so the read order must match the record exactly.
        IPos = 1
        Call GetStringData(DataString, IPos, Sep, Str1, dummymessage, True)
        FluidName = AddFluidComma(Str1, True)
        Call GetIntegerData(DataString, IPos, Sep, FluidType, dummymessage)
        Call GetStringData(DataString, IPos, Sep, Str1, dummymessage, True)
        FluidNameAlias = AddFluidComma(Str1, True)
        ' NumSolidsInThisFile acts as a format level. At 2 or more the solid block is read, at 3
        ' or more the overrides, and at 6 or more the exponent block; each block after the first
        ' also needs NumSolidsAdded above 0.
        Call GetIntegerData(DataString, IPos, Sep, NumSolidsInThisFile, dummymessage)
        Call GetStringData(DataString, IPos, Sep, BayerLiquorUnits, dummymessage, True)
        Call GetSingleData(DataString, IPos, Sep, BayerTA, dummymessage)
        Call GetSingleData(DataString, IPos, Sep, BayerTC, dummymessage)
        Call GetSingleData(DataString, IPos, Sep, BayerA, dummymessage)
        Call GetSingleData(DataString, IPos, Sep, BayerCl, dummymessage)
        Call GetSingleData(DataString, IPos, Sep, BayerSO4, dummymessage)
        Call GetSingleData(DataString, IPos, Sep, BayerTOC, dummymessage)

        If NumSolidsInThisFile >= 2 Then 'NUMBER OF SOLIDS
            Call GetIntegerData(DataString, IPos, Sep, NumSolidsAdded, dummymessage)
            If NumSolidsAdded > 0 Then
                ' A fresh Solid replaces the old one before ParseSolidsString reads into it and
                ' moves IPos past the solid's fields.
                mvarFluidSolid = Nothing
                mvarFluidSolid = New Solid
                Call mvarFluidSolid.ParseSolidsString(DataString, IPos)
                Call GetIntegerData(DataString, IPos, Sep, iData, dummymessage)
                SolidConcentrationType = iData
                Call GetSingleData(DataString, IPos, Sep, SolidConcentration, dummymessage)
                Call GetStringData(DataString, IPos, Sep, SolidConcentrationUnits, dummymessage, True)
                Call GetIntegerData(DataString, IPos, Sep, iData, dummymessage)
                OverrideViscosity = iData
                ' The new viscosity value and its units are present in the record only when the
                ' override flag is nonzero. The D50, D85 and VoVs overrides below follow the same
                ' rule, and each also copies its value into mvarFluidSolid.
                If OverrideViscosity <> 0 Then
                    Call GetSingleData(DataString, IPos, Sep, NewViscosity, dummymessage)
                    Call GetStringData(DataString, IPos, Sep, NewViscosityUnits, dummymessage, True)
                End If
            End If
        End If

        If NumSolidsInThisFile >= 3 Then  'OVERRIDE D50 , D85 , VOID FRACTION SOLIDS
            If NumSolidsAdded > 0 Then
                Call GetIntegerData(DataString, IPos, Sep, iData, dummymessage)
                OverrideD50 = iData
                If OverrideD50 <> 0 Then
                    Call GetSingleData(DataString, IPos, Sep, NewD50Value, dummymessage)
                    mvarFluidSolid.OverrideD50 = True
                    mvarFluidSolid.d50 = NewD50Value
                End If
                Call GetIntegerData(DataString, IPos, Sep, iData, dummymessage)
                OverrideD85 = iData
                If OverrideD85 <> 0 Then
                    Call GetSingleData(DataString, IPos, Sep, NewD85Value, dummymessage)
                    mvarFluidSolid.OverrideD85 = True
                    mvarFluidSolid.d85 = NewD85Value
                End If
                Call GetIntegerData(DataString, IPos, Sep, iData, dummymessage)
                OverrideVoVs = iData
                If OverrideVoVs <> 0 Then
                    Call GetSingleData(DataString, IPos, Sep, NewVoVsValue, dummymessage)
                    mvarFluidSolid.OverrideVoVs = True
                    mvarFluidSolid.VoVs = NewVoVsValue
                End If
                Call GetIntegerData(DataString, IPos, Sep, iData, dummymessage)
                ' If reading the source field reported a message, FluidSolidSource falls back to
                ' the database value instead of taking the integer.
                If dummymessage = 0 Then
                    FluidSolidSource = iData
                Else
                    FluidSolidSource = solidsourceEnum.solidsourceDatabase
                End If
            End If
        End If

        If NumSolidsInThisFile >= 6 Then  'EXPONENT AND Vsm and Mu_s
            If NumSolidsAdded > 0 Then
                Call GetIntegerData(DataString, IPos, Sep, iData, dummymessage)
                ' A failed read of the exponent flag ends the parse here, so the fields after it
                ' keep their earlier values.
                If dummymessage <> 0 Then Exit Sub
                OverrideMExponent = iData
                If OverrideMExponent <> 0 Then
                    Call GetSingleData(DataString, IPos, Sep, NewMExponentValue, dummymessage)
                    mvarFluidSolid.OverrideMExponent = True
                    mvarFluidSolid.MExponent = NewMExponentValue
                End If
                Call GetSingleData(DataString, IPos, Sep, VsmValue, dummymessage)
                Call GetStringData(DataString, IPos, Sep, VsmUnits, dummymessage, True)
                Call GetSingleData(DataString, IPos, Sep, Mu_s, dummymessage)
                Call GetSingleData(DataString, IPos, Sep, BedCb, dummymessage)
                Call GetStringData(DataString, IPos, Sep, BedCbUnits, dummymessage, True)
                ' One more integer is read into iData, which moves IPos past that field.
                Call GetIntegerData(DataString, IPos, Sep, iData, dummymessage)
            End If
        End If

    End Sub

    Friend Sub ResetSolidObj(ByRef ObjIndex As Integer)
        '********************************************************************************************************
        'Routine Sets the Flulid's FluidObj equal the Solid Obj depending on the index passed
        '********************************************************************************************************

        If EXE_Mode Then On Error Resume Next

        ' An index outside 1 to NumSolidsObjs gives an empty Solid and sets both solid fractions
        ' to 0. For example, with 3 solids, index 0 or 4 takes this branch.
        If ObjIndex <= 0 Or ObjIndex > NumSolidsObjs Then
            mvarFluidSolid = Nothing
            mvarFluidSolid = New Solid
            SolidMassFraction = 0.0#
            SolidVolFraction = 0.0#
        Else
            mvarFluidSolid = Nothing
            mvarFluidSolid = New Solid
            ' The chosen solid is copied by building its solids string and parsing it into a new
            ' Solid, so the fluid holds its own Solid object. The solid fractions are not changed
            ' in this branch.
            mvarFluidSolid.ParseSolidsString(SolidsObj(ObjIndex).BuildSolidsString, 1)
        End If


    End Sub

    Friend Sub SetBayerUnits()
        ' Sets fixed units for temperature, density, viscosity, vapor pressure, specific heat,
        ' thermal conductivity and reference enthalpy, plus reference values of 50 and 100. Other
        ' units, such as bulk modulus, are left as they were.
        TemperatureUnits = "deg. C"
        DensityUnits = "gram/liter"
        ViscosityUnits = "centipoise"
        VaporPressureUnits = "kPa"
        SpecificHeatUnits = "kJ/kg-K"
        ThermalConductivityUnits = "W/m-K"
        RefTemp = 50.0#
        RefEnthalpy = 100.0#
        RefEnthalpyUnits = "kJ/kg"
    End Sub

End Class
