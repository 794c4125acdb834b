#Region "Imports"

Option Explicit On

Imports System.Math

Imports FthCriticalMod
Imports FthFlowMod
Imports FthHydOnlyMod
Imports FthPressureMod

Imports System.Drawing.Drawing2D
Imports C1.Win.C1FlexGrid
Imports FTHGUIUtils

Imports VB = Microsoft.VisualBasic

Imports AFT
Imports AFT.IApp
Imports AbstractComponentNamespace
Imports JunctionComponentNameSpace
Imports PipeComponentNameSpace
Imports EventNamespace
Imports SolveMod
Imports TransientMod
Imports FTHSolverInterface
Imports GraphConstants


Imports System.ServiceModel



Imports System.Xml.Serialization

Imports ProcessFormulaNameSpace

Imports DevExpress.XtraVerticalGrid
Imports DevExpress.XtraGrid

Imports System.Windows.Forms.DataVisualization.Charting


#End Region

''' <summary>
''' Tank component
''' </summary>
Partial Friend Class Tank

#Region "Local Variable Declarations"

    Public FlowRateOut As Double
    ''' <summary>
    ''' Unlike the current elevation fields, this value is kept when the tank drains dry.
    ''' </summary>
    Public LastElevation As Single 'Holds last known elevation, even if tank has drained dry since then
    Public LastPressure As Double

    Private mvarLiquidHeightFt As Single
    Private mvarLiquidHeightPreviousTimeFt As Single

    Private mvarLiquidElevationFt As Double
    Private mvarLiquidElevationPreviousTimeFt As Double

    Public LiquidElevationNewFt As Single
    Public LiquidElevationOldFt As Single

    Public LastGasVolumeFt3 As Single
    Public LastLiquidVolumeFt3 As Single

    Public LastLiquidOverflowed As Boolean
    Public LevelChangeNew As Single
    Public LevelChangeOld As Single

    Public TankDrainedFlag As Boolean
    Public TankDrainedTime As Single

    Public TransientTankPressure As Double
    Public TransientTankTemperature As Double
    Public TransientTankDensity As Double
    Public TransientTankMass As Double
    Public TransientInternalEnergy As Double
    Public TransientVolume As Double

    Public TransientHeatRate As Double
    Public TransientMassInflow As Double
    Public TransientEnergyInflow As Double

    Public DepthUnits As String 'O
    Public SurfacePressure As Single 'O
    Public SurfacePressureUnits As String 'O
    Public Density As Single 'O
    Public DensityUnits As String 'O
    Public Temperature As Single 'O
    Public TemperatureUnits As String 'O


    Public BalanceEnergy As Integer 'DI
    Public BalanceConcentration As Integer 'DI

    Public UsePipeElevation As Integer ' DI Integer as boolean flags
    Public TankType As Integer 'DI
    Public LiquidSurfaceType As Integer 'DI

    Public LiquidElevation As Single 'O Liquid level elevatoin
    Public LiquidElevationUnits As String 'O

    Public KnownParametersInitially As Integer 'DI

    Public TankElevationBottom As Single 'O Elevation at bottom of tank
    Public TankElevationBottomUnits As String 'O
    Public TankHeight As Single 'O Height of tank
    Public TankHeightUnits As String 'O

    Public UseTankVolumeData As Integer 'DI Boolean flag
    Private mvarTankVolumeData As RawDataSet

    Public PolytropicConstant As Single 'I

    Public PressureMax As Single 'I
    Public PressureMaxUnits As String 'I
    Public PressureMin As Single 'I
    Public PressureMinUnits As String 'I

    Public TankArea As Single 'O
    Public TankAreaUnits As String 'O

    Public HeatType As Integer 'DI

    Public InitialTankVolume As Single 'I
    Public InitialTankVolume_Units As String 'O
    Public InitialTankVolumeSolver As Single

    Public FiniteTankHeat_Units As String

    Public FiniteTankThermodynamics As FiniteTankThermodynamicType


    Public KnownInitialConditions As Boolean

    'Transient Tank
    Public UseHighAccuracyTransientMethod As Boolean 'Collect as a checkbox under Method page
    Public Trans_Pressure_Guess As Double
    Public Trans_Temperature_Guess As Double
    Public Trans_NetMassIn_Guess As Double
    Public Trans_NetEnergyIn_Guess As Double
    Public Trans_Rho_Guess As Double
    Public Trans_EnergyDens_Guess As Double
    Public Trans_NetMassIn_Guess_dP As Double
    Public Trans_NetEnergyIn_Guess_dP As Double
    Public Trans_Rho_Guess_dP As Double
    Public Trans_EnergyDens_Guess_dP As Double
    Public Trans_NetMassIn_Guess_dT As Double
    Public Trans_NetEnergyIn_Guess_dT As Double
    Public Trans_Rho_Guess_dT As Double
    Public Trans_EnergyDens_Guess_dT As Double
    Public Trans_Guess_Stage As FiniteTankGuessStage
    Public Trans_Converged As Boolean
    Public Trans_Num_Iterations As Integer

    Public InitialConc() As Double 'O Concentration in tank at start of transoent
    Public ConcsDiff As Boolean 'O Flag indicating concentration in tank differs from that of the mixture in attached pipes at any time after t=0
    ''' <summary>
    ''' The value is -1 until a concentration difference is found.
    ''' </summary>
    Public ConcsDiffAtTime As Single 'Time at which first concentration difference occurs

    Private mvarOptimizeFlag As Integer ' dim
    Public JctCostDBDesc As String 'description of the cost data if the data are from DB

    Public PctDependentValues As Integer ' dim

    Private mvarTransientSpecialCondition As Integer ' dim

    Public AbsoluteTime As Integer ' dim

    Public TransientModel As Integer ' dim

    Public FluidName As String ' dim
    Private mvarNumMDParameters As Integer ' dim
    Private mvarMDParameters() As Integer ' dim
    Private mvarMDStore As DynamicArray ' dim
    Public TankDensity As Single ' dim

    Public JctHasPipeValues As Boolean
    Public JctHasRestrictedArea As Boolean
    Public JctHasCostData As Boolean
    Public JctHasConstraints As Boolean

    Public JctTypeName As String
    Public JctTypeVerNum As Integer
    Public JctSupportsSpecialCondition As Boolean
    Public JctHasEvents As Boolean
    Public JctSupportsTransientData As Boolean
    Public JctDirectionalType As Boolean

    Public JctSupportsReferencePressure As Boolean
    Public JctSupportsTransientDataInOutfile As Boolean

    Public NumTransientOutput As Integer
    Public NumTransientDataTypes As Integer

    Public NumJctTypePopUpLines As Integer

    ''' <summary>
    ''' These hold the user-entered values while solver results are shown in their place, and
    ''' TransferSolverValuesToUser restores them with ResetFlag.
    ''' </summary>
    Private mvarStoredLiquidElevation As Single
    Private mvarStoredSurfacePressure As Single
    Private mvarStoredTemperature As Single

    Public SurfacePressureSteady As Single
    Public TemperatureSteady As Double
    Public VolumeSteady As Double

    Public TransientExists As Boolean

    Public BottomTankElevationFt As Single
    Public TankHeightFt As Single
    Public LiquidHeightSteady As Single

    Public LiquidElevationSteady As Single

    Private mvarResistanceIn() As Single
    Private mvarResistanceOut() As Single
    Public ResistanceDataExists As Boolean

    Public ParentJctIndex As Integer

    Public NumJctTypePipes As Integer
    Private mvarMaxNumPipes As Integer

    Private mvarK_In() As Single
    Private mvarK_Out() As Single
    Private mvarLossType() As Integer
    Private mvarR_D() As Single

    Private mvarPipeDepthElev() As Single
    Private mvarPipeDepthFt() As Single
    Private mvarPipeElevFt() As Single
    Private mvarPipeDepthFtSteady() As Single

    'Surface pressure required to achieve flow in pipe when exit is at gravity liquid height
    '  and back pressure is zero
    'This holds that pressure for each pipe in the system
    Private mvarPipeHydroPressurePsid() As Single

    Public TankOverflowFlag As Boolean
    Public TankOverflowTime As Single

    Public SurfacePressureSolver As Single
    Public SurfacePressureSolverPreviousTime As Single
    Public TemperatureSolver As Single
    ''' <summary>
    ''' This is zero when tank volume data is used instead of a constant area.
    ''' </summary>
    Public TankAreaFt2 As Single

    Public IsReferencePressure As Boolean
    ''' <summary>
    ''' -1 means no limit, and it is set as the start value in SetupInitialSolverData.
    ''' </summary>
    Public PressureMaxSolver As Single
    Public PressureMinSolver As Single

    Public StartIndex As Integer

    Private mvarNumPropDefs As Integer
    Private mvarPropDefString() As String
    Private mvarPropDefStatus() As Integer

    'User option whether to update the density of the tank fluid to that of water as temperature changes
    Public UpdateDensityWithTemperature As Boolean

#End Region

#Region "Functions that need to be defined in each part of the object"
    Private mvarSpecialConditionOptions As Dictionary(Of SpecCondEnum, String)
#End Region

#Region "Get Solver Values for Display after solution"
    ''' <summary>
    ''' Each quantity has one stored slot, shared by the XTS and GSC branches. A call without
    ''' ResetFlag saves the user value and shows the solver value, and a later call with ResetFlag
    ''' puts the saved value back. Two calls in a row without ResetFlag would save the solver value
    ''' over the user value.
    ''' </summary>
    Public Sub TransferSolverValuesToUser(ByRef solverValueType As solverValueTypeEnum, Optional ByRef GSCParameter As Integer = Nothing, Optional ByRef ResetFlag As Boolean = False)

        'The value passed in "solverValueType" is treated as an option
        '(AllValues, XTSValues, GSCValues) to avoid confusion when both XTS and GSC values have to be reset
        If solverValueType = solverValueTypeEnum.solverValueTypeAll Or solverValueType = solverValueTypeEnum.solverValueTypeXTS Then
            'Try to get XTS value first
            If TransientExists Then
                Select Case TransientModel
                    Case 1
                        'Liquid elevation
                        If Not ResetFlag Then
                            mvarStoredLiquidElevation = LiquidElevation
                            LiquidElevation = GetSolverValueInUserUnits(solverValueTypeEnum.solverValueTypeXTS)
                        Else
                            LiquidElevation = mvarStoredLiquidElevation
                        End If

                    Case 2
                        'Surface pressure
                        If Not ResetFlag Then
                            mvarStoredSurfacePressure = SurfacePressure
                            SurfacePressure = GetSolverValueInUserUnits(solverValueTypeEnum.solverValueTypeXTS)
                        Else
                            SurfacePressure = mvarStoredSurfacePressure
                        End If

                End Select
            Else
                'Analyzed like a steady state component
                Select Case TankType
                    Case 1, 2
                        If LiquidSurfaceType = 0 Then
                            'Liquid elevation
                            If Not ResetFlag Then
                                mvarStoredLiquidElevation = LiquidElevation
                                LiquidElevation = mvarLiquidElevationFt * Convert_From_Feet(LiquidElevationUnits)
                            Else
                                LiquidElevation = mvarStoredLiquidElevation
                            End If

                        ElseIf LiquidSurfaceType = 1 Then
                            'Liquid height
                            If Not ResetFlag Then
                                mvarStoredLiquidElevation = LiquidElevation
                                ' For surface type 1 the field LiquidElevation holds a liquid
                                ' height, not an elevation. If the factor for the unit were
                                ' 0.3048, a 10 ft height would show as 3.048.
                                LiquidElevation = mvarLiquidHeightFt * Convert_From_Feet(LiquidElevationUnits)
                            Else
                                LiquidElevation = mvarStoredLiquidElevation
                            End If
                        End If

                End Select
            End If
        End If

        'Get GSC value
        If solverValueType = solverValueTypeEnum.solverValueTypeAll Or solverValueType = solverValueTypeEnum.solverValueTypeGSC Then
            Select Case GSCParameter
                Case solveValueEnum.solveElevation
                    If Not ResetFlag Then
                        mvarStoredLiquidElevation = LiquidElevation
                        LiquidElevation = GetSolverValueInUserUnits(solverValueTypeEnum.solverValueTypeGSC, GSCParameter)
                    Else
                        LiquidElevation = mvarStoredLiquidElevation
                    End If
                Case solveValueEnum.solvePressure
                    If Not ResetFlag Then
                        mvarStoredSurfacePressure = SurfacePressure
                        SurfacePressure = GetSolverValueInUserUnits(solverValueTypeEnum.solverValueTypeGSC, GSCParameter)
                    Else
                        SurfacePressure = mvarStoredSurfacePressure
                    End If
                Case solveValueEnum.solveTemperature
                    If Not ResetFlag Then
                        mvarStoredTemperature = Temperature
                        Temperature = GetSolverValueInUserUnits(solverValueTypeEnum.solverValueTypeGSC, GSCParameter)
                    Else
                        Temperature = mvarStoredTemperature
                    End If

            End Select
        End If

Bye:
        Exit Sub

    End Sub


    ''' <summary>
    ''' The result is 0 and ReturnUnits stays empty when no case matches. Examples are an XTS
    ''' request with TransientExists False, a TransientModel other than 1 or 2, or a
    ''' LiquidSurfaceType other than 0 or 1. SolverValue is also written back to the caller as the
    ''' raw solver-unit value.
    ''' </summary>
    Public Function GetSolverValueInUserUnits(ByRef solverValueType As solverValueTypeEnum, Optional ByRef GSCParameter As Integer = Nothing, Optional ByRef ReturnUnits As String = "", Optional ByRef SolverValue As Single = Nothing) As Single

        'Gets the solve value before being reverted back to user units

        Dim UserValue As Single
        Dim PAmbient As Single
        ReturnUnits = ""

        Select Case solverValueType
            'If the value is calculated: XTS
            Case solverValueTypeEnum.solverValueTypeXTS

                'Return the solved XTS value
                If TransientExists Then
                    'Get XTS value

                    Select Case Me.TransientModel
                        Case 1
                            'Liquid Elevation
                            SolverValue = mvarLiquidElevationFt
                            UserValue = SolverValue * Convert_From_Feet(LiquidElevationUnits)
                            ReturnUnits = LiquidElevationUnits
                        Case 2
                            'Surface pressure
                            SolverValue = SurfacePressureSolver
                            ' The conversion takes the ambient pressure at the junction's first
                            ' elevation, so the displayed pressure depends on that elevation.
                            PAmbient = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(ParentJctIndex).JctElevation(1), 0)

                            UserValue = ConvertPressure(SolverValue, "", SurfacePressureUnits, PAmbient)
                            ReturnUnits = SurfacePressureUnits

                    End Select
                End If

                'If the value is KnownInitially: GSC
            Case solverValueTypeEnum.solverValueTypeGSC

                'Return the solved GSC value
                Select Case GSCParameter

                    'Liquid Elevation
                    Case solveValueEnum.solveElevation
                        'Return the solved surface elevation in user units
                        If LiquidSurfaceType = 0 Then
                            SolverValue = mvarLiquidElevationFt
                            UserValue = SolverValue * Convert_From_Feet(LiquidElevationUnits)
                        ElseIf LiquidSurfaceType = 1 Then
                            SolverValue = mvarLiquidHeightFt
                            UserValue = SolverValue * Convert_From_Feet(LiquidElevationUnits)
                        End If
                        ReturnUnits = LiquidElevationUnits

                        'Surface Pressure
                    Case solveValueEnum.solvePressure
                        SolverValue = SurfacePressureSolver
                        PAmbient = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(ParentJctIndex).JctElevation(1), 0)

                        UserValue = ConvertPressure(SolverValue, "", SurfacePressureUnits, PAmbient)
                        ReturnUnits = SurfacePressureUnits

                        'Temperature
                    Case solveValueEnum.solveTemperature
                        SolverValue = TemperatureSolver
                        UserValue = ConvertTemperature(SolverValue, "", TemperatureUnits)
                        ReturnUnits = TemperatureUnits
                End Select
        End Select

        GetSolverValueInUserUnits = UserValue

    End Function

    Public Sub SetupInitialSolverData(ByRef SolverType As analysisTypeEnum)

        Dim PAmbient As Single
        Dim IsSteadyState As Boolean

        'This subroutine will setup local solver variables during pre-steady and transient Solve for boundary components
        If FrictionOption = frictionTypeEnum.frictionTypeOnlyReynolds Then
            'Only Pressure is the unknown, so use Pambient as the variable
            IsSteadyState = True
        Else
            ' The steady analysis and the pre-steady tank solve both count as steady.
            IsSteadyState = InStr(SolverType.ToString, "Steady") > 0
        End If

        ' This test reads TransientExists as left from the previous run, because it is recomputed
        ' only near the end of this routine.
        If TransientExists = False Then
            'When Solver Type = analysisTypeXTS, at the first iteration, it can change from TransientExists = True to TransientExists = False
            'if no transient data are present
            If IsSteadyState Then SetEpos()
        End If

        '8/27/04
        ConcsDiff = False
        ' A value of -1 marks that no concentration difference has been found yet.
        ConcsDiffAtTime = -1

        'A pressure is known 

        'NOTE: Overwritting STEADY STATE variables
        If KnownParametersInitially = IDXParameter.ReferencePressure Then
            '1.    Surface pressure = Patm (only known Pressure)
            IsReferencePressure = True

        Else
            IsReferencePressure = False
        End If

        If KnownParametersInitially = IDXParameter.KnownPressures Then
            'Tank surface pressure is known. All tank types
            'Solves for elevation only
            PAmbient = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(ParentJctIndex).JTank.LiquidElevationFt(LiqLevelEnum.LiqLevelInitial), 0)
            SurfacePressureSteady = ConvertPressure(SurfacePressure, SurfacePressureUnits, "", PAmbient)
            'For transient, initial condition correspond to INITIAL data. For steady state, initial condition corresponds to LastKnown solve values
            If IsSteadyState Then
                SurfacePressureSolver = SurfacePressureSteady
            Else
                SurfacePressureSolver = ConvertPressure(JctObj(ParentJctIndex).JTank.SurfacePressure, SurfacePressureUnits, "", PAmbient)
            End If
        Else
            'NOTE: Overwritting STEADY STATE variables
            PAmbient = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(ParentJctIndex).JTank.LiquidElevationFt(LiqLevelEnum.LiqLevelInitial), 0)
            SurfacePressureSteady = ConvertPressure(SurfacePressure, SurfacePressureUnits, "", PAmbient)
            'For transient, initial condition correspond to INITIAL data. For steady state, initial condition corresponds to LastKnown solve values
            If IsSteadyState Then
                SurfacePressureSolver = SurfacePressureSteady
            Else
                SurfacePressureSolver = ConvertPressure(JctObj(ParentJctIndex).JTank.SurfacePressure, SurfacePressureUnits, "", PAmbient)
            End If
        End If

        'Set the elevation data
        SetInitialElevationData()

        '3/23/17 Initialize these values here so they will be available in all iterations of
        '  CalcJunction for steady state solve and also for transient solve
        PressureMaxSolver = -1
        PressureMinSolver = -1


        Select Case TankType
            Case TankTypeEnum.tankTypeAtmospheric, TankTypeEnum.tankTypeFinite
                'Atmospheric, finite pressure
                'Liquid height

                TankHeightFt = TankHeight * Convert_To_Feet(TankHeightUnits)

                If UseTankVolumeData = 0 Then
                    'Tank volume data from constant tank area
                    'Area
                    TankAreaFt2 = TankArea * Convert_To_Feet_Squared(TankAreaUnits)

                    'Bounds are incorporated in the raw data, and are set by that data

                    LastLiquidVolumeFt3 = TankAreaFt2 * mvarLiquidHeightFt
                Else
                    'Get volume from volume data
                    TankAreaFt2 = 0

                    'Need to extend the bound if so needed. 12/19/08
                    TankVolumeData.SetupArraysInSolverUnits(-1, -1, -1, False)

                    LastLiquidVolumeFt3 = TankVolumeData.GetInterpolatedValueSolverUnits(mvarLiquidHeightFt, 1, True, 0, False, False, False)
                    'Set tank height from data
                    TankHeight = TankVolumeData.GetMaxXValue
                    TankHeightFt = TankHeight * Convert_To_Feet(TankHeightUnits)
                End If

                If TankType = TankTypeEnum.tankTypeFinite Then
                    'Gas volume at surface pressure
                    'Gas volume = total - liquid

                    If UseTankVolumeData = 0 Then
                        ' The gas volume is the tank volume above the liquid. A 50 ft2 tank 12 ft
                        ' high with 4 ft of liquid gives 50 * (12 - 4) = 400 ft3. Nothing here
                        ' clamps the result, so liquid above the tank height gives a negative gas
                        ' volume.
                        LastGasVolumeFt3 = TankAreaFt2 * (TankHeightFt - mvarLiquidHeightFt)
                    Else
                        LastGasVolumeFt3 = TankVolumeData.GetVolumeAboveTotal(mvarLiquidHeightFt, 1)

                    End If

                    PAmbient = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(ParentJctIndex).JTank.LiquidElevationFt(LiqLevelEnum.LiqLevelInitial), 0)

                    ' Without max-pressure units the limit stays at -1.
                    If CommonStrings.UnitsExist(PressureMaxUnits) Then
                        'pressure max and min values are normally defined, so the units will have been assigned
                        PressureMaxSolver = ConvertPressure(PressureMax, PressureMaxUnits, "", PAmbient)

                        '9/8/04
                        If PressureMaxSolver = 0.0# Then
                            'This setting means there is no limit
                            PressureMaxSolver = -1
                        End If

                    End If


                    '9/5/04
                    If UnitsExist(PressureMinUnits) Then
                        ' Unlike the maximum, a minimum of zero is kept as zero and is not turned
                        ' into -1.
                        PressureMinSolver = ConvertPressure(PressureMin, PressureMinUnits, "", PAmbient)
                    End If

                End If
        End Select

        'Start index for transient data. Initialize to zero
        StartIndex = 0

        'Disable hydraulic transient calculations if the transient condition is anything other than dry tank.
        'If starting a transient with a dry tank, filling will occur as liquid elevation increases.
        'For other transient conditions (event trip, manual signal, etc.), the program is unable to model hydraulic transients in a tank.
        If TransientSpecialCondition < 1 Then
            ' This requires mvarTransientData(0) to be allocated, and the tank counts as transient
            ' only when that first data set's Y values vary.
            TransientExists = mvarTransientData(0).YDataVaries(1)
        Else
            TransientExists = False
        End If

        If TransientControl.DifferenceMethod = CalcMethodEnum.calcMethodSlow Then
            ' For the slow difference method, the previous-time, new and old levels all start at
            ' the current elevation, so the first step sees no level change.
            mvarLiquidElevationPreviousTimeFt = mvarLiquidElevationFt
            'Need to initialize both new and old levels
            LiquidElevationNewFt = mvarLiquidElevationFt
            LiquidElevationOldFt = LiquidElevationNewFt
        End If

        LastLiquidOverflowed = False

        ' Without temperature units, TemperatureSolver keeps whatever value it had from earlier.
        If UnitsExist(TemperatureUnits) Then
            TemperatureSolver = ConvertTemperature(Temperature, TemperatureUnits, "")
        End If

        ' The previous-time pressure starts equal to the current one, so the first transient step
        ' has no pressure jump built in.
        SurfacePressureSolverPreviousTime = SurfacePressureSolver


    Bye:
        Exit Sub

    End Sub

#End Region

    ''' <summary>
    ''' Tank models as the Global Edit check names them, over the TankType codes: 0 the infinite
    ''' reservoir, 1 the finite open tank, 2 the closed (rigid) tank with a gas space.
    ''' </summary>
    Public Enum TankModels
        ConstantTemperatureTank = 0
        UniversalTank = 1
        RigidTank = 2
    End Enum

    ''' <summary>
    ''' Transient types over the TransientModel codes (0-3; VaporPressure is the relief pressure
    ''' model, whose data take the maximum pressure units). The last three are codes no tank
    ''' stores, so no stored model is refused for them.
    ''' </summary>
    Public Enum TransientTypes
        NoTransient = 0
        LiquidElevation = 1
        SurfacePressure = 2
        VaporPressure = 3
        LuddingTable = 4
        TankTempTTX = 5
        PressureChangeFromSurfacePressure = 6
    End Enum

    ''' <summary>
    ''' KnownParametersInitially codes for a tank that does not set the reference pressure:
    ''' 1 the surface pressure is known (level computed), 2 the level is known (pressure computed).
    ''' </summary>
    Public Enum KnownParams
        Surface_Pressure = 1
        Level_Initial = 2
    End Enum

    ''' <summary>
    ''' Liquid surface elevation in ft. LiqLevelInitial is the current level; LiqLevelHydro is the
    ''' level the hydrostatic pressures use during a time step, equal to the current level at the
    ''' start of a run.
    ''' </summary>
    Public Property LiquidElevationFt(ByVal Level As LiqLevelEnum) As Double
        Get
            If Level = LiqLevelEnum.LiqLevelHydro Then Return mvarLiquidElevationPreviousTimeFt
            Return mvarLiquidElevationFt
        End Get
        Set(ByVal Value As Double)
            If Level = LiqLevelEnum.LiqLevelHydro Then
                mvarLiquidElevationPreviousTimeFt = Value
            Else
                mvarLiquidElevationFt = Value
            End If
        End Set
    End Property

    ''' <summary>Liquid height above the tank bottom in ft, with the same two levels.</summary>
    Public Property LiquidHeightFt(ByVal Level As LiqLevelEnum) As Single
        Get
            If Level = LiqLevelEnum.LiqLevelHydro Then Return mvarLiquidHeightPreviousTimeFt
            Return mvarLiquidHeightFt
        End Get
        Set(ByVal Value As Single)
            If Level = LiqLevelEnum.LiqLevelHydro Then
                mvarLiquidHeightPreviousTimeFt = Value
            Else
                mvarLiquidHeightFt = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Depth in ft of a pipe's connection below the liquid surface (negative above it). As with
    ''' PipeElevFt, a PipeIndex of zero or below selects by connection position (1 to
    ''' NumJctTypePipes); a positive PipeIndex is matched against the parent's pipes. No match
    ''' gives 0.
    ''' </summary>
    Public ReadOnly Property PipeDepthFt(ByVal ConnectionIndex As Integer, Optional ByVal PipeIndex As Integer = -1) As Single
        Get
            If PipeIndex <= 0 Then
                If (ConnectionIndex >= 1) And (ConnectionIndex <= NumJctTypePipes) Then Return mvarPipeDepthFt(ConnectionIndex)
            ElseIf ParentJctIndex > 0 Then
                With JctObj(ParentJctIndex)
                    For count As Integer = 1 To .NumberOfPipes
                        If .PipeIndex(count) = PipeIndex Then Return mvarPipeDepthFt(count)
                    Next
                End With
            End If
            Return 0
        End Get
    End Property

    ''' <summary>The volume table (liquid height against volume) used when UseTankVolumeData is set.</summary>
    Public ReadOnly Property TankVolumeData() As RawDataSet
        Get
            Return mvarTankVolumeData
        End Get
    End Property

    ''' <summary>Transient data set 0 or 1; the same as TransientData(Index).</summary>
    Public ReadOnly Property Transient(ByVal Index As Integer) As RawDataSet
        Get
            Return mvarTransientData(Index)
        End Get
    End Property

