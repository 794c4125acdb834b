' Formats a tank junction's inputs for the model data grid and keeps the tank's own list of grid
' parameters that are switched on. Each parameter is an integer ID. GetJctTypeMDParamDictionary
' names the IDs that can be chosen. SetJctTypeMDParam and MDParamIndex maintain the 1-based
' selection array mvarMDParameters, whose count is mvarNumMDParameters, and that selection drives
' the check states of the list box. FillJctTypeMDGrid writes one ID's value as tab-prefixed text
' cells into a caller's StringBuilder, while GetMDParameterValue returns a single display string,
' or a label and data set pair for table inputs; ShiftPipeValues keeps the per-pipe arrays aligned
' with the junction's pipe order.
Option Strict Off
Option Explicit On

Imports DevExpress.XtraEditors
Imports C1.Win.C1FlexGrid
Imports System.Collections.Generic

Partial Friend Class Tank

    'Transient data:

    'Input variables:

    Public Sub FillJctTypeMDGrid(ByRef ParentObj As JunctionCommon, ByRef ParamNum As Integer, ByRef ClipSB As System.Text.StringBuilder)
        ' Appends the cells for one parameter ID to ClipSB, each prefixed by a tab so the caller's
        ' row stays tab-delimited. A value that has units adds two cells, the number and then the
        ' unit label, and adds two empty cells when the units are not set, so the column count is
        ' the same either way. In EXE_Mode a runtime error skips only the failing statement, so a
        ' failed lookup drops that cell instead of aborting the row.
        If EXE_Mode Then
            On Error Resume Next
        End If

        Dim strTemp As String
        Dim i As Integer

        ' IDs with no case append nothing. Cases gated on the application, XTSEnabled or
        ' ShowTransientFeatures also append nothing when their gate is false.
        Select Case ParamNum
            Case 114
                ClipSB.Append(vbTab & GetTankTypeText(TankType))
            Case 115
                ' For example, an elevation of 12.5 with units set gives a cell with the ToSTR
                ' text of 12.5 followed by a cell with the trimmed short-length unit label.
                If UnitsExist(LiquidElevationUnits) Then
                    ClipSB.Append(vbTab & ToSTR(LiquidElevation))
                    ClipSB.Append(vbTab & GetCustomDisplayUnit(eUnitType.ut_L_SHORT, LiquidElevationUnits).Trim)
                Else
                    ClipSB.Append(vbTab & vbTab)
                End If
            Case 116
                ' Only the three listed KnownParametersInitially values produce a cell; any other
                ' value appends nothing.
                Select Case KnownParametersInitially
                    Case KnownParameterEnums.kpBoth
                        ClipSB.Append(vbTab & "Liquid Elevation & Surface Pressure")
                    Case KnownParameterEnums.kpElev
                        ClipSB.Append(vbTab & "Liquid Elevation Only")
                    Case KnownParameterEnums.kpSurfPress
                        ClipSB.Append(vbTab & "Surface Pressure Only")
                End Select
            Case 103
                If UnitsExist(SurfacePressureUnits) Then
                    ClipSB.Append(vbTab & ToSTR(SurfacePressure))
                    ClipSB.Append(vbTab & GetCustomDisplayUnit(eUnitType.ut_PRESSURE, SurfacePressureUnits).Trim)
                Else
                    ClipSB.Append(vbTab & vbTab)
                End If
            Case 104
                ' When there are no variable properties, the density pair is written as two blanks
                ' even if units exist.
                If SystemData.VariableProperties = VariablePropertyFlag.vpNone Then
                    ClipSB.Append(vbTab & vbTab)
                ElseIf UnitsExist(DensityUnits) Then
                    ClipSB.Append(vbTab & ToSTR(Density))
                    ClipSB.Append(vbTab & GetCustomDisplayUnit(eUnitType.ut_DENSITY, DensityUnits).Trim)
                Else
                    ClipSB.Append(vbTab & vbTab)
                End If
            Case 105
                If UnitsExist(TemperatureUnits) Then
                    ClipSB.Append(vbTab & ToSTR(Temperature))
                    ClipSB.Append(vbTab & GetCustomDisplayUnit(eUnitType.ut_TEMPERATURE, TemperatureUnits).Trim)
                Else
                    ClipSB.Append(vbTab & vbTab)
                End If
            Case 132
                ' Initial volume is written only for the Studio application, or for Fathom with
                ' XTSEnabled. In any other case neither cell is appended.
                If Common_Mod.GetAppNumber("") = ApplicationNumber.Fathom_Studio OrElse
                    (Common_Mod.GetAppNumber("") = ApplicationNumber.Fathom AndAlso XTSEnabled) Then
                    If UnitsExist(InitialTankVolume_Units) Then
                        ClipSB.Append(vbTab & ToSTR(InitialTankVolume))
                        ClipSB.Append(vbTab & GetCustomDisplayUnit(eUnitType.ut_VOL, InitialTankVolume_Units).Trim)
                    Else
                        ClipSB.Append(vbTab & vbTab)
                    End If
                End If
            Case 135
                If Common_Mod.GetAppNumber("") = ApplicationNumber.Fathom_Studio OrElse
                    (Common_Mod.GetAppNumber("") = ApplicationNumber.Fathom AndAlso XTSEnabled) Then
                    ' For this ID only the energy-flux unit label is written, as one cell, not a
                    ' value and unit pair.
                    If UnitsExist(FiniteTankHeat_Units) Then
                        ClipSB.Append(vbTab & GetCustomDisplayUnit(eUnitType.ut_EnergyFlux, FiniteTankHeat_Units).Trim)
                    Else
                        ClipSB.Append(vbTab)
                    End If
                End If
            Case 136
                If Common_Mod.GetAppNumber("") = ApplicationNumber.Fathom_Studio OrElse
                    (Common_Mod.GetAppNumber("") = ApplicationNumber.Fathom AndAlso XTSEnabled) Then
                    ClipSB.Append(vbTab & If(KnownInitialConditions, "Known", "Calculated"))
                End If
            Case 117
                If UnitsExist(TankElevationBottomUnits) Then
                    ClipSB.Append(vbTab & ToSTR(TankElevationBottom))
                    ClipSB.Append(vbTab & GetCustomDisplayUnit(eUnitType.ut_L_SHORT, TankElevationBottomUnits).Trim)
                Else
                    ClipSB.Append(vbTab & vbTab)
                End If
            Case 118
                If UnitsExist(TankHeightUnits) Then
                    ClipSB.Append(vbTab & ToSTR(TankHeight))
                    ClipSB.Append(vbTab & GetCustomDisplayUnit(eUnitType.ut_L_SHORT, TankHeightUnits).Trim)
                Else
                    ClipSB.Append(vbTab & vbTab)
                End If
            Case 119
                ' When volume data is in use the area is not a single number, so the value cell
                ' reads Variable and the unit cell is left empty.
                If UseTankVolumeData = MetricEnums.False_Renamed Then
                    If UnitsExist(TankAreaUnits) Then
                        ClipSB.Append(vbTab & ToSTR(TankArea))
                        ClipSB.Append(vbTab & GetCustomDisplayUnit(eUnitType.ut_AREA, TankAreaUnits).Trim)
                    Else
                        ClipSB.Append(vbTab & vbTab)
                    End If
                Else
                    ClipSB.Append(vbTab & "Variable" & vbTab)
                End If
            Case 120
                ' A constant of zero or less is treated as unset and gives one empty cell; this ID
                ' never has a unit cell.
                If PolytropicConstant > 0 Then
                    ClipSB.Append(vbTab & ToSTR(PolytropicConstant))
                Else
                    ClipSB.Append(vbTab)
                End If
            Case 130
                ' Maximum and minimum pressure follow the same value and unit pair pattern as the
                ' other inputs.
                If UnitsExist(PressureMaxUnits) Then
                    ClipSB.Append(vbTab & ToSTR(PressureMax))
                    ClipSB.Append(vbTab & GetCustomDisplayUnit(eUnitType.ut_PRESSURE, PressureMaxUnits).Trim)
                Else
                    ClipSB.Append(vbTab & vbTab)
                End If
            Case 131
                If UnitsExist(PressureMinUnits) Then
                    ClipSB.Append(vbTab & ToSTR(PressureMin))
                    ClipSB.Append(vbTab & GetCustomDisplayUnit(eUnitType.ut_PRESSURE, PressureMinUnits).Trim)
                Else
                    ClipSB.Append(vbTab & vbTab)
                End If
            Case 106
                ' Only True_Renamed prints Yes; any other flag value prints No.
                If BalanceEnergy = MetricEnums.True_Renamed Then
                    ClipSB.Append(vbTab & "Yes")
                Else
                    ClipSB.Append(vbTab & "No")
                End If
            Case 107
                If BalanceConcentration = MetricEnums.True_Renamed Then
                    ClipSB.Append(vbTab & "Yes")
                Else
                    ClipSB.Append(vbTab & "No")
                End If
            Case 108
                ' Writes one cell for each slot up to mvarMaxNumPipes and leaves slots beyond
                ' NumberOfPipes blank, so every tank gives the same number of columns. A filled
                ' cell reads (P7) followed by K in and then K out. Math.Abs drops any sign on the
                ' pipe number, so pipe -7 shows as P7.
                For i = 1 To mvarMaxNumPipes
                    If i <= ParentObj.NumberOfPipes Then
                        strTemp = "(P" & ToSTR(Math.Abs(ParentObj.PipeNumber(i))) & ")"
                        strTemp = strTemp & " " & ToSTR(mvarK_In(i))
                        strTemp = strTemp & ", " & ToSTR(mvarK_Out(i))
                        ClipSB.Append(vbTab & strTemp)
                    Else
                        ClipSB.Append(vbTab & "")
                    End If
                Next i
            Case 111
                If UsePipeElevation = MetricEnums.True_Renamed Then
                    ClipSB.Append(vbTab & "Yes")
                Else
                    ClipSB.Append(vbTab & "No")
                End If
            Case 109
                ' Uses the same fixed-width layout as the K factor cells, with one depth or
                ' elevation per pipe, followed by a single unit cell shared by all of them.
                For i = 1 To mvarMaxNumPipes
                    If i <= ParentObj.NumberOfPipes Then
                        strTemp = "(P" & ToSTR(Math.Abs(ParentObj.PipeNumber(i))) & ")"
                        strTemp = strTemp & " " & ToSTR(PipeDepthElev(i))
                        ClipSB.Append(vbTab & strTemp)
                    Else
                        ClipSB.Append(vbTab & "")
                    End If
                Next i
                If UnitsExist(DepthUnits) Then
                    ClipSB.Append(vbTab & GetCustomDisplayUnit(eUnitType.ut_L_SHORT, DepthUnits).Trim)
                Else
                    ClipSB.Append(vbTab) 'Empty cell for units
                End If
            Case 121
                ' Shown only when XTSEnabled. The four listed models map to short labels, and any
                ' other model appends nothing.
                If (XTSEnabled = True) Then
                    Select Case TransientModel
                        Case TransientModelEnums.ltNone
                            ClipSB.Append(vbTab & "None")
                        Case TransientModelEnums.ltLiqElev
                            ClipSB.Append(vbTab & "Liq. Elev.")
                        Case TransientModelEnums.ltSurfPress
                            ClipSB.Append(vbTab & "Surf. Pressure")
                        Case TransientModelEnums.ltReliefPress
                            ClipSB.Append(vbTab & "Relief Pressure")
                    End Select
                End If
            Case 122
                If ShowTransientFeatures() Then
                    ' The first transient data set is element 0 and the second is element 1. The
                    ' cell reports whether YDataVaries(1) holds for that set.
                    With mvarTransientData(0)
                        If .YDataVaries(1) Then
                            ClipSB.Append(vbTab & "Yes")
                        Else
                            ClipSB.Append(vbTab & "No")
                        End If
                    End With
                End If
            Case 123
                If ShowTransientFeatures() Then
                    With mvarTransientData(1)
                        If .YDataVaries(1) Then
                            ClipSB.Append(vbTab & "Yes")
                        Else
                            ClipSB.Append(vbTab & "No")
                        End If
                    End With
                End If
            Case 124
                If ShowTransientFeatures() Then
                    ' The cell answers whether the data is absolute, so a False percent-dependent
                    ' flag gives Yes.
                    If PctDependentValues = MetricEnums.False_Renamed Then
                        ClipSB.Append(vbTab & "Yes")
                    Else
                        ClipSB.Append(vbTab & "No")
                    End If
                End If
            Case 125
                If ShowTransientFeatures() Then
                    Select Case TransientSpecialCondition
                        Case TransientSpecialConditionEnums.tscNone
                            ClipSB.Append(vbTab & "None")
                        Case TransientSpecialConditionEnums.tscIgnoreCurve
                            ClipSB.Append(vbTab & "Ignore Transient")
                        Case TransientSpecialConditionEnums.tscInfinitePipeProtection
                            ClipSB.Append(vbTab & "Infinite Pipe")
                    End Select
                End If
            Case 126
                If ShowTransientFeatures() Then
                    ' The repeat state is read from the lsStartFlows slot only.
                    If mvarRepeatTransient(TransientEnums.lsStartFlows) Then
                        ClipSB.Append(vbTab & "Yes")
                    Else
                        ClipSB.Append(vbTab & "No")
                    End If
                End If
            Case 127
                If ShowTransientFeatures() Then
                    If AbsoluteTime = eTransientStartModeEnum.tstSimulationTime Then
                        ClipSB.Append(vbTab & "Start Time")
                    Else
                        ClipSB.Append(vbTab & "Event")
                    End If
                End If
            Case 128
                If ShowTransientFeatures() Then
                    ' An event parameter of zero or more counts as an existing event, and a
                    ' negative value counts as none.
                    If mvarEventParameter(TransientEnums.lsStartFlows) >= 0 Then
                        ClipSB.Append(vbTab & "Exists")
                    Else
                        ClipSB.Append(vbTab & "Does Not Exist")
                    End If
                End If
            Case 129
                If ShowTransientFeatures() Then
                    If mvarEventParameter(TransientEnums.lsFreeOutfall) >= 0 Then
                        ClipSB.Append(vbTab & "Exists")
                    Else
                        ClipSB.Append(vbTab & "Does Not Exist")
                    End If
                End If
            Case 112
                ' Any flag other than the three sizing modes prints None.
                If mvarOptimizeFlag = OptimizeFlagEnum.optflagSizeTank Then
                    ClipSB.Append(vbTab & "Sized")
                ElseIf mvarOptimizeFlag = OptimizeFlagEnum.optflagCostInSizing Then
                    ClipSB.Append(vbTab & "Cost in Sizing")
                ElseIf mvarOptimizeFlag = OptimizeFlagEnum.optflagReportOnly Then
                    ClipSB.Append(vbTab & "Cost Report Only")
                Else
                    ClipSB.Append(vbTab & "None")
                End If
            Case 113
                ' The cost library description is written as it is, with no unit cell.
                ClipSB.Append(vbTab & JctCostDBDesc)
            Case 134
                If UpdateDensityWithTemperature Then
                    ClipSB.Append(vbTab & "Yes")
                Else
                    ClipSB.Append(vbTab & "No")
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Returns one display value per ID. This is mostly a single string that joins value and unit
    ''' with a space, or text such as Undefined or N/A when units are missing. Table inputs return a
    ''' Tuple of a label and the RawDataSet, so callers must check the type. IDs with no case, such
    ''' as 113, and gated cases whose gate fails fall out of the Select and return Nothing. This
    ''' method has no On Error handling, so errors reach the caller.
    ''' </summary>
    Public Function GetMDParameterValue(ByVal ParentJct As JunctionCommon, ByVal ModelDataID As Integer) As Object
        'PURPOSE: Return differentiated tank values for the model data grid.
        Dim i As Integer
        Dim TempString As String
        Select Case ModelDataID
            Case 114
                Return GetTankTypeText(TankType)
            Case 115
                If UnitsExist(LiquidElevationUnits) Then
                    Return ToSTR(LiquidElevation) & " " & GetCustomDisplayUnit(eUnitType.ut_L_SHORT, LiquidElevationUnits).Trim
                Else
                    Return "Undefined"
                End If
            Case 116
                Select Case KnownParametersInitially
                    Case KnownParameterEnums.kpBoth
                        Return "Liquid Elevation & Surface Pressure"
                    Case KnownParameterEnums.kpElev
                        Return "Liquid Elevation Only"
                    Case KnownParameterEnums.kpSurfPress
                        Return "Surface Pressure Only"
                End Select
            Case 103
                If UnitsExist(SurfacePressureUnits) Then
                    Return ToSTR(SurfacePressure) & " " & GetCustomDisplayUnit(eUnitType.ut_PRESSURE, SurfacePressureUnits).Trim
                Else
                    Return "Undefined"
                End If
            Case 104
                ' N/A takes priority over units when properties do not vary.
                If SystemData.VariableProperties = VariablePropertyFlag.vpNone Then
                    Return "N/A"
                ElseIf UnitsExist(DensityUnits) Then
                    Return ToSTR(Density) & " " & GetCustomDisplayUnit(eUnitType.ut_DENSITY, DensityUnits).Trim
                Else
                    Return "Undefined"
                End If
            Case 134
                ' The flag is shown here only when heat transfer is modeled, whereas the grid
                ' cells always print Yes or No for it.
                If IsHeatTransferModeled() Then
                    Return ToSTR(UpdateDensityWithTemperature)
                Else
                    Return "N/A"
                End If
            Case 105
                If UnitsExist(TemperatureUnits) Then
                    Return ToSTR(Temperature) & " " & GetCustomDisplayUnit(eUnitType.ut_TEMPERATURE, TemperatureUnits).Trim
                ElseIf SystemData.HeatXferAvailable Then
                    Return "Undefined"
                Else
                    Return "N/A"
                End If
            Case 132
                ' When the application check fails, the empty Else leaves the Select and the
                ' function returns Nothing.
                If Common_Mod.GetAppNumber("") = ApplicationNumber.Fathom_Studio OrElse
                    (Common_Mod.GetAppNumber("") = ApplicationNumber.Fathom AndAlso XTSEnabled) Then
                    If UnitsExist(InitialTankVolume_Units) Then
                        Return ToSTR(InitialTankVolume) & " " & GetCustomDisplayUnit(eUnitType.ut_VOL, InitialTankVolume_Units).Trim
                    Else
                        Return "Undefined"
                    End If
                Else
                End If
            Case 135
                If Common_Mod.GetAppNumber("") = ApplicationNumber.Fathom_Studio OrElse
                    (Common_Mod.GetAppNumber("") = ApplicationNumber.Fathom AndAlso XTSEnabled) Then
                    If UnitsExist(FiniteTankHeat_Units) Then
                        Return GetCustomDisplayUnit(eUnitType.ut_EnergyFlux, FiniteTankHeat_Units).Trim
                    Else
                        Return "Undefined"
                    End If
                Else
                End If
            Case 136
                If Common_Mod.GetAppNumber("") = ApplicationNumber.Fathom_Studio OrElse
                    (Common_Mod.GetAppNumber("") = ApplicationNumber.Fathom AndAlso XTSEnabled) Then
                    Return If(KnownInitialConditions, "Known", "Calculated")
                Else
                End If
            Case 117
                If UnitsExist(TankElevationBottomUnits) Then
                    Return ToSTR(TankElevationBottom) & " " & GetCustomDisplayUnit(eUnitType.ut_L_SHORT, TankElevationBottomUnits).Trim
                ElseIf TankType = TankTypeEnums.ttVarHead Then
                    Return "N/A"
                Else
                    Return "Undefined"
                End If
            Case 118
                If UnitsExist(TankHeightUnits) Then
                    Return ToSTR(TankHeight) & " " & GetCustomDisplayUnit(eUnitType.ut_L_SHORT, TankHeightUnits).Trim
                ElseIf TankType = TankTypeEnums.ttVarHead Then
                    Return "N/A"
                Else
                    Return "Undefined"
                End If
            Case 119
                If UseTankVolumeData = MetricEnums.False_Renamed Then
                    If UnitsExist(TankAreaUnits) Then
                        Return ToSTR(TankArea) & " " & GetCustomDisplayUnit(eUnitType.ut_AREA, TankAreaUnits).Trim
                    ElseIf TankType = TankTypeEnums.ttVarHead Then
                        Return "N/A"
                    Else
                        Return "Undefined"
                    End If
                Else
                    ' The TankVolumeData object is changed in place before it is returned with the
                    ' Variable label. Its headers are reset to a blank column, Liquid Height and
                    ' Liquid Volume, and its curve type is set to XY interpolation.
                    With TankVolumeData
                        .HeaderColumnNames.Clear() 'Clear the previous values
                        .HeaderColumnNames.Add("")
                        .HeaderColumnNames.Add("Liquid Height")
                        .HeaderColumnNames.Add("Liquid Volume")
                        .CurveType = GlobalDeclarations.curvefittypeEnums.curvefittypeXYInterpolation
                    End With
                    Return System.Tuple.Create("Variable", TankVolumeData)
                End If
            Case 120
                ' A positive constant is shown as it is. Otherwise gas tanks report Undefined and
                ' other tank types report N/A.
                If PolytropicConstant > 0 Then
                    Return ToSTR(PolytropicConstant)
                ElseIf TankType = TankTypeEnums.ttGas Then
                    Return "Undefined"
                Else
                    Return "N/A"
                End If
            Case 130
                If UnitsExist(PressureMaxUnits) Then
                    Return ToSTR(PressureMax) & " " & GetCustomDisplayUnit(eUnitType.ut_PRESSURE, PressureMaxUnits).Trim
                Else
                    Return "N/A"
                End If
            Case 131
                If UnitsExist(PressureMinUnits) Then
                    Return ToSTR(PressureMin) & " " & GetCustomDisplayUnit(eUnitType.ut_PRESSURE, PressureMinUnits).Trim
                Else
                    Return "N/A"
                End If
            Case 106
                If BalanceEnergy = MetricEnums.True_Renamed Then
                    Return "Yes"
                Else
                    Return "No"
                End If
            Case 107
                If BalanceConcentration = MetricEnums.True_Renamed Then
                    Return "Yes"
                Else
                    Return "No"
                End If
            Case 108
                ' Pipes are joined one per line with vbCrLf, and the first line has no leading
                ' break. For example, two pipes give (P3) a, b and then a new line with (P5) c, d.
                ' With no pipes the text stays empty and becomes Undefined.
                TempString = ""
                With ParentJct
                    For i = 1 To .NumberOfPipes
                        If i <= .NumberOfPipes Then
                            If i <> 1 Then TempString = TempString & vbCrLf
                            TempString = TempString & "(P" & ToSTR(Math.Abs(.PipeNumber(i))) & ")"
                            TempString = TempString & " " & ToSTR(mvarK_In(i))
                            TempString = TempString & ", " & ToSTR(mvarK_Out(i))
                        End If
                    Next i
                End With
                If TempString = "" Then TempString = "Undefined"
                Return TempString
            Case 111
                If UsePipeElevation = MetricEnums.True_Renamed Then
                    Return "Yes"
                Else
                    Return "No"
                End If
            Case 109
                With ParentJct
                    TempString = ""
                    ' Unlike the K factor case, this loops to mvarMaxNumPipes and filters by
                    ' NumberOfPipes. The Units line is added only when at least one pipe was
                    ' listed and units exist.
                    For i = 1 To mvarMaxNumPipes
                        If i <= .NumberOfPipes Then
                            If i <> 1 Then TempString = TempString & vbCrLf
                            TempString = TempString & "(P" & ToSTR(Math.Abs(.PipeNumber(i))) & ")"
                            TempString = TempString & " " & ToSTR(PipeDepthElev(i))
                        End If
                    Next i
                    If TempString = "" Then
                        TempString = "Undefined"
                    Else
                        If UnitsExist(DepthUnits) Then TempString = TempString & vbCrLf & "Units = " & GetCustomDisplayUnit(eUnitType.ut_L_SHORT, DepthUnits).Trim
                    End If
                End With
                Return TempString
            Case 121
                If (XTSEnabled = True) Then
                    Select Case TransientModel
                        Case TransientModelEnums.ltNone
                            Return "None"
                        Case TransientModelEnums.ltLiqElev
                            Return "Liq. Elev."
                        Case TransientModelEnums.ltSurfPress
                            Return "Surf. Pressure"
                        Case TransientModelEnums.ltReliefPress
                            Return "Relief Pressure"
                    End Select
                End If
            ' Both data set IDs share one path: 122 picks the lsStartFlows set and 123 picks the
            ' lsFreeOutfall set.
            Case 122, 123
                If ShowTransientFeatures() Then
                    Dim Index As Integer
                    Dim TempRDS As RawDataSet
                    If ModelDataID = 122 Then
                        Index = TransientEnums.lsStartFlows
                    Else
                        Index = TransientEnums.lsFreeOutfall
                    End If
                    TempRDS = mvarTransientData(Index)
                    With TempRDS
                        ' A set where YDataVaries(1) is false reports No, and its headers are left
                        ' as they were.
                        If .YDataVaries(1) Then
                            With mvarTransientData(Index)
                                ' Headers are rebuilt on every call: Data Point, Time, then one
                                ' value column named for the transient model. That column is
                                ' worded as a percent of steady state when values are relative.
                                ' With ltNone no third header is added.
                                .HeaderColumnNames.Clear() 'Clear the previous values
                                .HeaderColumnNames.Add("Data" & vbCrLf & "Point")
                                .HeaderColumnNames.Add("Time")
                                If PctDependentValues = MetricEnums.False_Renamed Then
                                    Select Case TransientModel
                                        Case TransientModelEnums.ltLiqElev
                                            .HeaderColumnNames.Add("Surface Elev.")
                                        Case TransientModelEnums.ltSurfPress
                                            .HeaderColumnNames.Add("Surface Pressure")
                                        Case TransientModelEnums.ltReliefPress
                                            .HeaderColumnNames.Add("Relief Pressure")
                                    End Select
                                Else
                                    Select Case TransientModel
                                        Case TransientModelEnums.ltLiqElev
                                            .HeaderColumnNames.Add("% Surface Elev." & vbCrLf & "of Steady State")
                                        Case TransientModelEnums.ltSurfPress
                                            .HeaderColumnNames.Add("% Surface Pressure" & vbCrLf & "of Steady State")
                                        Case TransientModelEnums.ltReliefPress
                                            .HeaderColumnNames.Add("% Relief Pressure" & vbCrLf & "of Steady State")
                                    End Select
                                End If
                                .CurveType = GlobalDeclarations.curvefittypeEnums.curvefittypeXYInterpolation
                            End With
                            Return System.Tuple.Create("Yes - Table", TempRDS)
                        Else
                            Return "No"
                        End If
                    End With
                Else
                End If
            Case 124
                If ShowTransientFeatures() Then
                    If PctDependentValues = MetricEnums.False_Renamed Then
                        Return "Yes"
                    Else
                        Return "No"
                    End If
                Else
                End If
            Case 125
                If ShowTransientFeatures() Then
                    Select Case TransientSpecialCondition
                        Case TransientSpecialConditionEnums.tscNone
                            Return "None"
                        Case TransientSpecialConditionEnums.tscIgnoreCurve
                            Return "Ignore Transient"
                        Case TransientSpecialConditionEnums.tscInfinitePipeProtection
                            Return "Infinite Pipe"
                        ' tscNotApplicable yields N/A here, while the grid-cell formatter has no
                        ' case for it and writes nothing.
                        Case TransientSpecialConditionEnums.tscNotApplicable
                            Return "N/A"
                    End Select
                Else
                End If
            Case 126
                If ShowTransientFeatures() Then
                    If mvarRepeatTransient(TransientEnums.lsStartFlows) Then
                        Return "Yes"
                    Else
                        Return "No"
                    End If
                Else
                End If
            Case 127
                If ShowTransientFeatures() Then
                    If AbsoluteTime = eTransientStartModeEnum.tstSimulationTime Then
                        Return "Start Time"
                    Else
                        Return "Event"
                    End If
                Else
                End If
            Case 128
                If ShowTransientFeatures() Then
                    ' Same rule as the grid cells: an event parameter of zero or more means the
                    ' event exists.
                    If mvarEventParameter(TransientEnums.lsStartFlows) >= 0 Then
                        Return "Exists"
                    Else
                        Return "Does Not Exist"
                    End If
                Else
                End If
            Case 129
                If ShowTransientFeatures() Then
                    If mvarEventParameter(TransientEnums.lsFreeOutfall) >= 0 Then
                        Return "Exists"
                    Else
                        Return "Does Not Exist"
                    End If
                Else
                End If
            Case 112
                If mvarOptimizeFlag = OptimizeFlagEnum.optflagSizeTank Then
                    Return "Sized"
                ElseIf mvarOptimizeFlag = OptimizeFlagEnum.optflagCostInSizing Then
                    Return "Cost in Sizing"
                ElseIf mvarOptimizeFlag = OptimizeFlagEnum.optflagReportOnly Then
                    Return "Cost Report Only"
                Else
                    Return "None"
                End If
        End Select

    End Function

    ''' <summary>
    ''' Searches the 1-based selection array linearly over its first mvarNumMDParameters entries and
    ''' returns the position of Param. It returns 0 when Param is absent, because the function value
    ''' starts at 0. For example, with selections 114, 115, 103, asking for 103 returns 3 and asking
    ''' for 120 returns 0.
    ''' </summary>
    Public Function MDParamIndex(ByRef Param As Integer) As Integer
        If EXE_Mode Then
            On Error Resume Next
        End If
        Dim Index As Integer
        For Index = 1 To mvarNumMDParameters
            If mvarMDParameters(Index) = Param Then
                ' Returns at the first match, so an earlier position wins over any later one.
                MDParamIndex = Index
                Return MDParamIndex
            End If
        Next Index

        Return MDParamIndex

    End Function
    Public Sub SetJctTypeMDParam(ByRef Param As Integer, ByRef Selected As Boolean)
        If EXE_Mode Then
            On Error Resume Next
        End If

        ' -----------------------------------------------------------------------------------------
        ' This routine supports the grid display and generating the individual message
        ' if a row is removed or cleared from the model data grid.
        ' -----------------------------------------------------------------------------------------

        Dim Index As Integer
        Dim iTemp As Integer

        ' A position of 0 means not selected. Adding therefore happens only for a new ID, and
        ' removal only for an ID already present. Selecting an ID already in the list, or clearing
        ' one that is not in it, changes nothing.
        iTemp = MDParamIndex(Param)
        If Selected And iTemp = 0 Then
            ' Grows the array by one and appends, so selections keep the order in which they were
            ' chosen and element 0 stays unused.
            mvarNumMDParameters = mvarNumMDParameters + 1
            ReDim Preserve mvarMDParameters(mvarNumMDParameters)
            mvarMDParameters(mvarNumMDParameters) = Param
        ElseIf Not Selected And iTemp > 0 Then
            ' Removal shifts the later entries down one slot and then shrinks the array. For
            ' example, clearing 115 from 114, 115, 103 gives 114, 103 with a count of 2.
            For Index = (iTemp + 1) To mvarNumMDParameters
                mvarMDParameters(Index - 1) = mvarMDParameters(Index)
            Next Index
            mvarNumMDParameters = mvarNumMDParameters - 1
            ReDim Preserve mvarMDParameters(mvarNumMDParameters)
        End If

    End Sub
    ''' <summary>
    ''' Adds ID and label pairs for the parameters the user may choose. Dictionary.Add throws on a
    ''' key that is already present, so the caller's dictionary must not already hold these IDs. In
    ''' EXE_Mode such an error only skips that one Add.
    ''' </summary>
    Friend Sub GetJctTypeMDParamDictionary(ByRef LocalDictionary As Dictionary(Of Integer, String))
        If EXE_Mode Then
            On Error Resume Next
        End If

        With LocalDictionary
            .Add(114, "Reservoir Model")
            .Add(116, "Known Parameters Initially")
            .Add(115, "Liquid Elevation")
            .Add(103, "Surface Pressure")
            .Add(104, "Density")
            .Add(134, "Update Density With Temperature")
            ' Temperature and Balance Energy are offered only below complexity level 100.
            If ComplexityLevel < 100 Then .Add(105, "Temperature")
            .Add(117, "Tank Bottom Elevation")
            .Add(118, "Tank Height")
            .Add(119, "Tank Area")
            .Add(120, "Tank Polytropic Constant")
            .Add(130, "Maximum Pressure")
            .Add(131, "Minimum Pressure")
            If ComplexityLevel < 100 Then .Add(106, "Balance Energy")
            .Add(108, "Pipe K Factors")
            .Add(111, "Pipe Depth As Elevation")
            .Add(109, "Pipe Depth")
            ' The nine transient IDs are offered only when transient features are shown, matching
            ' the gates in both formatters.
            If ShowTransientFeatures() Then
                .Add(121, "Transient Model")
                .Add(122, "First Transient Data Exists")
                .Add(123, "Second Transient Data Exists")
                .Add(124, "Absolute Transient Data")
                .Add(125, "Transient Special Condition")
                .Add(126, "Repeat Transient")
                .Add(127, "Transient Start")
                .Add(128, "First Event")
                .Add(129, "Second Event")
            End If
            ' The sizing and cost IDs appear only when automated sizing is used anywhere.
            If IsAutomatedSizingUsedAny() Then
                .Add(112, "Sizing Level")
                .Add(113, "Cost Library")
            End If
        End With
    End Sub

    ''' <summary>
    ''' A parameter counts as selected when MDParamIndex finds it at a position above 0.
    ''' </summary>
    Friend Function JctTypeMDParamIsSelected(ByVal iMDParam As Integer) As Boolean
        JctTypeMDParamIsSelected = MDParamIndex(iMDParam) > 0
    End Function
    ''' <summary>
    ''' Sets each list item's check state from whether its Value, read as a parameter ID, is in this
    ''' tank's selection. List positions start at 0, while the selection array is 1-based.
    ''' </summary>
    Friend Sub SelectJctTypeMDParamsInListBox(ByVal LocalList As AFTCheckedListBox)
        With LocalList
            For iMDParam As Integer = 0 To .AFTList.Count - 1
                .SetItemChecked(iMDParam, Me.JctTypeMDParamIsSelected(LocalList.AFTList.Item(iMDParam).Value))
            Next iMDParam
        End With
    End Sub
    Public Function GetCustomHeader() As String
        GetCustomHeader = "[Reservoir List]"
    End Function

    ''' <summary>
    ''' Moves, copies or clears one slot in the five parallel per-pipe arrays: K in, K out, loss
    ''' type, R_D, and depth or elevation. These arrays must stay in step so that slot i describes
    ''' the junction's i-th pipe, which is the pipe the grid formatters pair with PipeNumber(i).
    ''' </summary>
    Public Sub ShiftPipeValues(ByRef FromIndex As Integer, ByRef ToIndex As Integer, Optional ByRef OtherJctIndex As Integer = -1)
        'This function assumes that the indexes are valid, and the value are
        'being moved and not deleted.  This must be handled elsewhere.

        If EXE_Mode Then
            On Error Resume Next
        End If

        Dim i As Integer
        Dim TempK_In As Single
        Dim TempK_Out As Single
        Dim TempLossType As Single
        Dim Temp_R_D As Single
        Dim TempPipeDepthElev As Single

        'If the passed-in Junction index is valid (>= 0), then copy values from that
        'given junction to the place specified by the ToIndex.
        'Otherwise, do a generic cut and paste.
        If OtherJctIndex >= 0 Then
            ' Copy mode: when OtherJctIndex is 0 or more, slot FromIndex of that junction's tank
            ' is copied into slot ToIndex here, and nothing is shifted.
            With JctObj(OtherJctIndex).JTank
                mvarK_In(ToIndex) = .K_In(FromIndex)
                mvarK_Out(ToIndex) = .K_Out(FromIndex)
                mvarLossType(ToIndex) = .LossType(FromIndex)
                mvarR_D(ToIndex) = .R_D(FromIndex)
                mvarPipeDepthElev(ToIndex) = .PipeDepthElev(FromIndex)
            End With

            'Get the first set of values
        ElseIf FromIndex > 0 And ToIndex > 0 Then
            ' Move mode: the FromIndex entry is saved, the entries between the two slots shift one
            ' place toward FromIndex, and the saved entry lands at ToIndex.
            TempK_In = mvarK_In(FromIndex)
            TempK_Out = mvarK_Out(FromIndex)
            TempLossType = mvarLossType(FromIndex)
            Temp_R_D = mvarR_D(FromIndex)
            TempPipeDepthElev = mvarPipeDepthElev(FromIndex)

            ' For example, moving slot 2 to slot 4 in a, b, c, d saves b, gives slots 2 and 3 the
            ' values c and d, and gives slot 4 the value b. The result is a, c, d, b.
            If FromIndex < ToIndex Then

                'Shift these values
                For i = FromIndex To ToIndex - 1
                    mvarK_In(i) = mvarK_In(i + 1)
                    mvarK_Out(i) = mvarK_Out(i + 1)
                    mvarLossType(i) = mvarLossType(i + 1)
                    mvarR_D(i) = mvarR_D(i + 1)
                    mvarPipeDepthElev(i) = mvarPipeDepthElev(i + 1)
                Next i
            Else
                ' Moving slot 4 to slot 2 runs downward: d is saved, slots 4 and 3 take c and b,
                ' and slot 2 takes d, giving a, d, b, c. When FromIndex equals ToIndex this loop
                ' does not run and the saved values are written back unchanged.
                For i = FromIndex To ToIndex + 1 Step -1
                    mvarK_In(i) = mvarK_In(i - 1)
                    mvarK_Out(i) = mvarK_Out(i - 1)
                    mvarLossType(i) = mvarLossType(i - 1)
                    mvarR_D(i) = mvarR_D(i - 1)
                    mvarPipeDepthElev(i) = mvarPipeDepthElev(i - 1)
                Next i
            End If

            'Replace these values at the "toindex" location
            mvarK_In(ToIndex) = TempK_In
            mvarK_Out(ToIndex) = TempK_Out
            mvarLossType(ToIndex) = TempLossType
            mvarR_D(ToIndex) = Temp_R_D
            mvarPipeDepthElev(ToIndex) = TempPipeDepthElev

            'If we are doing a copy, just set the stuff at the ToIndex
        ElseIf ToIndex > 0 Then
            ' With no usable FromIndex, the ToIndex slot in all five arrays is reset to zero.
            mvarK_In(ToIndex) = 0
            mvarK_Out(ToIndex) = 0
            mvarLossType(ToIndex) = 0
            mvarR_D(ToIndex) = 0
            mvarPipeDepthElev(ToIndex) = 0
        End If
    End Sub
End Class
