' Evaluates the fluid's temperature-dependent properties at a caller-supplied temperature, given
' in the fluid's own temperature units: density, specific heat, thermal conductivity, vapor
' pressure and viscosity. Each getter follows the same path. Bayer fluids go to their dedicated
' CalcBayer routine. Other fluids use the curve-fit kind stored for that property: a polynomial in
' the raw temperature, interpolation in the shared raw data set, or a base-10 logarithmic
' correlation in kelvin. Except for vapor pressure, the result can then be adjusted for suspended
' solids through GetSolidEffect. The getters share the fluid's constant arrays, constant counts,
' raw data set and unit strings.
Imports System.Math
Partial Friend Class Fluid

    ''' <summary>
    ''' Returns density in DensityUnits. IncludeSolids defaults to True, so a caller wanting the
    ''' pure liquid value must pass False.
    ''' </summary>
    Friend Function GetDensityValue(ByRef Temperature As Single, Optional ByRef IncludeSolids As Boolean = True) As Single

        ' returns density of fluid in density units at specified temperature in temperature units

        Dim mvarDensityValue As Single
        ' In EXE_Mode a runtime error skips to the next statement instead of propagating, so a
        ' failed step leaves the value as it was. For example, if ConvertTemperature throws,
        ' TempDegK stays 0 and the AFT branch returns 0.
        If EXE_Mode Then On Error Resume Next

        With Me

            ' Bayer fluids bypass the curve-fit selection entirely, but the solids adjustment
            ' below still applies to them.
            If .FluidType = OtherFluidType.Bayer Then
                mvarDensityValue = CalcBayerDensity(Temperature)
            Else

                Dim TempDegK As Single
                Dim i As Integer

                ' A curve-fit type with no case here leaves the density at its initial 0.
                Select Case .DensityCurveFitType

                    Case CurveFitTypeEnum.Polynomial

                        mvarDensityValue = 0
                        ' Sums constant(i)·T^i over mvarNumDensityCurveFitConstants terms, with T
                        ' in the fluid's units rather than kelvin; i = 0 gives the intercept.
                        ' Example: constants 1000 and -0.5 at T = 20 give 1000 + (-0.5)(20) = 990.
                        ' A count of zero returns 0.
                        For i = 0 To .mvarNumDensityCurveFitConstants - 1
                            mvarDensityValue = mvarDensityValue + .mvarDensityConstant(i) * (Temperature ^ i)
                        Next

                    Case CurveFitTypeEnum.RawData

                        ' Column 0 of the shared raw data set is read for density. The other
                        ' getters read columns 1 to 4 of the same table.
                        mvarDensityValue = .mvarRawDataSet.GetInterpolatedValue(Temperature, .InterpolatedColumn(0), True, False, 0)

                    Case CurveFitTypeEnum.AFT

                        ' The AFT correlation works in kelvin, so the temperature is converted
                        ' unless the units string equals "deg. K" exactly.
                        If .TemperatureUnits <> "deg. K" Then TempDegK = ConvertTemperature(Temperature, .TemperatureUnits, "deg. K") Else TempDegK = Temperature

                        ' Guards both the division by TempDegK and Log10 of a non-positive number,
                        ' so temperatures at or below absolute zero yield 0.
                        If TempDegK > 0 Then
                            ' The constants fit the logarithm: log10(value) = C0 + C1/T +
                            ' C2·log10(T) + C3·T + C4·T², so five constants are read. Example: C0
                            ' = 3 with the rest 0 gives 10^3 = 1000 at any temperature.
                            mvarDensityValue = .mvarDensityConstant(0) + .mvarDensityConstant(1) / TempDegK + .mvarDensityConstant(2) * Log10(TempDegK) + .mvarDensityConstant(3) * TempDegK + .mvarDensityConstant(4) * TempDegK ^ 2
                            mvarDensityValue = 10 ^ mvarDensityValue
                        Else
                            mvarDensityValue = 0
                        End If

                End Select

            End If

            ' Solids are applied only when requested and when the solid mass fraction is positive.
            ' GetSolidEffect receives the liquid value with its units and the temperature, and its
            ' result replaces the liquid value.
            If IncludeSolids And .SolidMassFraction > 0 Then
                mvarDensityValue = GetSolidEffect(fluidPropertyTypeEnum.fluidPropertyDensity, mvarDensityValue, .DensityUnits, Temperature, .TemperatureUnits)
            End If

        End With

        Return mvarDensityValue

    End Function

    ''' <summary>
    ''' Same structure as GetDensityValue, but reads the specific heat constants, fit type and
    ''' raw-data column 2, and returns SpecificHeatUnits.
    ''' </summary>
    Friend Function GetSpecificHeatValue(ByRef Temperature As Single, Optional ByRef IncludeSolids As Boolean = True) As Single

        ' returns specific heat of fluid in specific heat units at specified temperature in temperature units

        Dim mvarSpecificHeatValue As Single
        If EXE_Mode Then On Error Resume Next

        With Me

            If .FluidType = OtherFluidType.Bayer Then
                mvarSpecificHeatValue = CalcBayerSpecificHeat(Temperature)
            Else

                Dim TempDegK As Single
                Dim i As Integer

                Select Case .SpecificHeatCurveFitType

                    Case CurveFitTypeEnum.Polynomial

                        mvarSpecificHeatValue = 0
                        For i = 0 To .mvarNumSpecificHeatCurveFitConstants - 1
                            mvarSpecificHeatValue = mvarSpecificHeatValue + .mvarSpecificHeatConstant(i) * (Temperature ^ i)
                        Next

                    Case CurveFitTypeEnum.RawData

                        mvarSpecificHeatValue = .mvarRawDataSet.GetInterpolatedValue(Temperature, .InterpolatedColumn(2), True, False, 0)

                    Case CurveFitTypeEnum.AFT

                        If .TemperatureUnits <> "deg. K" Then TempDegK = ConvertTemperature(Temperature, .TemperatureUnits, "deg. K") Else TempDegK = Temperature

                        If TempDegK > 0 Then
                            ' Same five-term log10 form as density, with the specific heat
                            ' constants and T in kelvin.
                            mvarSpecificHeatValue = .mvarSpecificHeatConstant(0) + .mvarSpecificHeatConstant(1) / TempDegK + .mvarSpecificHeatConstant(2) * Log10(TempDegK) + .mvarSpecificHeatConstant(3) * TempDegK + .mvarSpecificHeatConstant(4) * TempDegK ^ 2
                            mvarSpecificHeatValue = 10 ^ mvarSpecificHeatValue
                        Else
                            mvarSpecificHeatValue = 0
                        End If

                End Select

            End If

            ' As with density, the gate is the solid mass fraction.
            If IncludeSolids And .SolidMassFraction > 0 Then
                mvarSpecificHeatValue = GetSolidEffect(fluidPropertyTypeEnum.fluidPropertySpecificHeat, mvarSpecificHeatValue, .SpecificHeatUnits, Temperature, .TemperatureUnits)
            End If

        End With

        Return mvarSpecificHeatValue

    End Function
    ''' <summary>
    ''' Same structure again, using the thermal conductivity constants and raw-data column 3.
    ''' </summary>
    Friend Function GetThermalConductivityValue(ByRef Temperature As Single, Optional ByRef IncludeSolids As Boolean = True) As Single

        ' returns thermal conductivity of fluid in conductivity units at specified temperature in temperature units

        Dim mvarThermalConductivityValue As Single
        If EXE_Mode Then On Error Resume Next

        With Me

            If .FluidType = OtherFluidType.Bayer Then
                mvarThermalConductivityValue = CalcBayerThermalConductivity(Temperature)
            Else

                Dim TempDegK As Single
                Dim i As Integer

                Select Case .ThermalConductivityCurveFitType

                    Case CurveFitTypeEnum.Polynomial

                        mvarThermalConductivityValue = 0
                        For i = 0 To .mvarNumThermalConductivityCurveFitConstants - 1
                            mvarThermalConductivityValue = mvarThermalConductivityValue + .mvarThermalConductivityConstant(i) * (Temperature ^ i)
                        Next

                    Case CurveFitTypeEnum.RawData

                        mvarThermalConductivityValue = .mvarRawDataSet.GetInterpolatedValue(Temperature, .InterpolatedColumn(3), True, False, 0)

                    Case CurveFitTypeEnum.AFT

                        If .TemperatureUnits <> "deg. K" Then TempDegK = ConvertTemperature(Temperature, .TemperatureUnits, "deg. K") Else TempDegK = Temperature

                        If TempDegK > 0 Then
                            mvarThermalConductivityValue = .mvarThermalConductivityConstant(0) + .mvarThermalConductivityConstant(1) / TempDegK + .mvarThermalConductivityConstant(2) * Log10(TempDegK) + .mvarThermalConductivityConstant(3) * TempDegK + .mvarThermalConductivityConstant(4) * TempDegK ^ 2
                            mvarThermalConductivityValue = 10 ^ mvarThermalConductivityValue
                        Else
                            mvarThermalConductivityValue = 0
                        End If

                End Select

            End If

            ' Conductivity is gated on the solid volume fraction, not on the mass fraction used
            ' for density and specific heat.
            If IncludeSolids And .SolidVolFraction > 0 Then
                mvarThermalConductivityValue = GetSolidEffect(fluidPropertyTypeEnum.fluidPropertyConductivity, mvarThermalConductivityValue, .ThermalConductivityUnits, Temperature, .TemperatureUnits)
            End If

        End With

        Return mvarThermalConductivityValue

    End Function

    ''' <summary>
    ''' Returns vapor pressure in pressure units. There is no solids option, and the result is
    ''' assigned to the function name rather than returned with Return.
    ''' </summary>
    Friend Function GetVaporPressureValue(ByRef Temperature As Single) As Single

        'returns vapor pressure in pressure units at specified temperature in temperature units

        If EXE_Mode Then On Error Resume Next
        ' The value is accumulated as a Double and only narrowed to Single when assigned to the
        ' function result, so 10^x is evaluated in double precision first.
        Dim mvarVaporPressureValue As Double

        With Me

            If .FluidType = OtherFluidType.Bayer Then
                ' The Bayer result goes straight into the function result, skipping the assignment
                ' at the end of the Else branch.
                GetVaporPressureValue = CalcBayerVaporPressure(Temperature)
            Else

                Dim TempDegK As Single
                Dim i As Integer

                Select Case .VaporPressureCurveFitType

                    Case CurveFitTypeEnum.Polynomial

                        mvarVaporPressureValue = 0
                        For i = 0 To .mvarNumVaporPressureCurveFitConstants - 1
                            mvarVaporPressureValue = mvarVaporPressureValue + .mvarVaporPressureConstant(i) * (Temperature ^ i)
                        Next

                    Case CurveFitTypeEnum.RawData

                        ' Vapor pressure uses column 4 of the raw data set.
                        mvarVaporPressureValue = .mvarRawDataSet.GetInterpolatedValue(Temperature, .InterpolatedColumn(4), True, False, 0)

                    Case CurveFitTypeEnum.NIST

                        If .TemperatureUnits <> "deg. K" Then TempDegK = ConvertTemperature(Temperature, .TemperatureUnits, "deg. K") Else TempDegK = Temperature

                        If TempDegK > 0 Then
                            ' Multiplying the natural log by 0.434294 (about 1/ln 10) makes this
                            ' term C2·log10(T), so the first four NIST terms match the AFT form.
                            mvarVaporPressureValue = .mvarVaporPressureConstant(0) + .mvarVaporPressureConstant(1) / TempDegK + 0.434294 * .mvarVaporPressureConstant(2) * Log(TempDegK) + .mvarVaporPressureConstant(3) * TempDegK

                            ' The T² term is added only when the constant count is exactly five.
                            ' With four constants the fit ends at the linear term, and constant(4)
                            ' is never read.
                            If NumVaporPressureCurveFitConstants = 5 Then
                                mvarVaporPressureValue = mvarVaporPressureValue + .mvarVaporPressureConstant(4) * TempDegK ^ 2
                            End If

                            ' As in the AFT form, the fitted quantity is log10 of the pressure, so
                            ' it is exponentiated here.
                            mvarVaporPressureValue = 10 ^ mvarVaporPressureValue
                        Else
                            mvarVaporPressureValue = 0
                        End If

                    Case CurveFitTypeEnum.AFT

                        If .TemperatureUnits <> "deg. K" Then TempDegK = ConvertTemperature(Temperature, .TemperatureUnits, "deg. K") Else TempDegK = Temperature

                        If TempDegK > 0 Then
                            mvarVaporPressureValue = .mvarVaporPressureConstant(0) + .mvarVaporPressureConstant(1) / TempDegK + .mvarVaporPressureConstant(2) * Log10(TempDegK) + .mvarVaporPressureConstant(3) * TempDegK + .mvarVaporPressureConstant(4) * TempDegK ^ 2
                            mvarVaporPressureValue = 10 ^ mvarVaporPressureValue
                        Else
                            mvarVaporPressureValue = 0
                        End If

                    Case CurveFitTypeEnum.ASTM

                    Case CurveFitTypeEnum.NIST0

                End Select

                ' A fit type that computes nothing leaves the Double at its initial 0, which
                ' becomes the result.
                GetVaporPressureValue = mvarVaporPressureValue

            End If

        End With

    End Function

    ''' <summary>
    ''' Returns viscosity in ViscosityUnits. IncludeSolids is passed ByVal here, while the other
    ''' getters take it ByRef.
    ''' </summary>
    Friend Function GetViscosityValue(ByRef Temperature As Single, Optional IncludeSolids As Boolean = True) As Single

        'returns viscosity in viscosity units at specified temperature in temperature units

        If EXE_Mode Then On Error Resume Next
        Dim mvarViscosityValue As Single

        With Me

            If .FluidType = OtherFluidType.Bayer Then
                mvarViscosityValue = CalcBayerViscosity(Temperature)
            Else

                Dim TempDegK As Single
                Dim i As Integer

                Select Case .ViscosityCurveFitType

                    Case CurveFitTypeEnum.Polynomial

                        mvarViscosityValue = 0
                        For i = 0 To .mvarNumViscosityCurveFitConstants - 1
                            mvarViscosityValue = mvarViscosityValue + .mvarViscosityConstant(i) * (Temperature ^ i)
                        Next

                    Case CurveFitTypeEnum.RawData

                        ' Viscosity uses column 1 of the raw data set.
                        mvarViscosityValue = .mvarRawDataSet.GetInterpolatedValue(Temperature, .InterpolatedColumn(1), True, False, 0)

                    Case CurveFitTypeEnum.ASTM

                        If .TemperatureUnits <> "deg. K" Then TempDegK = ConvertTemperature(Temperature, .TemperatureUnits, "deg. K") Else TempDegK = Temperature

                        If TempDegK > 0 Then
                            ' The ASTM form has no log term: log10(value) = C0 + C1/T + C2·T +
                            ' C3·T², using four constants with T in kelvin. Example: C0 = 0, C1 =
                            ' 300, T = 300 K gives 10^1 = 10.
                            mvarViscosityValue = .mvarViscosityConstant(0) + .mvarViscosityConstant(1) / TempDegK + .mvarViscosityConstant(2) * TempDegK + .mvarViscosityConstant(3) * TempDegK ^ 2
                            mvarViscosityValue = 10 ^ mvarViscosityValue
                        Else
                            mvarViscosityValue = 0
                        End If

                    Case CurveFitTypeEnum.AFT

                        If .TemperatureUnits <> "deg. K" Then TempDegK = ConvertTemperature(Temperature, .TemperatureUnits, "deg. K") Else TempDegK = Temperature

                        If TempDegK > 0 Then
                            ' The AFT viscosity form is the same five-term log10 correlation as
                            ' the other properties.
                            mvarViscosityValue = .mvarViscosityConstant(0) + .mvarViscosityConstant(1) / TempDegK + .mvarViscosityConstant(2) * Log10(TempDegK) + .mvarViscosityConstant(3) * TempDegK + .mvarViscosityConstant(4) * TempDegK ^ 2
                            mvarViscosityValue = 10 ^ mvarViscosityValue
                        Else
                            mvarViscosityValue = 0
                        End If

                    Case CurveFitTypeEnum.NIST
                    Case CurveFitTypeEnum.NIST0


                End Select

            End If

            ' No solid-fraction test is made here, so GetSolidEffect is called for every viscosity
            ' value while IncludeSolids is True, including Bayer results and zero values from
            ' unhandled fit types.
            If IncludeSolids Then
                mvarViscosityValue = GetSolidEffect(fluidPropertyTypeEnum.fluidPropertyViscosity, mvarViscosityValue, .ViscosityUnits, Temperature, .TemperatureUnits)
            End If

        End With

        Return mvarViscosityValue

    End Function

End Class
