' Serializes a tank junction's settings into one comma-separated record, and copies chosen groups
' of settings into this tank from another junction's tank. BuildJctTypeData writes fields in a
' fixed positional order: per-pipe loss and depth values, fluid and tank geometry, the embedded
' volume dataset, the transient and event block, and the thermal flags. When CustomJctDataOnly is
' True it leaves out the per-pipe values, the optimization fields and the transient block.
' CopyJctTypeDataFromGrid walks a checklist grid and, for each checked row, copies the matching
' group of members from the source junction's tank. Before copying it checks the transient model
' and transient units; each problem adds a message to the parent junction's error array and makes
' the method return True.
Option Strict Off
Option Explicit On
Imports DevExpress.XtraEditors
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGrid.Classic
Imports System.Text
Partial Friend Class Tank

    Public Function BuildJctTypeData(Optional ByRef CustomJctDataOnly As Boolean = False) As String
        'Creates string buffer to hold tank data to be stored as part of a project.
        Dim strBuf As New StringBuilder

        ' When EXE_Mode is set, a runtime error in any append is skipped, and the record simply
        ' goes on with the next field.
        If (EXE_Mode) Then On Error Resume Next

        ' Every field below is written with a leading comma, so the finished string itself begins
        ' with a comma, for example ",0.5,1,..." for a tank with one pipe.
        strBuf.Append("") 'Start with no data
        ' Fields are positional, so adding, removing or moving a field shifts every later field in
        ' the record. Custom data leaves out the per-pipe block, the optimize and cost fields and
        ' the transient block.
        If Not CustomJctDataOnly Then
            ' The pipe arrays are 1-based and each pipe writes five values, so three pipes give
            ' fifteen values. With zero pipes the loop writes nothing and the record starts at the
            ' fixed 0.
            For IP As Integer = 1 To NumJctTypePipes
                strBuf.Append("," & CDecimalWrite(ToSTR(mvarK_In(IP))))
                strBuf.Append("," & CDecimalWrite(ToSTR(mvarK_Out(IP))))
                strBuf.Append("," & CDecimalWrite(ToSTR(mvarLossType(IP))))
                strBuf.Append("," & CDecimalWrite(ToSTR(mvarR_D(IP))))
                strBuf.Append("," & CDecimalWrite(ToSTR(mvarPipeDepthElev(IP))))
            Next
        End If

        ' The constant keeps every following field at the same position in the record.
        strBuf.Append(",0") 'Some obsolete data stuff.
        strBuf.Append("," & DepthUnits.Trim)
        strBuf.Append("," & CDecimalWrite(ToSTR(SurfacePressure)))
        strBuf.Append("," & SurfacePressureUnits.Trim)
        strBuf.Append("," & CDecimalWrite(ToSTR(Density)))
        strBuf.Append("," & DensityUnits.Trim)
        strBuf.Append("," & CDecimalWrite(ToSTR(Temperature)))
        strBuf.Append("," & TemperatureUnits.Trim)
        strBuf.Append("," & CDecimalWrite(ToSTR(BalanceEnergy)))
        strBuf.Append("," & CDecimalWrite(ToSTR(BalanceConcentration)))
        strBuf.Append("," & CDecimalWrite(ToSTR(UsePipeElevation)))

        If Not CustomJctDataOnly Then
            strBuf.Append("," & CDecimalWrite(ToSTR(mvarOptimizeFlag)))
            ' The cost description and the fluid name are free text, so they go through
            ' RemoveFluidComma instead of CDecimalWrite before being appended.
            strBuf.Append("," & RemoveFluidComma(JctCostDBDesc, "", True))
        End If
        strBuf.Append("," & RemoveFluidComma(FluidName, "", True))

        ' TankType is written as a number; CopyJctTypeDataFromGrid uses it to decide which
        ' transient models are accepted.
        strBuf.Append("," & CDecimalWrite(ToSTR(TankType)))

        strBuf.Append("," & CDecimalWrite(ToSTR(LiquidSurfaceType)))
        strBuf.Append("," & CDecimalWrite(ToSTR(LiquidElevation)))
        strBuf.Append("," & LiquidElevationUnits.Trim)
        strBuf.Append("," & CDecimalWrite(ToSTR(KnownParametersInitially)))
        strBuf.Append("," & CDecimalWrite(ToSTR(TankElevationBottom)))
        strBuf.Append("," & TankElevationBottomUnits.Trim)
        strBuf.Append("," & CDecimalWrite(ToSTR(TankHeight)))
        strBuf.Append("," & TankHeightUnits.Trim)
        strBuf.Append("," & CDecimalWrite(ToSTR(UseTankVolumeData)))
        strBuf.Append("," & CDecimalWrite(ToSTR(TankArea)))
        strBuf.Append("," & TankAreaUnits.Trim)
        strBuf.Append("," & CDecimalWrite(ToSTR(PolytropicConstant)))

        'Save the volume dataset associated with the tank configuration...
        strBuf.Append("," & mvarTankVolumeData.BuildDataSetData(True))

        If Not CustomJctDataOnly Then
            ' The transient block is written only for full data and holds the model, options, two
            ' repeat flags, two events and two transient tables.
            strBuf.Append("," & CDecimalWrite(ToSTR(TransientModel)))
            strBuf.Append("," & CDecimalWrite(ToSTR(PctDependentValues)))
            strBuf.Append("," & CDecimalWrite(ToSTR(TransientSpecialCondition)))
            ' Index 0 and index 1 belong to the first and second transient tables written further
            ' below.
            strBuf.Append("," & CDecimalWrite(ToSTR(mvarRepeatTransient(0))))
            strBuf.Append("," & CDecimalWrite(ToSTR(mvarRepeatTransient(1))))
            strBuf.Append("," & CDecimalWrite(ToSTR(AbsoluteTime)))

            'N objects are for the 2 events available for each tank
            For n As Integer = 0 To 1
                ' Each event writes eight values, so the two events add sixteen fields.
                strBuf.Append("," & CDecimalWrite(ToSTR(mvarEventParameter(n))))
                strBuf.Append("," & CDecimalWrite(ToSTR(mvarEventOperator(n))))
                strBuf.Append("," & CDecimalWrite(ToSTR(mvarEventValue(n))))
                strBuf.Append("," & mvarEventValueUnits(n).Trim)
                strBuf.Append("," & CDecimalWrite(ToSTR(mvarEventFirstLocation(n))))
                strBuf.Append("," & CDecimalWrite(ToSTR(mvarEventFirstObject(n))))
                strBuf.Append("," & CDecimalWrite(ToSTR(mvarEventSecondLocation(n))))
                strBuf.Append("," & CDecimalWrite(ToSTR(mvarEventSecondObject(n))))
            Next
            ' Both transient tables are embedded whole, in the same way as the volume dataset
            ' above.
            strBuf.Append("," & mvarTransientData(0).BuildDataSetData(True))
            strBuf.Append("," & mvarTransientData(1).BuildDataSetData(True))
            strBuf.Append("," & CDecimalWrite(ToSTR(PressureMax)))
            strBuf.Append("," & PressureMaxUnits.Trim)
            strBuf.Append("," & CDecimalWrite(ToSTR(PressureMin)))
            strBuf.Append("," & PressureMinUnits.Trim)
        End If

        'Write the heat type variable
        strBuf.Append("," & HeatType)

        ' Unlike most numeric fields, HeatType and FiniteTankThermodynamics are appended without
        ' CDecimalWrite, and the boolean flags go through CBooleanWrite.
        strBuf.Append("," & CDecimalWrite(ToSTR(InitialTankVolume)))
        strBuf.Append("," & InitialTankVolume_Units.Trim)
        strBuf.Append("," & FiniteTankThermodynamics)
        strBuf.Append("," & CBooleanWrite(UpdateDensityWithTemperature))
        strBuf.Append("," & FiniteTankHeat_Units.Trim)
        strBuf.Append("," & CBooleanWrite(KnownInitialConditions))
        strBuf.Append("," & CBooleanWrite(UseHighAccuracyTransientMethod))

        ' The built string is returned only here, after every field has been appended.
        BuildJctTypeData = strBuf.ToString

        Exit Function
    End Function
    ''' <summary>
    ''' Returns True if any checked item could not be copied. The reasons are an incompatible
    ''' transient model or mismatched transient units; each adds messages to the parent junction's
    ''' error array, and the members of the failed item are left unchanged.
    ''' </summary>
    Public Function CopyJctTypeDataFromGrid(ByRef SourceJct As JunctionCommon, ByRef GEGrid As C1FlexGridClassic) As Boolean
        'Update(s) members from gridData. Used to update changes to input screen data made by user.
        Dim i As Integer, IP_Match As Integer
        Dim IP_loop As Integer, UnitsString As String = Nothing
        Dim ErrorFlag As Boolean = False
        ' Set to the source junction's tank and released at the end of the method.
        Dim MyTank As Tank
        ' Set only when the transient-model row is processed, and then kept for the rest of the
        ' loop. The two transient-data rows read it, so it affects them only if the model row
        ' comes before them in the grid.
        Dim TransientDataIncompatible As Boolean = False

        If (EXE_Mode) Then On Error Resume Next

        ' Every value copied below comes from this tank of the source junction.
        MyTank = SourceJct.JTank

        ' Rows are handled in grid order, so one item can depend on another processed earlier. For
        ' example, the model check reads this tank's TankType, which the TankType row may already
        ' have replaced.
        For i = 0 To GEGrid.Rows - 1
            ' If the item is visible in the grid, then the corresponding checkbox will be checked and
            ' the item will be a member of the selected set
            If GEGrid.Cell(CellPropertySettings.flexcpChecked, i, 1) = CellCheckedSettings.flexChecked Then
                ' RowData holds a jctTanklistItems value, which selects the group of members to
                ' copy.
                Select Case GEGrid.RowData(i)    'Each jct data type assigned a number
                    Case Tank.jctTanklistItems.jctTanklistTankType
                        TankType = MyTank.TankType

                    Case Tank.jctTanklistItems.jctTanklistKnownParameters
                        KnownParametersInitially = MyTank.KnownParametersInitially

                    Case Tank.jctTanklistItems.jctTanklistLiquidElevation
                        LiquidSurfaceType = MyTank.LiquidSurfaceType
                        LiquidElevation = MyTank.LiquidElevation
                        LiquidElevationUnits = MyTank.LiquidElevationUnits

                    Case Tank.jctTanklistItems.jctTanklistSurfPres
                        SurfacePressure = MyTank.SurfacePressure
                        SurfacePressureUnits = MyTank.SurfacePressureUnits

                    Case Tank.jctTanklistItems.jctTanklistDensity
                        Density = MyTank.Density
                        DensityUnits = MyTank.DensityUnits.Trim

                    Case Tank.jctTanklistItems.jctTanklistTemperature
                        Temperature = MyTank.Temperature
                        TemperatureUnits = MyTank.TemperatureUnits.Trim

                    Case Tank.jctTanklistItems.jctTanklistVolume
                        InitialTankVolume = MyTank.InitialTankVolume
                        InitialTankVolume_Units = MyTank.InitialTankVolume_Units

                    Case Tank.jctTanklistItems.jctTanklistThermodynamics
                        FiniteTankThermodynamics = MyTank.FiniteTankThermodynamics

                    Case Tank.jctTanklistItems.jctTanklistFiniteTankHeatUnits
                        FiniteTankHeat_Units = MyTank.FiniteTankHeat_Units

                    Case Tank.jctTanklistItems.jctTanklistKnownInitialConditions
                        KnownInitialConditions = MyTank.KnownInitialConditions

                    Case Tank.jctTanklistItems.jctTanklistUseHighAccuracyTransientMethod
                        UseHighAccuracyTransientMethod = MyTank.UseHighAccuracyTransientMethod

                    Case Tank.jctTanklistItems.jctTanklistBalEnergy
                        BalanceEnergy = MyTank.BalanceEnergy

                    Case Tank.jctTanklistItems.jctTanklistBalConcentration
                        BalanceConcentration = MyTank.BalanceConcentration

                    Case Tank.jctTanklistItems.jctTanklistTankElevationBottom
                        TankElevationBottom = MyTank.TankElevationBottom
                        TankElevationBottomUnits = MyTank.TankElevationBottomUnits

                    Case Tank.jctTanklistItems.jctTanklistTankHeight
                        TankHeight = MyTank.TankHeight
                        TankHeightUnits = MyTank.TankHeightUnits

                    Case Tank.jctTanklistItems.jctTanklistTankArea
                        ' Area, area units, the volume-data switch and the volume table are copied
                        ' together as one item, so they cannot get out of step with each other.
                        UseTankVolumeData = MyTank.UseTankVolumeData 'For Universal tanks 0-off 1-on
                        TankArea = MyTank.TankArea
                        TankAreaUnits = MyTank.TankAreaUnits
                        ' Clears this tank's volume table before the source table is copied into
                        ' it.
                        ClearAllTankVolumeData(False)
                        TankVolumeData.CopyMeFrom(MyTank.TankVolumeData)

                    Case Tank.jctTanklistItems.jctTanklistPolytropicConstant
                        PolytropicConstant = MyTank.PolytropicConstant

                    Case Tank.jctTanklistItems.jctTanklistPressureMax
                        PressureMax = MyTank.PressureMax
                        PressureMaxUnits = MyTank.PressureMaxUnits

                    Case Tank.jctTanklistItems.jctTanklistPressureMin
                        PressureMin = MyTank.PressureMin
                        PressureMinUnits = MyTank.PressureMinUnits

                    Case Tank.jctTanklistItems.jctTanklistTransientModel
                        TransientDataIncompatible = False
                        ' The check uses this tank's TankType, not the source's. Example: this
                        ' tank is a RigidTank and the source model is LuddingTable, so an error is
                        ' added and TransientModel keeps its old value. Any TankType not listed
                        ' here accepts every model.
                        Select Case TankType
                            Case Tank.TankModels.UniversalTank
                                Select Case MyTank.TransientModel
                                    'The following TransientModel types are not compatible
                                    Case Tank.TransientTypes.TankTempTTX 'Not allowed for UniversalTank, only ConstTempTank
                                        TransientDataIncompatible = True
                                End Select
                            Case Tank.TankModels.RigidTank
                                Select Case MyTank.TransientModel
                                    'The following TransientModel types are not compatible
                                    Case Tank.TransientTypes.LuddingTable 'Not allowed for RigidTank
                                        TransientDataIncompatible = True
                                    Case Tank.TransientTypes.TankTempTTX 'Not allowed for RigidTank, only ConstTempTank
                                        TransientDataIncompatible = True
                                End Select
                            Case Tank.TankModels.ConstantTemperatureTank
                                Select Case MyTank.TransientModel
                                    'The following TransientModel types are not compatible
                                    Case Tank.TransientTypes.LuddingTable 'Not allowed for ConstantTemperatureTank
                                        TransientDataIncompatible = True
                                    Case Tank.TransientTypes.PressureChangeFromSurfacePressure 'Not allowed for ConstantTemperatureTank
                                        TransientDataIncompatible = True
                                End Select
                        End Select
                        If TransientDataIncompatible Then
                            ' The message goes to the parent junction through ParentJctIndex and
                            ' names it by its junction number.
                            GlobalDeclarations.JctObj(ParentJctIndex).AddStringToErrorArray("Junction J" & ToSTR(GlobalDeclarations.JctObj(ParentJctIndex).Number) & " - Invalid Transient Type for currently applied Tank Model")
                            ErrorFlag = True
                        Else
                            TransientModel = MyTank.TransientModel
                        End If

                    Case Tank.jctTanklistItems.jctTanklistKFactors
                        ' If J pipe data has the same number of pipes as N, copy by pipe number - otherwise assume J pipe order in mvarKIn(1) corresponds to N roughly
                        For IP_loop = 1 To NumJctTypePipes
                            ' If this tank and the source junction have the same number of pipes,
                            ' values are copied pipe by pipe. Otherwise every pipe takes the
                            ' source's pipe 1 values; for example, three pipes here and two at the
                            ' source gives all three pipes the values of source pipe 1.
                            If NumJctTypePipes = SourceJct.NumberOfPipes Then IP_Match = IP_loop Else IP_Match = 1
                            mvarK_In(IP_loop) = MyTank.K_In(IP_Match)
                            mvarK_Out(IP_loop) = MyTank.K_Out(IP_Match)
                            mvarLossType(IP_loop) = MyTank.LossType(IP_Match)
                            mvarR_D(IP_loop) = MyTank.R_D(IP_Match)
                        Next IP_loop

                    ' Pipe depths use the same mapping as the K factors, and the elevation switch
                    ' and depth units are copied with them.
                    Case Tank.jctTanklistItems.jctTanklistPipeDepth
                        UsePipeElevation = MyTank.UsePipeElevation
                        DepthUnits = MyTank.DepthUnits
                        ' If J pipe data has the same number of pipes as N, copy by pipe number - otherwise assume J pipe order in mvarKIn(1) corresponds to N roughly
                        For IP_loop = 1 To NumJctTypePipes
                            If NumJctTypePipes = SourceJct.NumberOfPipes Then IP_Match = IP_loop Else IP_Match = 1
                            mvarPipeDepthElev(IP_loop) = MyTank.PipeDepthElev(IP_Match)
                        Next IP_loop

                    Case Tank.jctTanklistItems.jctTanklistOptFlag
                        OptimizeFlag = MyTank.OptimizeFlag

                    Case Tank.jctTanklistItems.jctTanklistFluid
                        FluidName = MyTank.FluidName

                    Case Tank.jctTanklistItems.jctTanklistFirstTransientData
                        ' Skipped when the model row marked the source model as incompatible
                        ' earlier in this call. The expected units are then taken from this tank's
                        ' current TransientModel.
                        If TransientDataIncompatible = False Then
                            ' If not, then find out what the new type's associated transient units will be
                            Select Case TransientModel
                                ' UnitsString is not reset for each row. For a model not listed
                                ' here, it keeps Nothing or the value set by the first
                                ' transient-data row.
                                Case Tank.TransientTypes.NoTransient
                                    UnitsString = "None"
                                Case Tank.TransientTypes.LiquidElevation
                                    UnitsString = LiquidElevationUnits
                                Case Tank.TransientTypes.SurfacePressure
                                    UnitsString = SurfacePressureUnits
                                Case Tank.TransientTypes.VaporPressure
                                    UnitsString = PressureMaxUnits
                            End Select
                            ' Notify if incompatible units
                            If UnitsString <> MyTank.Transient(0).YUnits(1) And UnitsExist(UnitsString) And MyTank.Transient(0).YUnits(1) <> "Percent" Then
                                ' An error is raised only when the expected units differ from the
                                ' source table's units, UnitsExist accepts them, and the source
                                ' units are not "Percent". Because And does not short-circuit, all
                                ' three tests are always evaluated.
                                GlobalDeclarations.JctObj(ParentJctIndex).AddStringToErrorArray("Junction J" & ToSTR(GlobalDeclarations.JctObj(ParentJctIndex).Number) & " - New transient data units (" & MyTank.Transient(0).YUnits(1) & ") do not match original Tank Model/Transient Type units (" & UnitsString & ").")
                                GlobalDeclarations.JctObj(ParentJctIndex).AddStringToErrorArray("  -- Set the transient data units for J" & ToSTR(GlobalDeclarations.JctObj(ParentJctIndex).Number) & " by selecting the correct Tank Model/Transient Type units")
                                GlobalDeclarations.JctObj(ParentJctIndex).AddStringToErrorArray("  -- on the Model/Transient tabs, or by applying changes to the J" & ToSTR(GlobalDeclarations.JctObj(ParentJctIndex).Number) & " Reservoir Model and Transient Type.")
                                ErrorFlag = True
                            Else
                                ' Only after the check passes is the first table cleared and
                                ' refilled from the source. PctDependentValues is copied with it
                                ' because it belongs to the table data.
                                ClearAllTransientData(0, False, 1)
                                Transient(0).CopyMeFrom(MyTank.Transient(0))
                                PctDependentValues = MyTank.PctDependentValues
                            End If
                        End If

                    Case Tank.jctTanklistItems.jctTanklistSecondTransientData
                        If TransientDataIncompatible = False Then
                            ' If not, then find out what the new type's associated transient units will be
                            Select Case TransientModel
                                Case Tank.TransientTypes.NoTransient
                                    UnitsString = "None"
                                Case Tank.TransientTypes.LiquidElevation
                                    UnitsString = LiquidElevationUnits
                                Case Tank.TransientTypes.SurfacePressure
                                    UnitsString = SurfacePressureUnits
                                Case Tank.TransientTypes.VaporPressure
                                    UnitsString = PressureMaxUnits
                            End Select
                            ' Notify if incompatible units
                            If UnitsString <> MyTank.Transient(1).YUnits(1) And UnitsExist(UnitsString) And MyTank.Transient(1).YUnits(1) <> "Percent" Then
                                GlobalDeclarations.JctObj(ParentJctIndex).AddStringToErrorArray("Junction J" & ToSTR(GlobalDeclarations.JctObj(ParentJctIndex).Number) & " - New transient data units (" & MyTank.Transient(1).YUnits(1) & ") do not match original Tank Model/Transient Type units (" & UnitsString & ").")
                                GlobalDeclarations.JctObj(ParentJctIndex).AddStringToErrorArray("  -- Set the transient data units for J" & ToSTR(GlobalDeclarations.JctObj(ParentJctIndex).Number) & " by selecting the correct Tank Model/Transient Type units")
                                GlobalDeclarations.JctObj(ParentJctIndex).AddStringToErrorArray("  -- on the Model/Transient tabs, or by applying changes to the J" & ToSTR(GlobalDeclarations.JctObj(ParentJctIndex).Number) & " Reservoir Model and Transient Type.")
                                ErrorFlag = True
                            Else
                                ' Same as the first table but for index 1. PctDependentValues is
                                ' written again from the same source value, so copying one table
                                ' or both gives the same result.
                                ClearAllTransientData(1, False, 1)
                                Transient(1).CopyMeFrom(MyTank.Transient(1))
                                PctDependentValues = MyTank.PctDependentValues
                            End If
                        End If

                    Case Tank.jctTanklistItems.jctTanklistTransientSpecialCondition
                        TransientSpecialCondition = MyTank.TransientSpecialCondition

                    Case Tank.jctTanklistItems.jctTanklistRepeatTransient
                        ' Both repeat flags are copied as one item, whichever tables are checked.
                        RepeatTransient(0) = MyTank.RepeatTransient(0)
                        RepeatTransient(1) = MyTank.RepeatTransient(1)

                    Case Tank.jctTanklistItems.jctTanklistAbsoluteTime
                        AbsoluteTime = MyTank.AbsoluteTime

                    Case Tank.jctTanklistItems.jctTanklistFirstEvent
                        ' The eight event fields are copied together so the event stays
                        ' consistent; the second event below does the same for index 1.
                        EventParameter(0) = MyTank.EventParameter(0)
                        EventOperator(0) = MyTank.EventOperator(0)
                        EventValue(0) = MyTank.EventValue(0)
                        EventValueUnits(0) = MyTank.EventValueUnits(0)
                        EventFirstLocation(0) = MyTank.EventFirstLocation(0)
                        EventFirstObject(0) = MyTank.EventFirstObject(0)
                        EventSecondLocation(0) = MyTank.EventSecondLocation(0)
                        EventSecondObject(0) = MyTank.EventSecondObject(0)

                    Case Tank.jctTanklistItems.jctTanklistSecondEvent
                        EventParameter(1) = MyTank.EventParameter(1)
                        EventOperator(1) = MyTank.EventOperator(1)
                        EventValue(1) = MyTank.EventValue(1)
                        EventValueUnits(1) = MyTank.EventValueUnits(1)
                        EventFirstLocation(1) = MyTank.EventFirstLocation(1)
                        EventFirstObject(1) = MyTank.EventFirstObject(1)
                        EventSecondLocation(1) = MyTank.EventSecondLocation(1)
                        EventSecondObject(1) = MyTank.EventSecondObject(1)

                    Case Tank.jctTanklistItems.jctTanklistUpdateDensityWithTemperature
                        UpdateDensityWithTemperature = MyTank.UpdateDensityWithTemperature 'for gas line tank density

                End Select
            End If
        Next
        MyTank = Nothing
        ' True means at least one checked item added messages to the parent junction's error
        ' array.
        Return ErrorFlag
    End Function
End Class
