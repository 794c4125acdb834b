' Handles the tank side of a junction: per-pipe depth and hydrostatic pressure, a check of the
' initial liquid level against the tank's bottom and top, copying tank settings from another tank
' junction, adding points to the tank volume curve, and building the property-check list.
' JctConnectionsOK and JctPropertiesOK add entries to the shared arrays mvarPropDefString and
' mvarPropDefStatus, raising mvarNumPropDefs each time, with status 1 for pass and 0 for fail.
' These two functions only ever add to that counter. InitialLiquidLevelOK turns the liquid level,
' bottom elevation and tank height into feet and compares them. It stores mvarLiquidElevationFt,
' which UpdatePipeDepthData then uses as the reference surface for every pipe.
Partial Friend Class Tank


    ''' <summary>
    ''' Walks each pipe on the parent junction and makes depth and elevation agree with the liquid
    ''' surface. By default it derives depth from the pipe elevation; with UseUserDepth True it
    ''' derives elevation from the depth instead. It then turns that depth into a hydrostatic
    ''' pressure for the pipe.
    ''' </summary>
    Public Sub UpdatePipeDepthData(Optional ByRef UseUserDepth As Boolean = False)

        Dim k, PipesConnectToTank As Integer
        ' The pipe count comes from the parent junction, so the per-pipe arrays are used from
        ' index 1 up to that count.
        PipesConnectToTank = JctObj(ParentJctIndex).NumberOfPipes
        For k = 1 To PipesConnectToTank
            If UseUserDepth = False Then
                ' Depth is measured downward from the liquid surface. For example, a surface at 20
                ' ft and a pipe at 5 ft give a depth of 15 ft. A pipe above the surface gets a
                ' negative depth.
                mvarPipeDepthFt(k) = mvarLiquidElevationFt - mvarPipeElevFt(k)
            Else
                mvarPipeElevFt(k) = mvarLiquidElevationFt - mvarPipeDepthFt(k)
            End If
            ' Pressure is density times depth times G, scaled by the fixed factors. If G equals
            ' 32.17404 the quotient is 1, so density 62.4 and depth 10 give 62.4 × 10 × 0.0069444
            ' ≈ 4.33.
            mvarPipeHydroPressurePsid(k) = TankDensity * mvarPipeDepthFt(k) * G * 0.0069444438888889 / 32.17404
            ' A pipe above the liquid surface would have a negative depth and so a negative
            ' pressure, so the value is clamped to zero.
            If mvarPipeHydroPressurePsid(k) < 0.0F Then mvarPipeHydroPressurePsid(k) = 0.0F
        Next

    End Sub


	''' <summary>
	''' Returns True with an empty message unless the level check runs and fails. As a side effect
	''' it sets the liquid elevation and height in feet, the bottom elevation, and TankHeightFt. It
	''' may also replace TankHeight with the volume curve's top.
	''' </summary>
	Public Function InitialLiquidLevelOK(ByRef ErrorMessage As String) As Boolean

		' Reset first so that every early exit below leaves TankHeightFt at zero rather than a
		' stale value.
		TankHeightFt = 0.0F

		InitialLiquidLevelOK = True
		ErrorMessage = "" 'no error

		If XTSEnabled = False Then Exit Function 'don't check if XTS is turned off

		' Steady analyses skip the check and report success.
		If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then Exit Function
		' TankType 0 has no level check; only types 1 and 2 go on.
		If TankType = 0 Then Exit Function

		'check if tank data sets exist

		If UnitsExist(TankHeightUnits) = False Then Exit Function
		' If any needed unit set is missing, the function exits reporting success.
		' JctPropertiesOK's unit entries flag those cases instead.
		If UnitsExist(LiquidElevationUnits) = False Then Exit Function
		If UnitsExist(TankElevationBottomUnits) = False Then Exit Function


		' Only values 0 and 2 check the level. Any other value, including 1 (for which
		' JctPropertiesOK expects pipe elevations), returns True.
		Select Case KnownParametersInitially

			Case 0, 2 'h, P given or P, r given

			    Select Case LiquidSurfaceType


                    ' Surface type 0 means the entered value is an absolute elevation, so height
                    ' is elevation minus bottom. For example, 120 ft with the bottom at 100 ft
                    ' gives a height of 20 ft.
                    Case 0
                        mvarLiquidElevationFt = (LiquidElevation * Convert_To_Feet(LiquidElevationUnits))

                        If UnitsExist(TankElevationBottomUnits) Then
                            BottomTankElevationFt = TankElevationBottom * Convert_To_Feet(TankElevationBottomUnits)
                        Else
                            BottomTankElevationFt = 0.0F
                        End If
                        mvarLiquidHeightFt = mvarLiquidElevationFt - BottomTankElevationFt


                    ' Surface type 1 means the entered value is already a height above the bottom,
                    ' so elevation is that height plus the bottom.
                    Case 1
                        mvarLiquidHeightFt = (LiquidElevation * Convert_To_Feet(LiquidElevationUnits))
                        If UnitsExist(TankElevationBottomUnits) Then
                            BottomTankElevationFt = TankElevationBottom * Convert_To_Feet(TankElevationBottomUnits)
                        Else
                            BottomTankElevationFt = 0.0F
                        End If
                        mvarLiquidElevationFt = mvarLiquidHeightFt + BottomTankElevationFt

                End Select


                ' The tank height is compared in feet against the liquid height below.
                TankHeightFt = TankHeight * Convert_To_Feet(TankHeightUnits)
                ' When volume data is used, the curve's largest X value overwrites TankHeight
                ' itself and is read in TankHeightUnits. AddTankVolumeData stores heights as X.
                If UseTankVolumeData = 1 Then
                    TankHeight = TankVolumeData.GetMaxXValue()
                    TankHeightFt = TankHeight * Convert_To_Feet(TankHeightUnits)
                End If

                ' A negative initial height fails. The message repeats the value as the user
                ' entered it, with its units, and words it for either an elevation or a height.
                If LiquidHeightFt(LiqLevelEnum.LiqLevelInitial) < 0 Then
                    InitialLiquidLevelOK = False
                    If LiquidSurfaceType = 0 Then
                        ErrorMessage = "The initial liquid elevation is below the bottom of the tank."
                        ErrorMessage = ErrorMessage & vbCrLf
                        ErrorMessage = ErrorMessage & vbCrLf & "The initial liquid elevation is " & FormatStandard(LiquidElevation, True) & " " & LiquidElevationUnits & "."
                        ErrorMessage = ErrorMessage & vbCrLf & "The bottom tank elevation is " & FormatStandard(TankElevationBottom, True) & " " & TankElevationBottomUnits & "."
                    Else
                        ErrorMessage = "The initial liquid height is negative and thus below the tank bottom."
                        ErrorMessage = ErrorMessage & vbCrLf
                        ErrorMessage = ErrorMessage & vbCrLf & "The initial liquid height is " & FormatStandard(LiquidElevation, True) & " " & LiquidElevationUnits & "."
                    End If
                ElseIf LiquidHeightFt(LiqLevelEnum.LiqLevelInitial) > TankHeightFt Then
                    ' A liquid height above the tank top fails for every tank type.
                    InitialLiquidLevelOK = False
                    ErrorMessage = "The initial liquid height is above the top of the tank."
                    ErrorMessage = ErrorMessage & vbCrLf
                    ' The height is in feet here, so it is converted back to TankHeightUnits to
                    ' match the tank height shown on the next line.
                    ErrorMessage = ErrorMessage & vbCrLf & "The initial liquid height is " & FormatStandard(LiquidHeightFt(LiqLevelEnum.LiqLevelInitial) * GetConversionFactor(0, "feet", TankHeightUnits), True) & " " & TankHeightUnits & "."
                    ErrorMessage = ErrorMessage & vbCrLf & "The tank height is " & FormatStandard(TankHeight, True) & " " & TankHeightUnits & "."
                ElseIf LiquidHeightFt(LiqLevelEnum.LiqLevelInitial) = TankHeightFt Then
                    ' A tank filled exactly to the top fails only for TankType 2, which needs room
                    ' for gas. Other types pass.
                    If TankType = 2 Then
                        InitialLiquidLevelOK = False
                        ErrorMessage = "The closed tank is completely full of liquid. A non-zero gas volume is required."
                        ErrorMessage = ErrorMessage & vbCrLf
                        ErrorMessage = ErrorMessage & vbCrLf & "The initial liquid height is " & FormatStandard(LiquidHeightFt(LiqLevelEnum.LiqLevelInitial) * GetConversionFactor(0, "feet", TankHeightUnits), True) & " " & TankHeightUnits & "."
                        ErrorMessage = ErrorMessage & vbCrLf & "The tank height is " & FormatStandard(TankHeight, True) & " " & TankHeightUnits & "."
                    End If
                End If

        End Select

    End Function


	''' <summary>
	''' Copies only the optimize flag from the other tank.
	''' </summary>
	Public Sub CopyOptimizationData(ByRef OtherTank As Tank)
		' In EXE mode, runtime errors here are skipped rather than raised.
		If EXE_Mode = True Then On Error Resume Next
        With OtherTank
            mvarOptimizeFlag = .OptimizeFlag
        End With

    End Sub


	''' <summary>
	''' Copies tank settings only when the source junction's JctType is 2, reading them from its
	''' JTank. For any other type this tank is left unchanged. In EXE mode, errors are skipped line
	''' by line.
	''' </summary>
	Public Sub CopyJctTypeFrom(ByRef OtherJct As JunctionCommon)

		Dim k As Integer

		If EXE_Mode = True Then On Error Resume Next

		If OtherJct.JctType = 2 Then
			With OtherJct.JTank
                DepthUnits = .DepthUnits
                SurfacePressure = .SurfacePressure
                SurfacePressureUnits = .SurfacePressureUnits

                Density = .Density
                DensityUnits = .DensityUnits

                Temperature = .Temperature
                TemperatureUnits = .TemperatureUnits

                BalanceEnergy = .BalanceEnergy
                BalanceConcentration = .BalanceConcentration

                TankType = .TankType

                LiquidSurfaceType = .LiquidSurfaceType
                LiquidElevation = .LiquidElevation
                LiquidElevationUnits = .LiquidElevationUnits

                KnownParametersInitially = .KnownParametersInitially

                TankElevationBottom = .TankElevationBottom
                TankElevationBottomUnits = .TankElevationBottomUnits
                TankHeight = .TankHeight
                TankHeightUnits = .TankHeightUnits

                UseTankVolumeData = .UseTankVolumeData

                PolytropicConstant = .PolytropicConstant

				PressureMax = .PressureMax
				PressureMaxUnits = .PressureMaxUnits
				PressureMin = .PressureMin
				PressureMinUnits = .PressureMinUnits

				TankArea = .TankArea
				TankAreaUnits = .TankAreaUnits
                ' The volume curve is cleared before the source curve is copied in, so the result
                ' holds only the source's points.
                ClearAllTankVolumeData(False)
                TankVolumeData.CopyMeFrom(.TankVolumeData)

				UsePipeElevation = .UsePipeElevation

				' Per-pipe data is copied for the source junction's pipe count. This tank's arrays
				' must hold at least that many entries.
				For k = 1 To OtherJct.NumberOfPipes
					mvarK_In(k) = .K_In(k)
					mvarK_Out(k) = .K_Out(k)
					mvarLossType(k) = .LossType(k)
					mvarR_D(k) = .R_D(k)
					mvarPipeDepthElev(k) = .PipeDepthElev(k)
				Next k

				' The optimize flag is copied through the shared helper so both copy paths behave
				' the same.
				CopyOptimizationData(OtherJct.JTank)


				FluidName = .FluidName
				PctDependentValues = .PctDependentValues

                TransientSpecialCondition = .TransientSpecialCondition
                RepeatTransient(0) = .RepeatTransient(0)
                RepeatTransient(1) = .RepeatTransient(1)

				AbsoluteTime = .AbsoluteTime

				' Two event slots, 0 and 1, are copied. Each slot's transient data is cleared and
				' then refilled from the source.
				For k = 0 To 1
					mvarEventParameter(k) = .EventParameter(k)
					mvarEventOperator(k) = .EventOperator(k)
                    mvarEventValue(k) = .EventValue(k)
                    mvarEventValueUnits(k) = .EventValueUnits(k)
                    mvarEventFirstLocation(k) = .EventFirstLocation(k)
                    mvarEventFirstObject(k) = .EventFirstObject(k)
                    mvarEventSecondLocation(k) = .EventSecondLocation(k)
                    mvarEventSecondObject(k) = .EventSecondObject(k)

                    Call ClearAllTransientData(k, False, 1)

                    mvarTransientData(k).CopyMeFrom(.TransientData(k))

                Next k
				TransientModel = .TransientModel
                HeatType = .HeatType

				InitialTankVolume = .InitialTankVolume
				InitialTankVolume_Units = .InitialTankVolume_Units

                FiniteTankThermodynamics = .FiniteTankThermodynamics
                FiniteTankHeat_Units = .FiniteTankHeat_Units
				UpdateDensityWithTemperature = .UpdateDensityWithTemperature

                KnownInitialConditions = .KnownInitialConditions
                UseHighAccuracyTransientMethod = .UseHighAccuracyTransientMethod
            End With
        End If
    End Sub


    ''' <summary>
    ''' Adds one volume-curve point with height as X and diameter as Y. The returned point index is
    ''' not used. In EXE mode, errors are skipped.
    ''' </summary>
    Public Sub AddTankVolumeData(ByRef Height As Single, ByRef diameter As Single)
		Dim pointIndex As Integer

		If EXE_Mode = True Then On Error Resume Next

        pointIndex = mvarTankVolumeData.AddXYData(Height, diameter, 1, -2, False)

    End Sub

    ''' <summary>
    ''' Adds one "Pipe Connections" check entry. It passes only when the parent has between 1 and
    ''' mvarMaxNumPipes pipes, inclusive.
    ''' </summary>
    Public Function JctConnectionsOK(ByRef Parent As JunctionCommon) As Boolean
		'return whether the junction number of pipes is within limits
		JctConnectionsOK = True

		If Parent.NumberOfPipes < 1 Or Parent.NumberOfPipes > mvarMaxNumPipes Then JctConnectionsOK = False
		' The stored pipe count follows the parent's count whether or not the check passes.
		If NumJctTypePipes <> Parent.NumberOfPipes Then NumJctTypePipes = Parent.NumberOfPipes

		'add to properties check array
		mvarNumPropDefs = mvarNumPropDefs + 1

		mvarPropDefString(mvarNumPropDefs) = "Pipe Connections"


		If JctConnectionsOK = True Then
			mvarPropDefStatus(mvarNumPropDefs) = 1
		Else
			mvarPropDefStatus(mvarNumPropDefs) = 0
		End If


    End Function


    ''' <summary>
    ''' Each check adds one named entry with a status of 1 or 0. The result becomes False as soon as
    ''' any entry fails, and later entries are still added. The pipe depth units are always checked.
    ''' </summary>
    Public Function JctPropertiesOK(ByRef Parent As JunctionCommon, ByRef AllowExtendedResults As Boolean) As Boolean

        JctPropertiesOK = True

        'add depth to properties check array
        mvarNumPropDefs = mvarNumPropDefs + 1

        mvarPropDefString(mvarNumPropDefs) = "Pipe Depth Units"

        If UnitsExist(DepthUnits) = False Then
            JctPropertiesOK = False
            mvarPropDefStatus(mvarNumPropDefs) = 0
        Else
            mvarPropDefStatus(mvarNumPropDefs) = 1
        End If

        ' KnownParametersInitially 0 adds both the level and the pressure entries, 1 adds only
        ' pressure, and 2 adds only level. The level entry's label follows LiquidSurfaceType.
        Select Case KnownParametersInitially

            Case 0, 2

                'Check initial level or pressure
                mvarNumPropDefs = mvarNumPropDefs + 1

                If LiquidSurfaceType = 0 Then
                    mvarPropDefString(mvarNumPropDefs) = "Liquid Surface Elevation"
                Else
                    mvarPropDefString(mvarNumPropDefs) = "Liquid Height"
                End If

                If UnitsExist(LiquidElevationUnits) = False Then
                    JctPropertiesOK = False
                    mvarPropDefStatus(mvarNumPropDefs) = 0
                Else
                    mvarPropDefStatus(mvarNumPropDefs) = 1
                End If

        End Select


        'check initial surface pressure if known
        Select Case KnownParametersInitially

            Case 0, 1

                mvarNumPropDefs = mvarNumPropDefs + 1
                mvarPropDefString(mvarNumPropDefs) = "Surface Pressure"

                If UnitsExist(SurfacePressureUnits) = False Then
                    JctPropertiesOK = False
                    mvarPropDefStatus(mvarNumPropDefs) = 0
                Else
                    mvarPropDefStatus(mvarNumPropDefs) = 1
                End If

        End Select

        ' Density is checked only when variable properties are on and constant density is off. A
        ' zero density fails even if its units exist.
        If SystemData.VariableProperties > 0 And SystemData.ConstantDensity = 0 Then
            mvarNumPropDefs = mvarNumPropDefs + 1
            mvarPropDefString(mvarNumPropDefs) = "Density"
            If UnitsExist(DensityUnits) = False Or Density = 0.0 Then
                JctPropertiesOK = False
                mvarPropDefStatus(mvarNumPropDefs) = 0
            Else
                mvarPropDefStatus(mvarNumPropDefs) = 1
            End If
        End If


        ' Temperature units are checked only when initial conditions are known and heat transfer
        ' is modeled.
        If KnownInitialConditions = True Then
            If IsHeatTransferModeled() = True Then
                mvarNumPropDefs = mvarNumPropDefs + 1
                mvarPropDefString(mvarNumPropDefs) = "Temperature"
                If UnitsExist(TemperatureUnits) = False Then
                    JctPropertiesOK = False
                    mvarPropDefStatus(mvarNumPropDefs) = 0
                Else
                    mvarPropDefStatus(mvarNumPropDefs) = 1
                End If
            End If
        End If

        ' Tank types 1 and above add three separate entries, one each for the units of area,
        ' bottom elevation and height.
        If TankType >= 1 Then

            mvarNumPropDefs = mvarNumPropDefs + 1

            mvarPropDefString(mvarNumPropDefs) = "Tank Area"

            If UnitsExist(TankAreaUnits) = False Then
                JctPropertiesOK = False
                mvarPropDefStatus(mvarNumPropDefs) = 0
            Else
                mvarPropDefStatus(mvarNumPropDefs) = 1
            End If
        End If


        'add tank elevation
        If TankType >= 1 Then

            mvarNumPropDefs = mvarNumPropDefs + 1

            mvarPropDefString(mvarNumPropDefs) = "Tank Bottom Elevation"

            If UnitsExist(TankElevationBottomUnits) = False Then
                JctPropertiesOK = False
                mvarPropDefStatus(mvarNumPropDefs) = 0
            Else
                mvarPropDefStatus(mvarNumPropDefs) = 1
            End If
        End If


        'add tank height
        If TankType >= 1 Then

            mvarNumPropDefs = mvarNumPropDefs + 1

            mvarPropDefString(mvarNumPropDefs) = "Tank Height"

            If UnitsExist(TankHeightUnits) = False Then
                JctPropertiesOK = False
                mvarPropDefStatus(mvarNumPropDefs) = 0
            Else
                mvarPropDefStatus(mvarNumPropDefs) = 1
            End If
        End If

        ' Type 2 needs a positive polytropic constant; zero or a negative value fails.
        If TankType = 2 Then
            mvarNumPropDefs = mvarNumPropDefs + 1
            mvarPropDefString(mvarNumPropDefs) = "Polytropic Constant"
            If PolytropicConstant <= 0.0 Then
                JctPropertiesOK = False
                mvarPropDefStatus(mvarNumPropDefs) = 0
            Else
                mvarPropDefStatus(mvarNumPropDefs) = 1
            End If
        End If

        'Interface when pipe elevation needed
        Select Case KnownParametersInitially

            ' With KnownParametersInitially 1, pipe positions must be given as elevations. On
            ' failure, the entry's label is replaced by a message explaining why.
            Case 1

                mvarNumPropDefs = mvarNumPropDefs + 1
                mvarPropDefString(mvarNumPropDefs) = "Pipe Depth/Elevation Data"
                If UsePipeElevation = 0 Then
                    mvarPropDefString(mvarNumPropDefs) = "Pipe Depth Not Defined When Liquid Surface Level is Unknown"
                    JctPropertiesOK = False
                    mvarPropDefStatus(mvarNumPropDefs) = 0
                Else
                    mvarPropDefStatus(mvarNumPropDefs) = 1
                End If

        End Select


        ' AbsoluteTime 1 means a single event with unprefixed labels, and 2 or more adds a second
        ' event. Event value units are checked only when the event parameter's type is 2 or less.
        If AbsoluteTime >= 1 And EventParameterType(EventParameter(0)) <= 2 Then

            If AbsoluteTime = 1 Then

                mvarNumPropDefs = mvarNumPropDefs + 1
                mvarPropDefString(mvarNumPropDefs) = "Event Value"

            Else

                mvarNumPropDefs = mvarNumPropDefs + 1
                mvarPropDefString(mvarNumPropDefs) = "First Event Value"

            End If

            If UnitsExist(EventValueUnits(0)) = False Then
                JctPropertiesOK = False
                mvarPropDefStatus(mvarNumPropDefs) = 0
            Else
                mvarPropDefStatus(mvarNumPropDefs) = 1
            End If

        End If


        If AbsoluteTime >= 2 And EventParameterType(EventParameter(1)) <= 2 Then

            mvarNumPropDefs = mvarNumPropDefs + 1

            mvarPropDefString(mvarNumPropDefs) = "Second Event Value"

            If UnitsExist(EventValueUnits(1)) = False Then
                JctPropertiesOK = False
                mvarPropDefStatus(mvarNumPropDefs) = 0
            Else
                mvarPropDefStatus(mvarNumPropDefs) = 1
            End If

        End If


        If AbsoluteTime >= 1 Then

            If AbsoluteTime = 1 Then

                mvarNumPropDefs = mvarNumPropDefs + 1

                mvarPropDefString(mvarNumPropDefs) = "Event Operator"

            Else

                mvarNumPropDefs = mvarNumPropDefs + 1

                mvarPropDefString(mvarNumPropDefs) = "First Event Operator"

            End If

            ' An operator value of 2 or any negative value fails the entry.
            If EventOperator(0) = 2 Or EventOperator(0) < 0 Then
                JctPropertiesOK = False
                mvarPropDefStatus(mvarNumPropDefs) = 0
            Else
                mvarPropDefStatus(mvarNumPropDefs) = 1
            End If

        End If

        If AbsoluteTime >= 2 Then

            mvarNumPropDefs = mvarNumPropDefs + 1

            mvarPropDefString(mvarNumPropDefs) = "Second Event Operator"

            If EventOperator(1) = 2 Or EventOperator(1) < 0 Then
                JctPropertiesOK = False
                mvarPropDefStatus(mvarNumPropDefs) = 0
            Else
                mvarPropDefStatus(mvarNumPropDefs) = 1
            End If

        End If


        If AbsoluteTime >= 1 Then

            ' Parameter 31 treats the operator as the number of a multi-condition event. Every
            ' simple event listed under it must use an operator other than equal-to.
            If EventParameter(0) = 31 Then

                If AbsoluteTime = 1 Then

                    mvarNumPropDefs = mvarNumPropDefs + 1

                    mvarPropDefString(mvarNumPropDefs) = "Multi-Condition Operator"

                Else

                    mvarNumPropDefs = mvarNumPropDefs + 1

                    mvarPropDefString(mvarNumPropDefs) = "First Event Multi-Condition Operator"

                End If

                If EventOperator(0) > 0 Then
                    ' The lookup key is "M" plus the operator padded to three digits, so operator
                    ' 7 gives "M007". Each listed event name is then looked up in the simple event
                    ' list.
                    If TransientEventMultiConditionList.ContainsKey("M" & Format(EventOperator(0), "000")) Then
                        With TransientEventMultiConditionList("M" & Format(EventOperator(0), "000"))
                            For Each EventName As String In .Events
                                ' Each member event overwrites the entry's status in turn, but
                                ' once any member fails the function result stays False.
                                If TransientEventSimpleList(EventName).Data.EventOperator = operatorEnum.operatorEqualTo Then
                                    JctPropertiesOK = False
                                    mvarPropDefStatus(mvarNumPropDefs) = 0
                                Else
                                    mvarPropDefStatus(mvarNumPropDefs) = 1
                                End If
                            Next EventName
                        End With
                    End If
                End If

            End If

        End If

        If AbsoluteTime >= 2 Then

            ' Same multi-condition check as above, applied to the second event slot.
            If EventParameter(1) = 31 Then

                mvarNumPropDefs = mvarNumPropDefs + 1

                mvarPropDefString(mvarNumPropDefs) = "Second Event Multi-Condition Operator"

                If EventOperator(1) > 0 Then
                    If TransientEventMultiConditionList.ContainsKey("M" & Format(EventOperator(1), "000")) Then
                        With TransientEventMultiConditionList("M" & Format(EventOperator(1), "000"))
                            For Each EventName As String In .Events
                                ' As with the first event, the function result stays False once
                                ' any member event uses equal-to.
                                If TransientEventSimpleList(EventName).Data.EventOperator = operatorEnum.operatorEqualTo Then
                                    JctPropertiesOK = False
                                    mvarPropDefStatus(mvarNumPropDefs) = 0
                                Else
                                    mvarPropDefStatus(mvarNumPropDefs) = 1
                                End If
                            Next EventName
                        End With
                    End If
                End If

            End If

        End If

    End Function
End Class
