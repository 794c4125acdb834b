' Fills a Fluid object from one comma-separated record in the standard fluid format. It moves a
' single cursor, IPos, through the string and reads each field in a fixed order with the
' ModelFileRead_Mod readers. A fixed header comes first. Then comes one block each for density,
' viscosity, vapor pressure, specific heat, thermal conductivity and enthalpy; each block is a
' curve fit type, units and, depending on the type, a count followed by that many values. Raw
' data, bulk modulus, density table, pressure point and solid data follow only when their leading
' integer reads cleanly or the level value Ksep is high enough. LimitCount caps every count taken
' from the string so that a bad count cannot size an array far beyond what the rest of the string
' could hold.
#If FathDLL = 0 Then
Imports EGIS.ShapeFileLib
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Xml.Serialization
#End If

Partial Friend Class Fluid

    'Parses a string, consistent with the standard Fluid Format, received from the Server and assigns the data to
    '  the Fluid object's member variables
    '
    Private Sub ParseStandardFluidString(ByRef DataString As String, ByRef IPos As Integer, Optional ByRef ExcludeSolidData As Boolean = False, Optional ByVal CheckVaporLine As Boolean = True)

        Dim SepChar As GlobalDeclarations.sepTypeEnum
        Dim Ksep As Integer
        Dim i As Integer, j As Integer
        Dim StrLength As Integer
        Dim TempString As String
        Dim SingleDummy As Single
        Dim VLDataExists As Boolean

        ' The separator is set once to comma and never changed, so every field in the record,
        ' including the constants, must be comma separated.
        SepChar = GlobalDeclarations.sepTypeEnum.SepTypeComma
        ' The cursor is always restarted at the first character, so any position the caller passes
        ' in is ignored; because IPos is ByRef, the caller gets back the position the last read
        ' left it at.
        IPos = 1
        VLDataExists = False

        ' Each Get call reads the field at IPos and moves IPos on, so the order of these calls is
        ' the record layout; adding, removing or reordering one read shifts every field after it.
        ModelFileRead_Mod.GetStringData(DataString, IPos, SepChar, TempString, StrLength) '      1
        FluidName = CommonStrings.AddFluidComma(TempString)
        ModelFileRead_Mod.GetIntegerData(DataString, IPos, SepChar, FluidType, StrLength) '      2
        ModelFileRead_Mod.GetStringData(DataString, IPos, SepChar, TempString, StrLength) '      3
        FluidNameAlias = CommonStrings.AddFluidComma(TempString)

        Call ModelFileRead_Mod.GetIntegerData(DataString, IPos, SepChar, IndependentVariableType, StrLength) '                 4
        Call ModelFileRead_Mod.GetStringData(DataString, IPos, SepChar, TemperatureUnits, StrLength) '                      5
        Call ModelFileRead_Mod.GetSingleData(DataString, IPos, SepChar, MaxTemp, StrLength) '                               6
        Call ModelFileRead_Mod.GetSingleData(DataString, IPos, SepChar, MinTemp, StrLength) '                               7
        Call ModelFileRead_Mod.GetSingleData(DataString, IPos, SepChar, MolecularWeight, StrLength) '                       8
        Call ModelFileRead_Mod.GetSingleData(DataString, IPos, SepChar, Z, StrLength) '                                     9
        Call ModelFileRead_Mod.GetSingleData(DataString, IPos, SepChar, TC, StrLength) '                                   10
        Call ModelFileRead_Mod.GetStringData(DataString, IPos, SepChar, TcUnits, StrLength) '                              11
        Call ModelFileRead_Mod.GetSingleData(DataString, IPos, SepChar, PC, StrLength) '                                   12
        Call ModelFileRead_Mod.GetStringData(DataString, IPos, SepChar, PcUnits, StrLength) '                              13
        Call ModelFileRead_Mod.GetSingleData(DataString, IPos, SepChar, AcentricFactor, StrLength) '                       14
        ' These two values are read so that the cursor stays aligned with the layout; the members
        ' that receive them are marked as not used.
        Call ModelFileRead_Mod.GetIntegerData(DataString, IPos, SepChar, StateModel_NOTUSED, StrLength) '                  15
        Call ModelFileRead_Mod.GetIntegerData(DataString, IPos, SepChar, EnthalpyModel_NOTUSED, StrLength) '               16

        ' This one scratch integer receives every type flag and count read below, so its value
        ' means something only right after the read that set it.
        Dim tmpDensityCurveFit As Integer
        Call ModelFileRead_Mod.GetIntegerData(DataString, IPos, SepChar, tmpDensityCurveFit, StrLength) '                  17
        DensityCurveFitType = tmpDensityCurveFit
        '-------------if the curve fit is not defined, set the flag = -3
        Select Case DensityCurveFitType
            ' A zero flag is treated exactly like -3, so a record with 0 here must still carry a
            ' constant count and the constants after the units field.
            Case 0
                DensityCurveFitType = -3
        End Select
        Call ModelFileRead_Mod.GetStringData(DataString, IPos, SepChar, DensityUnits, StrLength) '                         18

        '-----------
        Select Case DensityCurveFitType
            Case -7, -3 'constants
                Call ModelFileRead_Mod.GetIntegerData(DataString, IPos, SepChar, tmpDensityCurveFit, StrLength) '                 19
                ' Example: a count of 4 gives an array with upper bound 4, five slots, of which
                ' indexes 0 to 3 are filled from the next four fields; a negative count becomes 0,
                ' so nothing more is read for density.
                mvarNumDensityCurveFitConstants = LimitCount(tmpDensityCurveFit, DataString, IPos)
                ReDim mvarDensityConstant(mvarNumDensityCurveFitConstants)
                For i = 0 To NumDensityCurveFitConstants - 1 '                                                     20 to ...
                    Call ModelFileRead_Mod.GetSingleData(DataString, IPos, SepChar, mvarDensityConstant(i), StrLength)
                Next
            Case 1  'equation
                ' The equation text is read only to move the cursor past it and is then cleared;
                ' the property falls back to the constants form with five zero constants.
                Call ModelFileRead_Mod.GetStringData(DataString, IPos, SepChar, DensityEquation, StrLength)
                DensityEquation = ""
                DensityCurveFitType = -3
                mvarNumDensityCurveFitConstants = 5
                For i = 0 To NumDensityCurveFitConstants - 1
                    mvarDensityConstant(i) = 0.0!
                Next i
            Case 2  '  User table lookup
                If VLDataExists Then
                    Call ModelFileRead_Mod.GetIntegerData(DataString, IPos, SepChar, tmpDensityCurveFit, StrLength) '                 19
                    For i = 1 To tmpDensityCurveFit
                        Call ModelFileRead_Mod.GetSingleData(DataString, IPos, SepChar, SingleDummy, StrLength) 'Skip the DensityTableCurveFitConstants
                    Next
                End If
                'continues on to the common code below...
        End Select

        '-----
        Call ModelFileRead_Mod.GetIntegerData(DataString, IPos, SepChar, tmpDensityCurveFit, StrLength) '                   21
        ' Viscosity repeats the density layout: type, units, then a body chosen by the type, with
        ' 0 again mapped to -3.
        ViscosityCurveFitType = tmpDensityCurveFit
        '--------------- If the curve fit flag is not defined, set the flag = -3
        Select Case ViscosityCurveFitType
            Case 0
                ViscosityCurveFitType = -3
        End Select
        Call ModelFileRead_Mod.GetStringData(DataString, IPos, SepChar, ViscosityUnits, StrLength) '             22

        '------------
        Select Case ViscosityCurveFitType
            Case -7, -3 'constants
                Call ModelFileRead_Mod.GetIntegerData(DataString, IPos, SepChar, tmpDensityCurveFit, StrLength) '    23
                mvarNumViscosityCurveFitConstants = LimitCount(tmpDensityCurveFit, DataString, IPos)
                ReDim mvarViscosityConstant(NumViscosityCurveFitConstants)
                For i = 0 To NumViscosityCurveFitConstants - 1 '              24 to ...
                    Call ModelFileRead_Mod.GetSingleData(DataString, IPos, SepChar, mvarViscosityConstant(i), StrLength)
                Next
            ' The -6 body has the same shape as the constants body, a count and then that many
            ' values, so both go into the same constant array.
            Case -6 'Andrade equation, 5 constants, sort of like Clausius-Clapeyron for vapor
                Call ModelFileRead_Mod.GetIntegerData(DataString, IPos, SepChar, tmpDensityCurveFit, StrLength) 'Or # of Andrade equation Constants
                mvarNumViscosityCurveFitConstants = LimitCount(tmpDensityCurveFit, DataString, IPos)
                ReDim mvarViscosityConstant(NumViscosityCurveFitConstants)
                For i = 0 To NumViscosityCurveFitConstants - 1 '               24 to ...
                    Call ModelFileRead_Mod.GetSingleData(DataString, IPos, SepChar, mvarViscosityConstant(i), StrLength)
                Next
            Case 1  'equation
                Call ModelFileRead_Mod.GetStringData(DataString, IPos, SepChar, ViscosityEquation, StrLength) ' 23
                ViscosityEquation = ""
                ViscosityCurveFitType = -3
                mvarNumViscosityCurveFitConstants = 5
                For i = 0 To mvarNumViscosityCurveFitConstants - 1 '            24 to ...
                    mvarViscosityConstant(i) = 0.0!
                Next i


            Case 2  ' User table lookup
                If VLDataExists Then
                    Call ModelFileRead_Mod.GetIntegerData(DataString, IPos, SepChar, tmpDensityCurveFit, StrLength) '                        23
                    For i = 1 To tmpDensityCurveFit
                        Call ModelFileRead_Mod.GetSingleData(DataString, IPos, SepChar, SingleDummy, StrLength) '                           24
                    Next
                End If
            ' Types -5 and -4 carry no body, so the next field read is taken as the vapor pressure
            ' type; any unlisted type likewise reads nothing more here.
            Case -5 'specified in, for vapor pressure, not sure what this Rackett is though
            Case -4 ' specified in, for vapor pressure, and not sure what this third order polynomial is
        End Select

        '-------------------------------------------------------
        Call ModelFileRead_Mod.GetIntegerData(DataString, IPos, SepChar, tmpDensityCurveFit, StrLength) '        ? dependent on type of equation used
        ' Vapor pressure follows the same pattern, but here -5 also carries a count and constants,
        ' while -6 and -4 carry none.
        VaporPressureCurveFitType = tmpDensityCurveFit
        '----------- If the curve fit flag is not defined, set the flag = -3
        Select Case VaporPressureCurveFitType
            Case 0
                VaporPressureCurveFitType = -3
        End Select
        Call ModelFileRead_Mod.GetStringData(DataString, IPos, SepChar, VaporPressureUnits, StrLength) '            ??

        '---------- Get the number of constants and the constants
        Select Case VaporPressureCurveFitType
            Case -7, -3 'constants specified for Nth order polynomial
                Call ModelFileRead_Mod.GetIntegerData(DataString, IPos, SepChar, tmpDensityCurveFit, StrLength) '        ??
                mvarNumVaporPressureCurveFitConstants = LimitCount(tmpDensityCurveFit, DataString, IPos)
                ReDim mvarVaporPressureConstant(NumVaporPressureCurveFitConstants)
                For i = 0 To NumVaporPressureCurveFitConstants - 1 '                            ??
                    Call ModelFileRead_Mod.GetSingleData(DataString, IPos, SepChar, mvarVaporPressureConstant(i), StrLength)
                Next
            ' Same shape as the -7 and -3 case: a count limited by LimitCount, then that many
            ' values read into the vapor pressure constant array.
            Case -5 'Rackett equation, 5 constants
                Call ModelFileRead_Mod.GetIntegerData(DataString, IPos, SepChar, tmpDensityCurveFit, StrLength) 'Or # of Rackett equation Constants
                mvarNumVaporPressureCurveFitConstants = LimitCount(tmpDensityCurveFit, DataString, IPos)
                ReDim mvarVaporPressureConstant(NumVaporPressureCurveFitConstants)
                For i = 0 To NumVaporPressureCurveFitConstants - 1 '
                    Call ModelFileRead_Mod.GetSingleData(DataString, IPos, SepChar, mvarVaporPressureConstant(i), StrLength)
                Next
            Case 1 'equation
                Call ModelFileRead_Mod.GetStringData(DataString, IPos, SepChar, VaporPressureEquation, StrLength) '    ??
                VaporPressureEquation = ""
                VaporPressureCurveFitType = -3
                mvarNumVaporPressureCurveFitConstants = 5
                For i = 0 To mvarNumVaporPressureCurveFitConstants - 1
                    mvarVaporPressureConstant(i) = 0.0!
                Next i

            Case 2 ' User table lookup
                If VLDataExists Then
                    Call ModelFileRead_Mod.GetIntegerData(DataString, IPos, SepChar, tmpDensityCurveFit, StrLength) '??
                    For i = 1 To tmpDensityCurveFit
                        Call ModelFileRead_Mod.GetSingleData(DataString, IPos, SepChar, SingleDummy, StrLength)
                    Next
                End If
            ' With -6 or -4 nothing follows the units, so the specific heat type is the next
            ' field.
            Case -6 'Specified for Andrade Equation Fit for viscosity (Like clausius Clapeyron)
            Case -4 'specified in, for vapor pressure, and not sure what this third order polynomial is
        End Select

        '
        Call ModelFileRead_Mod.GetIntegerData(DataString, IPos, SepChar, tmpDensityCurveFit, StrLength) '                ??
        ' Specific heat accepts only -7, -3, 1 and 2 as types with a body; any other value reads
        ' nothing past the units field.
        SpecificHeatCurveFitType = tmpDensityCurveFit
        '--------------- If the curve fit flag is not defined, set the flag = -3
        Select Case SpecificHeatCurveFitType
            Case 0
                SpecificHeatCurveFitType = -3
        End Select
        Call ModelFileRead_Mod.GetStringData(DataString, IPos, SepChar, SpecificHeatUnits, StrLength) '        ??

        Select Case SpecificHeatCurveFitType
            Case -7, -3 'constants
                Call ModelFileRead_Mod.GetIntegerData(DataString, IPos, SepChar, tmpDensityCurveFit, StrLength) '    ??
                mvarNumSpecificHeatCurveFitConstants = LimitCount(tmpDensityCurveFit, DataString, IPos)
                ReDim mvarSpecificHeatConstant(NumSpecificHeatCurveFitConstants)
                For i = 0 To NumSpecificHeatCurveFitConstants - 1 '                    ??
                    Call ModelFileRead_Mod.GetSingleData(DataString, IPos, SepChar, mvarSpecificHeatConstant(i), StrLength) '??
                Next
            Case 1 ' equation
                Call ModelFileRead_Mod.GetStringData(DataString, IPos, SepChar, SpecificHeatEquation, StrLength) '            ??
                SpecificHeatEquation = ""
                SpecificHeatCurveFitType = -3
                mvarNumSpecificHeatCurveFitConstants = 5
                For i = 0 To mvarNumSpecificHeatCurveFitConstants - 1
                    mvarSpecificHeatConstant(i) = 0.0!
                Next i

            Case 2 '  user table lookup
                If VLDataExists Then
                    Call ModelFileRead_Mod.GetIntegerData(DataString, IPos, SepChar, tmpDensityCurveFit, StrLength) '                ??
                    For i = 1 To tmpDensityCurveFit
                        Call ModelFileRead_Mod.GetSingleData(DataString, IPos, SepChar, SingleDummy, StrLength)
                    Next
                End If
        End Select

        '----
        Call ModelFileRead_Mod.GetIntegerData(DataString, IPos, SepChar, tmpDensityCurveFit, StrLength) '                    ??
        ' Thermal conductivity has the same layout and accepted types as specific heat, with 0
        ' again read as -3.
        ThermalConductivityCurveFitType = tmpDensityCurveFit
        '----------------- If the curve fit flag is not defined, set the flag = -3
        Select Case ThermalConductivityCurveFitType
            Case 0
                ThermalConductivityCurveFitType = -3
        End Select
        Call ModelFileRead_Mod.GetStringData(DataString, IPos, SepChar, ThermalConductivityUnits, StrLength) '            ??

        Select Case ThermalConductivityCurveFitType
            Case -7, -3 'constants
                Call ModelFileRead_Mod.GetIntegerData(DataString, IPos, SepChar, tmpDensityCurveFit, StrLength) '        ??
                mvarNumThermalConductivityCurveFitConstants = LimitCount(tmpDensityCurveFit, DataString, IPos)
                ReDim mvarThermalConductivityConstant(NumThermalConductivityCurveFitConstants)
                For i = 0 To NumThermalConductivityCurveFitConstants - 1 '                        ??
                    Call ModelFileRead_Mod.GetSingleData(DataString, IPos, SepChar, mvarThermalConductivityConstant(i), StrLength) '??
                Next
            Case 1  '  equation
                Call ModelFileRead_Mod.GetStringData(DataString, IPos, SepChar, ThermalConductivityEquation, StrLength) '            ??
                ThermalConductivityEquation = ""
                ThermalConductivityCurveFitType = -3
                mvarNumThermalConductivityCurveFitConstants = 5
                For i = 0 To mvarNumThermalConductivityCurveFitConstants - 1
                    mvarThermalConductivityConstant(i) = 0.0!
                Next i
            Case 2  '  users table lookup
                If VLDataExists Then
                    Call ModelFileRead_Mod.GetIntegerData(DataString, IPos, SepChar, tmpDensityCurveFit, StrLength) '                    ??
                    For i = 1 To tmpDensityCurveFit
                        Call ModelFileRead_Mod.GetSingleData(DataString, IPos, SepChar, SingleDummy, StrLength) '                    ??
                    Next
                End If
        End Select


        '----
        Call ModelFileRead_Mod.GetIntegerData(DataString, IPos, SepChar, tmpDensityCurveFit, StrLength)
        ' Enthalpy always reads two units fields, a constants-per-curve count and a curve count,
        ' whatever its type, and its body is a table of curves rather than a single list.
        EnthalpyCurveFitType = tmpDensityCurveFit
        '----------------- If the curve fit flag is not defined, set the flag = -3
        Select Case EnthalpyCurveFitType
            Case 0
                EnthalpyCurveFitType = -3
        End Select
        Call ModelFileRead_Mod.GetStringData(DataString, IPos, SepChar, EnthalpyUnits, StrLength)
        Call ModelFileRead_Mod.GetStringData(DataString, IPos, SepChar, Pressure_EnthalpyUnits, StrLength)
        Call ModelFileRead_Mod.GetIntegerData(DataString, IPos, SepChar, tmpDensityCurveFit, StrLength) '? dependent on type of equation used
        mvarNumEnthalpyCurveFitConstants = LimitCount(tmpDensityCurveFit, DataString, IPos)
        Call ModelFileRead_Mod.GetIntegerData(DataString, IPos, SepChar, tmpDensityCurveFit, StrLength) '?
        ' Each curve takes NumEnthalpyCurveFitConstants + 1 fields, the constants plus a pressure
        ' point, so the curve count is also capped by the remaining length divided by that width;
        ' LimitCount never returns a negative, so the divisor is at least 1. Example: 4 constants,
        ' a claimed 1000 curves and 60 characters left give Min(61, 61 \ 5) = 12 curves.
        mvarNumPressure_EnthalpyCurves = Math.Min(LimitCount(tmpDensityCurveFit, DataString, IPos), LimitCount(Integer.MaxValue, DataString, IPos) \ (mvarNumEnthalpyCurveFitConstants + 1))

        ' ReDim takes upper bounds, so the array has one more row and one more column than the
        ' loops fill.
        ReDim mvarEnthalpyConstant(NumPressure_EnthalpyCurves, NumEnthalpyCurveFitConstants)
        For j = 0 To NumPressure_EnthalpyCurves - 1
            ' The inner loop runs one step past the last constant index, and that extra field is
            ' the pressure for curve j. Example: 3 constants and 2 curves read eight fields in the
            ' order c0 c1 c2 p0 c0 c1 c2 p1.
            For i = 0 To NumEnthalpyCurveFitConstants
                Call ModelFileRead_Mod.GetSingleData(DataString, IPos, SepChar, SingleDummy, StrLength)
                If i = NumEnthalpyCurveFitConstants Then
                    EnthalpyTablePressurePoint(j) = SingleDummy
                Else
                    EnthalpyConstant(j, i) = SingleDummy
                End If
            Next
        Next
        ' These four reference fields are always read, whether or not any enthalpy curves were
        ' present.
        Call ModelFileRead_Mod.GetStringData(DataString, IPos, SepChar, FileName, StrLength) '??
        Call ModelFileRead_Mod.GetSingleData(DataString, IPos, SepChar, RefTemp, StrLength) '??
        Call ModelFileRead_Mod.GetSingleData(DataString, IPos, SepChar, RefEnthalpy, StrLength)
        Call ModelFileRead_Mod.GetStringData(DataString, IPos, SepChar, RefEnthalpyUnits, StrLength)
        Call ModelFileRead_Mod.GetIntegerData(DataString, IPos, SepChar, tmpDensityCurveFit, StrLength)  '  If there is no PERC curve fit, there are no data sets
        ' The raw data block is parsed only when the count read cleanly, with StrLength at 0, and
        ' is positive; the count is stored, and a single new RawDataSet is handed the string and
        ' the current IPos to parse the rest of that block.
        If StrLength = 0 And tmpDensityCurveFit > 0 Then 'NumRawDataSets
            mvarNumRawDataSets = tmpDensityCurveFit
            mvarRawDataSet = Nothing
            mvarRawDataSet = New RawDataSet
            Call mvarRawDataSet.ParseDataSetData(DataString, IPos, True)
        Else
            mvarNumRawDataSets = 0 'Only needed to set mvarNumRawDataSets because the loop that creates RawDataSets checks Fluid.NumRawDataSets to determine how many data sets to create
            mvarRawDataSet = Nothing
        End If

        '----- Bulk Modulus Data
        Call ModelFileRead_Mod.GetIntegerData(DataString, IPos, SepChar, tmpDensityCurveFit, StrLength)
        ' The bulk modulus, rigidity coefficient and yield stress blocks are read only when this
        ' integer read leaves StrLength at 0. Here only types -7 and -3 for bulk modulus carry a
        ' count and constants.
        If StrLength = 0 Then 'There is Bulk Modulus Data
            BulkModulusCurveFitType = tmpDensityCurveFit
            '------------- If the curve fit flag is not defined, set the flag = -3
            Select Case BulkModulusCurveFitType
                Case 0
                    BulkModulusCurveFitType = -3
            End Select
            Call ModelFileRead_Mod.GetStringData(DataString, IPos, SepChar, BulkModulusUnits, StrLength)
            Select Case BulkModulusCurveFitType
                Case -7, -3 'constants
                    Call ModelFileRead_Mod.GetIntegerData(DataString, IPos, SepChar, tmpDensityCurveFit, StrLength)
                    mvarNumBulkModulusCurveFitConstants = LimitCount(tmpDensityCurveFit, DataString, IPos)
                    ReDim mvarBulkModulusConstant(mvarNumBulkModulusCurveFitConstants)
                    For i = 0 To mvarNumBulkModulusCurveFitConstants - 1

                        Call ModelFileRead_Mod.GetSingleData(DataString, IPos, SepChar, mvarBulkModulusConstant(i), StrLength)
                    Next
            End Select

            '-------- Rigidity Coef
            Call ModelFileRead_Mod.GetIntegerData(DataString, IPos, SepChar, tmpDensityCurveFit, StrLength)
            RigidityCoefCurveFitType = tmpDensityCurveFit
            '------------ If the curve fit flag is not defined, set the flag = -3
            Select Case RigidityCoefCurveFitType
                Case 0
                    RigidityCoefCurveFitType = -3
            End Select
            Call ModelFileRead_Mod.GetStringData(DataString, IPos, SepChar, RigidityCoefUnits, StrLength)
            ' Rigidity coefficient and yield stress accept only -3 as a constants body, so a -7
            ' for either of them reads nothing past its units field.
            Select Case RigidityCoefCurveFitType
                Case -3 'constants
                    Call ModelFileRead_Mod.GetIntegerData(DataString, IPos, SepChar, tmpDensityCurveFit, StrLength)
                    mvarNumRigidityCoefCurveFitConstants = LimitCount(tmpDensityCurveFit, DataString, IPos)
                    ReDim mvarRigidityCoefConstant(mvarNumRigidityCoefCurveFitConstants)
                    For i = 0 To mvarNumRigidityCoefCurveFitConstants - 1
                        Call ModelFileRead_Mod.GetSingleData(DataString, IPos, SepChar, mvarRigidityCoefConstant(i), StrLength)
                    Next
            End Select

            '-----------  yield stress
            Call ModelFileRead_Mod.GetIntegerData(DataString, IPos, SepChar, tmpDensityCurveFit, StrLength)
            YieldStressCurveFitType = tmpDensityCurveFit
            '------------ If the curve fit flag is not defined, set the flag = -3
            Select Case YieldStressCurveFitType
                Case 0
                    YieldStressCurveFitType = -3
            End Select
            Call ModelFileRead_Mod.GetStringData(DataString, IPos, SepChar, YieldStressUnits, StrLength)
            Select Case YieldStressCurveFitType
                Case -3 'constants
                    Call ModelFileRead_Mod.GetIntegerData(DataString, IPos, SepChar, tmpDensityCurveFit, StrLength)
                    mvarNumYieldStressCurveFitConstants = LimitCount(tmpDensityCurveFit, DataString, IPos)
                    ReDim mvarYieldStressConstant(mvarNumYieldStressCurveFitConstants)
                    For i = 0 To mvarNumYieldStressCurveFitConstants - 1
                        Call ModelFileRead_Mod.GetSingleData(DataString, IPos, SepChar, mvarYieldStressConstant(i), StrLength)
                    Next
            End Select
        Else
            ' Without the block, all three properties get units "None" and zero constant counts.
            BulkModulusUnits = "None"
            mvarNumBulkModulusCurveFitConstants = 0
            RigidityCoefUnits = "None"
            mvarNumRigidityCoefCurveFitConstants = 0
            YieldStressUnits = "None"
            mvarNumYieldStressCurveFitConstants = 0
        End If

        '-----------  Another new one: density vs pressure vs temperature tables, modeled after enathalpy vs. T, but with P instead of h
        Call ModelFileRead_Mod.GetIntegerData(DataString, IPos, SepChar, tmpDensityCurveFit, StrLength) 'Density vs pressure vs temperature tables
        ' The density table is laid out like the enthalpy table: two units fields, a
        ' constants-per-curve count, a curve count, then each curve's constants followed by its
        ' pressure point, with the same cap on the curve count.
        If StrLength = 0 Then
            DensityTableCurveFitType = tmpDensityCurveFit
            '------------- If the curve fit flag is not defined, set the flag = -3
            Select Case DensityTableCurveFitType
                Case 0
                    DensityTableCurveFitType = -3
            End Select
            Call ModelFileRead_Mod.GetStringData(DataString, IPos, SepChar, DensityTableUnits, StrLength)
            Call ModelFileRead_Mod.GetStringData(DataString, IPos, SepChar, Pressure_DensityUnits, StrLength)
            Call ModelFileRead_Mod.GetIntegerData(DataString, IPos, SepChar, tmpDensityCurveFit, StrLength) '? dependent on type of equation used
            mvarNumDensityTableCurveFitConstants = LimitCount(tmpDensityCurveFit, DataString, IPos)
            Call ModelFileRead_Mod.GetIntegerData(DataString, IPos, SepChar, tmpDensityCurveFit, StrLength) '?
            mvarNumPressure_DensityCurves = Math.Min(LimitCount(tmpDensityCurveFit, DataString, IPos), LimitCount(Integer.MaxValue, DataString, IPos) \ (mvarNumDensityTableCurveFitConstants + 1))

            ReDim mvarDensityTableConstant(NumPressure_DensityCurves, NumDensityTableCurveFitConstants)
            For j = 0 To NumPressure_DensityCurves - 1
                ' As with enthalpy, the last step of each row is the pressure for curve j and is
                ' stored apart from the constants.
                For i = 0 To NumDensityTableCurveFitConstants
                    Call ModelFileRead_Mod.GetSingleData(DataString, IPos, SepChar, SingleDummy, StrLength)
                    If i = NumDensityTableCurveFitConstants Then
                        DensityTablePressurePoint(j) = SingleDummy
                    Else
                        DensityTableConstant(j, i) = SingleDummy
                    End If
                Next
            Next
        Else
            ' With no table, the type falls back to -3 and the array is reallocated with both
            ' upper bounds 0, a single slot, so indexing at (0, 0) stays in range.
            DensityTableCurveFitType = -3
            DensityTableUnits = "None"
            Pressure_DensityUnits = "None"
            mvarNumDensityTableCurveFitConstants = 0
            mvarNumPressure_DensityCurves = 0
            ReDim mvarDensityTableConstant(NumPressure_DensityCurves, NumDensityTableCurveFitConstants)
        End If 'If there is no Density Table data, don't try to read it

        ' Ksep is zeroed before the read. Its value selects the trailing blocks: 7 or more reads
        ' the pressure point and then solid data, 3 to 6 reads only solid data, and below 3 reads
        ' neither.
        Ksep = 0
        Call ModelFileRead_Mod.GetIntegerData(DataString, IPos, SepChar, Ksep, StrLength) '                              ?
        If Ksep >= 7 Then
            Call ModelFileRead_Mod.GetSingleData(DataString, IPos, SepChar, PressurePointForData, StrLength) '      first data pressure point ??
            Call ModelFileRead_Mod.GetStringData(DataString, IPos, SepChar, PressurePointForDataUnits, StrLength)
        End If
        If Ksep >= 3 Then   '   Check for solid data
            ' When solid data is excluded, the object's current solid data is first saved as a
            ' string. The incoming solid fields are then parsed only so that IPos moves past them,
            ' and the saved string is parsed back, starting at position 2, so the object ends up
            ' with its own solid data again.
            If ExcludeSolidData = True Then
                TempString = BuildSolidInfoString()
                Call ParseSolidInfoString(Ksep, DataString, IPos)
                ' be sure the solid information is included
                tmpDensityCurveFit = 2
                ' The scratch integer is used here as the start position for the saved string
                ' rather than as a count, so its earlier value no longer matters.
                ParseSolidInfoString(Ksep, TempString, tmpDensityCurveFit)
            Else
                Call ParseSolidInfoString(Ksep, DataString, IPos)
            End If
        End If
        ' Below 7, three known fluid names are replaced by their current spellings. The alias
        ' changes only when it was identical to the old name, so a different alias is kept.
        ' Example: name and alias both "Water at 1 atm" become "Water (liquid)".
        If Ksep < 7 Then ' put in old fluid name for fluids saved with old name by change from a dll to exe (around 7/16-7/17/2007)
            Select Case FluidName
                Case "Water at 1 atm"
                    FluidName = "Water (liquid)"
                    If FluidNameAlias = "Water at 1 atm" Then
                        FluidNameAlias = FluidName
                    End If
                Case "Methylene Chloride (new liquid)"
                    FluidName = "Methylene Chloride (liquid)"
                    If FluidNameAlias = "Methylene Chloride (new liquid)" Then
                        FluidNameAlias = FluidName
                    End If
                Case "Refrigerant 22 @ 1atm (vapor)"
                    FluidName = "Refrigerant 22 @ 1 atm (vapor)"
                    If FluidNameAlias = "Refrigerant 22 @ 1atm (vapor)" Then
                        FluidNameAlias = FluidName
                    End If
            End Select
        End If

    End Sub

    'A count read from the data string cannot be negative and cannot exceed the number of fields left in it
    Private Shared Function LimitCount(ByVal Count As Integer, ByVal DataString As String, ByVal IPos As Integer) As Integer
        ' Remaining counts the characters from IPos to the end of the string, never below zero,
        ' and the result is at most Remaining + 1. Example: a 100-character string with IPos 41
        ' gives Remaining 60, so a count of 500 becomes 61, 10 stays 10 and -2 becomes 0; passing
        ' Integer.MaxValue returns Remaining + 1 itself, which the table code uses as a general
        ' bound.
        Dim Remaining As Integer = Math.Max(0, Len(DataString) - IPos + 1)
        If Count < 0 Then Return 0
        Return Math.Min(Count, Remaining + 1)
    End Function


End Class
