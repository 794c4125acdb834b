' Reads a tank junction's settings from a separator-delimited data string, sets default values for
' a new tank, and works out the tank's starting liquid level and per-pipe hydrostatic pressures.
' InitializeJctType sizes the per-pipe arrays and creates the tank-volume data set and the two
' transient data sets, which ParseJctTypeData and the Clear methods later call into.
' ParseJctTypeData reads fields in a fixed order through the shared position IPos, clears and
' refills the data sets, and adjusts the tank type for converted or version 0/1 data. It ends by
' calling SetInitialElevationData, which turns the parsed values and units into levels in feet, a
' density, and pipe depths, elevations and pressures that serve as both current and steady values.
Partial Friend Class Tank
    '                                               = 2 if tank elevation variable is provided

    Public Sub ParseJctTypeData(ByRef DataString As String, ByRef IPos As Integer, ByRef SepType As Integer, ByRef CustomJctDataOnly As Boolean, ByRef DataStringVersion As Integer, ByRef ErrFlag As Integer, Optional ByRef OrigFileAppNum As GlobalDeclarations.appNumbers = GlobalDeclarations.appNumbers.appNumberCurrent, Optional ByRef ConvertFromVer As Single = 0)
        'UPGRADE_NOTE: Bits was upgraded to Bits_Renamed.
		Dim Trash As String, PData As Single, IsTrash As Boolean
		Dim Index As Integer
        Dim JctIndex As Integer
        Dim Bits_Renamed As Integer
        ' In EXE mode a failed read does not stop the parse, and later fields are still read from
        ' wherever IPos stands.
        If EXE_Mode Then On Error Resume Next
		
		IsTrash = False
		' Each Get...Data call moves IPos past one field, so the reads below must follow the exact
		' field order of the string, and skipping or reordering one shifts every later value.
		' Per-pipe loss data is read only for a full record, as one group of five fields for each
		' pipe from 1 to NumJctTypePipes.
		If Not CustomJctDataOnly Then
			For Index = 1 To NumJctTypePipes
                GetSingleData(DataString, IPos, SepType, mvarK_In(Index), ErrFlag)
                GetSingleData(DataString, IPos, SepType, mvarK_Out(Index), ErrFlag)
				If Not IsTrash Then
                    GetIntegerData(DataString, IPos, SepType, mvarLossType(Index), ErrFlag)
                    GetSingleData(DataString, IPos, SepType, mvarR_D(Index), ErrFlag)
                    GetSingleData(DataString, IPos, SepType, mvarPipeDepthElev(Index), ErrFlag)
                End If
			Next Index
		End If
		
		If Not IsTrash Then
            ' PData is a local that is not kept, and reading it moves IPos past this field so that
            ' DepthUnits and the later fields line up.
            GetSingleData(DataString, IPos, SepType, PData, ErrFlag)
            GetStringData(DataString, IPos, SepType, DepthUnits, ErrFlag, True)
        End If
        GetSingleData(DataString, IPos, SepType, SurfacePressure, ErrFlag)
        GetStringData(DataString, IPos, SepType, SurfacePressureUnits, ErrFlag, True)
        If Not IsTrash Then
            GetSingleData(DataString, IPos, SepType, Density, ErrFlag)
            GetStringData(DataString, IPos, SepType, DensityUnits, ErrFlag, True)
        End If
        GetSingleData(DataString, IPos, SepType, Temperature, ErrFlag)
        GetStringData(DataString, IPos, SepType, TemperatureUnits, ErrFlag, True)
        GetIntegerData(DataString, IPos, SepType, BalanceEnergy, ErrFlag)
		GetIntegerData(DataString, IPos, SepType, BalanceConcentration, ErrFlag)
        If Not IsTrash Then
            GetIntegerData(DataString, IPos, SepType, UsePipeElevation, ErrFlag)
        End If
        If Not CustomJctDataOnly And Not IsTrash Then
            GetIntegerData(DataString, IPos, SepType, mvarOptimizeFlag, ErrFlag)
			' The cost description and the fluid name both pass through AddFluidComma before they
			' are stored.
			GetStringData(DataString, IPos, SepType, Trash, ErrFlag)
			JctCostDBDesc = AddFluidComma(Trash)
		End If
        GetStringData(DataString, IPos, SepType, Trash, ErrFlag)
		FluidName = AddFluidComma(Trash)
		
		' Only version 0 strings carry this extra integer. It sets the parent junction's
		' KbaseComponentType, or sets it to -1 when ErrFlag is nonzero after the read.
		If DataStringVersion = 0 Then
            If CustomJctDataOnly = False Then
                GetIntegerData(DataString, IPos, SepType, Bits_Renamed, ErrFlag)
                If ErrFlag = 0 Then
                    JctObj(ParentJctIndex).KbaseComponentType = Bits_Renamed
                Else
                    JctObj(ParentJctIndex).KbaseComponentType = -1
                End If
                Bits_Renamed = 0
            End If
        End If

        ' The tank type, initial-state and geometry fields are read for both full and custom-only
        ' records, and TankType, KnownParametersInitially and LiquidSurfaceType chosen here decide
        ' how SetInitialElevationData reads LiquidElevation.
        GetIntegerData(DataString, IPos, SepType, TankType, ErrFlag)
        GetIntegerData(DataString, IPos, SepType, LiquidSurfaceType, ErrFlag)
        GetSingleData(DataString, IPos, SepType, LiquidElevation, ErrFlag)
        GetStringData(DataString, IPos, SepType, LiquidElevationUnits, ErrFlag, True)
        GetIntegerData(DataString, IPos, SepType, KnownParametersInitially, ErrFlag)
        GetSingleData(DataString, IPos, SepType, TankElevationBottom, ErrFlag)
        GetStringData(DataString, IPos, SepType, TankElevationBottomUnits, ErrFlag, True)
        GetSingleData(DataString, IPos, SepType, TankHeight, ErrFlag)
        GetStringData(DataString, IPos, SepType, TankHeightUnits, ErrFlag, True)
		GetIntegerData(DataString, IPos, SepType, UseTankVolumeData, ErrFlag)
        GetSingleData(DataString, IPos, SepType, TankArea, ErrFlag)
        GetStringData(DataString, IPos, SepType, TankAreaUnits, ErrFlag, True)
        GetSingleData(DataString, IPos, SepType, PolytropicConstant, ErrFlag)
		
        ' The volume data set is emptied before its embedded data are parsed, so points from an
        ' earlier load are not mixed with the new ones.
        ClearAllTankVolumeData()
        mvarTankVolumeData.ParseDataSetData(DataString, IPos)
        If Not CustomJctDataOnly Then
            GetIntegerData(DataString, IPos, SepType, TransientModel, ErrFlag)
            GetIntegerData(DataString, IPos, SepType, PctDependentValues, ErrFlag)
            ' The local starts with the current value, so the property gets its old value back if
            ' the read leaves the local unchanged.
            Bits_Renamed = TransientSpecialCondition
            GetIntegerData(DataString, IPos, SepType, Bits_Renamed, ErrFlag)
            TransientSpecialCondition = Bits_Renamed
            GetIntegerData(DataString, IPos, SepType, mvarRepeatTransient(0), ErrFlag)
            GetIntegerData(DataString, IPos, SepType, mvarRepeatTransient(1), ErrFlag)
            Bits_Renamed = AbsoluteTime
            GetIntegerData(DataString, IPos, SepType, Bits_Renamed, ErrFlag)
            AbsoluteTime = Bits_Renamed
            ' There are two event definitions, indices 0 and 1, and each one is eight fields long.
            For JctIndex = 0 To 1
                GetIntegerData(DataString, IPos, SepType, mvarEventParameter(JctIndex), ErrFlag)
                GetIntegerData(DataString, IPos, SepType, mvarEventOperator(JctIndex), ErrFlag)
                GetSingleData(DataString, IPos, SepType, mvarEventValue(JctIndex), ErrFlag)
                GetStringData(DataString, IPos, SepType, mvarEventValueUnits(JctIndex), ErrFlag, True)
                GetIntegerData(DataString, IPos, SepType, mvarEventFirstLocation(JctIndex), ErrFlag)
                GetIntegerData(DataString, IPos, SepType, mvarEventFirstObject(JctIndex), ErrFlag)
                GetIntegerData(DataString, IPos, SepType, mvarEventSecondLocation(JctIndex), ErrFlag)
                GetIntegerData(DataString, IPos, SepType, mvarEventSecondObject(JctIndex), ErrFlag)
            Next JctIndex
            ' ClearAllTransientData takes Index ByRef, so a variable is passed instead of a
            ' literal. Each set is cleared just before its own data are parsed.
            Index = 0
            ClearAllTransientData(Index)
            mvarTransientData(0).ParseDataSetData(DataString, IPos)
            Index = 1
            ClearAllTransientData(Index)
            mvarTransientData(1).ParseDataSetData(DataString, IPos)

            If Not CustomJctDataOnly Then
                GetSingleData(DataString, IPos, SepType, PressureMax, ErrFlag)
                GetStringData(DataString, IPos, SepType, PressureMaxUnits, ErrFlag, True)
                GetSingleData(DataString, IPos, SepType, PressureMin, ErrFlag)
                GetStringData(DataString, IPos, SepType, PressureMinUnits, ErrFlag, True)
            End If
        End If
        ' These thermal and finite-tank fields are read for both full and custom-only records.
        GetIntegerData(DataString, IPos, SepType, HeatType, ErrFlag)
        GetSingleData(DataString, IPos, SepType, InitialTankVolume, ErrFlag)
        GetStringData(DataString, IPos, SepType, InitialTankVolume_Units, ErrFlag, True)
        GetIntegerData(DataString, IPos, SepType, FiniteTankThermodynamics, ErrFlag)
        GetBooleanData(DataString, IPos, SepType, UpdateDensityWithTemperature, ErrFlag)
        GetStringData(DataString, IPos, SepType, FiniteTankHeat_Units, ErrFlag, True)
        GetBooleanData(DataString, IPos, SepType, KnownInitialConditions, ErrFlag)
        GetBooleanData(DataString, IPos, SepType, UseHighAccuracyTransientMethod, ErrFlag)
		
        If Not CustomJctDataOnly Then
            ' When PctDependentValues is 0, the first Y group of each non-empty transient set is
            ' relabelled with the units of the quantity it holds. An open tank with a sinusoidal
            ' model gets liquid elevation units, an open tank with a hydrograph model or a closed
            ' tank gets surface pressure units, and a finite tank that does not use known heat and
            ' volume gets maximum pressure units.
            If PctDependentValues = 0 Then
                Select Case TankType
                    Case 0 'Open Tank
                        If TransientModel = 1 Then 'Sinusoidal Transient
                            If mvarTransientData(0).NumDataPoints > 0 Then mvarTransientData(0).YUnits(1) = LiquidElevationUnits
                            If mvarTransientData(1).NumDataPoints > 0 Then mvarTransientData(1).YUnits(1) = LiquidElevationUnits
                        ElseIf TransientModel = 2 Then 'HydroGraph Transient
                            If mvarTransientData(0).NumDataPoints > 0 Then mvarTransientData(0).YUnits(1) = SurfacePressureUnits
                            If mvarTransientData(1).NumDataPoints > 0 Then mvarTransientData(1).YUnits(1) = SurfacePressureUnits
                        ElseIf TransientModel = 3 Then 'Equation Transient
                            ' Equation transients keep the units they were parsed with, and only
                            ' WriteLog is called.
                            WriteLog()
                        End If
                    Case 1 'Closed Tank
                        If mvarTransientData(0).NumDataPoints > 0 Then mvarTransientData(0).YUnits(1) = SurfacePressureUnits
                        If mvarTransientData(1).NumDataPoints > 0 Then mvarTransientData(1).YUnits(1) = SurfacePressureUnits
                    Case 2 'Finite Tank
                        'HydroStatic Transient
                        If FiniteTankThermodynamics = FiniteTankThermodynamicType.KnownHeatAndVolume Then
                        Else
                            If mvarTransientData(0).NumDataPoints > 0 Then mvarTransientData(0).YUnits(1) = PressureMaxUnits
                            If mvarTransientData(1).NumDataPoints > 0 Then mvarTransientData(1).YUnits(1) = PressureMaxUnits
                        End If
                End Select
            End If
        End If

        ' Data that came from the Fathom application keeps a finite tank only when GetAppNumber
        ' returns 1. Otherwise the finite tank becomes an open tank.
        If OrigFileAppNum = appNumbers.appNumberFathom Then
            Dim ComputeCode As String = ""
            If GetAppNumber(ComputeCode) <> 1 Then
                If TankType = 2 Then 'Finite
                    TankType = 0 'Open
                End If
            End If
        End If
        ' For version 0 and 1 strings the tank is forced open, and its liquid elevation and units
        ' are taken from the parent junction. This overrides what was read above, including the
        ' result of the Fathom check.
        If DataStringVersion <= 1 Then
            TankType = 0
            LiquidElevationUnits = JctObj(ParentJctIndex).ElevationUnits
            LiquidElevation = JctObj(ParentJctIndex).Elevation
        End If

        'Set the Liquid Height and Elevation Initially
        SetInitialElevationData()
    End Sub
    ''' <summary>
    ''' Converts the parsed liquid and bottom elevations to feet according to TankType,
    ''' KnownParametersInitially and LiquidSurfaceType, and stores them as current, previous-time
    ''' and steady values. It then fills TankDensity if that is not positive, and works out each
    ''' connected pipe's depth, elevation and hydrostatic pressure from the steady liquid elevation.
    ''' </summary>
    Private Sub SetInitialElevationData()

        mvarLiquidElevationFt = 0 'Current Value of Liquid Elevation of Tank (ft)
        BottomTankElevationFt = 0
        mvarLiquidHeightFt = 0 'Current Value of Liquid Height in Tank (ft)
        ' The results stay at zero when LiquidElevationUnits has no units and the tank is not
        ' closed, which covers an open or finite tank without units. They also stay at zero for
        ' any TankType other than 0, 1 or 2.
        If UnitsExist(Me.LiquidElevationUnits) = True Or Me.TankType = 1 Then 'Closed tank must have pressure initially
            Select Case Me.TankType
                Case 0
                    ' An open tank is measured from a bottom of zero, so its height and its
                    ' elevation are the same number.
                    mvarLiquidElevationFt = Me.LiquidElevation * Convert_To_Feet(Me.LiquidElevationUnits)
                    BottomTankElevationFt = 0
                    mvarLiquidHeightFt = mvarLiquidElevationFt

                Case 1, 2
                    ' FlowRateOut is reset only for closed and finite tanks.
                    FlowRateOut = 0.0#
                    Select Case Me.KnownParametersInitially
                        'Full or KnownElevation initially
                        Case 0, 2
                            Select Case Me.LiquidSurfaceType
                                Case 0 'Elevation of the Liquid Surface is Known Initially
                                    If UnitsExist(Me.LiquidElevationUnits) Then
                                        mvarLiquidElevationFt = Me.LiquidElevation * Convert_To_Feet(Me.LiquidElevationUnits)
                                    Else
                                        mvarLiquidElevationFt = 0.0#
                                    End If
                                    If UnitsExist(Me.TankElevationBottomUnits) Then
                                        BottomTankElevationFt = Me.TankElevationBottom * Convert_To_Feet(Me.TankElevationBottomUnits)
                                    Else
                                        BottomTankElevationFt = 0
                                    End If
                                    ' For example, LiquidElevation 50 ft and TankElevationBottom
                                    ' 10 ft give a liquid height of 40 ft. A surface below the
                                    ' bottom gives a negative height, and the code does not clamp
                                    ' it.
                                    mvarLiquidHeightFt = mvarLiquidElevationFt - BottomTankElevationFt
                                Case 1 'Height of Liquid is Known Initially
                                    If UnitsExist(Me.LiquidElevationUnits) Then
                                        mvarLiquidHeightFt = Me.LiquidElevation * Convert_To_Feet(Me.LiquidElevationUnits)
                                    Else
                                        mvarLiquidHeightFt = 0.0#
                                    End If
                                    If UnitsExist(Me.TankElevationBottomUnits) Then
                                        BottomTankElevationFt = Me.TankElevationBottom * Convert_To_Feet(Me.TankElevationBottomUnits)
                                    Else
                                        BottomTankElevationFt = 0.0#
                                    End If
                                    ' Here LiquidElevation holds a height, so 40 ft of liquid over
                                    ' a 10 ft bottom gives an elevation of 50 ft. The same field
                                    ' and units carry either meaning, and LiquidSurfaceType
                                    ' chooses which one.
                                    mvarLiquidElevationFt = mvarLiquidHeightFt + BottomTankElevationFt
                            End Select
                        ' An empty tank gets a liquid height of 0 and a liquid elevation equal
                        ' to the bottom elevation.
                        Case 1 'Empty initially
                            mvarLiquidHeightFt = 0.0#
                            mvarLiquidElevationFt = 0.0#
                            If UnitsExist(Me.TankElevationBottomUnits) Then
                                BottomTankElevationFt = Me.TankElevationBottom * Convert_To_Feet(Me.TankElevationBottomUnits)
                            Else
                                BottomTankElevationFt = 0.0#
                            End If
                            ' For example, a bottom at 10 ft gives a liquid elevation of 10 ft and
                            ' a height of 0.
                            mvarLiquidElevationFt = BottomTankElevationFt
                    End Select
            End Select
        End If

        ' The previous-time and steady copies start equal to the current values, so the first time
        ' step sees no change in level.
        mvarLiquidElevationPreviousTimeFt = mvarLiquidElevationFt
        mvarLiquidHeightPreviousTimeFt = mvarLiquidHeightFt
        LiquidHeightSteady = mvarLiquidHeightFt
        LiquidElevationSteady = mvarLiquidElevationFt

        Dim i As Integer
        ' A positive TankDensity is kept as it is. Otherwise it is set to 0 and replaced only when
        ' the chosen density has units.
        If TankDensity <= 0.0# Then
            TankDensity = 0.0#
            ' The system-wide density is used when VariableProperties is 0 or ConstantDensity is
            ' -1. Otherwise the tank's own Density and DensityUnits are used, and both cases are
            ' converted through Convert_To_lbm_ft3.
            If SystemData.VariableProperties = 0 Or SystemData.ConstantDensity = -1 Then 'Constant fluid density
                If UnitsExist(SystemData.DensityUnits) = True Then
                    TankDensity = SystemData.Density * Convert_To_lbm_ft3(SystemData.DensityUnits)
                End If
            Else
                If UnitsExist(DensityUnits) = True Then
                    TankDensity = Density * Convert_To_lbm_ft3(DensityUnits)
                End If
            End If
        End If
        ' This step needs a parent junction and depth units. The loop runs over the parent's
        ' NumberOfPipes, which must not exceed mvarMaxNumPipes, the upper bound the arrays
        ' received in InitializeJctType.
        If ParentJctIndex > 0 And UnitsExist(DepthUnits) = True Then
            For i = 1 To JctObj(ParentJctIndex).NumberOfPipes
                ' When UsePipeElevation is -1, the stored value is an absolute connection
                ' elevation, and depth is measured down from the steady liquid elevation. For
                ' example, a surface at 50 ft and a pipe at 42 ft give a depth of 8 ft.
                If UsePipeElevation = -1 Then
                    mvarPipeElevFt(i) = Convert_To_Feet(DepthUnits) * mvarPipeDepthElev(i) 'Current Absolute Elevation of the Pipe's Tank Connection
                    mvarPipeDepthFt(i) = LiquidElevationSteady - mvarPipeElevFt(i) 'Current Relative Depth of the Pipe's Tank Connection
                    mvarPipeDepthFtSteady(i) = mvarPipeDepthFt(i)
                    ' For example, TankDensity 62.4 and a depth of 10 ft, with G equal to
                    ' 32.17404, give 624 × 0.0069444438888889 ≈ 4.33. A connection above the
                    ' surface has a negative depth and gets a pressure of 0.
                    mvarPipeHydroPressurePsid(i) = TankDensity * mvarPipeDepthFt(i) * G * 0.0069444438888889 / 32.17404
                    If mvarPipeHydroPressurePsid(i) < 0 Then mvarPipeHydroPressurePsid(i) = 0
                Else
                    ' Otherwise the stored value is a depth below the surface, and the elevation
                    ' is worked out from it. For example, a surface at 50 ft and a depth of 8 ft
                    ' give an elevation of 42 ft.
                    mvarPipeDepthFt(i) = Convert_To_Feet(DepthUnits) * mvarPipeDepthElev(i) 'Current Relative Depth of the Pipe's Tank Connection
                    mvarPipeDepthFtSteady(i) = mvarPipeDepthFt(i)
                    mvarPipeHydroPressurePsid(i) = TankDensity * mvarPipeDepthFt(i) * G * 0.0069444438888889 / 32.17404
                    If mvarPipeHydroPressurePsid(i) < 0 Then mvarPipeHydroPressurePsid(i) = 0
                    mvarPipeElevFt(i) = LiquidElevationSteady - mvarPipeDepthFt(i) 'Current Absolute Elevation of the Pipe's Tank Connection
                End If
            Next i
        End If
    End Sub
    ''' <summary>
    ''' Empties one transient data set (0 or 1) and resets it to NumYGroups Y groups, with X in
    ''' PreferredUnits entry 24 and every Y group labelled "None". When TerminateObject is True, the
    ''' set becomes Nothing and nothing else is reset, so it has to be created again before its next
    ''' use, as InitializeJctType does.
    ''' </summary>
    Public Sub ClearAllTransientData(ByRef Index As Integer, Optional ByRef TerminateObject As Boolean = False, Optional ByVal NumYGroups As Integer = 1)
        Dim i As Integer

        If TerminateObject Then
            mvarTransientData(Index) = Nothing 'Destroy the object explicitly
            Exit Sub
        End If
        With mvarTransientData(Index)
            .ClearAllXYData()
            .ResetNumYGroups(NumYGroups)
            .XUnits = ParameterData.PreferredUnits(24) 'seconds
            For i = 1 To NumYGroups
                .YUnits(i) = "None"
            Next i
        End With

    End Sub
    ''' <summary>
    ''' Appends one time/value point to transient set Index through AddXYData. The returned value is
    ''' kept in Answer and not passed on.
    ''' </summary>
    Public Sub AddTransientData(ByRef Index As Integer, ByRef Time As Single, ByRef Trans As Single)
        Dim Answer As Integer
        If EXE_Mode Then On Error Resume Next

        With mvarTransientData(Index)
            Answer = .AddXYData(Time, Trans)
        End With
    End Sub
    ''' <summary>
    ''' Does the same reset as ClearAllTransientData, but for the single tank-volume set with X
    ''' units "feet" and one Y group. When TerminateObject is True, the set is released instead.
    ''' </summary>
    Public Sub ClearAllTankVolumeData(Optional ByRef TerminateObject As Boolean = False)
        If TerminateObject Then
            mvarTankVolumeData = Nothing
            Exit Sub
        End If
        With mvarTankVolumeData
            .ClearAllXYData()
            .ResetNumYGroups(1)
            .XUnits = "feet"
            .YUnits(1) = "None"
        End With
    End Sub
    ''' <summary>
    ''' Sets a new tank's defaults and returns its name, its maximum pipe count and SpcCond -1
    ''' through the ByRef arguments. It must run before ParseJctTypeData, which clears and fills the
    ''' data sets created here and writes into the per-pipe arrays.
    ''' </summary>
    Public Sub InitializeJctType(ByRef JctName As String, ByRef MaxNumPipes As Integer, ByRef SpcCond As Integer)
        Dim Index As Integer
        If EXE_Mode Then On Error Resume Next

        JctName = JctTypeName 'Component Name
        MaxNumPipes = mvarMaxNumPipes
        SpcCond = -1
        mvarMaxNumPipes = MaxNumPipes
        ' ReDim gives indices 0 to mvarMaxNumPipes, so the 1-based pipe loops fit. It also drops
        ' any per-pipe values that were held before.
        ReDim mvarK_In(mvarMaxNumPipes)
        ReDim mvarK_Out(mvarMaxNumPipes)
        ReDim mvarLossType(mvarMaxNumPipes)
        ReDim mvarR_D(mvarMaxNumPipes)
        ReDim mvarPipeDepthElev(mvarMaxNumPipes)
        ReDim mvarPipeDepthFt(mvarMaxNumPipes)
        ReDim mvarPipeElevFt(mvarMaxNumPipes)
        ReDim mvarPipeDepthFtSteady(mvarMaxNumPipes)
        ReDim mvarPipeHydroPressurePsid(mvarMaxNumPipes)
        DepthUnits = "None"
        SurfacePressure = 1.0#
        SurfacePressureUnits = "None"
        DensityUnits = "None"
        TemperatureUnits = "None"
        BalanceEnergy = 0
        BalanceConcentration = 0
        UsePipeElevation = ComponentData.ParameterData.TankDefaultUseElevation 'Make default flag value = False .ElevationFlag = -1 But could be biased in opposite Direction!
        UseTankVolumeData = 0 'If zero then LiquidHeight is used to find Volume, otherwise TankVolumeData is used
        ' A new RawDataSet replaces any earlier volume set, and ClearAllTankVolumeData and the
        ' parse later work on this object.
        mvarTankVolumeData = New RawDataSet
        With mvarTankVolumeData
            .ResetNumYGroups(1)
            .XUnits = "feet"
            .YUnits(1) = "None"
        End With
        TankType = 0
        'For openings
        KnownParametersInitially = 0
        IsReferencePressure = True
        LiquidElevationUnits = "None"
        TankElevationBottom = 0.0#
        TankElevationBottomUnits = "None"
        TankHeight = 0.0#
        TankHeightUnits = "None"
        PolytropicConstant = 1.0#
        LiquidSurfaceType = 0 'Elevation of the Liquid Surface is Known Initially
        TankArea = 0.0#
        TankAreaUnits = "None"
        PressureMax = 0.0#
        PressureMaxUnits = "None"
        PressureMin = 0.0#
        PressureMinUnits = "None"
        HeatType = 0
        InitialTankVolume = 0.0#
        InitialTankVolume_Units = "None"
        FiniteTankHeat_Units = "None"
        FiniteTankThermodynamics = FiniteTankThermodynamicType.Adiabatic
        KnownInitialConditions = True 'For Finite tanks
        UseHighAccuracyTransientMethod = False
        mvarOptimizeFlag = 0
        JctCostDBDesc = "NA"
        FluidName = "None"
        ' Both transient sets start empty with one Y group, and every event field except the units
        ' starts at -1.
        For Index = 0 To 1
            mvarTransientData(Index) = New RawDataSet
            With mvarTransientData(Index)
                .ResetNumYGroups(1)
                .XUnits = ParameterData.PreferredUnits(24) 'seconds
                .YUnits(1) = "None"
            End With
            mvarEventParameter(Index) = -1
            mvarEventOperator(Index) = -1
            mvarEventValueUnits(Index) = "None"
            mvarEventFirstLocation(Index) = -1
            mvarEventFirstObject(Index) = -1
            mvarEventSecondLocation(Index) = -1
            mvarEventSecondObject(Index) = -1
        Next Index
        PctDependentValues = 0 'Boolean Flag on Whether Transient Data is as (0) Does not exist
        TransientSpecialCondition = 0 'Special Condition
        mvarRepeatTransient(0) = 0 'Number of times to Repeat Transient Condition
        mvarRepeatTransient(1) = 0
        AbsoluteTime = 0 'Variable that describes the time description corresponding to the Transient Factor
        TransientModel = 0
        UpdateDensityWithTemperature = True

        'Logic Flags for the Junction Type
        JctHasPipeValues = True
        JctHasRestrictedArea = False
        JctHasConstraints = False
        JctHasEvents = True
        JctHasCostData = True
        JctSupportsSpecialCondition = False
        JctSupportsTransientData = True 'True for all, False for initial boundary condition nodes
        JctSupportsTransientDataInOutfile = False
        JctSupportsReferencePressure = False
        JctDirectionalType = False

        'Miscellaneous Variables:
        NumTransientOutput = 0
        NumTransientDataTypes = 0

    End Sub
End Class