#Region " Event slots 0 and 1 "
    Public Property RepeatTransient(ByVal Index As Integer) As Integer
        Get
            Return mvarRepeatTransient(Index)
        End Get
        Set(ByVal Value As Integer)
            mvarRepeatTransient(Index) = Value
        End Set
    End Property

    Public Property EventParameter(ByVal Index As Integer) As Integer
        Get
            Return mvarEventParameter(Index)
        End Get
        Set(ByVal Value As Integer)
            mvarEventParameter(Index) = Value
        End Set
    End Property

    Public Property EventOperator(ByVal Index As Integer) As Integer
        Get
            Return mvarEventOperator(Index)
        End Get
        Set(ByVal Value As Integer)
            mvarEventOperator(Index) = Value
        End Set
    End Property

    Public Property EventValue(ByVal Index As Integer) As Single
        Get
            Return mvarEventValue(Index)
        End Get
        Set(ByVal Value As Single)
            mvarEventValue(Index) = Value
        End Set
    End Property

    Public Property EventValueUnits(ByVal Index As Integer) As String
        Get
            Return mvarEventValueUnits(Index)
        End Get
        Set(ByVal Value As String)
            mvarEventValueUnits(Index) = Value
        End Set
    End Property

    Public Property EventFirstLocation(ByVal Index As Integer) As Integer
        Get
            Return mvarEventFirstLocation(Index)
        End Get
        Set(ByVal Value As Integer)
            mvarEventFirstLocation(Index) = Value
        End Set
    End Property

    Public Property EventFirstObject(ByVal Index As Integer) As Integer
        Get
            Return mvarEventFirstObject(Index)
        End Get
        Set(ByVal Value As Integer)
            mvarEventFirstObject(Index) = Value
        End Set
    End Property

    Public Property EventFirstObjectIndex(ByVal Index As Integer) As Integer
        Get
            Return mvarEventFirstObjectIndex(Index)
        End Get
        Set(ByVal Value As Integer)
            mvarEventFirstObjectIndex(Index) = Value
        End Set
    End Property

    Public Property EventSecondLocation(ByVal Index As Integer) As Integer
        Get
            Return mvarEventSecondLocation(Index)
        End Get
        Set(ByVal Value As Integer)
            mvarEventSecondLocation(Index) = Value
        End Set
    End Property

    Public Property EventSecondObject(ByVal Index As Integer) As Integer
        Get
            Return mvarEventSecondObject(Index)
        End Get
        Set(ByVal Value As Integer)
            mvarEventSecondObject(Index) = Value
        End Set
    End Property

    Public Property EventSecondObjectIndex(ByVal Index As Integer) As Integer
        Get
            Return mvarEventSecondObjectIndex(Index)
        End Get
        Set(ByVal Value As Integer)
            mvarEventSecondObjectIndex(Index) = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' The input check list that JctConnectionsOK and JctPropertiesOK fill, read as in JetPump:
    ''' PrevLineNumber -2 clears the list (20 slots: one connection entry and up to 17 property
    ''' entries a pass). A negative value counts the entries matching ReturnStatus; 0 or a line
    ''' number returns the next match after that line and passes its line back, with 0 and an
    ''' empty string when none is left. ReturnStatus 2 matches every entry.
    ''' </summary>
    Public Sub GetPropertyDefinedString(ByRef PrevLineNumber As Integer, ByRef ReturnStatus As Integer, ByRef DefinitionOnly As Boolean, ByRef DefinedString As String)
        Dim StartLine As Integer, LineNum As Integer
        Dim HiddenCount As Integer

        If EXE_Mode Then On Error Resume Next

        If PrevLineNumber = -2 Then
            mvarNumPropDefs = 0
            ReDim mvarPropDefString(20)
            ReDim mvarPropDefStatus(20)
            Exit Sub
        End If

        If PrevLineNumber < 0 Then
            StartLine = 1
        Else
            StartLine = PrevLineNumber + 1
        End If
        If StartLine > mvarNumPropDefs Then
            PrevLineNumber = 0
            DefinedString = ""
            Exit Sub
        End If

        For LineNum = StartLine To mvarNumPropDefs
            If mvarPropDefStatus(LineNum) = ReturnStatus Or ReturnStatus = 2 Then
                If PrevLineNumber < 0 Then
                    HiddenCount = HiddenCount + 1
                Else
                    If DefinitionOnly Then
                        DefinedString = mvarPropDefString(LineNum)
                    ElseIf mvarPropDefStatus(LineNum) = 0 Then
                        DefinedString = mvarPropDefString(LineNum) & " = Undefined"
                    Else
                        DefinedString = mvarPropDefString(LineNum) & " = Defined"
                    End If
                    PrevLineNumber = LineNum
                    Exit For
                End If
            ElseIf LineNum = mvarNumPropDefs And PrevLineNumber >= 0 Then
                PrevLineNumber = 0
                DefinedString = ""
            End If
        Next LineNum

        If PrevLineNumber < 0 Then
            PrevLineNumber = HiddenCount
            DefinedString = ""
        End If
    End Sub

    ''' <summary>
    ''' Positions the tank's transient event pointers. It is called only when the tank has no
    ''' transient data, so there is nothing to position.
    ''' </summary>
    Private Sub SetEpos()
    End Sub

    ''' <summary>Which pipe's area a loss at the tank is based on (BaseAreaTypeEnum, as JunctionTypeBase.BaseAreaType); a tank has no loss of its own, so 0.</summary>
    Public BaseAreaType As Integer

End Class
