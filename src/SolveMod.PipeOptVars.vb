' Fills caller-supplied arrays with per-row optimization results for pipes. There is a numeric
' path for dimensions, areas and costs, and a text path for materials, sizes, names and step
' counts. Both routines pick a row range from Index, then call GetOptPipeIndexOrValueFromOutFile
' for each row. That call either names a pipe, whose PipeObj fields are read, or hands back a
' Value or id that is copied in directly. Rows that do not qualify receive a special flag or the
' not-applicable text instead of a number. Both read the shared globals OptimizationData, PipeObj,
' ParameterData and CostSettings and never change them.
Option Strict Off
Option Explicit On

Imports System.IO
Imports DevExpress.Utils.Drawing
Imports Northwoods.Go.Layout

Partial Module SolveMod

#Region "Get pipe output vars"
    ''' <summary>
    ''' Writes one numeric result per row into TempArray, chosen by OutType. It writes nothing when
    ''' OptimizationUse is OptimizationUseGSC, so the array keeps whatever the caller put there.
    ''' Units is ByRef: the cost cases can replace it with the preferred currency, and the caller
    ''' sees the new value.
    ''' </summary>
    Friend Sub GetPipeOptOutputVars(ByRef NumDataObjs As Integer,
                                    ByRef RowOptPipeIndex() As Integer,
                                    ByRef TempArray() As Double,
                                    ByRef OutType As Integer,
                                    ByRef Units As String,
                                    ByRef Index As Integer,
                                    Optional ByRef ConvertUnits As Boolean = True,
                                    Optional ByVal UseOutputFile As Boolean = False)
        'If UseOutputFile: if true then ignore Solution object and get value from sol output file

        If (OptimizationUse = OptimizationUseEnum.OptimizationUseGSC) Then Exit Sub

        Dim BeginIndex As Integer
        Dim EndIndex As Integer
        Dim i As Long
        Dim j As Integer
        Dim PipeNum As Integer
        ' Multiplier applied to each value read from a pipe or from the output; each case sets it
        ' from Units before or during its loop.
        Dim ConversionFactor As Single
        Dim Value As Double
        Dim ReturnValue As Double
        Dim id As String
        Dim UseOutputFileLocal As Boolean

        ' GetOptPipeIndexOrValueFromOutFile is always called with UseOutputFileLocal in the sixth
        ' argument position here.
        UseOutputFileLocal = UseOutputFile 'make local version so we can pass ByRef

        ' Range rules: Index 3 writes only TempArray(3); Index -1 covers 1 to
        ' MSOptPipeOutput.NumItems; 0 or any value below -1 covers 1 to NumDataObjs. TempArray
        ' must be dimensioned to at least EndIndex, or the loop fails with an index error.
        If Index > 0 Then
            'write output for index only
            BeginIndex = Index
            EndIndex = Index
        ElseIf Index = -1 Then 'we only want one time step
            BeginIndex = 1
            EndIndex = MSOptPipeOutput.NumItems
        Else 'write output for all time steps
            BeginIndex = 1
            EndIndex = NumDataObjs
        End If

        ' With conversion off the factor is 1, and every later assignment guarded by ConvertUnits
        ' = True is skipped, so values come out in the stored units.
        If ConvertUnits = False Then
            ConversionFactor = 1.0#
        End If

        ' The cases share one shape: each either reads a pipe field scaled by ConversionFactor or
        ' copies Value, and writes the GetSpecialOutputFlags(3, False) flag when the row does not
        ' qualify.
        Select Case OutType
            ' Solver inner diameter, shown only for discrete or dependent circular pipes once
            ' OptimizeLevel is at least 4.
            Case 4

                ' Computed once before the loop because every row is converted to the same target
                ' Units.
                If ConvertUnits = True Then ConversionFactor = Convert_From_Feet(Units)

                For i = BeginIndex To EndIndex
                    ' Below optimize level 4 no sizing data exists for this output, so every row
                    ' in range gets the flag without a lookup.
                    If OptimizationData.OptimizeLevel >= 4 Then
                        ' Resolves row i to PipeNum, or leaves PipeNum at zero or below and
                        ' supplies Value and id for a row that is not a pipe.
                        Call GetOptPipeIndexOrValueFromOutFile(Index, i, RowOptPipeIndex, OutType, 0, UseOutputFileLocal, False, PipeNum, Value, id)
                        If PipeNum > 0 Then
                            With PipeObj(PipeNum)
                                ' And evaluates both tests; a rectangular or general pipe, or one
                                ' that is neither discrete nor dependent, gets the flag rather
                                ' than a diameter.
                                If .IsPipeDiscreteOrDependent And .Geometry = GeometryEnum.circular Then
                                    TempArray(i) = ConversionFactor * PipeObj(PipeNum).IDFeet(diaChangeEnum.diaSolver)
                                Else
                                    TempArray(i) = GetSpecialOutputFlags(3, False)
                                End If
                            End With
                        Else
                            ' Values at or below the GetSpecialOutputFlags(0, True) threshold are
                            ' copied unscaled, so marker values survive conversion. For example,
                            ' with factor 12 a Value of 2 above the threshold becomes 24.
                            If Value > GetSpecialOutputFlags(0, True) Then
                                TempArray(i) = ConversionFactor * Value
                            Else
                                TempArray(i) = Value
                            End If
                        End If
                    Else
                        TempArray(i) = GetSpecialOutputFlags(3, False)
                    End If

                Next i

            ' Flow area. Unlike the other numeric cases, the loop is not gated by OptimizeLevel,
            ' so general-geometry pipes and non-pipe rows are filled at any level.
            Case 5
                For i = BeginIndex To EndIndex
                    Call GetOptPipeIndexOrValueFromOutFile(Index, i, RowOptPipeIndex, OutType, 0, UseOutputFileLocal, False, PipeNum, Value, id)
                    If PipeNum > 0 Then
                        With PipeObj(PipeNum)
                            ' General geometry stores its area in its own units, so the factor is
                            ' the ratio of the target to the stored unit. For example, if
                            ' Convert_From_Feet_Squared gives 2 for Units and 4 for the stored
                            ' units, a stored 10 becomes 5.
                            If .Geometry = GeometryEnum.general Then
                                If ConvertUnits = True Then ConversionFactor = Convert_From_Feet_Squared(Units) / Convert_From_Feet_Squared(PipeObj(PipeNum).NonCylinderDimension1Units)
                                TempArray(i) = ConversionFactor * PipeObj(PipeNum).NonCylinderDimension1
                            ' Discrete or dependent pipes at level 4 or above report the reduced
                            ' solver area. Units is used when given, otherwise the first preferred
                            ' unit, so an empty Units still converts.
                            ElseIf .IsPipeDiscreteOrDependent And OptimizationData.OptimizeLevel >= 4 Then
                                'not used but someday allowed
                                If Not String.IsNullOrEmpty(Units) Then
                                    If ConvertUnits = True Then ConversionFactor = Convert_From_Feet_Squared(Units)
                                Else
                                    'not used but someday allowed
                                    If ConvertUnits = True Then ConversionFactor = Convert_From_Feet_Squared(ParameterData.PreferredUnits(1))
                                End If
                                TempArray(i) = ConversionFactor * PipeObj(PipeNum).Area(diaChangeEnum.diaSolverReduced)
                            Else
                                TempArray(i) = GetSpecialOutputFlags(3, False)
                            End If
                        End With
                    Else
                        'not used but someday allowed
                        If Not String.IsNullOrEmpty(Units) Then
                            If ConvertUnits = True Then ConversionFactor = Convert_From_Feet_Squared(Units)
                        Else
                            'not used but someday allowed
                            If ConvertUnits = True Then ConversionFactor = Convert_From_Feet_Squared(ParameterData.PreferredUnits(1))
                        End If
                        If Value > GetSpecialOutputFlags(0, True) Then
                            TempArray(i) = ConversionFactor * Value
                        Else
                            TempArray(i) = Value
                        End If
                    End If
                Next i

            ' Solver duct width, limited to discrete or dependent rectangular pipes at optimize
            ' level 4 or above.
            Case 9

                If ConvertUnits = True Then ConversionFactor = Convert_From_Feet(Units)

                For i = BeginIndex To EndIndex
                    If OptimizationData.OptimizeLevel >= 4 Then
                        Call GetOptPipeIndexOrValueFromOutFile(Index, i, RowOptPipeIndex, OutType, 0, UseOutputFileLocal, False, PipeNum, Value, id)
                        If PipeNum > 0 Then
                            With PipeObj(PipeNum)
                                If .IsPipeDiscreteOrDependent And .Geometry = GeometryEnum.rectangular Then
                                    TempArray(i) = ConversionFactor * PipeObj(PipeNum).DuctWidthFeet(diaChangeEnum.diaSolver)
                                Else
                                    TempArray(i) = GetSpecialOutputFlags(3, False)
                                End If
                            End With
                        Else
                            If Value > GetSpecialOutputFlags(0, True) Then
                                TempArray(i) = ConversionFactor * Value
                            Else
                                TempArray(i) = Value
                            End If
                        End If
                    Else
                        TempArray(i) = GetSpecialOutputFlags(3, False)
                    End If
                Next i

            ' Solver duct height, with the same rectangular-only and level-4 gates as the width
            ' case.
            Case 10

                If ConvertUnits = True Then ConversionFactor = Convert_From_Feet(Units)

                For i = BeginIndex To EndIndex
                    If OptimizationData.OptimizeLevel >= 4 Then
                        Call GetOptPipeIndexOrValueFromOutFile(Index, i, RowOptPipeIndex, OutType, 0, UseOutputFileLocal, False, PipeNum, Value, id)
                        If PipeNum > 0 Then
                            With PipeObj(PipeNum)
                                If .IsPipeDiscreteOrDependent And .Geometry = GeometryEnum.rectangular Then
                                    TempArray(i) = ConversionFactor * PipeObj(PipeNum).DuctHeightFeet(diaChangeEnum.diaSolver)
                                Else
                                    TempArray(i) = GetSpecialOutputFlags(3, False)
                                End If
                            End With
                        Else
                            If Value > GetSpecialOutputFlags(0, True) Then
                                TempArray(i) = ConversionFactor * Value
                            Else
                                TempArray(i) = Value
                            End If
                        End If
                    Else
                        TempArray(i) = GetSpecialOutputFlags(3, False)
                    End If
                Next i

            ' Continuous diameter. It reads ContinuousDiaFt, the continuous solution value, rather
            ' than the diaSolver diameter shown in case 4.
            Case 11

                If ConvertUnits = True Then ConversionFactor = Convert_From_Feet(Units)

                For i = BeginIndex To EndIndex
                    If OptimizationData.OptimizeLevel >= 4 Then
                        Call GetOptPipeIndexOrValueFromOutFile(Index, i, RowOptPipeIndex, OutType, 0, UseOutputFileLocal, False, PipeNum, Value, id)
                        If PipeNum > 0 Then
                            With PipeObj(PipeNum)
                                If .IsPipeDiscreteOrDependent And .Geometry = GeometryEnum.circular Then
                                    TempArray(i) = ConversionFactor * PipeObj(PipeNum).ContinuousDiaFt
                                Else
                                    TempArray(i) = GetSpecialOutputFlags(3, False)
                                End If
                            End With
                        Else
                            If Value > GetSpecialOutputFlags(0, True) Then
                                TempArray(i) = ConversionFactor * Value
                            Else
                                TempArray(i) = Value
                            End If
                        End If
                    Else
                        TempArray(i) = GetSpecialOutputFlags(3, False)
                    End If
                Next i

            ' Continuous width for rectangular pipes, the counterpart of case 9's solver width.
            Case 12

                If ConvertUnits = True Then ConversionFactor = Convert_From_Feet(Units)

                For i = BeginIndex To EndIndex
                    If OptimizationData.OptimizeLevel >= 4 Then
                        Call GetOptPipeIndexOrValueFromOutFile(Index, i, RowOptPipeIndex, OutType, 0, UseOutputFileLocal, False, PipeNum, Value, id)
                        If PipeNum > 0 Then
                            With PipeObj(PipeNum)
                                If .IsPipeDiscreteOrDependent And .Geometry = GeometryEnum.rectangular Then
                                    TempArray(i) = ConversionFactor * PipeObj(PipeNum).ContinuousWidthFt
                                Else
                                    TempArray(i) = GetSpecialOutputFlags(3, False)
                                End If
                            End With
                        Else
                            If Value > GetSpecialOutputFlags(0, True) Then
                                TempArray(i) = ConversionFactor * Value
                            Else
                                TempArray(i) = Value
                            End If
                        End If
                    Else
                        TempArray(i) = GetSpecialOutputFlags(3, False)
                    End If
                Next i

            ' Continuous height for rectangular pipes, the counterpart of case 10's solver height.
            Case 13

                If ConvertUnits = True Then ConversionFactor = Convert_From_Feet(Units)

                For i = BeginIndex To EndIndex
                    If OptimizationData.OptimizeLevel >= 4 Then
                        Call GetOptPipeIndexOrValueFromOutFile(Index, i, RowOptPipeIndex, OutType, 0, UseOutputFileLocal, False, PipeNum, Value, id)
                        If PipeNum > 0 Then
                            With PipeObj(PipeNum)
                                If .IsPipeDiscreteOrDependent And .Geometry = GeometryEnum.rectangular Then
                                    TempArray(i) = ConversionFactor * PipeObj(PipeNum).ContinuousHeightFt
                                Else
                                    TempArray(i) = GetSpecialOutputFlags(3, False)
                                End If
                            End With
                        Else
                            If Value > GetSpecialOutputFlags(0, True) Then
                                TempArray(i) = ConversionFactor * Value
                            Else
                                TempArray(i) = Value
                            End If
                        End If
                    Else
                        TempArray(i) = GetSpecialOutputFlags(3, False)
                    End If
                Next i

            ' Cost outputs: 6 reports the solver cost and 19 the original total cost, both in the
            ' unit family of the active cost category.
            Case 6, 19
                Dim PrevCostPref As optobjCategoryEnum
                ' When any automated sizing is in use, the optimization objective decides the
                ' category; otherwise the general cost settings do.
                If IsAutomatedSizingUsedAny() = True Then
                    PrevCostPref = OptimizationData.ObjectiveCategory
                Else
                    PrevCostPref = CostSettings.CostDataType
                End If

                ' Set to 1 unconditionally, so a category that is neither engineering nor monetary
                ' leaves costs unscaled, as does ConvertUnits = False.
                ConversionFactor = 1.0#
                If PrevCostPref = optobjCategoryEnum.optobjCatEngineering Then
                    If IsAutomatedSizingUsedAny() = True Then
                        ' Engineering costs convert from the unit of the first objective cost type
                        ' to Units.
                        If ConvertUnits = True Then ConversionFactor = GetEngUnitConversionFactor(OptimizationData.ObjectiveCostType(1), Units)
                    Else
                        If ConvertUnits = True Then ConversionFactor = GetEngUnitConversionFactor(CostSettings.CostType(1), Units)
                    End If
                ElseIf PrevCostPref = optobjCategoryEnum.optobjCatMonetary Then
                    ' A Units string outside unit family 20 is replaced with the preferred
                    ' family-20 unit. This happens even when ConvertUnits is False, so the label
                    ' the caller gets back always matches a currency.
                    If IsUnitsInFamily(20, Units) = False Then
                        If ConvertUnits = True Then ConversionFactor = Convert_From_USDollars(ParameterData.PreferredUnits(20))
                        Units = ParameterData.PreferredUnits(20)
                    Else
                        If ConvertUnits = True Then ConversionFactor = Convert_From_USDollars(Units)
                    End If
                End If

                For i = BeginIndex To EndIndex
                    ' Cost rows need only OptimizeLevel above 0, a lower bar than the level 4
                    ' required by the dimension cases.
                    If OptimizationData.OptimizeLevel > 0 Then
                        Call GetOptPipeIndexOrValueFromOutFile(Index, i, RowOptPipeIndex, OutType, 0, UseOutputFileLocal, False, PipeNum, Value, id)
                        If PipeNum > 0 Then
                            With PipeObj(PipeNum)
                                ' Only pipes at or above optlevelOptimize carry costs; pipes below
                                ' that level get the flag.
                                If .OptimizeFlag >= optlevelEnum.optlevelOptimize Then
                                    ' OutType 6 selects SolverCost; 19, the only other value that
                                    ' reaches here, selects OriginalTotalCost.
                                    If OutType = 6 Then
                                        TempArray(i) = ConversionFactor * PipeObj(PipeNum).SolverCost
                                    Else
                                        TempArray(i) = ConversionFactor * PipeObj(PipeNum).OriginalTotalCost
                                    End If
                                Else
                                    TempArray(i) = GetSpecialOutputFlags(3, False)
                                End If
                            End With
                        Else
                            If Value > GetSpecialOutputFlags(0, True) Then
                                TempArray(i) = ConversionFactor * Value
                            Else
                                TempArray(i) = Value
                            End If
                        End If
                    Else
                        TempArray(i) = GetSpecialOutputFlags(3, False)
                    End If
                Next i

            ' An unrecognised OutType fills every row in range with the flag, so the caller never
            ' reads stale entries for that range.
            Case Else
                For i = BeginIndex To EndIndex
                    TempArray(i) = GetSpecialOutputFlags(3, False)
                Next i
        End Select

    End Sub

    ''' <summary>
    ''' Text counterpart of GetPipeOptOutputVars: writes one string per row into TempStrArray,
    ''' chosen by InputType, using the same Index range rules. There is no OptimizationUse exit
    ''' here, so it runs in every mode. Rows that are not pipes receive the id returned by the
    ''' lookup, except in case 8.
    ''' </summary>
    Friend Sub GetPipeOptInputVars(ByRef NumDataObjs As Integer, ByRef RowOptPipeIndex() As Integer, ByRef TempStrArray() As String, ByRef InputType As Integer, ByRef Index As Integer, Optional ByVal UseOutputFile As Boolean = False)
        'If UseOutputFile: if true then ignore Solution object and get value from sol output file

        Dim BeginIndex As Integer
        Dim EndIndex As Integer
        Dim i As Long
        Dim PipeNum As Integer
        Dim Value As Double
        Dim id As String
        Dim ReturnStrValue As String
        Dim UseOutputFileLocal As Boolean

        UseOutputFileLocal = UseOutputFile 'make local version so we can pass ByRef

        ' Same ranges as the numeric routine: a positive Index writes one slot, -1 uses
        ' MSOptPipeOutput.NumItems, and other values use NumDataObjs.
        If Index > 0 Then
            'write output for index only
            BeginIndex = Index
            EndIndex = Index
        ElseIf Index = -1 Then 'we only want one time step
            BeginIndex = 1
            EndIndex = MSOptPipeOutput.NumItems
        Else 'write output for all time steps
            BeginIndex = 1
            EndIndex = NumDataObjs
        End If

        ' Most cases show a pipe's value only for discrete or dependent pipes at OptimizeLevel 4
        ' or above, and GetSpecialOutputTextNA otherwise.
        Select Case InputType
            Case 1
                For i = BeginIndex To EndIndex
                    ' Unlike the numeric routine, False goes in the sixth argument position and
                    ' UseOutputFileLocal in the seventh.
                    Call GetOptPipeIndexOrValueFromOutFile(Index, i, RowOptPipeIndex, InputType, 0, False, UseOutputFileLocal, PipeNum, Value, id)
                    If PipeNum > 0 Then
                        ' Material chosen by the solver, shown only under the
                        ' discrete-or-dependent and level-4 gates.
                        If PipeObj(PipeNum).IsPipeDiscreteOrDependent And OptimizationData.OptimizeLevel >= 4 Then
                            TempStrArray(i) = PipeObj(PipeNum).Material
                        Else
                            TempStrArray(i) = GetSpecialOutputTextNA()
                        End If
                    Else
                        ' A row that is not a pipe shows the id text supplied by the lookup
                        ' instead of a material.
                        TempStrArray(i) = id
                    End If
                Next i
            ' SolverSize is the solver's chosen size; case 17 reports the pipe's Size field
            ' instead.
            Case 2
                For i = BeginIndex To EndIndex
                    Call GetOptPipeIndexOrValueFromOutFile(Index, i, RowOptPipeIndex, InputType, 0, False, UseOutputFileLocal, PipeNum, Value, id)
                    If PipeNum > 0 Then
                        If PipeObj(PipeNum).IsPipeDiscreteOrDependent And OptimizationData.OptimizeLevel >= 4 Then
                            TempStrArray(i) = PipeObj(PipeNum).SolverSize
                        Else
                            TempStrArray(i) = GetSpecialOutputTextNA()
                        End If
                    Else
                        TempStrArray(i) = id
                    End If
                Next i
            ' SolverMaterialType is the solver's material type; case 18 reports MaterialType
            ' instead.
            Case 3
                For i = BeginIndex To EndIndex
                    Call GetOptPipeIndexOrValueFromOutFile(Index, i, RowOptPipeIndex, InputType, 0, False, UseOutputFileLocal, PipeNum, Value, id)
                    If PipeNum > 0 Then
                        If PipeObj(PipeNum).IsPipeDiscreteOrDependent And OptimizationData.OptimizeLevel >= 4 Then
                            TempStrArray(i) = PipeObj(PipeNum).SolverMaterialType
                        Else
                            TempStrArray(i) = GetSpecialOutputTextNA()
                        End If
                    Else
                        TempStrArray(i) = id
                    End If
                Next i
            ' Link text built from the optimize flag, link data and pipe number. It has no
            ' geometry or level gate, so every pipe row gets text.
            Case 7
                For i = BeginIndex To EndIndex
                    Call GetOptPipeIndexOrValueFromOutFile(Index, i, RowOptPipeIndex, InputType, 0, False, UseOutputFileLocal, PipeNum, Value, id)
                    If PipeNum > 0 Then
                        With PipeObj(PipeNum)
                            ReturnStrValue = GetPipeLinkCSGText(.OptimizeFlag, .LinkData, PipeNum)
                        End With
                        TempStrArray(i) = ReturnStrValue
                    Else
                        TempStrArray(i) = id
                    End If
                Next i
            Case 8
                For i = BeginIndex To EndIndex
                    ' Both flag arguments are False here, so UseOutputFile has no influence on how
                    ' names are resolved.
                    Call GetOptPipeIndexOrValueFromOutFile(Index, i, RowOptPipeIndex, InputType, 0, False, False, PipeNum, Value, id)
                    If PipeNum > 0 Then
                        TempStrArray(i) = PipeObj(PipeNum).Name
                    Else
                        ' Rows that are not pipes get the not-applicable text rather than id,
                        ' unlike every other case.
                        TempStrArray(i) = GetSpecialOutputTextNA()
                    End If
                Next i
            ' Signed count of discrete steps between the continuous and chosen diameter, for
            ' circular pipes only. A positive count gains a leading "+", so 2 shows as "+2"; zero
            ' and negative counts use ToSTR's text unchanged.
            Case 14
                For i = BeginIndex To EndIndex
                    Call GetOptPipeIndexOrValueFromOutFile(Index, i, RowOptPipeIndex, InputType, 0, False, UseOutputFileLocal, PipeNum, Value, id)
                    If PipeNum > 0 Then
                        If PipeObj(PipeNum).IsPipeDiscreteOrDependent And OptimizationData.OptimizeLevel >= 4 And PipeObj(PipeNum).Geometry = GeometryEnum.circular Then
                            If PipeObj(PipeNum).DiaNumDiscreteFromCont > 0 Then
                                TempStrArray(i) = "+" & ToSTR(PipeObj(PipeNum).DiaNumDiscreteFromCont) '+1 means 1 increment bigger
                            Else
                                TempStrArray(i) = ToSTR(PipeObj(PipeNum).DiaNumDiscreteFromCont)
                            End If
                        Else
                            TempStrArray(i) = GetSpecialOutputTextNA()
                        End If
                    Else
                        TempStrArray(i) = id
                    End If
                Next i
            ' Width step count for rectangular pipes, formatted with the same sign rule as the
            ' diameter count.
            Case 15
                For i = BeginIndex To EndIndex
                    Call GetOptPipeIndexOrValueFromOutFile(Index, i, RowOptPipeIndex, InputType, 0, False, UseOutputFileLocal, PipeNum, Value, id)
                    If PipeNum > 0 Then
                        If PipeObj(PipeNum).IsPipeDiscreteOrDependent And OptimizationData.OptimizeLevel >= 4 And PipeObj(PipeNum).Geometry = GeometryEnum.rectangular Then
                            If PipeObj(PipeNum).WidthNumDiscreteFromCont > 0 Then
                                TempStrArray(i) = "+" & ToSTR(PipeObj(PipeNum).WidthNumDiscreteFromCont) '+1 means 1 increment bigger
                            Else
                                TempStrArray(i) = ToSTR(PipeObj(PipeNum).WidthNumDiscreteFromCont)
                            End If
                        Else
                            TempStrArray(i) = GetSpecialOutputTextNA()
                        End If
                    Else
                        TempStrArray(i) = id
                    End If
                Next i
            ' Height step count for rectangular pipes, formatted with the same sign rule.
            Case 16
                For i = BeginIndex To EndIndex
                    Call GetOptPipeIndexOrValueFromOutFile(Index, i, RowOptPipeIndex, InputType, 0, False, UseOutputFileLocal, PipeNum, Value, id)
                    If PipeNum > 0 Then
                        If PipeObj(PipeNum).IsPipeDiscreteOrDependent And OptimizationData.OptimizeLevel >= 4 And PipeObj(PipeNum).Geometry = GeometryEnum.rectangular Then
                            If PipeObj(PipeNum).HeightNumDiscreteFromCont > 0 Then
                                TempStrArray(i) = "+" & ToSTR(PipeObj(PipeNum).HeightNumDiscreteFromCont) '+1 means 1 increment bigger
                            Else
                                TempStrArray(i) = ToSTR(PipeObj(PipeNum).HeightNumDiscreteFromCont)
                            End If
                        Else
                            TempStrArray(i) = GetSpecialOutputTextNA()
                        End If
                    Else
                        TempStrArray(i) = id
                    End If
                Next i
            ' Reads the Size field under the same gates as the SolverSize case.
            Case 17
                For i = BeginIndex To EndIndex
                    Call GetOptPipeIndexOrValueFromOutFile(Index, i, RowOptPipeIndex, InputType, 0, False, UseOutputFileLocal, PipeNum, Value, id)
                    If PipeNum > 0 Then
                        If PipeObj(PipeNum).IsPipeDiscreteOrDependent And OptimizationData.OptimizeLevel >= 4 Then
                            TempStrArray(i) = PipeObj(PipeNum).Size
                        Else
                            TempStrArray(i) = GetSpecialOutputTextNA()
                        End If
                    Else
                        TempStrArray(i) = id
                    End If
                Next i
            ' Reads MaterialType under the same gates as the SolverMaterialType case.
            Case 18
                For i = BeginIndex To EndIndex
                    Call GetOptPipeIndexOrValueFromOutFile(Index, i, RowOptPipeIndex, InputType, 0, False, UseOutputFileLocal, PipeNum, Value, id)
                    If PipeNum > 0 Then
                        If PipeObj(PipeNum).IsPipeDiscreteOrDependent And OptimizationData.OptimizeLevel >= 4 Then
                            TempStrArray(i) = PipeObj(PipeNum).MaterialType
                        Else
                            TempStrArray(i) = GetSpecialOutputTextNA()
                        End If
                    Else
                        TempStrArray(i) = id
                    End If
                Next i
        End Select
    End Sub

#End Region

End Module
