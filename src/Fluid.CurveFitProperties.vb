' Holds the curve-fit data of a fluid and its mixture components, and computes how fast a solid
' particle settles in the pure fluid. Indexed properties guard each read and write with a count
' field. The fit-type setters set those counts and resize the constant arrays, so a fit type
' should be assigned before its constants are written. GetSolidTerminalVelocity derives d* and a
' base velocity, then scales that velocity by the solid's VoVs, either directly or through the
' table in GetVoVsFromShapeFactor. BuildCPFluidString writes the fluid, its mixture list and its
' solid info as one delimited record, and ParseCPFluidString reads the same fields back in the
' same order.
Option Strict Off
Option Explicit On

Partial Friend Class Fluid

    'Fluid Type
    'Temperature Units

    'Fluid Property Curve Fit Constants

    'Fluid Property Curve Fit Type

    'Number of Fluid Property Curve Fit Constants

    'Equations

    'Table Curve Fit Constants

    'Fluid Physical Ids

    'Mixture Info

    Friend Property ViscosityConstant(ByVal Index As Integer) As Single
        Get

            ' When EXE_Mode is set, a runtime error skips to the next statement instead of
            ' propagating. The getter then returns whatever was last assigned, or the Single
            ' default of 0.
            If GlobalDeclarations.EXE_Mode Then
                On Error Resume Next
            End If

            ' Indices run from 0 to the count minus one. An index outside that range writes
            ' nothing, so the getter returns the default 0 without raising an error.
            If Index >= 0 And Index < NumViscosityCurveFitConstants Then
                ViscosityConstant = mvarViscosityConstant(Index)
            End If

        End Get
        Set(ByVal Value As Single)

            If GlobalDeclarations.EXE_Mode Then
                On Error Resume Next
            End If

            If Index >= 0 And Index < NumViscosityCurveFitConstants Then
                mvarViscosityConstant(Index) = Value
            End If

        End Set
    End Property

    Friend Property YieldStressConstant(ByVal Index As Integer) As Single
        Get

            If GlobalDeclarations.EXE_Mode Then
                On Error Resume Next
            End If

            ' Unlike ViscosityConstant, this getter assigns 0 explicitly when the index is out of
            ' range. The visible result is the same 0.
            If Index >= 0 And Index < NumYieldStressCurveFitConstants Then
                YieldStressConstant = mvarYieldStressConstant(Index)
            Else
                YieldStressConstant = 0.0#
            End If

        End Get
        Set(ByVal Value As Single)

            If GlobalDeclarations.EXE_Mode Then
                On Error Resume Next
            End If

            If Index >= 0 And Index < NumYieldStressCurveFitConstants Then
                mvarYieldStressConstant(Index) = Value
            End If

        End Set
    End Property

    Friend Property RigidityCoefConstant(ByVal Index As Integer) As Single
        Get

            If GlobalDeclarations.EXE_Mode Then
                On Error Resume Next
            End If

            If Index >= 0 And Index < NumRigidityCoefCurveFitConstants Then
                RigidityCoefConstant = mvarRigidityCoefConstant(Index)
            Else
                RigidityCoefConstant = 0.0#
            End If

        End Get
        Set(ByVal Value As Single)

            If GlobalDeclarations.EXE_Mode Then
                On Error Resume Next
            End If

            If Index >= 0 And Index < NumRigidityCoefCurveFitConstants Then
                mvarRigidityCoefConstant(Index) = Value
            End If

        End Set
    End Property

    ''' <summary>
    ''' The first index picks a pressure curve and the second picks a constant within it. Both are
    ''' checked against their own counts.
    ''' </summary>
    Friend Property EnthalpyConstant(ByVal curveIndex As Integer, ByVal constantIndex As Integer) As Single
        Get

            If GlobalDeclarations.EXE_Mode Then
                On Error Resume Next
            End If

            ' If the curve index is valid but the constant index is not, nothing is assigned and
            ' the default 0 is still returned.
            If curveIndex >= 0 And curveIndex < NumPressure_EnthalpyCurves Then
                If constantIndex >= 0 And constantIndex < NumEnthalpyCurveFitConstants Then
                    EnthalpyConstant = mvarEnthalpyConstant(curveIndex, constantIndex)
                End If
            Else
                EnthalpyConstant = 0.0#
            End If

        End Get
        Set(ByVal Value As Single)

            If GlobalDeclarations.EXE_Mode Then
                On Error Resume Next
            End If

            If curveIndex >= 0 And curveIndex < NumPressure_EnthalpyCurves Then
                If constantIndex >= 0 And constantIndex < NumEnthalpyCurveFitConstants Then
                    mvarEnthalpyConstant(curveIndex, constantIndex) = Value
                End If
            End If

        End Set
    End Property

    ''' <summary>
    ''' Each curve row keeps its pressure value in the column just past its fitted constants, at
    ''' index NumEnthalpyCurveFitConstants. For example, with 3 constants in columns 0 to 2, the
    ''' pressure sits in column 3. After EnthalpyCurveFitType is set to -3, the count is 0 and the
    ''' pressure goes in column 0.
    ''' </summary>
    Friend Property EnthalpyTablePressurePoint(ByVal curveIndex As Integer) As Single
        Get

            If GlobalDeclarations.EXE_Mode Then
                On Error Resume Next
            End If

            If curveIndex >= 0 And curveIndex < NumPressure_EnthalpyCurves Then
                If NumEnthalpyCurveFitConstants >= 0 Then
                    EnthalpyTablePressurePoint = mvarEnthalpyConstant(curveIndex, NumEnthalpyCurveFitConstants)
                End If
            Else
                EnthalpyTablePressurePoint = 0.0#
            End If

        End Get
        Set(ByVal Value As Single)

            If GlobalDeclarations.EXE_Mode Then
                On Error Resume Next
            End If

            If curveIndex >= 0 And curveIndex < NumPressure_EnthalpyCurves Then
                If NumEnthalpyCurveFitConstants >= 0 Then
                    mvarEnthalpyConstant(curveIndex, NumEnthalpyCurveFitConstants) = Value
                End If
            End If

        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the same slot as DensityPressurePoint: the column at index
    ''' NumDensityTableCurveFitConstants in the given density curve row.
    ''' </summary>
    Friend Property DensityTablePressurePoint(ByVal curveIndex As Integer) As Single
        Get

            If GlobalDeclarations.EXE_Mode Then
                On Error Resume Next
            End If

            If curveIndex >= 0 And curveIndex < NumPressure_DensityCurves Then
                If NumDensityTableCurveFitConstants >= 0 Then
                    DensityTablePressurePoint = mvarDensityTableConstant(curveIndex, NumDensityTableCurveFitConstants)
                End If
            Else
                DensityTablePressurePoint = 0.0#
            End If

        End Get
        Set(ByVal Value As Single)

            If GlobalDeclarations.EXE_Mode Then
                On Error Resume Next
            End If

            If curveIndex >= 0 And curveIndex < NumPressure_DensityCurves Then
                If NumDensityTableCurveFitConstants >= 0 Then
                    mvarDensityTableConstant(curveIndex, NumDensityTableCurveFitConstants) = Value
                End If
            End If

        End Set
    End Property

    ''' <summary>
    ''' The index is not range-checked. In EXE_Mode an out-of-range index is skipped over by the
    ''' error handler: the getter returns Nothing and the setter stores nothing. ParseCPFluidString
    ''' fills slots 1 to CPNumFluidsInMixture.
    ''' </summary>
    Friend Property CPMixture(ByVal Index As Integer) As Fluid_Mod.CCPMixture
        Get

            If GlobalDeclarations.EXE_Mode Then
                On Error Resume Next
            End If

            CPMixture = mvarCPMixture(Index)

        End Get
        Set(ByVal Value As Fluid_Mod.CCPMixture)

            If GlobalDeclarations.EXE_Mode Then
                On Error Resume Next
            End If

            ' The slot is cleared and then given the new reference. The stored object is the
            ' caller's instance, not a copy.
            mvarCPMixture(Index) = Nothing
            mvarCPMixture(Index) = Value

        End Set
    End Property

    ''' <summary>
    ''' Stores and returns the reference directly. CreateRawDataSet is the path that builds a
    ''' separate instance and updates mvarNumRawDataSets, which this setter leaves unchanged.
    ''' </summary>
    Friend Property RawDataSet() As RawDataSet
        Get

            If GlobalDeclarations.EXE_Mode Then
                On Error Resume Next
            End If

            RawDataSet = mvarRawDataSet

        End Get
        Set(ByVal Value As RawDataSet)

            If GlobalDeclarations.EXE_Mode Then
                On Error Resume Next
            End If

            mvarRawDataSet = Value

        End Set
    End Property

    ''' <summary>
    ''' Stays 0 for a single pure fluid. ParseCPFluidString sets it to the component count when the
    ''' record describes a mixture.
    ''' </summary>
    Friend ReadOnly Property CPNumFluidsInMixture() As Integer
        Get
            CPNumFluidsInMixture = mvarCPNumFluidsInMixture
        End Get
    End Property

    Friend Property DensityCurveFitType() As Integer
        Get
            DensityCurveFitType = mvarDensityCurveFitType
        End Get
        Set(ByVal Value As Integer)

            'Set Curve Fit Type
            mvarDensityCurveFitType = Value

            'Set Number Of Curve Constants
            Select Case mvarDensityCurveFitType
                ' Codes -7 and -3 fix five constants. ReDim to an upper bound of 5 gives slots 0
                ' to 5 and drops any earlier values. Any other code stores only the type and keeps
                ' the previous count and array.
                Case -7, -3
                    mvarNumDensityCurveFitConstants = 5
                    ReDim mvarDensityConstant(mvarNumDensityCurveFitConstants)
                    DensityEquation = "None"
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Follows the same rule as DensityCurveFitType, but leaves the equation text unchanged.
    ''' </summary>
    Friend Property BulkModulusCurveFitType() As Integer
        Get
            BulkModulusCurveFitType = mvarBulkModulusCurveFitType
        End Get
        Set(ByVal Value As Integer)

            'Set Curve Fit Type
            mvarBulkModulusCurveFitType = Value

            'Set Number Of Curve Constants
            Select Case mvarBulkModulusCurveFitType
                Case -7, -3
                    mvarNumBulkModulusCurveFitConstants = 5
                    ReDim mvarBulkModulusConstant(mvarNumBulkModulusCurveFitConstants)
            End Select
        End Set
    End Property

    Friend Property ViscosityCurveFitType() As Integer
        Get
            ViscosityCurveFitType = mvarViscosityCurveFitType
        End Get
        Set(ByVal Value As Integer)

            'Set Curve Fit Type
            mvarViscosityCurveFitType = Value

            'Set Number Of Curve Constants
            Select Case mvarViscosityCurveFitType
                Case -7, -3
                    mvarNumViscosityCurveFitConstants = 5
                    ' The ReDim reads the count back through its property, which already holds the
                    ' value just assigned. Code -6 fixes four constants and -7 or -3 fix five;
                    ' other codes leave the array alone.
                    ReDim mvarViscosityConstant(NumViscosityCurveFitConstants)
                    ViscosityEquation = "None"
                Case -6
                    mvarNumViscosityCurveFitConstants = 4
                    ReDim mvarViscosityConstant(NumViscosityCurveFitConstants)
                    ViscosityEquation = "None"
            End Select

        End Set
    End Property

    Friend Property VaporPressureCurveFitType() As Integer
        Get
            VaporPressureCurveFitType = mvarVaporPressureCurveFitType
        End Get
        Set(ByVal Value As Integer)

            'Set Curve Fit Type
            mvarVaporPressureCurveFitType = Value

            'Set Number Of Curve Constants
            Select Case mvarVaporPressureCurveFitType
                Case -7, -3
                    mvarNumVaporPressureCurveFitConstants = 5
                    ReDim mvarVaporPressureConstant(NumVaporPressureCurveFitConstants)
                    VaporPressureEquation = "None"
                ' Code -5 fixes four vapour pressure constants, -7 or -3 fix five, and other codes
                ' keep the current array.
                Case -5
                    mvarNumVaporPressureCurveFitConstants = 4
                    ReDim mvarVaporPressureConstant(NumVaporPressureCurveFitConstants)
                    VaporPressureEquation = "None"
            End Select

        End Set
    End Property

    Friend Property SpecificHeatCurveFitType() As Integer
        Get
            SpecificHeatCurveFitType = mvarSpecificHeatCurveFitType
        End Get
        Set(ByVal Value As Integer)

            'Set Curve Fit Type
            mvarSpecificHeatCurveFitType = Value

            'Set Number Of Curve Constants
            Select Case mvarSpecificHeatCurveFitType
                ' Only codes -7 and -3 resize the array. They give five constants and reset the
                ' equation text to "None".
                Case -7, -3
                    mvarNumSpecificHeatCurveFitConstants = 5
                    ReDim mvarSpecificHeatConstant(NumSpecificHeatCurveFitConstants)
                    SpecificHeatEquation = "None"
            End Select

        End Set
    End Property

    Friend Property RigidityCoefCurveFitType() As Integer
        Get
            RigidityCoefCurveFitType = mvarRigidityCoefCurveFitType
        End Get
        Set(ByVal Value As Integer)

            'Set Curve Fit Type
            mvarRigidityCoefCurveFitType = Value

            'Set Number Of Curve Constants
            Select Case mvarRigidityCoefCurveFitType
                Case -7, -3
                    mvarNumRigidityCoefCurveFitConstants = 5
                    ' The array is dimensioned from the backing field here, while some other
                    ' setters use the property. Both hold the same value at that point.
                    ReDim mvarRigidityCoefConstant(mvarNumRigidityCoefCurveFitConstants)
            End Select
        End Set
    End Property

    Friend Property YieldStressCurveFitType() As Integer
        Get
            YieldStressCurveFitType = mvarYieldStressCurveFitType
        End Get
        Set(ByVal Value As Integer)

            'Set Curve Fit Type
            mvarYieldStressCurveFitType = Value

            'Set Number Of Curve Constants
            Select Case mvarYieldStressCurveFitType
                Case -7, -3
                    mvarNumYieldStressCurveFitConstants = 5
                    ' Codes -7 and -3 set five constants and a fresh array. YieldStressConstant
                    ' then accepts indices 0 to 4.
                    ReDim mvarYieldStressConstant(mvarNumYieldStressCurveFitConstants)
            End Select
        End Set
    End Property

    Friend Property ThermalConductivityCurveFitType() As Integer
        Get
            ThermalConductivityCurveFitType = mvarThermalConductivityCurveFitType
        End Get
        Set(ByVal Value As Integer)

            'Set Curve Fit Type
            mvarThermalConductivityCurveFitType = Value

            'Set Number Of Curve Constants
            Select Case mvarThermalConductivityCurveFitType
                Case -7, -3
                    mvarNumThermalConductivityCurveFitConstants = 5
                    ' Follows the same -7 and -3 rule, and also clears ThermalConductivityEquation
                    ' to "None".
                    ReDim mvarThermalConductivityConstant(NumThermalConductivityCurveFitConstants)
                    ThermalConductivityEquation = "None"
            End Select

        End Set
    End Property

    Friend Property EnthalpyCurveFitType() As Integer
        Get
            EnthalpyCurveFitType = mvarEnthalpyCurveFitType
        End Get
        Set(ByVal Value As Integer)

            'Set Curve Fit Type
            mvarEnthalpyCurveFitType = Value

            'Set Number Of Curve Constants
            Select Case mvarEnthalpyCurveFitType
                ' Code -3 zeroes both the constant count and the curve count, so EnthalpyConstant
                ' then rejects every index. It does not resize mvarEnthalpyConstant, and other
                ' codes leave both counts untouched.
                Case -3
                    mvarNumEnthalpyCurveFitConstants = 0
                    mvarNumPressure_EnthalpyCurves = 0
            End Select

        End Set
    End Property

    ''' <summary>
    ''' These read-only counts are the only bounds the indexed properties check. Each changes only
    ''' through its curve-fit type setter.
    ''' </summary>
    Friend ReadOnly Property NumDensityCurveFitConstants() As Integer
        Get

            'Return Number Of Constants In Curve
            NumDensityCurveFitConstants = mvarNumDensityCurveFitConstants

        End Get
    End Property

    Friend ReadOnly Property NumViscosityCurveFitConstants() As Integer
        Get

            'Return Number Of Constants In Curve
            NumViscosityCurveFitConstants = mvarNumViscosityCurveFitConstants

        End Get
    End Property

    Friend ReadOnly Property NumBulkModulusCurveFitConstants() As Integer
        Get

            'Return Number Of Constants In Curve
            NumBulkModulusCurveFitConstants = mvarNumBulkModulusCurveFitConstants

        End Get
    End Property

    Friend ReadOnly Property NumVaporPressureCurveFitConstants() As Integer
        Get

            'Return Number Of Constants In Curve
            NumVaporPressureCurveFitConstants = mvarNumVaporPressureCurveFitConstants

        End Get
    End Property

    Friend ReadOnly Property NumSpecificHeatCurveFitConstants() As Integer
        Get

            'Return Number Of Constants In Curve
            NumSpecificHeatCurveFitConstants = mvarNumSpecificHeatCurveFitConstants

        End Get
    End Property

    Friend ReadOnly Property NumRigidityCoefCurveFitConstants() As Integer
        Get

            'Return Number Of Constants In Curve
            NumRigidityCoefCurveFitConstants = mvarNumRigidityCoefCurveFitConstants

        End Get
    End Property

    Friend ReadOnly Property NumYieldStressCurveFitConstants() As Integer
        Get

            'Return Number Of Constants In Curve
            NumYieldStressCurveFitConstants = mvarNumYieldStressCurveFitConstants

        End Get
    End Property

    Friend ReadOnly Property NumThermalConductivityCurveFitConstants() As Integer
        Get

            'Return Number Of Constants In Curve
            NumThermalConductivityCurveFitConstants = mvarNumThermalConductivityCurveFitConstants

        End Get
    End Property

    Friend ReadOnly Property NumEnthalpyCurveFitConstants() As Integer
        Get

            'Return Number Of Constants In Curve
            NumEnthalpyCurveFitConstants = mvarNumEnthalpyCurveFitConstants

        End Get
    End Property

    ''' <summary>
    ''' Sets the row range that EnthalpyConstant and EnthalpyTablePressurePoint accept for
    ''' curveIndex.
    ''' </summary>
    Friend ReadOnly Property NumPressure_EnthalpyCurves() As Integer
        Get

            'Return Number Of Curves
            NumPressure_EnthalpyCurves = mvarNumPressure_EnthalpyCurves

        End Get
    End Property

    Friend Property DensityTableCurveFitType() As Integer
        Get
            DensityTableCurveFitType = mvarDensityTableCurveFitType
        End Get
        Set(ByVal Value As Integer)

            'Set Curve Fit Type
            mvarDensityTableCurveFitType = Value

            'Set Number Of Curve Constants
            Select Case mvarDensityTableCurveFitType
                ' Code -3 resets the density table to no curves and no constants. The table array
                ' keeps its current size.
                Case -3
                    mvarNumDensityTableCurveFitConstants = 0
                    mvarNumPressure_DensityCurves = 0
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Uses the same two-index guard as EnthalpyConstant. The last column of each row, at index
    ''' NumDensityTableCurveFitConstants, holds the curve's pressure point, and this property cannot
    ''' reach it.
    ''' </summary>
    Friend Property DensityTableConstant(ByVal curveIndex As Integer, ByVal constantIndex As Integer) As Single
        Get

            If GlobalDeclarations.EXE_Mode Then
                On Error Resume Next
            End If

            If curveIndex >= 0 And curveIndex < NumPressure_DensityCurves Then
                If constantIndex >= 0 And constantIndex < NumDensityTableCurveFitConstants Then
                    DensityTableConstant = mvarDensityTableConstant(curveIndex, constantIndex)
                End If
            Else
                DensityTableConstant = 0.0#
            End If

        End Get
        Set(ByVal Value As Single)

            If GlobalDeclarations.EXE_Mode Then
                On Error Resume Next
            End If

            If curveIndex >= 0 And curveIndex < NumPressure_DensityCurves Then
                If constantIndex >= 0 And constantIndex < NumDensityTableCurveFitConstants Then
                    mvarDensityTableConstant(curveIndex, constantIndex) = Value
                End If
            End If

        End Set
    End Property

    Friend ReadOnly Property NumDensityTableCurveFitConstants() As Integer
        Get

            'Return Number Of Constants In Curve
            NumDensityTableCurveFitConstants = mvarNumDensityTableCurveFitConstants

        End Get
    End Property

    ''' <summary>
    ''' Shares its storage slot with DensityTablePressurePoint. A write through either one is seen
    ''' by both.
    ''' </summary>
    Friend Property DensityPressurePoint(ByVal curveIndex As Integer) As Single
        Get

            If GlobalDeclarations.EXE_Mode Then
                On Error Resume Next
            End If

            If curveIndex >= 0 And curveIndex < NumPressure_DensityCurves Then
                If NumDensityTableCurveFitConstants >= 0 Then
                    DensityPressurePoint = mvarDensityTableConstant(curveIndex, NumDensityTableCurveFitConstants)
                End If
            Else
                DensityPressurePoint = 0.0#
            End If

        End Get
        Set(ByVal Value As Single)

            If GlobalDeclarations.EXE_Mode Then
                On Error Resume Next
            End If

            If curveIndex >= 0 And curveIndex < NumPressure_DensityCurves Then
                If NumDensityTableCurveFitConstants >= 0 Then
                    mvarDensityTableConstant(curveIndex, NumDensityTableCurveFitConstants) = Value
                End If
            End If

        End Set
    End Property

    ''' <summary>
    ''' Both DensityTableConstant and the two density pressure-point properties check curveIndex
    ''' against this count.
    ''' </summary>
    Friend ReadOnly Property NumPressure_DensityCurves() As Integer
        Get

            'Return Number Of Curves
            NumPressure_DensityCurves = mvarNumPressure_DensityCurves

        End Get
    End Property

    ''' <summary>
    ''' Returns the settling velocity of the fluid's solid for the given diameter, using the
    ''' pure-fluid density and viscosity and the solid density. Gravity is taken as 9.81. The result
    ''' is 0 when there is no solid or the diameter is not positive.
    ''' </summary>
    Private Function GetSolidTerminalVelocity(ByRef SolidDiameter As Single) As Single


        ' Constant1000 holds the dimensionless diameter d*, and Constant50 holds the unscaled
        ' settling velocity. Constant50 stays at its initial 0 if no branch below assigns it.
        Dim Constant50 As Single
        Dim Constant1000 As Single
        Dim Temp1000 As Object

        Dim ReynoldsHI As Single
        Dim logDStar As Single
        Dim logResistanceCoef As Single
        Dim ResistanceCoef As Single
        Dim ReynoldsIndex As Single


        If GlobalDeclarations.EXE_Mode Then
            On Error Resume Next
        End If


        If (mvarFluidSolid Is Nothing) Then
            GetSolidTerminalVelocity = 0.0#
            Exit Function
        End If

        If SolidDiameter <= 0 Then
            GetSolidTerminalVelocity = 0.0#
            Exit Function
        End If

        ' d* = d * (rho_f * (rho_s - rho_f) * g / mu^2)^(1/3). Example: d = 0.001, rho_f = 1000,
        ' rho_s = 2650 and mu = 0.001 give (1.619e13)^(1/3) ≈ 25300, so d* ≈ 25.3. If the solid is
        ' not denser than the fluid, d* is set to 1, which makes logDStar 0 and selects the first
        ' band.
        If DensitySolids - DensityPureFluid > 0.0# Then
            Constant1000 = SolidDiameter * ((DensityPureFluid * (DensitySolids - _
                    DensityPureFluid) * 9.81) / (ViscosityPureFluid) ^ 2) ^ (1.0# / 3.0#)
        Else
            Constant1000 = 1.0#
        End If

        ' In Jalbelia mode ResistanceCoef holds a dimensionless settling velocity fitted piecewise
        ' on d*. It is a polynomial in d* up to 3.8, then a log10 polynomial for 3.8 to 7.58, for
        ' 7.58 to 227, and for 227 upwards. Example: d* = 25.3 falls in the third band.
        If (SlurryMode() = GlobalDeclarations.slurrymodeEnum.slurrymodeAlcoa) Then
            ' Taken only in the slurry mode named by this enum value. Every other mode goes to the
            ' Reynolds-number branch below.
            logDStar = log10(Constant1000)

            If Constant1000 <= 3.8# Then
                ResistanceCoef = (Constant1000 ^ 2#) / 18.0# - (0.00031234 * Constant1000 ^ 5#) + _
                        (0.0000016415 * Constant1000 ^ 8#) - (0.0000000007278 * Constant1000 ^ 11#)
            ElseIf Constant1000 < 7.58# Then
                logResistanceCoef = -1.5446 + 2.9162 * logDStar - (1.0432 * logDStar ^ 2#)
                ResistanceCoef = 10 ^ logResistanceCoef
            ElseIf Constant1000 < 227.0# Then
                logResistanceCoef = -1.64758 + 2.94786 * logDStar - (1.09703 * logDStar ^ 2#) + _
                        (0.17129 * logDStar ^ 3#)
                ResistanceCoef = 10 ^ logResistanceCoef
            Else
                logResistanceCoef = 5.18337 - (4.51034 * logDStar) + (1.687 * logDStar ^ _
                        2#) - (0.189135 * logDStar ^ 3#)
                ResistanceCoef = 10 ^ logResistanceCoef
            End If

            ' Converts the dimensionless velocity to a real one by dividing by (rho_f^2 / (mu *
            ' (rho_s - rho_f) * g))^(1/3). Example: with the numbers above the divisor is about
            ' 39.5. The third band gives log ≈ 0.802, so ResistanceCoef ≈ 6.34 and Constant50 ≈
            ' 0.160.
            If DensitySolids - DensityPureFluid > 0.0# Then
                Constant50 = (ResistanceCoef / (DensityPureFluid ^ 2# / (ViscosityPureFluid * (DensitySolids - _
                        DensityPureFluid) * 9.81)) ^ (1.0# / 3.0#))
            Else
                Constant50 = ResistanceCoef
            End If
        Else
            ' Outside Jalbelia mode the velocity scale is sqrt((rho_s - rho_f) * g * d / (6 *
            ' rho_f)), and ReynoldsHI is the particle Reynolds number built on it. Example: d =
            ' 0.001, rho_f = 1000 and rho_s = 2650 give sqrt(0.002698) ≈ 0.0519 m/s. With mu =
            ' 0.001 this makes ReynoldsHI ≈ 51.9, which is in the 10 to 260 band.
            Temp1000 = (DensitySolids - DensityPureFluid) * 9.81 * SolidDiameter / (6 * _
               DensityPureFluid)


            ' ReynoldsIndex is the velocity scale and ReynoldsHI is the particle Reynolds number
            ' built on it. Three bands are then checked: from 10 to 260, above 260, and positive
            ' values below 10.
            ReynoldsIndex = Sqrt(Temp1000)
            ReynoldsHI = DensityPureFluid * ReynoldsIndex * SolidDiameter / ViscosityPureFluid

            ' Example, continuing the existing one: ReynoldsHI = 51.9 gives log10(5.19) ≈ 0.715
            ' and logDStar ≈ 0.2069 + 0.358 - 0.089 ≈ 0.476. The velocity is therefore 10^0.476 *
            ' 0.0519 ≈ 2.99 * 0.0519 ≈ 0.155.
            If ReynoldsHI >= 10.0# And ReynoldsHI <= 260.0# Then
                logResistanceCoef = log10(ReynoldsHI / 10)
                logDStar = 0.2069 + (logResistanceCoef / 2.0#) - (0.158 * logResistanceCoef _
                    ^ 1.72#)
                Constant50 = (10 ^ logDStar) * ReynoldsIndex
            ElseIf ReynoldsHI > 260.0# Then
                ' Above 260 the multiplier on the velocity scale is the constant 4.24.
                Constant50 = 4.24 * ReynoldsIndex
            ElseIf ReynoldsHI > 0.0# And ReynoldsIndex > 0.0# Then
                Constant50 = ReynoldsIndex * (ReynoldsHI / (3.0# * (1.0# + 0.08 * ReynoldsHI _
                   ^ 1.2#)) + (2.8 / (1.0# + (30000.0# * ReynoldsHI ^ (-3.2#)))))
            End If

        End If

        '30mJul2014. Procedure Re-Written to ensure a shape factor is included in the formulation. This enables a succession of particle velocities to be
        'represented for various sphericities. Details may be found on page 5 of "Derivation of the GSF terminal Velocity Equation.docx"
        If mvarFluidSolid.VoVs > 0.0# Then
            ' A positive VoVs is used directly as the multiplier. A zero VoVs leaves the base
            ' velocity unscaled.
            GetSolidTerminalVelocity = mvarFluidSolid.VoVs * Constant50
        ElseIf mvarFluidSolid.VoVs < 0.0# Then
            Dim u As Single
            u = Math.Abs(mvarFluidSolid.VoVs)    '<-ensure -ve number not flowed to Shape Factor function.
            Dim VoVs As Single
            ' A negative VoVs carries a shape factor in its magnitude, which is looked up against
            ' d*. If the solid is not denser than the fluid, d* is 1 here.
            VoVs = GetVoVsFromShapeFactor(u, Constant1000)
            GetSolidTerminalVelocity = VoVs * Constant50
        Else
            GetSolidTerminalVelocity = Constant50
        End If

    End Function

    ''' <summary>
    ''' Returns a velocity multiplier by interpolating in log10 space over a table of 5 shape
    ''' factors, from 0.1 to 1.0, and 7 d* values, from 1 to 100. Example: ShapeFactorK = 0.35 and
    ''' dStar = 25.3 fall between rows 0.3 and 0.4 and between columns 20 and 40. That gives a d*
    ''' fraction of 0.339, row values 10^-0.217 and 10^-0.133, a shape fraction of 0.536, and a
    ''' result of 10^-0.172 ≈ 0.673.
    ''' </summary>
    Private Function GetVoVsFromShapeFactor(ByRef ShapeFactorK As Single, ByRef dStar As Single) As Single
        Dim ShapeFactor(5) As Single
        Dim dStarIndex(7) As Single
        Dim Vs(5, 7) As Single  'This array is dimensioned Vs(max shape factor index, max dStar index).
        Dim DsIndex1 As Integer
        Dim DsIndex2 As Integer
        Dim SfIndex1 As Integer
        Dim SfIndex2 As Integer
        Dim ArtTemp1 As Single
        Dim ArtTemp2 As Single
        Dim FD As Single
        Dim VoVs1 As Single
        Dim VoVs2 As Single
        Dim VoVsFinal As Single

        If GlobalDeclarations.EXE_Mode Then
            On Error Resume Next
        End If
        'Particle shape index factor (Flow Cones can be considered as cubes)

        'Shape factors across a 1D range; each factor represents a 2.5D (or 3D curve), such that the graph is example
        'Spheroidic = 1.0
        'Cuboidal = 4 - 5
        'Super-elliptic = 15
        'Platy = 35*2 - 40*2
        'Flaky = 500 -1000. Researchers are now working on such narrow ranges to project sedimentation behaviour and transport - 'needles' (and 'needle-boxes) are being tested.
        '(This explanation is extended in the "Derivation of the GSF terminal Velocity Equation.docx".)
        ShapeFactor(1) = 0.1
        ShapeFactor(2) = 0.2
        ShapeFactor(3) = 0.3
        ShapeFactor(4) = 0.4
        ShapeFactor(5) = 1.0

        'Dimensionless index for particle
        dStarIndex(1) = 1.0
        dStarIndex(2) = 3.0
        dStarIndex(3) = 5.0
        dStarIndex(4) = 10.0
        dStarIndex(5) = 20.0
        dStarIndex(6) = 40.0
        dStarIndex(7) = 100.0

        'Drag coefficients
        Vs(1, 1) = 0.26
        Vs(1, 2) = 0.28
        Vs(1, 3) = 0.31
        Vs(1, 4) = 0.36
        Vs(1, 5) = 0.35
        Vs(1, 6) = 0.3
        Vs(1, 7) = 0.25
        Vs(2, 1) = 0.41
        Vs(2, 2) = 0.43
        Vs(2, 3) = 0.45
        Vs(2, 4) = 0.5
        Vs(2, 5) = 0.48
        Vs(2, 6) = 0.44
        Vs(2, 7) = 0.4
        Vs(3, 1) = 0.57
        Vs(3, 2) = 0.58
        Vs(3, 3) = 0.6
        Vs(3, 4) = 0.64
        Vs(3, 5) = 0.62
        Vs(3, 6) = 0.58
        Vs(3, 7) = 0.56
        Vs(4, 1) = 0.72
        Vs(4, 2) = 0.72
        Vs(4, 3) = 0.73
        Vs(4, 4) = 0.77
        Vs(4, 5) = 0.75
        Vs(4, 6) = 0.71
        Vs(4, 7) = 0.68
        Vs(5, 1) = 1.0
        Vs(5, 2) = 1.0
        Vs(5, 3) = 1.0
        Vs(5, 4) = 1.0
        Vs(5, 5) = 1.0
        Vs(5, 6) = 1.0
        Vs(5, 7) = 1.0


        'Apply log-linear interpolation using shape factor
        SfIndex1 = 0
        ' Finds the first tabled shape factor above the input and uses it with the one before it.
        ' The search starts at entry 2, so any input below 0.2, including one below 0.1, brackets
        ' entries 1 and 2.
        For DsIndex1 = 2 To UBound(ShapeFactor) Step 1
            If ShapeFactorK < ShapeFactor(DsIndex1) Then
                SfIndex1 = DsIndex1 - 1
                SfIndex2 = DsIndex1
                Exit For
            End If
        Next DsIndex1

        ' No entry was above the input, so the top interval from 0.4 to 1.0 is used.
        If SfIndex1 = 0 Then
            SfIndex1 = UBound(ShapeFactor) - 1
            SfIndex2 = UBound(ShapeFactor)
        End If

        ' DsIndex1 was the shape-factor loop counter, so it is reset to 0 here. The following
        ' check relies on 0 to tell whether the d* search found a bracket.
        DsIndex1 = 0
        For DsIndex2 = 2 To UBound(dStarIndex) Step 1
            If dStar < dStarIndex(DsIndex2) Then
                DsIndex1 = DsIndex2 - 1
                DsIndex2 = DsIndex2
                Exit For
            End If
        Next DsIndex2

        ' A d* of 100 or more uses the last interval, 40 to 100. The fraction FD is not clamped,
        ' so values past 100 extrapolate along that interval's slope.
        If DsIndex1 = 0 Then
            DsIndex1 = UBound(dStarIndex) - 1
            DsIndex2 = UBound(dStarIndex)
        End If

        ArtTemp1 = log10(dStarIndex(DsIndex1))
        ArtTemp2 = log10(dStarIndex(DsIndex2))
        ' A d* of zero or less takes the lower column value instead of calling log10 on it.
        If dStar <= 0.0# Then
            FD = 0.0#
        Else
            FD = (log10(dStar) - ArtTemp1) / (ArtTemp2 - ArtTemp1)
        End If

        ' VoVs1 and VoVs2 are log10 values interpolated along d*, on the lower and upper
        ' shape-factor rows.
        ArtTemp1 = log10(Vs(SfIndex1, DsIndex1))
        ArtTemp2 = log10(Vs(SfIndex1, DsIndex2))
        VoVs1 = (ArtTemp2 - ArtTemp1) * FD + ArtTemp1

        ArtTemp1 = log10(Vs(SfIndex2, DsIndex1))
        ArtTemp2 = log10(Vs(SfIndex2, DsIndex2))
        VoVs2 = (ArtTemp2 - ArtTemp1) * FD + ArtTemp1

        ArtTemp1 = log10(ShapeFactor(SfIndex1))
        ArtTemp2 = log10(ShapeFactor(SfIndex2))
        ' Shape factors above 1.0 are clamped to the top row, whose entries are all 1.0, so the
        ' multiplier becomes 1. A shape factor of zero or less takes the lower row. Inputs between
        ' 0 and 0.1 extrapolate below the first row.
        If ShapeFactorK <= 0.0# Then
            FD = 0.0#
        ElseIf ShapeFactorK > 1.0# Then
            FD = 1.0#
        Else
            FD = (log10(ShapeFactorK) - ArtTemp1) / (ArtTemp2 - ArtTemp1)
        End If

        ' Interpolates between the two rows, which are still in log10 form, and converts back with
        ' 10^ so the result is a plain ratio.
        VoVsFinal = (VoVs2 - VoVs1) * FD + VoVs1

        GetVoVsFromShapeFactor = 10 ^ VoVsFinal


    End Function


    ''' <summary>
    ''' Replaces any held data set with a newly created instance filled by CopyMeFrom, instead of
    ''' keeping the caller's reference. It also keeps mvarNumRawDataSets at 1 to match.
    ''' </summary>
    Friend Sub CreateRawDataSet(ByRef LocalRawDataObj As RawDataSet)

        mvarRawDataSet = Nothing
        mvarRawDataSet = New RawDataSet
        mvarRawDataSet.CopyMeFrom(LocalRawDataObj)
        mvarNumRawDataSets = 1

    End Sub

    ''' <summary>
    ''' Drops the held data set and resets the count to 0. This is the counterpart of
    ''' CreateRawDataSet.
    ''' </summary>
    Friend Sub DestroyRawDataSet()

        mvarRawDataSet = Nothing
        mvarNumRawDataSets = 0

    End Sub

    ''' <summary>
    ''' Fields are written in this order: name, type, max and min temperature, units, mixture
    ''' number, fluid count, then name, alias, IR and fraction for each component. The data version
    ''' follows, and the solid info is appended last unless it is excluded. Commas inside names are
    ''' handled by RemoveFluidComma, and ParseCPFluidString reverses this with AddFluidComma.
    ''' </summary>
    Private Function BuildCPFluidString(ByRef ExcludeSolidData As Boolean) As String

        Dim i As Integer
        Dim TempString As New System.Text.StringBuilder
        Dim tempMixture As CodeBase.Fluid_Mod.CCPMixture

        If GlobalDeclarations.EXE_Mode Then
            On Error Resume Next
        End If

        ' The mixture fields use the separator that GetSepTypeCharacter returns, while the header
        ' fields and the version field use a literal comma.
        Dim SepType As String = GetSepTypeCharacter(GlobalDeclarations.sepTypeEnum.SepTypeComma)

        TempString.Append(RemoveFluidComma(Me.FluidName, "", True))
        TempString.Append("," & CDecimalWrite(ToSTR(Me.FluidType)))
        TempString.Append("," & CDecimalWrite(ToSTR(Me.MaxTemp)))
        TempString.Append("," & CDecimalWrite(ToSTR(Me.MinTemp)))
        TempString.Append("," & Me.TemperatureUnits)

        TempString.Append(SepType & CDecimalWrite(ToSTR(Me.CPMixtureNumber)))

        ' A pure fluid is written as a one-component mixture: count 1, its own name, alias and IR,
        ' and fraction 1. The layout therefore matches a real mixture's.
        If Me.CPNumFluidsInMixture = 0 Then

            TempString.Append(SepType & CDecimalWrite(ToSTR(1)))
            TempString.Append(SepType & RemoveFluidComma(Me.FluidName, "", True))
            TempString.Append(SepType & RemoveFluidComma(Me.FluidNameAlias, "", True))
            TempString.Append(SepType & CDecimalWrite(ToSTR(Me.CPFluid_IR)))
            TempString.Append(SepType & CDecimalWrite(ToSTR(1)))

        Else

            TempString.Append(SepType & CDecimalWrite(ToSTR(Me.CPNumFluidsInMixture)))

            ' Components are 1-based. Slot 0 of mvarCPMixture is never written.
            For i = 1 To Me.CPNumFluidsInMixture

                tempMixture = Me.mvarCPMixture(i)

                TempString.Append(SepType & RemoveFluidComma(tempMixture.Fluidname, "", True))
                TempString.Append(SepType & RemoveFluidComma(tempMixture.FluidNameAlias, "", True))
                TempString.Append(SepType & CDecimalWrite(ToSTR(tempMixture.Fluid_IR)))
                TempString.Append(SepType & CDecimalWrite(ToSTR(tempMixture.MixtureFraction)))

            Next i

        End If

        TempString.Append("," & CDecimalWrite(ToSTR(Me.CPDataVersion)))

        ' BuildSolidInfoString output is appended without a leading separator here.
        If Not ExcludeSolidData Then
            TempString.Append(Me.BuildSolidInfoString())
        End If

        BuildCPFluidString = TempString.ToString

    End Function

    ''' <summary>
    ''' Reads a record written by BuildCPFluidString. Fields are read in the same order, and IPos is
    ''' advanced past each one. On return, IPos points just past the last field read.
    ''' </summary>
    Private Sub ParseCPFluidString(ByRef DataString As String, ByRef IPos As Integer, Optional ByVal ExcludeSolidData As Boolean = False)

        Dim i As Integer
        Dim tempVal As Integer
        Dim tempString As String
        Dim tempCharLen As Integer
        Dim tempNumFluidsInMixture As Integer
        Dim tempMixtureFraction As Single
        Dim tempNumSolids As Integer

        If GlobalDeclarations.EXE_Mode Then
            On Error Resume Next
        End If

        ' Reading always starts from the first character, whatever value the caller passed in
        ' IPos.
        IPos = 1

        Dim DelimChar As Integer = 0
        Dim IgnoreChar As Integer = 0

        GetStringData(DataString, IPos, DelimChar, tempString, tempCharLen, True)
        Me.FluidName = AddFluidComma(tempString, True)
        GetIntegerData(DataString, IPos, DelimChar, Me.FluidType, tempCharLen)
        GetSingleData(DataString, IPos, DelimChar, Me.MaxTemp, tempCharLen)
        GetSingleData(DataString, IPos, DelimChar, Me.MinTemp, tempCharLen)
        ' TemperatureUnits is filled directly through the ByRef argument, without AddFluidComma
        ' being applied.
        GetStringData(DataString, IPos, IgnoreChar, Me.TemperatureUnits, tempCharLen, True)
        GetIntegerData(DataString, IPos, IgnoreChar, Me.CPMixtureNumber, tempCharLen)

        GetIntegerData(DataString, IPos, IgnoreChar, tempNumFluidsInMixture, tempCharLen)

        ' A count of 1 with mixture number 0 is treated as a pure fluid. Its first name field is
        ' discarded, because FluidName was already read from the header. A one-component record
        ' with a non-zero mixture number goes to the mixture branch instead.
        If tempNumFluidsInMixture = 1 And Me.CPMixtureNumber = 0 Then

            Me.mvarCPNumFluidsInMixture = 0

            GetStringData(DataString, IPos, IgnoreChar, tempString, tempCharLen, True)
            GetStringData(DataString, IPos, IgnoreChar, tempString, tempCharLen, True)
            Me.FluidNameAlias = AddFluidComma(tempString, True)
            GetIntegerData(DataString, IPos, IgnoreChar, Me.CPFluid_IR, tempCharLen)

            ' Consumes the fraction field written for a pure fluid, so that IPos moves past it.
            ' The value itself is not used.
            GetIntegerData(DataString, IPos, IgnoreChar, tempNumFluidsInMixture, tempCharLen)

        Else

            ' ReDim with the count as upper bound gives slots 0 to count, and the loop fills slots
            ' 1 to count with new instances. Any previous components are discarded.
            Me.mvarCPNumFluidsInMixture = tempNumFluidsInMixture
            ReDim Me.mvarCPMixture(Me.mvarCPNumFluidsInMixture)

            For i = 1 To Me.CPNumFluidsInMixture

                Me.mvarCPMixture(i) = New Fluid_Mod.CCPMixture

                With Me.mvarCPMixture(i)

                    GetStringData(DataString, IPos, IgnoreChar, tempString, tempCharLen, True)
                    .Fluidname = AddFluidComma(tempString, True)
                    GetStringData(DataString, IPos, IgnoreChar, tempString, tempCharLen, True)
                    .FluidNameAlias = AddFluidComma(tempString, True)
                    GetIntegerData(DataString, IPos, IgnoreChar, tempVal, tempCharLen)
                    .Fluid_IR = tempVal
                    GetSingleData(DataString, IPos, IgnoreChar, tempMixtureFraction, tempCharLen)
                    .MixtureFraction = tempMixtureFraction

                End With

            Next i

        End If

        ' The integer read here decides how many solids ParseSolidInfoString reads. A value below
        ' 1 skips solid parsing completely.
        GetIntegerData(DataString, IPos, IgnoreChar, tempNumSolids, tempCharLen)

        If tempNumSolids >= 1 Then

            ' When solid data is excluded, the incoming solids are still parsed so that IPos moves
            ' past them. The solid info saved beforehand is then parsed again to restore the
            ' earlier values.
            If ExcludeSolidData Then

                ' The current solid info is captured as text before the incoming solids overwrite
                ' it.
                tempString = BuildSolidInfoString()
                ParseSolidInfoString(tempNumSolids, DataString, IPos)

                ' The saved text is re-read from position 2, past its first character. The count
                ' passed in is the incoming tempNumSolids, not the count of the saved data.
                tempVal = 2

                ParseSolidInfoString(tempNumSolids, tempString, tempVal)

            Else

                ParseSolidInfoString(tempNumSolids, DataString, IPos)

            End If

        End If


    End Sub

End Class
