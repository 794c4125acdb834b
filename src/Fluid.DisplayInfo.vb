Imports System.ServiceModel.Description
Imports DevExpress.Utils.Drawing.Helpers
Imports DevExpress.XtraPrinting
Imports C1.Win.C1FlexGrid
Imports DevExpress.XtraDialogs.Native

Partial Class Fluid

    ''' <summary>
    ''' Members take the values 0 to 3 in declaration order, so inserting or reordering members
    ''' changes their numeric values.
    ''' </summary>
    Friend Enum conctypeEnum As System.Int32
        ''' <summary>
        ''' conctypeGramsPerLiter is 0, so it is the value of any conctypeEnum field or variable
        ''' that has not been assigned.
        ''' </summary>
        conctypeGramsPerLiter
        conctypeVolFraction
        conctypeMassFraction
        conctypeSolidsRatio
    End Enum

    ''' <summary>
    ''' Appends one text block per property to the ListBox and never clears it. Items already in the
    ''' box stay above the new ones, and a second call repeats the whole listing below the first. A
    ''' caller that wants a fresh view must clear the box first. Each property section picks its
    ''' text by matching the property's curve fit type, and a fit type with no matching branch gets
    ''' only its heading.
    ''' </summary>
    Friend Sub DisplayInfoInListBox(ByVal ListBox As System.Windows.Forms.ListBox)
        ' Every property heading line, such as "Rho (units) vs. " & XaxisHead, reads this value.
        ' It must therefore be set before the first property section is listed.
        Dim XaxisHead As String

        ' One counter serves every scan loop and every listing loop in the method. Each For
        ' statement resets it to 0, so no value carries over from one section to the next.
        Dim i As Int32

        Dim XaxisUnits As String

        ' FlexPropColumn takes the value InterpolatedColumn returns for the current property. That
        ' value, not ColumnNum itself, is the column passed to DataList.
        Dim FlexPropColumn As Int32, FlexSplineColumn As Int32, FlexAwkColumn As Int32
        Dim ColumnNum As Int32
        ' Holds the single string returned by DataList. That string is passed whole to
        ' AddStringArrayToListBox_NotAFT.
        Dim StringArray As String

        ' FluidType 1 lists the temperature limits, reference data and property curves. Any other
        ' value lists only the stored concentrations.
        If Me.FluidType = 1 Then

            ' The text from the third argument 1 is used as the variable symbol inside each
            ' printed formula. The text from argument 0, plus units, forms the "vs." axis heading.
            XaxisUnits = FluidIndVarText(Me.IndependentVariableType, True, 1)

            ' Type 0 gives a temperature axis and is the only type that lists MaxTemp and MinTemp.
            ' Types 1 and 2 give a percentage axis. For any other type XaxisHead stays Nothing,
            ' which & treats as an empty string, so headings end in "vs. ".
            Select Case Me.IndependentVariableType

                Case 0
                    XaxisHead = FluidIndVarText(0, True, 0) & " (" & Me.TemperatureUnits & ")"
                    ' Both limits are printed with the same TemperatureUnits text as the axis
                    ' heading. No unit conversion happens in this method.
                    ListBox.Items.Add("Max Temperature= " & ToSTR(Me.MaxTemp) & " (" & Me.TemperatureUnits & ")")
                    ListBox.Items.Add("Min Temperature= " & ToSTR(Me.MinTemp) & " (" & Me.TemperatureUnits & ")")

                Case 1, 2
                    ' The unit text is the fixed string "%", with no unit property behind it. For
                    ' example, type 1 gives the argument-0 text from FluidIndVarText followed by "
                    ' (%)".
                    XaxisHead = FluidIndVarText(Me.IndependentVariableType, True, 0) & " (%)"

                Case Else

            End Select

            ' Reference temperature and enthalpy are listed only for types 0 and 1. Type 2 goes
            ' straight to the property sections.
            Select Case Me.IndependentVariableType
                Case 0, 1
                    ' A RefTemp of -99999 or lower is read as "no reference stored". In that case
                    ' RefEnthalpy is not listed even if it holds a value.
                    If Me.RefTemp > -99999.0# Then
                        ' The comparison is strict, so a RefTemp of exactly -99999 also takes the
                        ' "no reference" branch. A RefTemp of -99998.5 passes the test and is
                        ' listed with its enthalpy.
                        ListBox.Items.Add("Ref. Temperature= " & ToSTR(Me.RefTemp) & " (" & Me.TemperatureUnits & ")")
                        ListBox.Items.Add("Ref. Enthalpy= " & ToSTR(Me.RefEnthalpy) & " (" & Me.RefEnthalpyUnits & ")")
                    Else
                        ListBox.Items.Add("No Reference Temperature/Enthalpy Information")
                    End If

                    ' A blank line separates the header block from the first property section.
                    ListBox.Items.Add(" ")

                ' Types other than 0 and 1 add neither the reference lines nor the blank line. For
                ' type 2, the rule line below is therefore the first item this method adds.
                Case Else
            End Select

            ' The density section is listed for every FluidType 1 fluid, even when
            ' IndependentVariableType is outside 0 to 2. In that case XaxisHead is Nothing.
            ListBox.Items.Add("================================")
            ListBox.Items.Add("Density:")
            ' Density has output branches only for fit types -7, -3 and 2. Any other value,
            ' including fit type 1, which FluidHasAwkData looks for, leaves just the "Density:"
            ' heading in the list.
            Select Case Me.DensityCurveFitType

                Case -7
                    ' Each Case block is its own scope in Visual Basic. That is why every branch
                    ' can declare its own InfoFound without a name clash.
                    Dim InfoFound As Boolean = False

                    ' A curve fit counts as defined only if at least one constant is non-zero.
                    ' When every constant is zero, or the constant count is 0 so the loop never
                    ' runs, "Not Defined" is listed instead of a formula.
                    For i = 0 To Me.NumDensityCurveFitConstants - 1
                        ' In a single-line If, every colon-separated statement after Then belongs
                        ' to the condition, so Exit For runs only when a constant is non-zero. For
                        ' example, with five constants {0, 0, 3.2, 0, 0} the scan stops at i = 2
                        ' with InfoFound True.
                        If Me.DensityConstant(i) <> 0.0# Then InfoFound = True : Exit For
                    Next

                    If InfoFound = False Then
                        ListBox.Items.Add("Not Defined")
                    Else
                        ListBox.Items.Add("Function")
                        ListBox.Items.Add("Rho " & "(" & Me.DensityUnits & ")" & " vs. " & XaxisHead)
                        ' Type -7 prints 10^(a + b/X + c*Log10(X) + d*X + e*X^2), where X is the
                        ' variable symbol. The five terms correspond to constants a to e.
                        ListBox.Items.Add("Rho(" & XaxisUnits & ") = 10^(a + b /" & XaxisUnits & " + c * Log10(" & XaxisUnits & ") + d" & XaxisUnits & " + e" & XaxisUnits & "^2)")

                        ' The listing loop prints every constant up to the count, zeros included.
                        ' With constants {1.2, 0, 0, 0, 0}, all five lines a to e are listed,
                        ' although only a is non-zero.
                        For i = 0 To Me.NumDensityCurveFitConstants - 1
                            ' Constants are labelled by position: 97 + i is the character code of
                            ' a lowercase letter, so i = 0 gives "a" and i = 4 gives "e". The
                            ' labels match the formula terms left to right. A sixth constant would
                            ' be labelled "f", which the printed formula does not name.
                            ListBox.Items.Add(Convert.ToChar(97 + i) & "= " & vbTab & ToSTR(Me.DensityConstant(i)))
                        Next
                    End If

                ' This branch prints "Not defined" with a lower-case d, while the -7 branch prints
                ' "Not Defined". Any code that compares list text must match the spelling of the
                ' branch concerned.
                Case -3

                    Dim InfoFound As Boolean = False

                    For i = 0 To Me.NumDensityCurveFitConstants - 1
                        If Me.DensityConstant(i) <> 0.0# Then InfoFound = True : Exit For
                    Next

                    If InfoFound = False Then
                        ListBox.Items.Add("Not defined")
                    Else
                        ListBox.Items.Add("Polynomial")
                        ListBox.Items.Add("Rho " & "(" & Me.DensityUnits & ")" & " vs. " & XaxisHead)
                        ' Type -3 prints a fourth-order polynomial in X. Its five coefficients a
                        ' to e match constants 0 to 4.
                        ListBox.Items.Add("Rho(" & XaxisUnits & ") = a + b" & XaxisUnits & " + c" & XaxisUnits & "^2 + d" & XaxisUnits & "^3 + e" & XaxisUnits & "^4")

                        ' The printed formula always shows terms a to e, but only
                        ' NumDensityCurveFitConstants values are listed. With a count of 3, only
                        ' a, b and c appear under the five-term formula.
                        For i = 0 To Me.NumDensityCurveFitConstants - 1
                            ListBox.Items.Add(Convert.ToChar(97 + i) & "= " & vbTab & ToSTR(Me.DensityConstant(i)))
                        Next
                    End If

                Case 2

                    ' Only the point count of RawDataSet is checked here. The column chosen for
                    ' the property is not checked on its own, so a property can list empty or
                    ' unrelated Y values whenever any column holds points.
                    If Me.RawDataSet.NumDataPoints = 0 Then
                        ListBox.Items.Add("Not defined")
                    Else
                        ' ColumnNum is reused by every interpolated section. Each section assigns
                        ' its own index immediately before calling InterpolatedColumn, so no
                        ' earlier value leaks into a later section.
                        ColumnNum = 0
                        ' Each property passes a fixed index through InterpolatedColumn to pick
                        ' its data column: density 0, viscosity 1, specific heat 2, thermal
                        ' conductivity 3, vapor pressure 4, rigidity 6 and yield stress 7. All of
                        ' these read from the same RawDataSet, so one NumDataPoints check covers
                        ' every property.
                        FlexPropColumn = InterpolatedColumn(ColumnNum)
                        ListBox.Items.Add("X-Y Interpolated Data")
                        ListBox.Items.Add("Rho " & "(" & Me.DensityUnits & ")" & " vs. " & XaxisHead)
                        ' This header row is tab-separated so that it lines up with the rows
                        ' DataList returns, which are also tab-separated (sepTypeTab).
                        ListBox.Items.Add("Num" & vbTab & "X Data" & vbTab & "Y Data")
                        ' The column InterpolatedColumn returned is passed as DataList's first
                        ' argument, so the Y values listed depend entirely on that index mapping.
                        ' Only the tab separator among the other arguments is stated by the call
                        ' itself.
                        StringArray = Me.RawDataSet.DataList(FlexPropColumn, True, sepTypeEnum.sepTypeTab, True, False, False)
                        ' Passes this ListBox and the whole DataList string to
                        ' AddStringArrayToListBox_NotAFT. That call adds the data rows after the
                        ' "Num X Data Y Data" header row.
                        AddStringArrayToListBox_NotAFT(ListBox, StringArray, True, False)
                    End If

                Case Else

            End Select

            ' Each property section starts with a blank line and a rule line. Its heading is
            ' listed before the fit type is examined.
            ListBox.Items.Add(" ")
            ListBox.Items.Add("================================")
            ListBox.Items.Add("Dynamic Viscosity:")
            ' Viscosity produces output only for fit types -3, -6, -7 and 2. Cases -5 and -4 are
            ' present but empty, and any other type lists just the heading.
            Select Case Me.ViscosityCurveFitType

                Case -3

                    Dim InfoFound As Boolean = False

                    ' Uses the same non-zero scan as density, but over the viscosity count and
                    ' array. An all-zero array of any length gives "Not defined".
                    For i = 0 To Me.NumViscosityCurveFitConstants - 1
                        If Me.ViscosityConstant(i) <> 0.0# Then InfoFound = True : Exit For
                    Next

                    If InfoFound = False Then
                        ListBox.Items.Add("Not defined")
                    Else
                        ListBox.Items.Add("Polynomial")
                        ListBox.Items.Add("Mu " & "(" & Me.ViscosityUnits & ")" & " vs. " & XaxisHead)
                        ListBox.Items.Add("Mu(" & XaxisUnits & ") = a + b" & XaxisUnits & " + c" & XaxisUnits & "^2 + d" & XaxisUnits & "^3 + e" & XaxisUnits & "^4")

                        For i = 0 To Me.NumViscosityCurveFitConstants - 1
                            ListBox.Items.Add(Convert.ToChar(97 + i) & "= " & vbTab & ToSTR(Me.ViscosityConstant(i)))
                        Next
                    End If

                Case -6

                    Dim InfoFound As Boolean = False

                    For i = 0 To Me.NumViscosityCurveFitConstants - 1
                        If Me.ViscosityConstant(i) <> 0.0# Then InfoFound = True : Exit For
                    Next

                    If InfoFound = False Then
                        ListBox.Items.Add("Not defined")
                    Else
                        ListBox.Items.Add("Function")
                        ListBox.Items.Add("Mu " & "(" & Me.ViscosityUnits & ")" & " vs. " & XaxisHead)
                        ' Viscosity type -6 uses a plain c*X term where type -7 uses c*Log10(X),
                        ' and it has no e term, so only constants a to d appear in its formula.
                        ListBox.Items.Add("Mu(" & XaxisUnits & ") = 10^(a + b /" & XaxisUnits & " + c *" & XaxisUnits & " + d" & XaxisUnits & "^2)")

                        ' The -6 formula names only a to d, but the loop prints as many constants
                        ' as NumViscosityCurveFitConstants holds. With a count of 5, a fifth line
                        ' labelled "e" is listed even though the formula does not use it.
                        For i = 0 To Me.NumViscosityCurveFitConstants - 1
                            ListBox.Items.Add(Convert.ToChar(97 + i) & "= " & vbTab & ToSTR(Me.ViscosityConstant(i)))
                        Next
                    End If

                ' This case has no statements, and Visual Basic's Select Case never falls through
                ' to the next case. A viscosity fit of -5 therefore shows only the "Dynamic
                ' Viscosity:" heading and does not reach the -7 branch below.
                Case -5

                Case -7

                    Dim InfoFound As Boolean = False

                    For i = 0 To Me.NumViscosityCurveFitConstants - 1
                        If Me.ViscosityConstant(i) <> 0.0# Then InfoFound = True : Exit For
                    Next

                    If InfoFound = False Then
                        ListBox.Items.Add("Not Defined")
                    Else
                        ListBox.Items.Add("Function")
                        ListBox.Items.Add("Mu " & "(" & Me.ViscosityUnits & ")" & " vs. " & XaxisHead)
                        ListBox.Items.Add("Mu(" & XaxisUnits & ") = 10^(a + b /" & XaxisUnits & " + c * Log10(" & XaxisUnits & ") + d" & XaxisUnits & " + e" & XaxisUnits & "^2)")

                        For i = 0 To Me.NumViscosityCurveFitConstants - 1
                            ListBox.Items.Add(Convert.ToChar(97 + i) & "= " & vbTab & ToSTR(Me.ViscosityConstant(i)))
                        Next
                    End If

                ' Like -5 above, -4 is an empty case. It gives the same result as Case Else: the
                ' heading with nothing under it.
                Case -4


                ' Viscosity uses column index 1 and the same RawDataSet point count as density. If
                ' density data exists, this branch lists data even when viscosity has none of its
                ' own.
                Case 2

                    If Me.RawDataSet.NumDataPoints = 0 Then
                        ListBox.Items.Add("Not defined")
                    Else
                        ColumnNum = 1
                        FlexPropColumn = InterpolatedColumn(ColumnNum)
                        ListBox.Items.Add("X-Y Interpolated Data")
                        ListBox.Items.Add("Mu " & "(" & Me.ViscosityUnits & ")" & " vs. " & XaxisHead)
                        ListBox.Items.Add("Num" & vbTab & "X Data" & vbTab & "Y Data")
                        StringArray = Me.RawDataSet.DataList(FlexPropColumn, True, sepTypeEnum.sepTypeTab, True, False, False)
                        AddStringArrayToListBox_NotAFT(ListBox, StringArray, True, False)
                    End If

                Case Else

            End Select

            ' Types 0 and 1 list specific heat, thermal conductivity and vapor pressure. Type 2
            ' lists rigidity coefficient, yield stress and then vapor pressure. Any other type
            ' stops after viscosity.
            Select Case Me.IndependentVariableType

                ' Specific heat, thermal conductivity and vapor pressure each start with the same
                ' blank-line and rule-line pair as viscosity. This keeps the sections evenly
                ' spaced in the list.
                Case 0, 1
                    ListBox.Items.Add(" ")
                    ListBox.Items.Add("================================")
                    ListBox.Items.Add("Specific Heat:")

                    ' Specific heat has output branches for -3, -7 and 2 only. Unlike viscosity,
                    ' it has no -6 form.
                    Select Case Me.SpecificHeatCurveFitType

                        Case -3

                            Dim InfoFound As Boolean = False

                            For i = 0 To Me.NumSpecificHeatCurveFitConstants - 1
                                If Me.SpecificHeatConstant(i) <> 0.0# Then InfoFound = True : Exit For
                            Next

                            If InfoFound = False Then
                                ListBox.Items.Add("Not defined")
                            Else
                                ListBox.Items.Add("Polynomial")
                                ListBox.Items.Add("Cp " & "(" & Me.SpecificHeatUnits & ")" & " vs. " & XaxisHead)
                                ListBox.Items.Add("Cp(" & XaxisUnits & ") = a + b" & XaxisUnits & " + c" & XaxisUnits & "^2 + d" & XaxisUnits & "^3 + e" & XaxisUnits & "^4")

                                For i = 0 To Me.NumSpecificHeatCurveFitConstants - 1
                                    ListBox.Items.Add(Convert.ToChar(97 + i) & "= " & vbTab & ToSTR(Me.SpecificHeatConstant(i)))
                                Next
                            End If

                        Case -7

                            Dim InfoFound As Boolean = False

                            For i = 0 To Me.NumSpecificHeatCurveFitConstants - 1
                                If Me.SpecificHeatConstant(i) <> 0.0# Then InfoFound = True : Exit For
                            Next

                            If InfoFound = False Then
                                ListBox.Items.Add("Not Defined")
                            Else
                                ListBox.Items.Add("Function")
                                ListBox.Items.Add("Cp " & "(" & Me.SpecificHeatUnits & ")" & " vs. " & XaxisHead)
                                ListBox.Items.Add("Cp(" & XaxisUnits & ") = 10^(a + b /" & XaxisUnits & " + c * Log10(" & XaxisUnits & ") + d" & XaxisUnits & " + e" & XaxisUnits & "^2)")

                                For i = 0 To Me.NumSpecificHeatCurveFitConstants - 1
                                    ListBox.Items.Add(Convert.ToChar(97 + i) & "= " & vbTab & ToSTR(Me.SpecificHeatConstant(i)))
                                Next
                            End If

                        ' This branch passes index 2 to InterpolatedColumn. Changing the index
                        ' would list another property's column under the Cp heading.
                        Case 2

                            If Me.RawDataSet.NumDataPoints = 0 Then
                                ListBox.Items.Add("Not defined")
                            Else
                                ColumnNum = 2
                                FlexPropColumn = InterpolatedColumn(ColumnNum)
                                ListBox.Items.Add("X-Y Interpolated Data")
                                ListBox.Items.Add("Cp " & "(" & Me.SpecificHeatUnits & ")" & " vs. " & XaxisHead)
                                ListBox.Items.Add("Num" & vbTab & "X Data" & vbTab & "Y Data")
                                StringArray = Me.RawDataSet.DataList(FlexPropColumn, True, sepTypeEnum.sepTypeTab, True, False, False)
                                AddStringArrayToListBox_NotAFT(ListBox, StringArray, True, False)
                            End If

                        ' Fit type 1 and every other unlisted value end here, so the "Specific
                        ' Heat:" heading is listed with nothing under it.
                        Case Else
                    End Select

                    ListBox.Items.Add(" ")
                    ListBox.Items.Add("================================")
                    ListBox.Items.Add("Thermal Conductivity:")

                    ' Thermal conductivity follows the same three-branch pattern as specific heat,
                    ' reading its own count and constant array.
                    Select Case Me.ThermalConductivityCurveFitType

                        Case -3

                            Dim InfoFound As Boolean = False

                            For i = 0 To Me.NumThermalConductivityCurveFitConstants - 1
                                If Me.ThermalConductivityConstant(i) <> 0.0# Then InfoFound = True : Exit For
                            Next

                            If InfoFound = False Then
                                ListBox.Items.Add("Not defined")
                            Else
                                ListBox.Items.Add("Polynomial")
                                ListBox.Items.Add("kt " & "(" & Me.ThermalConductivityUnits & ")" & " vs. " & XaxisHead)
                                ListBox.Items.Add("kt(" & XaxisUnits & ") = a + b" & XaxisUnits & " + c" & XaxisUnits & "^2 + d" & XaxisUnits & "^3 + e" & XaxisUnits & "^4")

                                For i = 0 To Me.NumThermalConductivityCurveFitConstants - 1
                                    ListBox.Items.Add(Convert.ToChar(97 + i) & "= " & vbTab & ToSTR(Me.ThermalConductivityConstant(i)))
                                Next
                            End If

                        Case -7

                            Dim InfoFound As Boolean = False

                            For i = 0 To Me.NumThermalConductivityCurveFitConstants - 1
                                If Me.ThermalConductivityConstant(i) <> 0.0# Then InfoFound = True : Exit For
                            Next

                            If InfoFound = False Then
                                ListBox.Items.Add("Not Defined")
                            Else
                                ListBox.Items.Add("Function")
                                ListBox.Items.Add("kt " & "(" & Me.ThermalConductivityUnits & ")" & " vs. " & XaxisHead)
                                ListBox.Items.Add("kt(" & XaxisUnits & ") = 10^(a + b /" & XaxisUnits & " + c * Log10(" & XaxisUnits & ") + d" & XaxisUnits & " + e" & XaxisUnits & "^2)")

                                For i = 0 To Me.NumThermalConductivityCurveFitConstants - 1
                                    ListBox.Items.Add(Convert.ToChar(97 + i) & "= " & vbTab & ToSTR(Me.ThermalConductivityConstant(i)))
                                Next
                            End If

                        Case 2

                            If Me.RawDataSet.NumDataPoints = 0 Then
                                ListBox.Items.Add("Not defined")
                            Else
                                ColumnNum = 3
                                FlexPropColumn = InterpolatedColumn(ColumnNum)
                                ListBox.Items.Add("X-Y Interpolated Data")
                                ListBox.Items.Add("kt " & "(" & Me.ThermalConductivityUnits & ")" & " vs. " & XaxisHead)
                                ListBox.Items.Add("Num" & vbTab & "X Data" & vbTab & "Y Data")
                                ' Visual Basic names are not case-sensitive, so Datalist here
                                ' calls the same DataList member used by the other sections.
                                StringArray = Me.RawDataSet.Datalist(FlexPropColumn, True, sepTypeEnum.sepTypeTab, True, False, False)
                                AddStringArrayToListBox_NotAFT(ListBox, StringArray, True, False)
                            End If

                        Case Else
                    End Select

                    ListBox.Items.Add(" ")
                    ListBox.Items.Add("================================")
                    ListBox.Items.Add("Vapor Pressure:")

                    ' For types 0 and 1, vapor pressure lists output for 2, -3, -5 and -7. Cases
                    ' -6 and -4 are empty, and the order of the cases does not matter because only
                    ' the exact match runs.
                    Select Case Me.VaporPressureCurveFitType

                        Case 2

                            If Me.RawDataSet.NumDataPoints = 0 Then
                                ListBox.Items.Add("Not defined")
                            Else
                                ' Index 4 is shared with the vapor pressure section for type 2.
                                ' The two sections are never both listed in one call, because they
                                ' sit in different IndependentVariableType branches.
                                ColumnNum = 4
                                FlexPropColumn = InterpolatedColumn(ColumnNum)
                                ListBox.Items.Add("X-Y Interpolated Data")
                                ListBox.Items.Add("Pv " & "(" & Me.VaporPressureUnits & ")" & " vs. " & XaxisHead)
                                ListBox.Items.Add("Num" & vbTab & "X Data" & vbTab & "Y Data")
                                StringArray = Me.RawDataSet.Datalist(FlexPropColumn, True, sepTypeEnum.sepTypeTab, True, False, False)
                                AddStringArrayToListBox_NotAFT(ListBox, StringArray, True, False)
                            End If

                        Case -3

                            Dim InfoFound As Boolean = False

                            For i = 0 To Me.NumVaporPressureCurveFitConstants - 1
                                If Me.VaporPressureConstant(i) <> 0.0# Then InfoFound = True : Exit For
                            Next

                            If InfoFound = False Then
                                ListBox.Items.Add("Not defined")
                            Else
                                ListBox.Items.Add("Polynomial")
                                ListBox.Items.Add("Pv " & "(" & Me.VaporPressureUnits & ")" & " vs. " & XaxisHead)
                                ListBox.Items.Add("Pv(" & XaxisUnits & ") = a + b" & XaxisUnits & " + c" & XaxisUnits & "^2 + d" & XaxisUnits & "^3 + e" & XaxisUnits & "^4")

                                For i = 0 To Me.NumVaporPressureCurveFitConstants - 1
                                    ListBox.Items.Add(Convert.ToChar(97 + i) & "= " & vbTab & ToSTR(Me.VaporPressureConstant(i)))
                                Next
                            End If

                        ' An empty case with no fall-through. A vapor pressure fit of -6 lists
                        ' only the heading, not the -5 formula below.
                        Case -6

                        Case -5

                            Dim InfoFound As Boolean = False

                            For i = 0 To Me.NumVaporPressureCurveFitConstants - 1
                                If Me.VaporPressureConstant(i) <> 0.0# Then InfoFound = True : Exit For
                            Next

                            If InfoFound = False Then
                                ListBox.Items.Add("No Vapor Pressure Data Defined")
                            Else
                                ListBox.Items.Add("Function")
                                ListBox.Items.Add("Pv " & "(" & Me.VaporPressureUnits & ")" & " vs. " & XaxisHead)
                                ' Vapor pressure type -5 prints the Log10 form that GetVaporPressureValue
                                ' evaluates. Its empty case uses a longer message than the other
                                ' sections.
                                ListBox.Items.Add("Pv(" & XaxisUnits & ") = 10^(a + b /" & XaxisUnits & " + c * Log10(" & XaxisUnits & ") + d" & XaxisUnits & " + e" & XaxisUnits & "^2)")

                                For i = 0 To Me.NumVaporPressureCurveFitConstants - 1
                                    ListBox.Items.Add(Convert.ToChar(97 + i) & "= " & vbTab & ToSTR(Me.VaporPressureConstant(i)))
                                Next
                            End If

                        ' For an identical array, the -7 branch prints the same formula text as
                        ' -5. The two differ only in the empty-case message ("Not Defined" against
                        ' the longer -5 message).
                        Case -7

                            Dim InfoFound As Boolean = False

                            For i = 0 To Me.NumVaporPressureCurveFitConstants - 1
                                If Me.VaporPressureConstant(i) <> 0.0# Then InfoFound = True : Exit For
                            Next

                            If InfoFound = False Then
                                ListBox.Items.Add("Not Defined")
                            Else
                                ListBox.Items.Add("Function")
                                ListBox.Items.Add("Pv " & "(" & Me.VaporPressureUnits & ")" & " vs. " & XaxisHead)
                                ListBox.Items.Add("Pv(" & XaxisUnits & ") = 10^(a + b /" & XaxisUnits & " + c * Log10(" & XaxisUnits & ") + d" & XaxisUnits & " + e" & XaxisUnits & "^2)")

                                For i = 0 To Me.NumVaporPressureCurveFitConstants - 1
                                    ListBox.Items.Add(Convert.ToChar(97 + i) & "= " & vbTab & ToSTR(Me.VaporPressureConstant(i)))
                                Next
                            End If

                        ' Fit type -4 is handled exactly like Case Else: no lines follow the
                        ' heading.
                        Case -4

                        Case Else

                    End Select

                ' For type 2, specific heat and thermal conductivity are not listed at all.
                ' Rigidity coefficient and yield stress take their place before vapor pressure.
                Case 2

                    ListBox.Items.Add(" ")
                    ListBox.Items.Add("================================")
                    ListBox.Items.Add("Rigidity Coefficient:")
                    ' Rigidity coefficient lists output only for fit types -3 and 2, so a -7 fit
                    ' here shows just the heading.
                    Select Case Me.RigidityCoefCurveFitType

                        Case -3

                            Dim InfoFound As Boolean = False

                            For i = 0 To Me.NumRigidityCoefCurveFitConstants - 1
                                If Me.RigidityCoefConstant(i) <> 0.0# Then InfoFound = True : Exit For
                            Next

                            If InfoFound = False Then
                                ListBox.Items.Add("Not defined")
                            Else
                                ' Unlike the other polynomial branches, no "Polynomial" line is
                                ' added before the heading, so this section starts directly with
                                ' the "Rc (units) vs." line.
                                ListBox.Items.Add("Rc " & "(" & Me.RigidityCoefUnits & ")" & " vs. " & XaxisHead)
                                ListBox.Items.Add("Rc(" & XaxisUnits & ") = a + b" & XaxisUnits & " + c" & XaxisUnits & "^2 + d" & XaxisUnits & "^3 + e" & XaxisUnits & "^4")

                                For i = 0 To Me.NumRigidityCoefCurveFitConstants - 1
                                    ListBox.Items.Add(Convert.ToChar(97 + i) & "= " & vbTab & ToSTR(Me.RigidityCoefConstant(i)))
                                Next
                            End If

                        Case 2

                            If Me.RawDataSet.NumDataPoints = 0 Then
                                ListBox.Items.Add("Not defined")
                            Else
                                ' Index 6 is used for rigidity and 7 for yield stress. None of
                                ' these sections passes index 5 to InterpolatedColumn.
                                ColumnNum = 6
                                FlexPropColumn = InterpolatedColumn(ColumnNum)
                                ListBox.Items.Add("X-Y Interpolated Data")
                                ListBox.Items.Add("Rc " & "(" & Me.RigidityCoefUnits & ")" & " vs. " & XaxisHead)
                                ListBox.Items.Add("Num" & vbTab & "X Data" & vbTab & "Y Data")
                                StringArray = Me.RawDataSet.DataList(FlexPropColumn, True, sepTypeEnum.sepTypeTab, True, False, False)
                                AddStringArrayToListBox_NotAFT(ListBox, StringArray, True, False)
                            End If

                        Case Else
                    End Select

                    ListBox.Items.Add(" ")
                    ListBox.Items.Add("================================")
                    ListBox.Items.Add("Yield Stress:")
                    ' Yield stress mirrors rigidity coefficient: a -3 polynomial without a
                    ' "Polynomial" line, a type 2 interpolated list, and only the heading for
                    ' anything else.
                    Select Case Me.YieldStressCurveFitType

                        Case -3

                            Dim InfoFound As Boolean = False

                            For i = 0 To Me.NumYieldStressCurveFitConstants - 1
                                If Me.YieldStressConstant(i) <> 0.0# Then InfoFound = True : Exit For
                            Next

                            If InfoFound = False Then
                                ListBox.Items.Add("Not defined")
                            Else
                                ' With constants {0, 0, 5.0} and a count of 3, the scan finds c,
                                ' and this heading, the five-term formula and the lines a, b and c
                                ' are listed.
                                ListBox.Items.Add("YS " & "(" & Me.YieldStressUnits & ")" & " vs. " & XaxisHead)
                                ListBox.Items.Add("YS(" & XaxisUnits & ") = a + b" & XaxisUnits & " + c" & XaxisUnits & "^2 + d" & XaxisUnits & "^3 + e" & XaxisUnits & "^4")

                                For i = 0 To Me.NumYieldStressCurveFitConstants - 1
                                    ListBox.Items.Add(Convert.ToChar(97 + i) & "= " & vbTab & ToSTR(Me.YieldStressConstant(i)))
                                Next
                            End If

                        Case 2

                            If Me.RawDataSet.NumDataPoints = 0 Then
                                ListBox.Items.Add("Not defined")
                            Else
                                ColumnNum = 7
                                FlexPropColumn = InterpolatedColumn(ColumnNum)
                                ListBox.Items.Add("X-Y Interpolated Data")
                                ListBox.Items.Add("YS " & "(" & Me.YieldStressUnits & ")" & " vs. " & XaxisHead)
                                ListBox.Items.Add("Num" & vbTab & "X Data" & vbTab & "Y Data")
                                StringArray = Me.RawDataSet.DataList(FlexPropColumn, True, sepTypeEnum.sepTypeTab, True, False, False)
                                AddStringArrayToListBox_NotAFT(ListBox, StringArray, True, False)
                            End If

                        Case Else
                    End Select

                    ListBox.Items.Add(" ")
                    ListBox.Items.Add("================================")
                    ListBox.Items.Add("Vapor Pressure:")

                    ' For type 2 only fit types -7, -3 and 2 produce output after the heading.
                    Select Case Me.VaporPressureCurveFitType

                        ' Because -5 has no branch in this block, a vapor pressure fit of -5 lists
                        ' its formula for types 0 and 1 but only the heading for type 2.
                        Case -7

                            Dim InfoFound As Boolean = False

                            For i = 0 To Me.NumVaporPressureCurveFitConstants - 1
                                If Me.VaporPressureConstant(i) <> 0.0# Then InfoFound = True : Exit For
                            Next

                            If InfoFound = False Then
                                ListBox.Items.Add("Not Defined")
                            Else
                                ListBox.Items.Add("Function")
                                ListBox.Items.Add("Pv " & "(" & Me.VaporPressureUnits & ")" & " vs. " & XaxisHead)
                                ListBox.Items.Add("Pv(" & XaxisUnits & ") = 10^(a + b /" & XaxisUnits & " + c * Log10(" & XaxisUnits & ") + d" & XaxisUnits & " + e" & XaxisUnits & "^2)")

                                For i = 0 To Me.NumVaporPressureCurveFitConstants - 1
                                    ListBox.Items.Add(Convert.ToChar(97 + i) & "= " & vbTab & ToSTR(Me.VaporPressureConstant(i)))
                                Next
                            End If

                        Case -3

                            Dim InfoFound As Boolean = False

                            For i = 0 To Me.NumVaporPressureCurveFitConstants - 1
                                If Me.VaporPressureConstant(i) <> 0.0# Then InfoFound = True : Exit For
                            Next

                            If InfoFound = False Then
                                ListBox.Items.Add("Not defined")
                            Else
                                ListBox.Items.Add("Polynomial")
                                ListBox.Items.Add("Pv " & "(" & Me.VaporPressureUnits & ")" & " vs. " & XaxisHead)
                                ListBox.Items.Add("Pv(" & XaxisUnits & ") = a + b" & XaxisUnits & " + c" & XaxisUnits & "^2 + d" & XaxisUnits & "^3 + e" & XaxisUnits & "^4")

                                For i = 0 To Me.NumVaporPressureCurveFitConstants - 1
                                    ListBox.Items.Add(Convert.ToChar(97 + i) & "= " & vbTab & ToSTR(Me.VaporPressureConstant(i)))
                                Next
                            End If

                        Case 2

                            If Me.RawDataSet.NumDataPoints = 0 Then
                                ListBox.Items.Add("Not defined")
                            Else
                                ' This uses the same column index 4 as the vapor pressure section
                                ' for types 0 and 1, so both branches list the same data column.
                                ColumnNum = 4
                                FlexPropColumn = InterpolatedColumn(ColumnNum)
                                ListBox.Items.Add("X-Y Interpolated Data")
                                ListBox.Items.Add("Pv " & "(" & Me.VaporPressureUnits & ")" & " vs. " & XaxisHead)
                                ListBox.Items.Add("Num" & vbTab & "X Data" & vbTab & "Y Data")
                                StringArray = Me.RawDataSet.DataList(FlexPropColumn, True, sepTypeEnum.sepTypeTab, True, False, False)
                                AddStringArrayToListBox_NotAFT(ListBox, StringArray, True, False)
                            End If

                        Case Else
                    End Select

                Case Else
            End Select

        Else

            ' All six concentrations are labelled grams per liter, whatever concentration type the
            ' fluid might otherwise use.
            ListBox.Items.Add("TA = " & ToSTR(Me.BayerTA) & " grams / liter liquor")
            ' The six values are listed in a fixed order, with no heading or rule lines. A zero
            ' concentration is printed as its value, not as "Not defined".
            ListBox.Items.Add("TC = " & ToSTR(Me.BayerTC) & " grams / liter liquor")
            ListBox.Items.Add("A = " & ToSTR(Me.BayerA) & " grams / liter liquor")
            ListBox.Items.Add("Cl = " & ToSTR(Me.BayerCl) & " grams / liter liquor")
            ListBox.Items.Add("SO4 = " & ToSTR(Me.BayerSO4) & " grams / liter liquor")
            ListBox.Items.Add("TOC = " & ToSTR(Me.BayerTOC) & " grams / liter liquor")

        End If
    End Sub

    Private Function AllTextConstantsZero(ByRef PropertyTypeFlag As fluidPropertyTypeEnum, ByVal NFirst As Int32, ByVal NLast As Int32) As Boolean

    End Function

    ''' <summary>
    ''' Returns True when at least one of density, viscosity, vapor pressure, specific heat or
    ''' thermal conductivity uses fit type 1. Any FluidType other than 1 returns False before the
    ''' fit types are read. Rigidity coefficient and yield stress are not checked.
    ''' </summary>
    Friend Function FluidHasAwkData() As Boolean

        ' In Visual Basic, = binds tighter than Not, so each operand reads Not (FluidType = 1).
        ' For example, FluidType 2 gives True And True and returns False, while FluidType 1 gives
        ' False And False and carries on to the fit type checks.
        If Not Me.FluidType = 1 And Not Me.FluidType = 1 Then Return False
        ' Each check returns at its first match, so the order does not change the result. With a
        ' density fit of -3 and a viscosity fit of 1, the density test passes by and True is
        ' returned at the viscosity test.
        If Me.DensityCurveFitType = 1 Then Return True
        If Me.ViscosityCurveFitType = 1 Then Return True
        If Me.VaporPressureCurveFitType = 1 Then Return True
        If Me.SpecificHeatCurveFitType = 1 Then Return True
        If Me.ThermalConductivityCurveFitType = 1 Then Return True

        ' Reached only when none of the five fits equals 1. A rigidity or yield stress fit of 1
        ' still gives False here.
        Return False
    End Function

    ''' <summary>
    ''' Each of the five property fits that uses fit type 1 is reset to -3. Interpolated (2) and
    ''' function (-7) settings are left as they are. Only the fit type and the
    ''' equation text change: the constant arrays keep their values. After this call a property
    ''' shows as a polynomial if any leftover constant is non-zero, and "Not defined" otherwise.
    ''' Rigidity coefficient and yield stress fits are not touched.
    ''' </summary>
    Friend Sub DeleteAwkData()

        ' Each line uses the single-line If form, so the fit type and the equation text change
        ' together, and only when the fit type is 1. No FluidType check is made, unlike
        ' FluidHasAwkData. Once all five lines have run, FluidHasAwkData returns False for the
        ' fluid, and DisplayInfoInListBox shows each reset property through its -3 branch. That
        ' branch reads only the constants, not the cleared equation text.
        If Me.DensityCurveFitType = 1 Then Me.DensityCurveFitType = -3 : Me.DensityEquation = ""
        If Me.ViscosityCurveFitType = 1 Then Me.ViscosityCurveFitType = -3 : Me.ViscosityEquation = ""
        If Me.VaporPressureCurveFitType = 1 Then Me.VaporPressureCurveFitType = -3 : Me.VaporPressureEquation = ""
        If Me.SpecificHeatCurveFitType = 1 Then Me.SpecificHeatCurveFitType = -3 : Me.SpecificHeatEquation = ""
        If Me.ThermalConductivityCurveFitType = 1 Then Me.ThermalConductivityCurveFitType = -3 : Me.ThermalConductivityEquation = ""
    End Sub

End Class
