' Builds the fluid-properties section of a text report by appending lines to a list box, reading
' only the shared SystemData object and its project fluids. It runs in a fixed order: first the
' property-model heading, then one block per project fluid, then system-wide density, viscosity,
' vapor pressure and Bayer-liquor thermal values, then the viscosity model and any laminar or
' non-Newtonian correction settings. A prefix chosen in the first step is reused by most later
' value lines. Option Compare Text makes every string comparison here, such as alias against name,
' case-insensitive.
Option Compare Text

Partial Module Output_Mod
    ''' <summary>
    ''' Appends lines to List1 and never clears it, so the caller decides whether earlier report
    ''' lines stay. The routine's one side effect on the model is in the steam/water branch, which
    ''' may store computed temperature limits into a project fluid. An empty steam/water fluid name
    ''' ends the routine early, skipping all lines that would follow.
    ''' </summary>
    Friend Sub GeneralFluidInfo_FathomImpulse(ByRef List1 As ListBox)
        ' Prefix put in front of most value lines; "Default " marks values that are defaults
        ' rather than fixed inputs under the chosen model.
        Dim prestr As String
        ' System temperature converted to "deg. C", used only for the single Bayer liquor fluid's
        ' specific heat and conductivity.
        Dim tref As Single
        Dim tempstr As String
        ' Bit position counter for the two correction-flag loops at the end.
        Dim nn As Integer
        Dim numprojfluids As Integer
        ' Reused for two counts: the component index in mixture loops and, later, the number of
        ' selected correction items that decides whether a comma is needed.
        Dim NumFluids As Integer
        Dim i As Integer
        Dim phrase As String
        ' Converted system pressure that is passed to the steam temperature-limit calculation.
        Dim tempgage As Double
        ' Filled by the steam limit calculation and then read as the maximum and minimum
        ' temperatures, in that order.
        Dim buf1 As Single, buf2 As Single
        ' Leading blank line separates this section from whatever the caller has already added.
        List1.Items.Add(" ")
        With SystemData
            ' Sets prestr and prints the model heading. If no case matches, prestr stays Nothing,
            ' which the & operator joins as an empty string, so later lines just get no prefix.
            Select Case .VariableProperties
                Case VariablePropertiesTypeEnum.vpConstant
                    ' Constant properties are taken as given, so no "Default " prefix.
                    prestr = ""
                    List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Constant Fluid Property Model", "", "", "", "", "", ""))
                Case VariablePropertiesTypeEnum.vpFluidLibrary
                    ' With constant density the density value is fixed, so values are not marked
                    ' as defaults even though the library supplies properties.
                    If .ConstantDensity = True Then
                        prestr = ""
                        List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Variable Fluid Property Model", "", "", "", "", "", "") & " (" & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "with Constant Density", "", "", "", "", "", "") & ")")
                    Else
                        ' Under a variable-property model without constant density, the
                        ' temperature, pressure, density and similar lines below show assumed
                        ' starting values, so each gets this prefix.
                        prestr = "Default " 'String to indicate the following line is assumed
                        List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Variable Fluid Property Model", "", "", "", "", "", ""))
                    End If
                Case VariablePropertiesTypeEnum.vpFluidLibraryWithEnergy
                    If .ConstantDensity = True Then
                        prestr = ""
                        List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Heat Transfer with Energy Balance", "", "", "", "", "", "") & " (" & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "with Constant Density", "", "", "", "", "", "") & ")")
                    Else
                        prestr = "Default " 'String to indicate the following line is assumed
                        List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Heat Transfer with Energy Balance", "", "", "", "", "", ""))
                    End If
                ' The multiple-fluid mode never uses the prefix, whatever ConstantDensity holds.
                Case VariablePropertiesTypeEnum.vpFluidLibraryWithEnergyAndMultipleFluids
                    prestr = ""
                    List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Heat Transfer with Energy Balance and Multiple Fluids", "", "", "", "", "", ""))
            End Select
        End With
        ' The fluid count is read once, so the loop bounds are fixed. With zero fluids the loop is
        ' skipped and only the system-wide lines further down are written. Fluids are indexed from
        ' 1.
        numprojfluids = SystemData.NumberOfProjectFluids
        For i = 1 To numprojfluids
            With SystemData.ProjectFluid(i)
                ' A number suffix is added only when there is more than one fluid. For example,
                ' with three fluids the second prints as "Fluid 2: ..."; with one it prints as
                ' "Fluid: ...".
                If SystemData.NumberOfProjectFluids = 1 Then
                    phrase = ""
                Else
                    phrase = " " & ToSTR(i)
                End If
                ' Each fluid library has its own layout. Lines for system temperature, pressure
                ' and accuracy are written inside the i = 1 block of most branches, so they appear
                ' once, under the first fluid. The steam/water branch has no i = 1 check and
                ' writes them for each such fluid.
                Select Case .FluidType
                    Case FluidMethodEnum.fmUserDefined
                        List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Fluid Library", "", "", "", "", "", "") & ": " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "User Specified", "", "", "", "", "", ""))
                        ' User-specified fluids show only the alias, trimmed, and the list number
                        ' in phrase is not used for them.
                        List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Fluid", "", "", "", "", "", "") & "= " & .FluidNameAlias.Trim)
                    Case FluidMethodEnum.fmAFTStandard
                        List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Fluid Library", "", "", "", "", "", "") & ": AFT Standard")
                        ' The alias is shown with the library name in brackets only when it is
                        ' non-empty and differs from the name (case-insensitively). Otherwise only
                        ' the library name appears.
                        If .FluidNameAlias <> .FluidName And Not EmptyString(.FluidNameAlias) Then
                            List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Fluid", "", "", "", "", "", "") & phrase & ": " & .FluidNameAlias & " (" & .FluidName & ")")
                        Else
                            List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Fluid", "", "", "", "", "", "") & phrase & ": " & .FluidName)
                        End If
                        ' The fluid's own max and min data temperatures are listed only for the
                        ' temperature-states type, and in the fluid's own temperature units.
                        Select Case .IndependentVariableType
                            Case IndependentVariableMethodEnum.iTemperatureStates
                                List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Max Fluid Temperature Data", "", "", "", "", "", "") & "= " & ToSTR(.MaxTemp) & " " & GetCustomDisplayUnit(7, .TemperatureUnits))
                                List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Min Fluid Temperature Data", "", "", "", "", "", "") & "= " & ToSTR(.MinTemp) & " " & GetCustomDisplayUnit(7, .TemperatureUnits))
                        End Select
                        If i = 1 Then
                            ' This With shadows the outer With on the project fluid, so inside it
                            ' the fluid must be reached as SystemData.ProjectFluid(i) and
                            ' .Temperature means the system temperature.
                            With SystemData
                                If UnitsExist(.TemperatureUnits) Then
                                    ' Both listed types print the same temperature line. Other
                                    ' independent-variable types print no temperature line here at
                                    ' all, even when units exist.
                                    Select Case SystemData.ProjectFluid(i).IndependentVariableType
                                        Case IndependentVariableMethodEnum.iTemperatureStates
                                            List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Temperature", "", "", "", "", "", "") & "= " & ToSTR(.Temperature) & " " & GetCustomDisplayUnit(7, .TemperatureUnits))
                                        Case IndependentVariableMethodEnum.iTemperaturePHStates, IndependentVariableMethodEnum.idonTuseSystemData
                                            List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Temperature", "", "", "", "", "", "") & "= " & ToSTR(.Temperature) & " " & GetCustomDisplayUnit(7, .TemperatureUnits))
                                    End Select
                                Else
                                    ' With no temperature units, the label is written with an
                                    ' empty value, not "Unspecified" as used for density further
                                    ' down.
                                    List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Temperature", "", "", "", "", "", "") & "= ")
                                End If
                            End With
                        End If
                    Case FluidMethodEnum.fmChempakSingle
                        List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Fluid Library", "", "", "", "", "", "") & ": Chempak")
                        ' Same alias rule as the AFT branch except that the empty-alias check is
                        ' not made here.
                        If .FluidNameAlias <> .FluidName Then
                            List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Fluid", "", "", "", "", "", "") & phrase & ": " & .FluidNameAlias & " (" & .FluidName & ")")
                        Else
                            List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Fluid", "", "", "", "", "", "") & phrase & ": " & .FluidName)
                        End If
                        If i = 1 Then
                            With SystemData
                                If UnitsExist(.TemperatureUnits) Then
                                    List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Temperature", "", "", "", "", "", "") & "= " & ToSTR(.Temperature) & " " & GetCustomDisplayUnit(7, .TemperatureUnits))
                                Else
                                    List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Temperature", "", "", "", "", "", "") & "= ")
                                End If
                                ' Pressure uses the one-argument GetCustomDisplayUnit call, unlike
                                ' temperature, which also passes a number.
                                If UnitsExist(.PressureUnits) Then
                                    List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Pressure", "", "", "", "", "", "") & "= " & ToSTR(.Pressure) & " " & GetCustomDisplayUnit(.PressureUnits))
                                Else
                                    List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Pressure", "", "", "", "", "", "") & "= ")
                                End If
                                ' Only 2 and 1 are labeled; any other accuracy value prints no
                                ' accuracy line.
                                Select Case .InterpolationAccuracy
                                    Case 2  'Standard
                                        List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "State Property Accuracy", "", "", "", "", "", "") & "= " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Standard", "", "", "", "", "", ""))
                                    Case 1  'High
                                        List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "State Property Accuracy", "", "", "", "", "", "") & "= " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "High", "", "", "", "", "", ""))
                                End Select
                                ' Max and min data temperatures are gated on, and shown in, the
                                ' fluid's own temperature units rather than the system's.
                                If UnitsExist(SystemData.ProjectFluid(i).TemperatureUnits) Then
                                    List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Max Fluid Temperature Data", "", "", "", "", "", "") & "= " & ToSTR(.ProjectFluid(i).MaxTemp) & " " & GetCustomDisplayUnit(7, .ProjectFluid(i).TemperatureUnits))
                                    List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Min Fluid Temperature Data", "", "", "", "", "", "") & "= " & ToSTR(.ProjectFluid(i).MinTemp) & " " & GetCustomDisplayUnit(7, .ProjectFluid(i).TemperatureUnits))
                                End If
                            End With
                        End If
                    Case FluidMethodEnum.fmChempakMixture
                        ' Heading for a Chempak mixture; the fraction basis below is printed for
                        ' every fluid of this type, even one with no components.
                        List1.Items.Add("Fluid Library: Chempak Mixture")
                        Select Case SystemData.FractionUnitsType
                            Case FractionUnitEnum.fracunitMass
                                List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Fraction Basis for Mixture", "", "", "", "", "", "") & "= " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Mass", "", "", "", "", "", ""))
                            Case FractionUnitEnum.fracunitMole
                                List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Fraction Basis for Mixture", "", "", "", "", "", "") & "= " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Mole", "", "", "", "", "", ""))
                        End Select
                        ' A count of zero means the mixture is shown as a single named fluid;
                        ' otherwise the name gets " (mixture)" and each component follows on its
                        ' own indented line.
                        If .CPNumFluidsInMixture = 0 Then
                            If .FluidNameAlias <> .FluidName Then
                                List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Fluid", "", "", "", "", "", "") & phrase & ": " & .FluidNameAlias & " (" & .FluidName & ")")
                            Else
                                List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Fluid", "", "", "", "", "", "") & phrase & ": " & .FluidName)
                            End If
                        Else
                            List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Fluid", "", "", "", "", "", "") & phrase & ": " & .FluidName & " (mixture)")
                            For NumFluids = 1 To .CPNumFluidsInMixture
                                ' Inside this With, .FluidNameAlias and .Fluidname refer to the
                                ' component, not to the project fluid.
                                With .CPMixture(NumFluids)
                                    If .FluidNameAlias <> .Fluidname Then
                                        ' The stored fraction is multiplied by 100 for the
                                        ' percentage; a MixtureFraction of 0.25 passes 25 to ToSTR
                                        ' and appears as "(25%)". Components are numbered from 1
                                        ' in display order.
                                        List1.Items.Add("     " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Component", "", "", "", "", "", "") & " " & ToSTR(NumFluids) & ": " & .FluidNameAlias & " (" & .Fluidname & ") (" & ToSTR(100 * .MixtureFraction) & "%)")
                                    Else
                                        List1.Items.Add("     " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Component", "", "", "", "", "", "") & " " & ToSTR(NumFluids) & ": " & .Fluidname & " (" & ToSTR(100 * .MixtureFraction) & "%)")
                                    End If
                                End With
                            Next NumFluids
                        End If
                        ' First-fluid-only system block, same layout as in the single Chempak
                        ' branch.
                        If i = 1 Then
                            With SystemData
                                If UnitsExist(.TemperatureUnits) Then
                                    List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Temperature", "", "", "", "", "", "") & "= " & ToSTR(.Temperature) & " " & GetCustomDisplayUnit(7, .TemperatureUnits))
                                Else
                                    List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Temperature", "", "", "", "", "", "") & "= ")
                                End If
                                If UnitsExist(.PressureUnits) Then
                                    List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Pressure", "", "", "", "", "", "") & "= " & ToSTR(.Pressure) & " " & GetCustomDisplayUnit(.PressureUnits))
                                Else
                                    List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Pressure", "", "", "", "", "", "") & "= ")
                                End If
                                Select Case .InterpolationAccuracy
                                    Case 2  'Standard
                                        List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "State Property Accuracy", "", "", "", "", "", "") & "= " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Standard", "", "", "", "", "", ""))
                                    Case 1  'High
                                        List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "State Property Accuracy", "", "", "", "", "", "") & "= " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "High", "", "", "", "", "", ""))
                                End Select
                                If UnitsExist(SystemData.ProjectFluid(i).TemperatureUnits) Then
                                    List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Max Fluid Temperature Data", "", "", "", "", "", "") & "= " & ToSTR(SystemData.ProjectFluid(i).MaxTemp) & " " & GetCustomDisplayUnit(7, SystemData.ProjectFluid(i).TemperatureUnits))
                                    List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Min Fluid Temperature Data", "", "", "", "", "", "") & "= " & ToSTR(SystemData.ProjectFluid(i).MinTemp) & " " & GetCustomDisplayUnit(7, SystemData.ProjectFluid(i).TemperatureUnits))
                                End If
                            End With
                        End If
                    Case FluidMethodEnum.fmChempakSteamWater
                        ' Exit Sub leaves the whole routine, not just this case. Later fluids,
                        ' solids lines and all system-wide property, viscosity and correction
                        ' lines are then never written.
                        If EmptyString(.FluidName) Then Exit Sub
                        List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Fluid Library", "", "", "", "", "", "") & ": ASME Steam/Water Tables")
                        If .FluidNameAlias <> .FluidName Then
                            ' No phrase suffix is used here, so several steam/water fluids would
                            ' all print as "Fluid:".
                            List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Fluid", "", "", "", "", "", "") & ": " & .FluidNameAlias & " (" & .FluidName & ")")
                        Else
                            List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Fluid", "", "", "", "", "", "") & ": " & .FluidName)
                        End If
                        ' Not wrapped in an i = 1 check, so every steam/water fluid repeats the
                        ' system temperature and pressure lines.
                        With SystemData
                            If UnitsExist(.TemperatureUnits) Then
                                List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Temperature", "", "", "", "", "", "") & "= " & ToSTR(.Temperature) & " " & GetCustomDisplayUnit(7, .TemperatureUnits))
                            Else
                                List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Temperature", "", "", "", "", "", "") & "= ")
                            End If
                            If UnitsExist(.PressureUnits) Then
                                List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Pressure", "", "", "", "", "", "") & "= " & ToSTR(.Pressure) & " " & GetCustomDisplayUnit(.PressureUnits))
                            Else
                                List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Pressure", "", "", "", "", "", "") & "= ")
                            End If
                            ' Max and min are listed here in the system temperature units, unlike
                            ' the Chempak and NIST branches, which use the fluid's own units.
                            If UnitsExist(.TemperatureUnits) Then
                                ' A stored MaxTemp of 0 is treated as not yet computed. The limits
                                ' are worked out from the current phase and pressure, converted to
                                ' system temperature units, and written back into the fluid, so
                                ' later runs reuse them. A real limit of exactly 0 would be
                                ' recalculated each time.
                                If .ProjectFluid(i).MaxTemp = 0 Then
                                    ' The system pressure is converted with these arguments; the
                                    ' inline comment gives the result as gage pressure, which the
                                    ' limit calculation takes next.
                                    tempgage = ConvertPressure(.Pressure, .PressureUnits, "", -1) 'gage pressure
                                    ' buf1 and buf2 come back as the maximum and minimum limits,
                                    ' in the order they are assigned below.
                                    CalcSteamCalcTempLimits(.ChempakPhase, tempgage, buf1, buf2)
                                    .ProjectFluid(i).MaxTemp = ConvertTemperature(buf1, "", .TemperatureUnits)
                                    .ProjectFluid(i).MinTemp = ConvertTemperature(buf2, "", .TemperatureUnits)
                                End If
                                List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Max Fluid Temperature Data", "", "", "", "", "", "") & "= " & ToSTR(.ProjectFluid(i).MaxTemp) & " " & GetCustomDisplayUnit(7, .TemperatureUnits))
                                List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Min Fluid Temperature Data", "", "", "", "", "", "") & "= " & ToSTR(.ProjectFluid(i).MinTemp) & " " & GetCustomDisplayUnit(7, .TemperatureUnits))
                            End If
                        End With
                    Case FluidMethodEnum.fmBayerLiquor
                        List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Fluid Library", "", "", "", "", "", "") & ": Bayer Liquor")
                        ' Bayer liquor shows the library name only, with no alias form.
                        List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Fluid", "", "", "", "", "", "") & phrase & ": " & .FluidName)
                        If i = 1 Then
                            With SystemData
                                If UnitsExist(.TemperatureUnits) Then
                                    List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Temperature", "", "", "", "", "", "") & "= " & ToSTR(.Temperature) & " " & GetCustomDisplayUnit(7, .TemperatureUnits))
                                Else
                                    ' The Bayer branch writes temperature only; pressure and
                                    ' accuracy are not listed for it.
                                    List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Temperature", "", "", "", "", "", "") & "= ")
                                End If
                            End With
                        End If
                    ' The blank placeholder fluid type shares this branch, so it also prints under
                    ' the NIST REFPROP heading.
                    Case FluidMethodEnum.fmNIST, FluidMethodEnum.fmBLANKNISTFLUID
                        List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Fluid Library", "", "", "", "", "", "") & ": NIST REFPROP")
                        ' Unlike the Chempak mixture branch, the fraction basis is printed only
                        ' when the fluid actually has components.
                        If .CPNumFluidsInMixture > 0 Then
                            Select Case SystemData.FractionUnitsType
                                Case FractionUnitEnum.fracunitMass
                                    List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Fraction Basis for Mixture", "", "", "", "", "", "") & "= " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Mass", "", "", "", "", "", ""))
                                Case FractionUnitEnum.fracunitMole
                                    List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Fraction Basis for Mixture", "", "", "", "", "", "") & "= " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Mole", "", "", "", "", "", ""))
                            End Select
                        End If
                        If .CPNumFluidsInMixture = 0 Then
                            If .FluidNameAlias <> .FluidName Then
                                List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Fluid", "", "", "", "", "", "") & phrase & ": " & .FluidNameAlias & " (" & .FluidName & ")")
                            Else
                                List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Fluid", "", "", "", "", "", "") & phrase & ": " & .FluidName)
                            End If
                        Else
                            List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Fluid", "", "", "", "", "", "") & phrase & ": " & .FluidName & " (mixture)")
                            ' Component lines follow the same five-space indent and percent rule
                            ' as the Chempak mixture list.
                            For NumFluids = 1 To .CPNumFluidsInMixture
                                With .CPMixture(NumFluids)
                                    If .FluidNameAlias <> .Fluidname Then
                                        List1.Items.Add("     " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Component", "", "", "", "", "", "") & " " & ToSTR(NumFluids) & ": " & .FluidNameAlias & " (" & .Fluidname & ") (" & ToSTR(100 * .MixtureFraction) & "%)")
                                    Else
                                        List1.Items.Add("     " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Component", "", "", "", "", "", "") & " " & ToSTR(NumFluids) & ": " & .Fluidname & " (" & ToSTR(100 * .MixtureFraction) & "%)")
                                    End If
                                End With
                            Next NumFluids
                        End If
                        ' First-fluid-only block; NIST lists no accuracy line, and its max and min
                        ' data temperatures use the fluid's own units.
                        If i = 1 Then
                            With SystemData
                                If UnitsExist(.TemperatureUnits) Then
                                    List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Temperature", "", "", "", "", "", "") & "= " & ToSTR(.Temperature) & " " & GetCustomDisplayUnit(7, .TemperatureUnits))
                                Else
                                    List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Temperature", "", "", "", "", "", "") & "= ")
                                End If
                                If UnitsExist(.PressureUnits) Then
                                    List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Pressure", "", "", "", "", "", "") & "= " & ToSTR(.Pressure) & " " & GetCustomDisplayUnit(.PressureUnits))
                                Else
                                    List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Pressure", "", "", "", "", "", "") & "= ")
                                End If
                                If UnitsExist(SystemData.ProjectFluid(i).TemperatureUnits) Then
                                    List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Max Fluid Temperature Data", "", "", "", "", "", "") & "= " & ToSTR(SystemData.ProjectFluid(i).MaxTemp) & " " & GetCustomDisplayUnit(7, SystemData.ProjectFluid(i).TemperatureUnits))
                                    List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Min Fluid Temperature Data", "", "", "", "", "", "") & "= " & ToSTR(SystemData.ProjectFluid(i).MinTemp) & " " & GetCustomDisplayUnit(7, SystemData.ProjectFluid(i).TemperatureUnits))
                                End If
                            End With
                        End If
                End Select
                ' Solids lines are written for any library type after the library-specific lines,
                ' as long as at least one solid has been added.
                If .NumSolidsAdded > 0 Then
                    ' An empty solid name is reported as user specified instead of leaving the
                    ' value blank.
                    If .FluidSolid.SolidName = "" Then
                        List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Solid Name ", "", "", "", "", "", "") & "= " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "User Specified", "", "", "", "", "", ""))
                    Else
                        List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Solid Name ", "", "", "", "", "", "") & "= " & AddFluidComma(.FluidSolid.SolidName, True))
                    End If
                    ' Each concentration type adds a bracketed basis label after the value and
                    ' units. The solids-ratio case prints the value followed by the ratio label,
                    ' with no display units.
                    Select Case .SolidConcentrationType
                        Case Fluid.conctypeEnum.conctypeGramsPerLiter
                            List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Solid Concentration", "", "", "", "", "", "") & "= " & ToSTR(.SolidConcentration) & " " & GetCustomDisplayUnit(22, .SolidConcentrationUnits) & " (" & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Grams per Liter of Mixture", "", "", "", "", "", "") & ")")
                        Case Fluid.conctypeEnum.conctypeVolFraction
                            List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Solid Concentration", "", "", "", "", "", "") & "= " & ToSTR(.SolidConcentration) & " " & GetCustomDisplayUnit(22, .SolidConcentrationUnits) & " (" & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Volume Fraction", "", "", "", "", "", "") & ")")
                        Case Fluid.conctypeEnum.conctypeMassFraction
                            List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Solid Concentration", "", "", "", "", "", "") & "= " & ToSTR(.SolidConcentration) & " " & GetCustomDisplayUnit(22, .SolidConcentrationUnits) & " (" & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Mass Fraction", "", "", "", "", "", "") & ")")
                        Case Fluid.conctypeEnum.conctypeSolidsRatio
                            List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Solid Concentration", "", "", "", "", "", "") & "= " & ToSTR(.SolidConcentration) & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Solid Ratio", "", "", "", "", "", ""))
                    End Select
                    ' Any nonzero flag counts as an override, and only then is the replacement
                    ' viscosity with its units listed.
                    If .OverrideViscosity <> 0 Then
                        List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Viscosity Override", "", "", "", "", "", "") & "= " & ToSTR(.NewViscosity) & " " & GetCustomDisplayUnit(19, .NewViscosityUnits))
                    End If
                End If
                If SlurryMode() = slurrymodeEnum.slurrymodeSettling Then
                End If
            End With
        Next i
        ' Demo type 2 prints density with no prefix and without checking units, marked as fixed.
        ' Every other demo type checks units and falls back to "Unspecified".
        If Not (DemoType = 2) Then
            If UnitsExist(SystemData.DensityUnits) Then
                List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Density", "", "", "", "", "", "") & "= " & ToSTR(SystemData.Density) & " " & GetCustomDisplayUnit(8, SystemData.DensityUnits))
            Else
                List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Density", "", "", "", "", "", "") & "= " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Unspecified", "", "", "", "", "", ""))
            End If
        Else
            List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Density", "", "", "", "", "", "") & "= " & ToSTR(SystemData.Density) & " " & GetCustomDisplayUnit(8, SystemData.DensityUnits) & " (" & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Fixed for Demo Option 2", "", "", "", "", "", "") & ")")
        End If
        ' Viscosity and vapor pressure follow the same rule: the value with units when units
        ' exist, otherwise the localized "Unspecified".
        If UnitsExist(SystemData.ViscosityUnits) Then
            List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Viscosity", "", "", "", "", "", "") & "= " & ToSTR(SystemData.Viscosity) & " " & GetCustomDisplayUnit(19, SystemData.ViscosityUnits))
        Else
            List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Viscosity", "", "", "", "", "", "") & "= " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Unspecified", "", "", "", "", "", ""))
        End If
        If UnitsExist(SystemData.VaporPressureUnits) Then
            List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Vapor Pressure", "", "", "", "", "", "") & "= " & ToSTR(SystemData.VaporPressure) & " " & GetCustomDisplayUnit(SystemData.VaporPressureUnits))
        Else
            List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Vapor Pressure", "", "", "", "", "", "") & "= " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Unspecified", "", "", "", "", "", ""))
        End If
        ' Specific heat and thermal conductivity are listed only when the project has exactly one
        ' fluid and that fluid is Bayer liquor. The Nothing check guards the slot before FluidType
        ' is read.
        If SystemData.NumberOfProjectFluids = 1 Then
            If SystemData.ProjectFluid(1) IsNot Nothing Then
                If SystemData.ProjectFluid(1).FluidType = FluidMethodEnum.fmBayerLiquor Then
                    With SystemData
                        If UnitsExist(.TemperatureUnits) Then
                            ' System temperature is converted to "deg. C" before it is passed to
                            ' the fluid's property getters; each result is shown in that fluid's
                            ' own units.
                            tref = ConvertTemperature(.Temperature, .TemperatureUnits, "deg. C")
                            List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Specific Heat", "", "", "", "", "", "") & "= " & ToSTR(SystemData.ProjectFluid(1).GetSpecificHeatValue(tref, True)) & " " & GetCustomDisplayUnit(16, SystemData.ProjectFluid(1).SpecificHeatUnits))
                            List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Thermal Conductivity", "", "", "", "", "", "") & "= " & ToSTR(SystemData.ProjectFluid(1).GetThermalConductivityValue(tref, True)) & " " & GetCustomDisplayUnit(15, SystemData.ProjectFluid(1).ThermalConductivityUnits))
                        Else
                            ' Without system temperature units, no conversion is possible, so both
                            ' values are reported as unspecified.
                            List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Specific Heat", "", "", "", "", "", "") & "= " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Unspecified", "", "", "", "", "", ""))
                            List1.Items.Add(prestr & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Thermal Conductivity", "", "", "", "", "", "") & "= " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Unspecified", "", "", "", "", "", ""))
                        End If
                    End With
                End If
            End If
        End If
        ' Each viscosity method prints its label from GetViscText using its own index. The indices
        ' do not follow the enum order; for example, vmWaterAir uses 9 and vmSlurryDarbyChhabra
        ' uses 7. Methods not listed print nothing.
        With SystemData.ViscosityData
            Select Case .ViscosityMethod
                Case ViscosityMethodEnum.vmNone
                    List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Viscosity Model", "", "", "", "", "", "") & "= " & .GetViscText(0))
                Case ViscosityMethodEnum.vmDuffy
                    List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Viscosity Model", "", "", "", "", "", "") & "= " & .GetViscText(1))
                    ' The Duffy and Brazil hydrotransport models read the pulp type as an index
                    ' into their own stock-text tables, and the consistency comes from
                    ' ViscosityConstant(1).
                    List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Pulp Type", "", "", "", "", "", "") & "= " & .StockTextDuffy(.PulpType))
                    List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Pulp Consistency (% oven dried)", "", "", "", "", "", "") & "= " & ToSTR(.ViscosityConstant(1)))
                    ' A negative second constant means the safety factor is worked out
                    ' automatically from temperature; zero or more is printed as a number.
                    If .ViscosityConstant(2) < 0 Then 'revMar2011
                        List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Correction Safety Factor", "", "", "", "", "", "") & "= " & LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Automatic based on temperature", "", "", "", "", "", ""))
                    Else
                        List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Correction Safety Factor", "", "", "", "", "", "") & "= " & ToSTR(.ViscosityConstant(2)))
                    End If
                Case ViscosityMethodEnum.vmBrazilHydrotransport
                    List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Viscosity Model", "", "", "", "", "", "") & "= " & .GetViscText(2))
                    List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Pulp Type", "", "", "", "", "", "") & "= " & .StockTextBH(.PulpType))
                    List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Pulp Consistency (% oven dried)", "", "", "", "", "", "") & "= " & ToSTR(.ViscosityConstant(1)))
                Case ViscosityMethodEnum.vmPowerModel
                    List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Viscosity Model", "", "", "", "", "", "") & "= " & .GetViscText(3))
                    ' Power model: K is constant 1 with unit label 1, and n is constant 2, printed
                    ' with no units.
                    List1.Items.Add("K= " & ToSTR(.ViscosityConstant(1)) & " " & .ViscosityConstantUnits(1))
                    List1.Items.Add("n= " & ToSTR(.ViscosityConstant(2)))
                Case ViscosityMethodEnum.vmBinghamPlastic
                    List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Viscosity Model", "", "", "", "", "", "") & "= " & .GetViscText(4))
                    ' Bingham plastic: plastic viscosity is constant 1 with unit label 1, and
                    ' yield stress is constant 2 with unit label 2.
                    List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Plastic Viscosity (µp)", "", "", "", "", "", "") & "= " & ToSTR(.ViscosityConstant(1)) & " " & .ViscosityConstantUnits(1))
                    List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Yield Stress (τo)", "", "", "", "", "", "") & "= " & ToSTR(.ViscosityConstant(2)) & " " & .ViscosityConstantUnits(2))
                Case ViscosityMethodEnum.vmArbitraryFixed
                    List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Viscosity Model", "", "", "", "", "", "") & "= " & .GetViscText(5))
                Case ViscosityMethodEnum.vmWaterAir
                    List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Viscosity Model", "", "", "", "", "", "") & "= " & .GetViscText(9))
                Case ViscosityMethodEnum.vmSlurryDarbyChhabra
                    List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Viscosity Model", "", "", "", "", "", "") & "= " & .GetViscText(7))
                Case ViscosityMethodEnum.vmHerschelBulkley
                    List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Viscosity Model", "", "", "", "", "", "") & "= " & .GetViscText(8))
                    ' Herschel-Bulkley stores yield stress in constant 3 but shows it with unit
                    ' label 2, while K and n reuse constants 1 and 2 as in the power model.
                    List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Yield Stress (τo)", "", "", "", "", "", "") & "= " & ToSTR(.ViscosityConstant(3)) & " " & .ViscosityConstantUnits(2))
                    List1.Items.Add("K= " & ToSTR(.ViscosityConstant(1)) & " " & .ViscosityConstantUnits(1))
                    List1.Items.Add("n= " & ToSTR(.ViscosityConstant(2)))
            End Select
        End With
        ' The correction section is written only when correction is switched on. It gives the
        ' method line, then the loss categories, then the junction types that the correction
        ' applies to.
        If SystemData.KCorrectForNonnewtonianApplied Then
            Select Case SystemData.KCorrectForNonnewtonianMethod
                Case kcorrectTypeEnum.kcorrectATKF
                    tempstr = LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Laminar and non-Newtonian corection method", "", "", "", "", "", "") & ": "
                    ' The four ATKF texts come from two independent flags: the original or current
                    ' variant, and whether turbulent flow is included or only laminar flow.
                    If SystemData.ATKFMethod = ATKFMethodEnum.atkfOriginal Then
                        If SystemData.UseATKFInTurbulent Then
                            tempstr &= LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Original Adjusted Turbulent K Factor Method (ATKF) in both Laminar and Turbulent Regions", "", "", "", "", "", "")
                        Else
                            tempstr &= LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Original Adjusted Turbulent K Factor Method (ATKF) in the Laminar Region", "", "", "", "", "", "")
                        End If
                    Else
                        If SystemData.UseATKFInTurbulent Then
                            tempstr &= LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Adjusted Turbulent K Factor Method (ATKF) in both Laminar and Turbulent Regions", "", "", "", "", "", "")
                        Else
                            tempstr &= LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Adjusted Turbulent K Factor Method (ATKF) in the Laminar Region", "", "", "", "", "", "")
                        End If
                    End If
                Case kcorrectTypeEnum.kcorrectPipeFriction
                    tempstr = LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Laminar and non-Newtonian corection method", "", "", "", "", "", "") & ": "
                    tempstr &= LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Non-Newtonian to Newtonian Pipe Friction Ratio Multiplier", "", "", "", "", "", "")
            End Select
            ' If neither method matches, tempstr is still Nothing at this point, and VB string
            ' comparison treats Nothing as equal to "", so no method line is added.
            If tempstr <> "" Then List1.Items.Add(tempstr)
            tempstr = LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Apply laminar and non-Newtonian correction to", "", "", "", "", "", "") & ": "
            ' Counter reset so that the first selected item gets no leading comma.
            NumFluids = 0
            For nn = 1 To 4
                ' Positions 1 through 4 of the flag word each stand for one loss category, and any
                ' nonzero GetBit result counts as selected. For example, if positions 1 and 3 are
                ' set, the line reads "Pipe Fittings & Losses, Junction Special Losses".
                If GetBit(nn, SystemData.KCorrectForNonnewtonian) <> 0 Then
                    NumFluids += 1
                    If NumFluids > 1 Then tempstr &= ", "
                    Select Case nn
                        Case 1
                            tempstr &= LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Pipe Fittings & Losses", "", "", "", "", "", "")
                        Case 2
                            tempstr &= LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Junction K factors", "", "", "", "", "", "")
                        Case 3
                            tempstr &= LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Junction Special Losses", "", "", "", "", "", "")
                        Case 4
                            tempstr &= LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Junction Polynomials", "", "", "", "", "", "")
                    End Select
                End If
            Next nn
            ' With no category selected, the label is completed with the localized "None" so the
            ' line is never left ending in ": ".
            If NumFluids = 0 Then
                List1.Items.Add(tempstr & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "None", "", "", "", "", "", ""))
            Else
                List1.Items.Add(tempstr)
            End If
            tempstr = LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Corrections applied to the following junctions", "", "", "", "", "", "") & ": "
            NumFluids = 0
            ' Positions 1 through 29 of the junction mask map straight to JunctionTypeText
            ' indices. Only a GetBit result of exactly 1 counts here, and the names are joined
            ' with commas in position order.
            For nn = 1 To 29
                If GetBit(nn, SystemData.KCorrectForNonnewtonianJctsUsed) = 1 Then
                    NumFluids += 1
                    If NumFluids > 1 Then tempstr &= ", "
                    tempstr &= JunctionTypeText(nn)
                End If
            Next nn
            ' Same empty rule as for the categories: no selected junction gives "None".
            If NumFluids = 0 Then
                List1.Items.Add(tempstr & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "None", "", "", "", "", "", ""))
            Else
                List1.Items.Add(tempstr)
            End If
        End If
    End Sub

End Module
