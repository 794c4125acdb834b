''' <summary>
''' Program-wide state: the edition and version set by Version.SetVersionInfo, the open model's
''' name and size, and the global windows.
''' The enums and registers of the data model that the solver, the output and the graphs use
''' on pipes, junctions and the system data.
''' </summary>
Friend Module GlobalDeclarations

    ''' <summary>True in the built program: errors are trapped and the demo's file-date test applies.</summary>
    Friend EXE_Mode As Boolean

    ' Edition and version (Version.SetVersionInfo)
    Friend DemoType As Integer
    Friend MaxAllowedPipes As Integer
    Friend ComplexityLevel As Integer
    Friend ViewerVersion As Boolean
    Friend AcademicVersion As Boolean
    Friend AppName As String = ""
    Friend AppNameVer As String = ""
    Friend AppVersion As String = ""
    Friend AFTAppName As String = ""
    Friend AFTAppNameVer As String = ""
    Friend AppRD As String = ""
    Friend ChempakVersionRequired As String = ""
    Friend AppLicenseNum As String = ""

    ' Add-on modules
    Friend GSCEnabled As Boolean
    Friend APSEnabled As Boolean
    Friend ANSEnabled As Boolean

    ' Licence key
    Friend DebugTokens As Boolean
    Friend USBNetworkIdleTimeMin As Integer

    ' Demo usage record
    Friend elDemoTransactionIDCurrent As Integer
    Friend elDemoTransactionIDCurrentDescription As String = ""

    ' The open model
    Friend ProjectName As String = "Untitled"
    Friend ProjectPathName As String = ""
    Friend MaxPipeIndex As Integer
    Friend MaxJctIndex As Integer
    Friend DisplayTextSpecByLayer As New List(Of String)

    ' Global windows
    Friend FORMMDI As MDI_Form
    Friend FORMMenus As Menus_Form
    Friend FORMWorkspace As Workspace_Form

    ''' <summary>Field separators of the model file's records.</summary>
    Friend Enum sepTypeEnum
        SepTypeComma = 1
        sepTypeTab = 2
        sepSpace = 3
    End Enum

    ''' <summary>True when an automated sizing module (APS or ANS) is in use.</summary>
    Friend Function IsAutomatedSizingUsedAny() As Boolean
        Return APSEnabled Or ANSEnabled
    End Function

    ''' <summary>
    ''' Unit family codes (the index into ParameterData.PreferredUnits and the first argument of
    ''' GetCustomDisplayUnit). Same codes as eUnitType, UnitTypes and the other family names in Units_Mod.
    ''' </summary>
    Friend Enum UnitTypeEnum
        unittypePower = 9
        unittypeTIME = 24
    End Enum

    ''' <summary>The program's texts, looked up by GetLangString.</summary>
    Friend LanguageObj As New LanguageText

    ''' <summary>The warnings, errors, design alerts and events of the current run.</summary>
    Friend MessageManager As New MessageMgr

    ''' <summary>The sections of the text table; each caller names the section of its text.</summary>
    Friend Enum LangGroupEnum
        langgroupGENERAL = 0
        langgroupSOLUTION_INFO = 1
        langgroupSYSTEM_PROPERTIES = 2
        langgroupPIPE_SPECS = 3
        langgroupJCT_TYPE = 4
        langgroupJCT_STATUS = 5
        langgroupPUMP_INFO = 6
        langgroupVALVE_INFO = 7
        langgroupSPECIAL_VALVE_INFO = 8
        langgroupTANK_INFO = 9
        langgroupHEX_INFO = 10
        langgroupCOST_INFO = 11
        langgroupOPTIMIZATION = 12
        langgroupOVERALL_VALUES = 13
        langgroupGRAPH_INFO = 14
        langgroupEVENT_MESSAGES = 15
    End Enum

    ''' <summary>How serious a message is, from none to critical and error; design alerts apart.</summary>
    Friend Enum warninglevelEnum
        warninglevelNone = 0
        warninglevelInfo = 1
        warninglevelCaution = 2
        warninglevelRecommendation = 3
        warninglevelWarning = 4
        warninglevelCritical = 5
        warninglevelError = 6
        warninglevelDesignAlert = 7
    End Enum

    ''' <summary>The model's pipes, 1 to MaxPipeIndex (slot 0 is a spare work object).</summary>
    Friend PipeObj() As Pipe_Cls = {New Pipe_Cls}
    ''' <summary>The model's junctions, 1 to MaxJctIndex (slot 0 is the spec windows' work copy).</summary>
    Friend JctObj() As JunctionCommon = {New JunctionCommon}
    ''' <summary>Template junction: holds the default Model Data selections of every junction type.</summary>
    Friend AllJctTypeObj As New JunctionCommon

    ' Add-on modules beyond those of the licence (GSC/APS/ANS): transient (XTS) and settling slurry (SSL).
    Friend XTSEnabled As Boolean
    Friend SSLEnabled As Boolean
    ''' <summary>True when the alumina-liquor (Jalbelia) slurry features are on.</summary>
    Friend EnableJalbeliaFeatures As Boolean

    ''' <summary>Which slurry module the main window has in use (MDI_Form.SlurryModulesAccess).</summary>
    Friend Enum slurrymodulesAccessEnum
        slurrymodulesDisable = 0
        slurrymodulesSettling = 1
    End Enum

    ''' <summary>How pipe friction is computed for the run.</summary>
    Friend FrictionOption As frictionTypeEnum

    ''' <summary>FrictionOption 0 is the full friction model.</summary>
    Friend Enum frictionTypeEnum
        ''' <summary>Only the Reynolds number varies: pressure is the sole unknown of boundary junctions.</summary>
        frictionTypeOnlyReynolds = 1
    End Enum

    ''' <summary>The kind of run the main window is set up for.</summary>
    Friend Enum analysisTypeEnum
        analysisTypeSteady = 0
        analysisTypeTransientXTS = 1
        analysisTypeTransientWH = 2
        ''' <summary>The steady run that precedes a transient run with tanks.</summary>
        analysisTypePreSteadyTank = 3
    End Enum

    ''' <summary>The program that wrote a model file; records of an older program are converted on reading.</summary>
    Friend Enum appNumbers
        appNumberCurrent = 0
        appNumberFathom = 6
    End Enum

    ''' <summary>The numbers GetAppNumber returns for the program editions.</summary>
    Friend Enum ApplicationNumber
        Fathom = 6
        Fathom_Studio = 20
        AFT_Fathom = 1
        AFT_Arrow = 2
        acslX = 3
        FATHOM19 = 19
    End Enum

    ''' <summary>Which liquid level of a tank: the initial (user) level or the level of the hydraulic solution.</summary>
    Friend Enum LiqLevelEnum
        LiqLevelInitial = 0
        LiqLevelHydro = 1
    End Enum

    ''' <summary>Where GetPAmbientAt takes the ambient pressure: at an elevation, or along a pipe.</summary>
    Friend Enum PressureAmbientLocationEnum
        UseElevation = 0
        UsePipeIndex = 1
    End Enum

    ''' <summary>Junction OptimizeFlag values: -1 locked, 0 not included, 2 cost report only, 3 cost in sizing, 5 sized.</summary>
    Friend Enum OptimizeFlagEnum
        optflagReportOnly = 2
        optflagCostInSizing = 3
        optflagSizeTank = 5
    End Enum

    ''' <summary>A junction's special condition.</summary>
    Friend Enum SpecCondEnum
        SPECIAL_NONE = 0
        JctSpecCondNone = 0
        SPECIAL_CLOSED = 1
        jctModeledElsewhere = 6
    End Enum

#Region " Transient events "
    ''' <summary>
    ''' Event parameter codes stored in EventParameter (tank record, Tank.ParseJctTypeData). -1 means no event.
    ''' 31 is a multi-condition event whose operator field holds the condition number.
    ''' </summary>
    Friend Enum eventEnum
        eventTime = 0
        eventStaticPressure = 1
        eventStagPressure = 2
        eventMassFlow = 3
        eventVolFlow = 4
        eventHGL = 5
        eventEGL = 6
        eventPumpSpeed = 7
        eventCheckValve = 8
        eventReliefValve = 9
        eventControlValve = 10
        eventJctDiffPress = 11
        eventJctDiffStagPress = 12
        eventJctDiffHGL = 13
        eventJctDiffEGL = 14
        eventPipeDiffPress = 15
        eventPipeDiffStagPress = 16
        eventPipeDiffHGL = 17
        eventPipeDiffEGL = 18
        eventSprayOutflow = 19
        eventReservoirGradeline = 20
        eventReservoirLiquidHeight = 21
        eventVelocity = 22
        eventTimeDiff = 23
        eventReservoirSurfacePressure = 24
        eventValvePercentOpen = 25
        eventValveCv = 28
        eventValveKv = 29
        eventReservoirLiquidVolume = 30
        eventMultiCondition = 31
    End Enum

    ''' <summary>
    ''' Event operator codes (EventOperator). Equal-to (2) is refused for value events because a
    ''' computed value seldom matches exactly.
    ''' </summary>
    Friend Enum operatorEnum
        operatorGreaterThan = 0
        operatorGreaterThanOrEqualTo = 1
        operatorEqualTo = 2
        operatorLessThanOrEqualTo = 3
        operatorLessThan = 4
    End Enum
#End Region

#Region " Solver values "
    ''' <summary>Which solved values TransferSolverValuesToUser and its kin handle.</summary>
    Friend Enum solverValueTypeEnum
        solverValueTypeAll = 0
        solverValueTypeXTS = 1
        solverValueTypeGSC = 2
    End Enum

    ''' <summary>GSC parameter codes (Tank.TransferXTSAndGSCValuesToSolver cases 0-2).</summary>
    Friend Enum solveValueEnum
        solveElevation = 0
        solvePressure = 1
        solveTemperature = 2
    End Enum

    ''' <summary>Where a compared scenario value came from.</summary>
    Friend Enum datasourceEnum
        datasourceParent = 0
        datasourceScenario = 1
    End Enum
#End Region

#Region " Scripting changes "
    ''' <summary>Result of a ChangeJctSpecificParams request.</summary>
    Friend Enum ChangeObjErrorEnum
        chngerrNone = 0
        chngerrInvalidParamID = 1
        chngerrParamValueInvalid = 2
    End Enum

    ''' <summary>Parameter a change request names.</summary>
    Friend Enum ChangeParamsEnum
        prmPipeSpecialCond = 1
        prmPipeOptLevel = 2
    End Enum

    ''' <summary>How ChangeIntegerValue combines the new value with the current one.</summary>
    Friend Enum ChangeCodeEnum
        chngcodeSet = 0
        chngcodeAdd = 1
        chngcodeMultiply = 2
    End Enum

    ''' <summary>
    ''' Applies NewValue to Value as ChangeCode says (set, add or multiply). An unknown code leaves
    ''' Value alone and sets ErrCode to chngerrInvalidParamID.
    ''' </summary>
    Friend Sub ChangeIntegerValue(ByRef ChangeCode As ChangeCodeEnum, ByRef NewValue As Integer, ByRef Value As Integer, ByRef ErrCode As ChangeObjErrorEnum)
        ErrCode = ChangeObjErrorEnum.chngerrNone
        Select Case ChangeCode
            Case ChangeCodeEnum.chngcodeSet
                Value = NewValue
            Case ChangeCodeEnum.chngcodeAdd
                Value = Value + NewValue
            Case ChangeCodeEnum.chngcodeMultiply
                Value = Value * NewValue
            Case Else
                ErrCode = ChangeObjErrorEnum.chngerrInvalidParamID
        End Select
    End Sub
#End Region

#Region " Tank codes "
    ' TankType: 0 infinite reservoir (fixed level), 1 finite open (atmospheric) tank,
    ' 2 finite closed tank with a gas space.
    Friend Enum TankTypes
        GradedTank = 0
        CylindricalTank = 1
        FiniteTank = 2
    End Enum

    Friend Enum TankTypeEnum
        InfiniteTank = 0
        tankTypeAtmospheric = 1
        AtmosTank = 1
        tankTypeFinite = 2
        ClosedTank = 2
        Pressurized = 2
        TANKTYPEref2LinkTank = 1
        TANKTYPESurgeTank = 2
    End Enum

    Friend Enum TankTypeEnums
        ttVarHead = 0
        ttGas = 2
    End Enum

    ' KnownParametersInitially: 0 level and pressure known, 1 pressure known (level computed),
    ' 2 level known (pressure computed).
    Friend Enum KnownParameterEnums
        kpBoth = 0
        kpSurfPress = 1
        kpElev = 2
    End Enum

    Friend Enum IDXParameter
        ReferencePressure = 0
        KnownPressures = 1
    End Enum

    ''' <summary>LiquidSurfaceType: 0 the level is an elevation, 1 a height above the bottom.</summary>
    Friend Enum LiquidSurfaceTypes
        SurfaceElevation = 0
        LiquidHeight = 1
    End Enum

    ' TransientModel: 0 none, 1 liquid elevation, 2 surface pressure, 3 relief pressure.
    Friend Enum TransientModels
        None = 0
        LiquidLevel = 1
        SurfacePressure = 2
        ReliefPressure = 3
    End Enum

    Friend Enum TransientModelEnums
        ltNone = 0
        ltLiqElev = 1
        ltSurfPress = 2
        ltReliefPress = 3
    End Enum

    ' AbsoluteTime: 0 start time, 1 single event, 2 cyclic dual events, 3 sequential dual events.
    Friend Enum AbsoluteTimeType
        StartTime = 0
        SingleEvent = 1
        CyclicDualEvent = 2
        SequentialDualEvent = 3
    End Enum

    Friend Enum eTransientStartModeEnum
        tstSimulationTime = 0
    End Enum

    ' TransientSpecialCondition: 0 none, 1 ignore the transient data. Stored values are never
    ' negative (the property clamps them), so -1 only marks a type without the option.
    Friend Enum TransientSpecialConditionType
        None = 0
        IgnoreTransientData = 1
    End Enum

    Friend Enum TransientSpecialConditionEnums
        tscNotApplicable = -1
        tscNone = 0
        tscIgnoreCurve = 1
        tscInfinitePipeProtection = 2
    End Enum

    ''' <summary>Slot numbers of the two transient data sets and events (0 first, 1 second).</summary>
    Friend Enum TransientEnums
        lsStartFlows = 0
        lsFreeOutfall = 1
    End Enum
#End Region

    ''' <summary>
    ''' The properties of a fluid, as Fluid.CurveFitConstant, CurveFitType, PropertyUnits and
    ''' GetSolidEffect take them. 0 to 7 are the property indexes that Fluid.InterpolatedColumn reads
    ''' (density, viscosity, specific heat, conductivity, vapour pressure, bulk modulus, rigidity
    ''' coefficient, yield stress).
    ''' </summary>
    Friend Enum fluidPropertyTypeEnum
        fluidPropertyDensity = 0
        fluidPropertyViscosity = 1
        fluidPropertySpecificHeat = 2
        fluidPropertyConductivity = 3
        fluidPropertyVaporPressure = 4
        fluidPropertyBulkModulus = 5
        fluidPropertyRigidityCoef = 6
        fluidPropertyYieldStress = 7
        fluidPropertyDensityTable = 8
        fluidPropertyEnthalpy = 9
    End Enum

    ''' <summary>
    ''' Codes of Fluid.FluidType, the fluid record's second field. The record codes 0 to 7 are named by
    ''' Fluid.fluidtypeEnum (1 standard, 2-3 library, 4 steam, 5 Bayer liquor, 6-7 REFPROP), here
    ''' as the specific heat lookup (Solver3.CP_Fathom) names them; the large-particle slurry
    ''' type is none of them.
    ''' </summary>
    Friend Enum fluidtypeEnum
        UserDefined = 0
        Basic = 1
        LiquidStandard = 2
        LiquidCustom = 3
        Steam = 4
        MixtureGas = 6
        MixtureLiquid = 7
        fluidtypeSlurryNSLarge = 8
        ' The same codes as SolveMod.IsWater names them.
        FluidHeat = 0
        fluidLiquid = 1
        FluidMixture = 2
        fluidSteam = 4
    End Enum

    ''' <summary>Where a fluid's solid came from (Fluid.FluidSolidSource, written to the record as a number).</summary>
    Friend Enum solidsourceEnum
        solidsourceNone = 0
        solidsourceDatabase = 1
    End Enum

    ''' <summary>
    ''' The slurry model in force (Workspace_Mod.SlurryMode): none, settling slurry (the settling
    ''' slurry module), or the customer method that Fluid and the solver name Alcoa.
    ''' </summary>
    Friend Enum slurrymodeEnum
        slurrymodeNone = 0
        slurrymodeSettling = 1
        slurrymodeAlcoa = 2
    End Enum

    ''' <summary>
    ''' Curve type of a RawDataSet. XY interpolation has the code of an interpolated-data fit in the
    ''' fluid fits (CurveFitTypeEnum.RawData).
    ''' </summary>
    Friend Enum curvefittypeEnums
        curvefittypeXYInterpolation = 2
    End Enum

    ''' <summary>Which part of the program writes debug lines to a file (GeneralDebugFlag).</summary>
    Friend Enum gendebugEnum
        gendebugNone = 0
        gendebugStatup = 1
        gendebugModelRun = 2
        gendebugMatLib = 3
        gendebugInterCancel = 4
        gendebugJalbeliaProps = 5
    End Enum

    ''' <summary>The debug output that is on; gendebugNone (the default) writes none.</summary>
    Friend GeneralDebugFlag As gendebugEnum = gendebugEnum.gendebugNone

    ''' <summary>
    ''' True: Bayer liquor properties come from the correlations in Fluid. False: from the native
    ''' AHEAProps library, which this build does not ship, so True is the default.
    ''' </summary>
    Friend UseOldJalbeliaProps As Boolean = True

    ''' <summary>Columns of the fluid groups grid (FluidGroup_Form.GRD_Groups).</summary>
    Friend Enum FluidSetupColumns
        UseAsFluidGroup = 0
        Groups = 1
        Fluid = 2
    End Enum

    ''' <summary>Columns of a fluid group's property grid (FluidGroup_Form.GRD_Fluid); column 0
    ''' holds the row captions.</summary>
    Friend Enum FluidSetupColumns2
        DefaultData = 1
        Units = 2
    End Enum

    ''' <summary>What a junction or pipe spec window is opened for.</summary>
    Friend Enum specwinUsageEnum
        ' one object of the model; OK saves it, Jump may open another
        specwinUsageNormal = 0
        ' as Normal, with Jump disabled
        specwinUsageNormalNoJump = 1
        ' the template JctObj(0) of a global edit of several objects
        specwinUsageGlobalEdit = 2
        ' look only: the model data cannot be changed
        specwinUsageDataReview = 3
        ' look only at a component library entry (held in JctObj(0))
        specwinUsageCustomJctReview = 4
        ' edit a component library entry (held in JctObj(0))
        specwinUsageCustomJctEdit = 5
    End Enum

    ''' <summary>
    ''' Save state of the model: saved, changed, or changed in a way that makes the shown output
    ''' wrong (the output must be erased). A spec window takes -999 from the save-state check
    ''' as "stop, the user cancelled".
    ''' </summary>
    Friend Enum ModelSaveFlagEnum
        modelSaved = 0
        modelNotSaved = 1
        modelNotSavedEraseOutputRequired = 2
    End Enum

    ''' <summary>Save state of the open model.</summary>
    Friend ModelSavedFlag As ModelSaveFlagEnum = ModelSaveFlagEnum.modelSaved

    ''' <summary>True while output windows are not to be cleared by a data change (batch edits).</summary>
    Friend SuppressClearOutput As Boolean

    ''' <summary>True when the workspace must be redrawn after a window closes.</summary>
    Friend GraphicsChange As Boolean

    ''' <summary>Back colour of input cells and labels whose data is optional.</summary>
    Friend OptionalColor As Color = Color.FromArgb(255, 255, 225)

    ''' <summary>
    ''' Images of the spec windows' tab headers (SetTabIconImages): 0 notes, 1 transient data,
    ''' 2 cost and sizing, 3 design alerts, 4 optional data.
    ''' </summary>
    Friend TabIcons As ImageList

    ''' <summary>The pop-up that shows a pipe's or junction's data beside a control.</summary>
    Friend globalToolTip As New ObjectToolTip

    ''' <summary>What the data pop-up of globalToolTipShow shows.</summary>
    Friend Enum PopUpConstants
        ' the object's number, name and main data
        popupSelectData = 0
    End Enum

    ''' <summary>The model data window (its junction tables, and the object a spec window jumped to).</summary>
    Friend FORMInput As Input_Form

    ''' <summary>
    ''' Makes TabIcons (once): five 16 x 16 marks, 0 notes (grey), 1 transient data (blue),
    ''' 2 cost and sizing (green), 3 design alerts (red), 4 optional data (yellow).
    ''' </summary>
    Friend Sub SetTabIconImages()
        If TabIcons IsNot Nothing Then Exit Sub
        TabIcons = New ImageList
        TabIcons.ImageSize = New Size(16, 16)
        TabIcons.ColorDepth = ColorDepth.Depth32Bit
        For Each MarkColor As Color In New Color() {Color.DimGray, Color.RoyalBlue, Color.ForestGreen, Color.Firebrick, Color.Goldenrod}
            Dim Mark As New Bitmap(16, 16)
            Using G As Graphics = Graphics.FromImage(Mark)
                G.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                Using Fill As New SolidBrush(MarkColor)
                    G.FillEllipse(Fill, 3, 3, 10, 10)
                End Using
            End Using
            TabIcons.Images.Add(Mark)
        Next
    End Sub

    ''' <summary>
    ''' Shows in globalToolTip, below Ctrl, the number and name of the pipe or junction Number
    ''' (ObjType says which). Nothing shows for a number that is not in the model. WaitForMouse
    ''' True shows it only when the mouse next rests on Ctrl.
    ''' </summary>
    Friend Sub globalToolTipShow(ByVal ObjType As objtypesEnum, ByVal Number As Integer, ByVal Ctrl As Control, ByVal PopUp As PopUpConstants, ByVal WaitForMouse As Boolean)
        If Ctrl Is Nothing Then Exit Sub
        Dim Text As String = ""
        If ObjType = objtypesEnum.objtypePipe Then
            Dim Index As Integer = PipeIndexFromTag(Number)
            If Index > 0 Then Text = "Pipe " & PipeObj(Index).NumberAndName(True, 1, False)
        Else
            Dim Index As Integer = JctIndexFromTag(Number)
            If Index > 0 Then Text = "Junction " & JctObj(Index).NumberAndName(True, 1, False)
        End If
        If Text.Length = 0 Then Exit Sub
        If WaitForMouse Then
            globalToolTip.SetToolTip(Ctrl, Text)
        Else
            globalToolTip.ShowBelow(Text, Ctrl)
        End If
    End Sub

    ''' <summary>When a junction's transient starts (tank record AbsoluteTime, Tank.ParseJctTypeData): at a time, on one event, on two events repeating, on two events in turn.</summary>
    Friend Enum AbsTimeOptions
        OptTimeStart = 0
        OptTimeSingle = 1
        OptTimeDualCyclic = 2
        OptTimeDualSequential = 3
    End Enum

    ''' <summary>Whether a transient table's values are absolute or relative to the steady value (PctDependentValues).</summary>
    Friend Enum DPCTransOptions
        DPCOptAbsolute = 0
        DPCOptRelative = 1
    End Enum

    ''' <summary>How a remembered input is reused; 2: the last value entered is offered again (ParameterData.ElevationSpecified).</summary>
    Friend Enum numericStatusEnum
        numericStatusReenter = 2
    End Enum

    ''' <summary>Event operators as the event lists name them; the codes of operatorEnum.</summary>
    Friend Enum EventOperator
        Equal_to_ = operatorEnum.operatorEqualTo
    End Enum

    ' ---- Junction lists --------------------------------------------------------------------------

    ''' <summary>The pump junctions (type 17), 1 to NumberOfComponentTypes(17): the same objects as in JctObj.</summary>
    Friend JctPump() As JunctionCommon = {}

    ' ---- Automatic valve variation of the batch run (BatchRunTypeEnum.AutomaticVariation) -------

    ''' <summary>Number of valves whose closing time the batch run varies (AutoVaryValveJctIndex 1 to this).</summary>
    Friend NumAutoVaryValves As Integer
    ''' <summary>Junction index of each varied valve, 1 to NumAutoVaryValves.</summary>
    Friend AutoVaryValveJctIndex() As Integer = {0}
    ''' <summary>The first, last and step closing times (ms) of the search.</summary>
    Friend AutoVaryValveSearchMinTime_ms As Integer
    Friend AutoVaryValveSearchMaxTime_ms As Integer
    Friend AutoVaryValveSearchIncrTime_ms As Integer
    ''' <summary>The closing time (ms) of the current pass.</summary>
    Friend AutoVaryCurrentCycleTime_ms As Integer
    ''' <summary>True once the pass at the last closing time has been set up.</summary>
    Friend AutoVaryComplete As Boolean
    ''' <summary>Set by the valve set-up when the candidate cannot be run.</summary>
    Friend AutoVaryBatchError As Boolean

    ' ---- Run options -----------------------------------------------------------------------------

    ''' <summary>True: a run keeps the results already shown and adds to them (checkpoint runs); only dependent windows are cleared.</summary>
    Friend CheckpointAppendMode As Boolean
    ''' <summary>True when the pump curve correction features (corrected/uncorrected curves, zero minimum flow) are on.</summary>
    Friend EnableMisaVoFeatures As Boolean
    ''' <summary>True: valves and other special junctions may change state while a system curve is solved.</summary>
    Friend SystemCurveValveStateChangesAllowed As Boolean
    ''' <summary>Smallest flow split used in the tee loss tables; taken only when between 0 and 0.1 (else 0.001). Negative: not set.</summary>
    Friend UserMinFlowSplit As Single = -1.0F
    ''' <summary>True: the branch pipe of a dead-ended detailed tee starts from the static pressure of the run pipe.</summary>
    Friend UseStaticPressureAtDeadTee As Boolean
    ''' <summary>Roughness (feet) of the turbulent K used by the ATKF correction; 0 or less: the default 0.00015 ft.</summary>
    Friend UserATKFRoughnessFeet As Single

    ''' <summary>Why the last model load needs attention (ModelLoadErrorEnum).</summary>
    Friend ModelLoadError As ModelLoadErrorEnum
    Friend Enum ModelLoadErrorEnum
        NoError = 0
        FluidsHaveBeenUpdated = 1
    End Enum

    ' ---- Index constants -------------------------------------------------------------------------

    ''' <summary>The first pipe index (pipe arrays are 1-based).</summary>
    Friend Const BeginPipeIndex As Integer = 1
    ''' <summary>The project fluid of single phase runs.</summary>
    Friend Const ProjectFluidIndex_SinglePhase As Integer = 1
    ''' <summary>Pipe end indexes of the end-indexed outputs: inlet 1, outlet 2.</summary>
    Friend Const FORTRAN_INDEX_INLET As Integer = 1
    Friend Const FORTRAN_INDEX_OUTLET As Integer = 2
    ''' <summary>The pipe ends of the end-indexed outputs.</summary>
    Friend Enum PipeEnd
        Inlet = 1
        Outlet = 2
    End Enum
    Friend Const EMPTY_STRING As String = ""
    ''' <summary>SystemData.ConstantDensity: 0, the density follows the temperature.</summary>
    Friend Const ConstantDen_Off As Integer = 0
    ''' <summary>Fluid.IndependentVariableType of data given along an isotherm.</summary>
    Friend Const FluidPropIsotherm As Integer = 1
    ''' <summary>HTResistance ConductivitySourceType of a coefficient given by the user (kept between iterations).</summary>
    Friend Const CompCategory As Integer = 0

    ' ---- Fluid type codes (Fluid.FluidType: 0 constant, 1 standard/tabular, 2 and 3 library
    ' (Chempak), 4 steam, 5 Bayer liquor, 6 and 7 REFPROP, 8 slurry), as the solver names them. ---

    Friend Enum FluidEnum
        NEWLIQUID = 0
        GAS = 1
        GENERALGAS = 2
        MIXTURE = 3
        STEAM = 4
        NEWREALGAS = 6
        NEWIDEALGAS = 7
    End Enum

    Friend Enum enumFluidType
        Incompressible = 0
        ft_Gas = 0
        ft_WaterSteamMix = 1
        ft_CO2 = 2
        ft_User = 3
        ft_Steam = 4
        ft_RefProp = 6
        ft_DynamicProperty = 7
        ft_Solid = 8
    End Enum

    ''' <summary>Fluid type codes; None (-1) is a pipe without a fluid.</summary>
    Friend Enum FluidTypes
        None = -1
        fThermo = 1
        fChemPack = 2
        fChemPack_H = 3
        fSteam = 4
        fReFprop = 6
        fReFprop_H = 7
    End Enum

    Friend Enum PiType
        Water = 0
        Hydrocarbon = 1
        Gas = 2
        Liquid = 3
        Steam = 4
        Refrig = 6
        RefPropMint = 7
    End Enum

    ' ---- Fluid library calls ---------------------------------------------------------------------

    ''' <summary>SystemData.ChempakPhase: 0 single phase.</summary>
    Friend Enum ChempakPhaseEnum
        ChempakSinglePhase = 0
        ChempakTwoPhase = 1
    End Enum

    ''' <summary>Property codes of Chempak.AFTGetChempakPropertyPT: 1 vapour pressure, 2 density, 3 viscosity.</summary>
    Friend Enum ChempakPropertiesEnum
        ChempakGetVaporPressure = 1
        ChempakGetDensity = 2
        ChempakGetViscosity = 3
    End Enum

    Friend Enum chpkProcessEnum
        Density = 2
        Viscosity = 3
    End Enum

    ''' <summary>Phase of Chempak.AFTGetChempakPropertyPT: Calculated (0) takes the phase of the state.</summary>
    Friend Enum chpkPhaseEnum
        Calculated = 0
        Liquid = 1
    End Enum

    ' ---- Heat transfer ---------------------------------------------------------------------------

    ''' <summary>Slots of Pipe_Cls.HTResistance (1 inside film to 6 ambient).</summary>
    Friend Enum HeatTransferResistanceEnum
        HT1 = 1
        HT2 = 2
        HT3 = 3
        HT4 = 4
        HT5 = 5
        HT6 = 6
    End Enum

    ''' <summary>The outer HTResistance slots: 2 liquid, 3 gas, 4 two-phase, 6 ambient (HF_EXT its film).</summary>
    Friend Enum HTResist
        LIQ_EXT = 2
        GAS_EXT = 3
        TWOPHASE_EXT = 4
        AMBIENT_EXT = 6
        HF_EXT = 6
    End Enum

    ''' <summary>HTResistance ConductivitySourceType: 0 given by the user, 1 from the convection correlation (ConvectionCoeff its kind).</summary>
    Friend Enum ConductivitySourceTypeEnum
        User_Specified = 0
        Constant_thermal_Conductivity = 1
    End Enum

    ''' <summary>Pipe_Cls.TraceType: 0 a trace temperature, 1 a heat flux.</summary>
    Friend Enum TraceTypeEnum
        Temperature = 0
        Flux = 1
    End Enum

    ' ---- Units of the defaults -------------------------------------------------------------------

    ''' <summary>ParameterData.FlowType and the graphs' flow type: 0 volumetric, 1 mass.</summary>
    Friend Enum FlowTypeEnum
        Volume = 0
        TYPE_VOLFLOW = 0
        Mass = 1
        TYPE_MASSFLOW = 1
        flowTypeVolume = 0
        flowTypeMass = 1
    End Enum

    ''' <summary>ParameterData.PressureType, InitialPressureType and the graphs' pressure type: 0 head, 1 pressure.</summary>
    Friend Enum PressureTypeEnum
        Feet = 0
        TYPE_HGL = 0
        Pressure = 1
        TYPE_PRESSURE = 1
    End Enum

    ''' <summary>
    ''' Output parameter IDs the balance report and the AEX transfer use: pipe mass flow (4),
    ''' pipe enthalpy flow in (78) and out (79), junction energy added (35); Pressure and
    ''' TemperatureFluid are the unit family codes 6 and 7.
    ''' </summary>
    Friend Enum ParameterEnum
        FlowRate = 4
        Pressure = 6
        TemperatureFluid = 7
        StrFlowEnthalpy = 35
        StrFlowEnergy = 78
        HeadTotalEnergy = 78
        StrFlowEnergy_ = 79
    End Enum

    ''' <summary>Junction output parameter IDs: 27 the net mass flow into the junction (FlowImbalance), which the flow balance check reads.</summary>
    Friend Enum JctResultsEnum
        JR_JctFlows = 27
    End Enum

    ' ---- Tanks -----------------------------------------------------------------------------------

    ''' <summary>Pump.PumpCategory 0 (centrifugal): a centrifugal pump modelled with a generic curve (the curve value follows the flow sign).</summary>
    Friend Enum FthPumpCategory
        petCentrifugalPumpModeledAsGeneric = 0
    End Enum

    ''' <summary>FlowKnown.Position: 0 the flow enters the junction, 1 it leaves (the junction ends its leg).</summary>
    Friend Enum FlowKnownPositionEnum
        jctStartOfLeg = 0
        jctEndOfLeg = 1
    End Enum

    ''' <summary>FlowKnown.Position of a reservoir with a known flow: 0 in, 1 out.</summary>
    Friend Enum ReservoirFlowKnownEnum
        rvFlowIn = 0
        rvFlowOut = 1
    End Enum

    ''' <summary>ControlValve.ControlType: 0 a volumetric flow, 1 a mass flow, 2 a pressure.</summary>
    Friend Enum ControlValveControlTypeEnum
        cvcontrolvalueFlow = 0
        cvcontrolvalueMassFlow = 1
        cvcontrolvaluePressure = 2
    End Enum

    ' ---- Solver states ---------------------------------------------------------------------------

    ''' <summary>Junction SolutionStatus codes of the leg pressure set-up (as SolutionStatusEnum).</summary>
    Friend Enum JctSolutionStatusEnum
        SETJCT_PRESSURE_FLOW = 11
        SETLEG_PRESSURE = 12
        SETLEG_PRESSURE_FLOW = 13
        SETPRESSURE_RECOVERY_FLOW = 14
    End Enum

    ''' <summary>SolutionStatus of the legs' ends: 15 the leg is closed, 16 the junction sets the greatest pressure.</summary>
    Friend Enum SolutionConstantEnum
        StatusClosed = 15
        StatusGreatestPressure = 16
    End Enum

    ''' <summary>SpecialConditionSolver: 0 no special condition.</summary>
    Friend Enum SolveSpecCondEnum
        NoSolveSpecialCondition = 0
    End Enum

    ''' <summary>SpecialConditionSolver 7: a single pipe junction closed at the start of the run.</summary>
    Friend Const loopsolvedrowSCJctSinglePipeClosedAtStart As Integer = 7

    ''' <summary>ModelStatus codes of the leg walk beyond jctstatusEnum (0-10): solved from an end, pressure not yet known.</summary>
    Friend Enum ObjectSolutionStatus
        Solved = 31
        UndefinedPressure = 32
    End Enum

    ''' <summary>ModelStatus codes of thermal junctions beyond jctstatusEnum (0-10); they hold no flow.</summary>
    Friend Enum StatusEnum
        Inactive = 21
        Cooling = 22
        Warming = 23
        statusNonReporting = 24
        statusClosed = 0
    End Enum

    ''' <summary>Junction type codes by component name (JunctionCommon.JctType; 0 a kind this program does not have).</summary>
    Friend Enum CpntType
        DualSwingGateValve = 0
        ControlValve = 9
        Sprayer = 16
        Pump = 17
        JetPump = 18
        ThreeWayValve = 27
    End Enum

    ''' <summary>Output detail by CostOrSizingLevel: from the cost report level (2) on, the cost tabs are shown.</summary>
    Friend Enum StandardOutputMode
        NoCostMode = 0
        NormalMode = 2
    End Enum

    ''' <summary>Pipe.PumpType 0: a dynamic (curve) pump.</summary>
    Friend Enum enumPumpType
        Dynamic = 0
    End Enum

    ''' <summary>Pipe heat transfer output IDs (GetPipeHTOutputVars): contact temperature of wall layers 1-4, inlet 2-5 and outlet 8-11.</summary>
    Friend Enum OutputVariableEnum
        contactTemperatureWallLayer1AtInlet = 2
        contactTemperatureWallLayer2AtInlet = 3
        contactTemperatureWallLayer3AtInlet = 4
        contactTemperatureWallLayer4AtInlet = 5
        contactTemperatureWallLayer1AtOutlet = 8
        contactTemperatureWallLayer2AtOutlet = 9
        contactTemperatureWallLayer3AtOutlet = 10
        contactTemperatureWallLayer4AtOutlet = 11
    End Enum

    ''' <summary>Location codes of BuildFilePath: 1 the application folder, 2 the model's folder (its output files).</summary>
    Friend Enum EXTTypeEnum
        APPEXT = 1
        OUTEXT = 2
    End Enum

    ''' <summary>SystemData.VariableProperties as enumVariableProperties: 0 system properties, 1 properties per pipe.</summary>
    Friend Enum SystemDataEnum
        SystemPropertiesOnly = 0
        PipePropertiesOnly = 1
    End Enum

    ' Junction type codes as constants (JunctionCommon.JctType).
    Friend Const jcttypeBranch As Integer = 1
    Friend Const jcttypeJUNCTION As Integer = 1
    Friend Const jcttypeTank As Integer = 2
    Friend Const jcttypeTANKTOATMOSPHERE As Integer = 2
    Friend Const jcttypeFLOWJUNCTION As Integer = 3
    ''' <summary>An assigned pressure: a boundary that fixes the grade of its legs (IsKnownPressure).</summary>
    Friend Const jcttypeBOUNDARYPIPEHGLLEG As Integer = 4
    Friend Const jcttypeElbow As Integer = 6
    Friend Const jcttypeTeeWye As Integer = 7
    Friend Const jcttypeWye As Integer = 7
    Friend Const jcttypeValve As Integer = 8
    Friend Const jcttypeValveEnterOnlyWye As Integer = 7
    Friend Const jcttypeBALANCING_VALVE As Integer = 8
    Friend Const jcttypeFCV As Integer = 9
    Friend Const jcttypeORIFICE As Integer = 12
    Friend Const jcttypeScreen As Integer = 13
    Friend Const jcttypeVenturi As Integer = 14
    Friend Const jcttypeHxer As Integer = 15
    Friend Const jcttypeHEX As Integer = 15
    Friend Const jcttypeSpray As Integer = 16
    Friend Const jcttypeSPRAY_JUNCTION As Integer = 16
    Friend Const jcttypeSPRAYJUNCTION As Integer = 16
    Friend Const jcttypeSPARE17 As Integer = 16
    Friend Const jcttypePump As Integer = 17
    Friend Const jcttypeFlowPump As Integer = 17
    Friend Const jcttypeReliefValve As Integer = 21
    Friend Const jcttypeRELIEF_VALVE As Integer = 21
    Friend Const jcttypeWeir As Integer = 28
    ' Kinds this program does not have.
    Friend Const jcttypeDEADEND As Integer = 0
    Friend Const jcttypePIPESTARTNODE As Integer = 0
    Friend Const jcttypePIPEEXPANSION As Integer = 5
    Friend Const jcttypePIPECONTRACTION As Integer = 5
    Friend Const jcttypePHASESHIFT As Integer = 0
    Friend Const jcttypeBALL_CHECK_VALVE As Integer = 10
    Friend Const jcttypeVent As Integer = 0
    Friend Const jcttypeDiffuserSimple As Integer = 0
    Friend Const jcttypeMovingLeg As Integer = 3
    Friend Const jcttypePMOV As Integer = 0
    Friend Const jcttypeSolidSinkPMOV As Integer = 0

    ' Spray loss types (LossType): constant CdA, K factor, variable (curve fit), as UpdateSolverDataAffectedByDesignVariables reads them.
    Friend Const ltypeKFactor As Integer = 1
    Friend Const ltypeConstant As Integer = 0
    Friend Const ltypeVar As Integer = 2

    ' Flow given as volume flow (0) or mass flow (1): boundary flows, assigned flows.
    Friend Const btypeConstant As Integer = 0
    Friend Const ftypeConstant As Integer = 0

    ' Pump types (Pump.PumpType).
    Friend Const pumptypeFixedSpeed As Integer = 0
    Friend Const pumptypeFixedFlow As Integer = 1
    Friend Const pumptypeFixedHead As Integer = 2
    Friend Const pumptypeVariableSpeed As Integer = 3
    Friend Const pumptypeControl As Integer = 4

    ' Control valve kinds (ControlValve.ValveType).
    Friend Const cvtypePRV As Integer = 0
    Friend Const cvtypePV As Integer = 1
    Friend Const cvtypeFCV As Integer = 2
    Friend Const cvtypePDV As Integer = 3

    ' Relief valve kinds (ReliefValve.ValveType): in-line (regulating), exit to a back pressure
    ' (fixed discharge), discharge or storage (binary: an exit while open, as ValveType 3 in ResetControlledDischargePressureJcts).
    Friend Const JRELIEFVALVETYPEBINARY As Integer = 3
    Friend Const JRELIEFVALVETYPEREGULATING As Integer = 1
    Friend Const JRELIEFVALVETYPEFIXEDDISCHARGEVALVE As Integer = 2
    Friend Const rvtypeStorage As Integer = 3

    ''' <summary>A set pressure given as stagnation pressure (else static).</summary>
    Friend Const ckbStagnant As Integer = 1

    ''' <summary>Pump types (Pump.PumpType): see the Pump class.</summary>
    Friend Enum PumpTypeEnum
        PumpCentrifugal = 0
        pumpTypeStandard = 0
        CentrifugalType = 0
        FixedSpeedPump = 0
        FixedFlowHeadPump = 1
        HPump = 2
        MDPtype = 2
        TwoSpeedPump = 3
        variableSpeedPump = 4
        pumpTypeControl = 4
        ControlFlowRatePump = 4
        ControlCHCQPump = 4
        PumpPositiveDisp = 5
        pumpTypePD = 5
        ROPump = 5
        FixedMassFlowPump = 6
        ExternalCurvePump = 7
        ExternalCurveHomologousPump = 8
    End Enum

    ''' <summary>Pump categories (Pump.PumpCategory): 0 centrifugal, 1 positive displacement, 2 takeoff, 3 control, 4 turbine.</summary>
    Friend Enum PumpCategoryEnum
        Centrifugal = 0
        PosDisp = 1
        PumpCatPositiveDisp = 1
        TakeOff = 2
        Control = 3
        Turbine = 4
        TurbineType = 4
        pumptypeTurbine = 4
        PumpCatToExtrapolate = 5
    End Enum

    ''' <summary>Pump categories (positive displacement).</summary>
    Friend Enum PumpCatEnum
        Positive_Displacement = 1
    End Enum

    ''' <summary>Controlled pump set points (Pump.ControlType).</summary>
    Friend Enum PumpControlEnum
        PmCntrlTCH = 0
        PmCntrlFLOW = 1
        PmCntrlFTCH = 2
        PmCntrlDP = 3
        PmCntrlDH = 4
        PmCntrlSP = 5
        PmCntrlSH = 6
    End Enum

    ''' <summary>Pump.FlowType: the curve's flow is volumetric or mass.</summary>
    Friend Enum BaseFlowEnum
        Volumetric = 0
        Mass = 1
    End Enum

    ''' <summary>PumpConfig.RunoutFlowType: a flow (volumetric) or a mass flow.</summary>
    Friend Enum RightOr100PercentFlowEnum
        Flow = 0
        MassFlow = 1
    End Enum

    ''' <summary>Pump.SubmergedPumpSurfaceType: the surface given as head or as pressure conditions.</summary>
    Friend Enum SubmergedPumpSurfaceTypeEnum
        Head = 0
        SurfaceConditions = 1
    End Enum

    ''' <summary>Pump.PowerType: efficiency or power from curves.</summary>
    Friend Enum pumppowerEnum
        pumppowerCurves = 0
    End Enum

    ''' <summary>Pump.ViscosityCorrection: 0 none.</summary>
    Friend Enum CorrList
        vbNoCorrection = 0
    End Enum

    ''' <summary>PumpConfig.CurveFitType: 0 polynomial fit, 2 table.</summary>
    Friend Enum PumpCurveTypeEnum
        pumpCurveTypeFit = 0
        pumpCurveTypeTable = 2
    End Enum

    ''' <summary>Control valve kinds (ControlValve.ValveType), as the solver names them.</summary>
    Friend Enum cvTypeEnum
        cvPressureReducing = 0
        cvPressureSustaining = 1
        cvFlowControl = 2
        cvPressureTankControl = 3
        cvPRDC = 3
    End Enum

    ''' <summary>Valve kinds: ExitType valvetypeNormal (in-line), control valve PressureSustaining; no control valve is a check valve.</summary>
    Friend Enum ValveTypeEnum
        Check = -1
        valvetypeNormal = 0
        PressureSustaining = 1
    End Enum

    ''' <summary>ControlValve.OverrideState.</summary>
    Friend Enum cvoverrideStateEnum
        cvoverrideStateNormal = 0
        cvoverrideStateOverrideActive = 1
    End Enum

    ''' <summary>ControlValve.OverrideFunction: what the override controls.</summary>
    Friend Enum cvoverrideFunctionEnum
        cvoverrideFunctionHighFlow = 0
        cvoverrideFunctionHighOutletPressure = 1
        cvoverrideFunctionLowInletPressure = 2
    End Enum

    ''' <summary>ControlValve.ValveState / ClosedType (as ControlValve.ControlValveStateEnum).</summary>
    Friend Enum ControlValveStateEnum
        NEVER_FAIL = 0
        FULL_OPEN = 1
        cvstateClosed = 2
    End Enum

    ''' <summary>Why a control valve failed (ControlValve.SolverFailureState; as ControlValve.cvFailureEnum).</summary>
    Friend Enum CVFailedCause
        CVFailedInletAddPressureNeeded = 1
        CVFailedOutletBackflowPressureDrops = 2
        CVFailedOutletBackflowAddPressureNeeded = 3
        CVFailedOutletAddPressureNeeded = 5
        CVFailedInletBacklowPressureDrops = 6
        CVFailedInletBacklowAddPressureNeeded = 7
    End Enum

    ''' <summary>Relief valve states (ReliefValve.ValveState): closed, open, opening in proportion.</summary>
    Friend Enum CaseReliefValve
        valveClosed = 0
        valveOpen = 1
        valveProportional = 2
    End Enum

    ''' <summary>Junction special conditions (SpecialCondition): 0 none, 1 closed, 2 a pump off or a PRV held constant.</summary>
    Friend Enum SpecialConditionsEnum
        specialJctConditionNone = 0
        specialJctConditionClosedValve = 1
        specialJctConditionConstantPRV = 2
    End Enum

    ''' <summary>The output window, made at the start (CreateOutputWindow) and kept for the session.</summary>
    Friend FORMOutput As Output_Form

    ''' <summary>The summary pages of the output window's general area (the same numbers as Output_Form.SummaryGridEnum).</summary>
    Friend Enum OutputTabs
        PumpSumOutput = 1
        TransPumpSumOutput = 2
        ValveSumOutput = 3
        TransValveSumOutput = 4
        HexSumOutput = 5
        TransHexSumOutput = 6
        TankSumOutput = 7
        TransTankSumOutput = 8
    End Enum

    ''' <summary>Which window a tab helper works on (SetGeneralToTab …): the model data window or the output window.</summary>
    Friend Enum WindowTypeEnum
        windowModelData = 2
        windowOutput = 3
    End Enum

    ''' <summary>The output window areas ClearFormOutputCtrls empties: 2 pipes, 3 junctions.</summary>
    Friend Enum cinsOutputSetup
        sopipe = 2
        sojctloss = 3
    End Enum

    ''' <summary>How times are written in the output (OutputData.TimeFormatIndex); 0 a decimal number of the time units.</summary>
    Friend Enum NumberFormatEnum
        decimalfraction = 0
    End Enum

    ''' <summary>Column headers of the results tables (OutputData.WrapHeaders): one line, or wrapped onto up to three.</summary>
    Friend Enum HeaderWrapEnum
        headwrapNO_WRAP = 0
        headwrapWRAP = 1
    End Enum

    ''' <summary>The icon of the output window's Warnings tab, by FORMOutput.WarningLevel (warninglevelEnum values).</summary>
    Friend Enum WarningMessageIconEnum
        NoWarnings = 0
        Warning = 4
        DesignAlert = 7
    End Enum

    ''' <summary>Whether the summary tables carry a column for the results diagram; the value is that column count.</summary>
    Friend Enum DrawingResultsEnum
        DoNotShowResults = 0
        Tabbed = 1
    End Enum

    ''' <summary>The highest IDs of the pipe and junction output parameter tables.</summary>
    Friend Const MaxPipeOutputParam As Integer = 196
    Friend Const MaxJctOutputParam As Integer = 69

    ''' <summary>The output parameter tables a Visual Report draws from (GetOutputParamGroupFromGroupNumber).</summary>
    Friend Enum OutputParamGroupEnum
        opgPipe = 1
        opgJct = 2
        opgPumpSum = 3
        opgValveSum = 4
        opgHexSum = 5
        opgTankSum = 6
        opgSlurry = 7
        opgPipeHT = 8
    End Enum

    ''' <summary>The IDs of the pump summary parameters (PumpSumOutputParams); 32 is a retired curve type column.</summary>
    Friend Enum pumpsumOutputEnum
        pumpsumVolumeFlow = 1
        pumpsumMassFlow = 2
        pumpsumDP = 3
        pumpsumDH = 4
        pumpsumOverallEff = 5
        pumpsumSpeed = 6
        pumpsumOverallPower = 7
        pumpsumBEP = 8
        pumpsumPctBEP = 9
        pumpsumNPSHA = 10
        pumpsumNPSHR = 11
        pumpsumCH = 12
        pumpsumCQ = 13
        pumpsumCE = 14
        pumpsumName = 15
        pumpsumIdealPower = 16
        pumpsumShaftPower = 17
        pumpsumMotorPower = 18
        pumpsumPumpEff = 19
        pumpsumMotorEff = 20
        pumpsumVFDEff = 21
        pumpsumVolumeFlowAcc = 22
        pumpsumMassFlowAcc = 23
        pumpsumOverallPowerAcc = 24
        pumpsumIdealPowerAcc = 25
        pumpsumShaftPowerAcc = 26
        pumpsumMotorPowerAcc = 27
        pumpsumNPSHMarginAbsolute = 28
        pumpsumNumPumps = 29
        pumpsumImpellerInfo = 30
        pumpsumModel = 31
        pumpsumSteadyCurveType = 32
        pumpsumEnergyCost = 36
        pumpsumNPSHMarginRatio = 37
        pumpsumRFr = 38
        pumpsumRFq = 39
        pumpsumRFd = 40
        pumpsumRFt = 41
        pumpsumPStaticIn = 42
        pumpsumPStaticOut = 43
        pumpsumPStagIn = 44
        pumpsumPStagOut = 45
        pumpsumPDAccHead = 47
        pumpsumAORLower = 48
        pumpsumAORUpper = 49
        pumpsumPORLower = 50
        pumpsumPORUpper = 51
        pumpsumRhoInlet = 52
        pumpsumSpeedRPM = 53
    End Enum

    ''' <summary>The progress dialog of the current run (StartSolver creates it; RunSolver's exit path releases it).</summary>
    Friend FORMSolutionProgress As SolutionProgress_Form

    ''' <summary>The run clock (RunSolver starts it; paused while the run is held).</summary>
    Friend SolverTimeElapsed As Stopwatch

    ''' <summary>Where the current run is: set up, iterating, done.</summary>
    Friend SolutionStage As SolutionStageEnum

    Friend Enum SolutionStageEnum
        SolverInitialized = 1
        SolverRunning = 2
        SolutionComplete = 3
    End Enum

#Region " Batch runs "
    ''' <summary>True while RunBatch runs a list of projects or scenarios.</summary>
    Friend BatchMode As Boolean
    ''' <summary>True when the batch run shows no progress dialog.</summary>
    Friend SilentBatchRun As Boolean
    ''' <summary>What the entries of BatchFiles are.</summary>
    Friend BatchRunTypeSelected As BatchRunTypeEnum
    ''' <summary>The batch entries, 1 to NumberOfBatchFiles: project files, or scenario names.</summary>
    Friend BatchFiles() As String = {""}
    Friend NumberOfBatchFiles As Integer
    ''' <summary>True when the batch run only exports the models (no solve).</summary>
    Friend BatchExportOnly As Boolean
    ''' <summary>Set when an entry of the batch run could not be written out.</summary>
    Friend BatchFileError As Boolean

    Friend Enum BatchRunTypeEnum
        ProjectFileList = 0
        SelectedScenarios = 1
        AutomaticVariation = 2
    End Enum
#End Region

#Region " Main window states "
    ''' <summary>Whether the goal seek and control module is in use for the run.</summary>
    Friend Enum gscAccessEnum
        gscAccessUnavailable = 0
        gscAccessUse = 1
    End Enum

    ''' <summary>Whether the pump station (PFA) features are in use.</summary>
    Friend Enum pfaAccessEnum
        pfaAccessUnavailable = 0
        pfaAccessUse = 1
    End Enum

    ''' <summary>The NFPA fire-protection mode; none and unavailable are both "off".</summary>
    Friend Enum NFPAmodeEnum
        NFPAmodeNONE = 0
        NFPAmodeUnavailable = 0
        NFPAmodeQuickEasy = 1
        NFPAmodeExhaustive = 2
    End Enum

    ''' <summary>Whether junction windows show the full cost data.</summary>
    Friend Enum costcalcmodeEnum
        costcalcFullCost = 1
    End Enum

    ''' <summary>The primary window in front in the main window.</summary>
    Friend Enum PrimaryWindowEnum
        MODEL_DATA_WINDOW = 1
        WORKSPACE_WINDOW = 2
        OUTPUT_WINDOW = 3
        GRAPH_RESULTS_WINDOW = 4
        VISUAL_REPORT_WINDOW = 5
        SIZING_WINDOW = 6
    End Enum

    ''' <summary>The workspace's pending undo step (Workspace_Form.UndoFlag).</summary>
    Friend Enum editEnum
        EditNone = 0
    End Enum

    ''' <summary>
    ''' The sizing mode of the main window: the special junction states are checked only at
    ''' APS_ANS_SizingMode ≤ APSsizingMode (no sizing or APS sizing).
    ''' </summary>
    Friend Const APSsizingMode As Integer = 1
#End Region

    ''' <summary>
    ''' Demo options compared with DemoType: 2 fixes the density (as DemoType 2 does in
    ''' ChangeProperties); demoGrid replaces the friction factor. Neither is 4, the edition's own
    ''' DemoType, which runs the real solution behind CheckDemoOK.
    ''' </summary>
    Friend Enum DemoTypeEnum
        DemoFathom = 2
        demoGrid = 5
    End Enum

#Region " Special output values "
    ''' <summary>Flag numbers of GetSpecialOutputFlags: 0 is the limit, 3 not available, 4 not solved.</summary>
    Friend Enum SpecialOutput
        FlagLimit = 0
        NotAvailable = 3
        NotSolved = 4
    End Enum

    ''' <summary>Flag numbers of GetSpecialOutputFlags for values that are not results (same numbers as SpecialOutput).</summary>
    Friend Enum SpecialValueEnum
        notCalculatedValue = 0
        NotDefinedValue = 1
        isoThermalValue = 2
        notAvailableValue = 3
    End Enum

    ''' <summary>
    ''' Status codes: the junction ones are GetSpecialOutputFlags flag numbers of a junction loss
    ''' that has no value; the control valve ones are junction ModelStatus codes.
    ''' </summary>
    Friend Enum StatusCodeEnum
        No_equation_to_solve_for_this_branch = 4
        Jct_Closed = 7
        Jct_turned_OFF = 8
        statCodeControlValve = 10
        statCodeControlValveAutoClosedByDS = 11
    End Enum

    ''' <summary>Which end of a range is asked for (results file, graphs).</summary>
    Friend Enum MaxMinEnum
        MaxFlag = 1
        MinFlag = 2
        Max = 1
        Min = 2
    End Enum

    ''' <summary>When an output parameter is kept in the results file: never (0), always, or only with a module or model feature.</summary>
    Friend Enum archivelevelEnum
        archivelevelNever = 0
        archivelevelAlways = 1
        archivelevelHeatTransfer = 2
        archivelevelXTS = 3
        archivelevelStaticArea = 4
    End Enum
#End Region

#Region " Solution control "
    ''' <summary>SolutionData tolerance kinds: FlowType/PressureType 0 absolute, 1 relative; the absolute types 1 as volume flow (density) / as head.</summary>
    Friend Enum SolutionControl
        SC_Absolute = 0
        SC_Relative = 1
        SC_AsDensity = 1
        SC_AsHead = 1
    End Enum

    ''' <summary>Flow dimension of ParameterData.FlowType (and MaxFlowIntoJct): 0 volumetric, 1 mass.</summary>
    Friend Enum hydDimensionEnum
        FT_Volume = 0
        FT_Mass = 1
    End Enum

    ''' <summary>The volumetric flow type (hydDimensionEnum.FT_Volume).</summary>
    Friend Const FlowTypeVolume As Integer = 0

    ''' <summary>The first unit preference of ParameterData: volumetric flow (FlowType), head (PressureType).</summary>
    Friend Const UnitPreference As Integer = 0

    ''' <summary>SolutionData.FlowType: 0 absolute, 1 relative, 2 either, 3 both.</summary>
    Friend Enum FlowToleranceType
        AbsFlowRate = 0
        RelFlowRate = 1
        AbsORRelFlowTypes = 2
        AbsANDRelFlowType = 3
    End Enum

    ''' <summary>SolutionData.RelaxationType: 0 automatic, otherwise the user's values.</summary>
    Friend Enum ReLaxType
        relaxAuto = 0
    End Enum

    ''' <summary>The fast explicit friction factor of the run; NoTVSimple uses the full Colebrook iteration.</summary>
    Friend TVSimpleType As TVSimpleTypeEnum = TVSimpleTypeEnum.NoTVSimple

    Friend Enum TVSimpleTypeEnum
        NoTVSimple = 0
        Swamee_Fast_Method = 1
        ModifiedSwamee_Fast_Method = 2
        Haaland_Fast_Method = 3
        Haaland_Newton = 4
    End Enum

    ''' <summary>Pump control states (Pump_Mod.PumpCtrlState): from PresetStartup up a pump controls (sets a pressure or flow).</summary>
    Friend Enum PumpPresetEnum
        PresetStartup = 5
    End Enum

    ''' <summary>Done flag of the leg walks (SolverLegObject.LegDoneStatus).</summary>
    Friend Enum IndexEnum
        isOpen = 0
        isClosed = 1
    End Enum

    ''' <summary>A pipe's inlet (Head, 1) and outlet (Tail, 2) in the end-indexed outputs.</summary>
    Friend Enum Index
        Head = 1
        Tail = 2
    End Enum
#End Region

    ''' <summary>Solver special conditions of a junction (SpecialConditionSolver): 1 closed, 2 a spray that opens and closes (SpecialConditionEnum.SpecCondSprayOff).</summary>
    Friend Enum specialsituationEnum
        specsitNone = 0
        specsitCloseJct = 1
        specsitOpenCloseSpray = 2
    End Enum

    ''' <summary>Open or closed state of an object (Spray.FlowState): 0 open, 1 closed.</summary>
    Friend Enum openCloseEnum
        objstateOPEN = 0
        objstateCLOSED = 1
    End Enum

    ''' <summary>Which objects FillPipeArray and FillJctArray list: 0 all, 1 the selected ones.</summary>
    Friend Enum ObjSelectEnum
        ObjSelectAll = 0
        ObjSelectSelected = 1
    End Enum

    ' Control valve kinds (ControlValve.ValveType) whose set point can be a stagnation pressure:
    ' a pressure reducing valve controls its outlet, a pressure sustaining (relief) valve its inlet.
    Friend Const ValvePressureControl As Integer = 0
    Friend Const ValveReliefControl As Integer = 1

    ' The pipes of a two-pipe junction (JunctionCommon.PipeIndex): 1 the inlet, 2 the outlet.
    Friend Const JctCVInPipe As Integer = 1
    Friend Const JctCVOutPipe As Integer = 2
    Friend Const JctPipeIn As Integer = 1

    ''' <summary>BuildFilePath location of the results file: the project's folder.</summary>
    Friend Const ALL_Dir As Integer = 7

    ''' <summary>
    ''' A pump station of the pump-versus-system graph: the pump junction, the junctions where the
    ''' station begins and ends (both the pump when it has no station piping), and per flow point
    ''' (1-based) the flow, the pump's head rise (SystemdH, PumpdH), the energy gain across the station
    ''' (dEGL) and the station piping loss (PipingdH), all in feet; PumpStationPipingdP holds the
    ''' piping loss against mass flow.
    ''' </summary>
    Friend Class PumpStationClass
        Friend GroupIndex As Integer
        Friend PumpJctIndex As Integer
        Friend InletJctIndex As Integer
        Friend OutletJctIndex As Integer
        Friend NumFlowPoints As Integer
        Friend PumpStationPipingdP As New RawDataSet

        ''' <summary>Per flow point (1-based; the graph ReDims them to the number of points).</summary>
        Friend FlowPoint(0) As Single
        Friend SystemdH(0) As Single
        Friend PipingdH(0) As Single
        Friend dEGL(0) As Single
        Friend PumpdH(0) As Single
    End Class

    ''' <summary>A design requirement is an upper limit (CN_MAX_MIN) or a lower limit (CN_MIN_MIN); 0 for no type.</summary>
    Friend Const CN_MAX_MIN As Integer = 1
    Friend Const CN_MIN_MIN As Integer = 2

    ''' <summary>Where along a pipe a design requirement is checked: not tied to a place, inlet, outlet, or all along.</summary>
    Friend Const CN_NOT_LOCATIONAL As Integer = 0
    Friend Const CN_LOCATIONAL_INLET As Integer = 1
    Friend Const CN_LOCATIONAL_OUTLET As Integer = 2
    Friend Const CN_LOCATIONAL_OVERALL As Integer = 3

    ''' <summary>
    ''' Unit families of design requirement values (the Units_Mod family codes; -1 a value without
    ''' units, such as a Cv or a Reynolds number).
    ''' </summary>
    Friend Const iNULL As Integer = -1
    Friend Const iStandardCoefficient As Integer = -1
    Friend Const iHeadLoss As Integer = 0
    Friend Const iHeadRise As Integer = 0
    Friend Const iVelocity As Integer = 3
    Friend Const iVolumeFlow As Integer = 4
    Friend Const iMassFlow As Integer = 5
    Friend Const iTemperature As Integer = 7
    Friend Const iPower As Integer = 9
    Friend Const iPressureGradient As Integer = 13
    Friend Const iPercent As Integer = 22
    Friend Const iHeadGradient As Integer = 30

    ''' <summary>True offers the pipe MOP/MAOP and OD/wall thickness ratio requirements; off in this edition.</summary>
    Friend EnableDalnoliaConstraints As Boolean = False

    ''' <summary>ExportOutput's former active window (FORMMDI.PrimaryWindowActive): the model data window.</summary>
    Friend Const ActiveFormIsAInput As Integer = PrimaryWindowEnum.MODEL_DATA_WINDOW
    ''' <summary>ExportOutput's former active window: the output window.</summary>
    Friend Const ActiveFormIsAOutput As Integer = PrimaryWindowEnum.OUTPUT_WINDOW

    ''' <summary>Number of open databases in ComponentData.DatabaseObj (1-based).</summary>
    Friend NumDatabases As Integer

    ''' <summary>Flow given as mass flow (Branch.BoundaryFlowType, FlowKnown.FlowType; ControlValve.ControlType 1 = head); 0 is volumetric.</summary>
    Friend Enum BoundaryFlowEnum
        BoundMassFlow = 1
    End Enum

    ''' <summary>Valve.LossType codes: 0 Cv, 1 K, 7 Kv.</summary>
    Friend Enum ValveLossEnum
        vlCV = 0
        vlK = 1
        vlKV = 7
    End Enum

    ''' <summary>
    ''' ControlValve.ValveType as the transient parameter lookup names it: the PRV (0) holds the
    ''' downstream pressure, the PSV (1) the upstream one, the FCV (2) a flow and the PDCV (3) a
    ''' pressure difference.
    ''' </summary>
    Friend Enum ControlValveEnum
        DP_JunctionControlValve = 0
        DP_JunctionControlValveUpstream = 1
        FlowControlValve = 2
        PressureControlValve = 3
    End Enum

    ''' <summary>End of a junction for JunctionCommon.JctElevation: 1 upstream (inlet), 2 downstream (outlet).</summary>
    Friend Enum JunctionPressureLocationEnum
        UpStrm = 1
        DwnStrm = 2
    End Enum

    ''' <summary>Tank.TransientModel: 1 liquid surface elevation, 2 surface pressure, 3 relief (gas) pressure.</summary>
    Friend Enum TransientTankEnum
        TankTransLiqLevel = 1
        TankTransGasPressure = 2
        TankTransIsentropic = 3
    End Enum

    ''' <summary>Three-way valve SpecialConditionSolver: the way to pipe 2 (2) or to pipe 3 (3) is shut at the start.</summary>
    Friend Enum IniThreeWayValveCondition
        IniBranchOnStart = 2
        IniBranchOnEnd = 3
    End Enum

    ''' <summary>Weir.WeirType: 0 sharp-crested rectangular, 1 sharp-crested V-notch, 2 Cipolletti.</summary>
    Friend Enum WeirTypeEnum
        RectangularSharp = 0
        VNotchSharp = 1
        Cipolletti = 2
    End Enum

    ''' <summary>Weir.WeirEquation of a rectangular weir: 0 Kindsvater-Carter, 1 Francis.</summary>
    Friend Enum WeirEquationEnum
        KindsvaterCarter = 0
        Francis = 1
    End Enum

    ''' <summary>ReliefValve.ValveType as the flow-path check names it (codes of JRELIEFVALVETYPE* and rvtypeStorage).</summary>
    Friend Enum vbReliefValveTypeEnum
        CV_Type = 0
        PCV_Type = 1
        ApprovedCheckValve = 2
        ReliefValve = 3
    End Enum

    ''' <summary>JunctionCommon.SpecialConditionSolver: 1 no flow through (closed), 2 flow passes as a loss.</summary>
    Friend Enum vbSpecialConditionSolverEnum
        InFlowOnly = 1
        InOutModeLoss = 2
    End Enum

    ''' <summary>JunctionCommon.ModelStatus (jctstatusEnum): 1 no flow (closed).</summary>
    Friend Enum vbModelStatusEnum
        StatusNoFlow = jctstatusEnum.jctstatusClosed
    End Enum

    ''' <summary>Junction types the gas-density check names (JctType codes): a splitter is a branch (1), a pump 17; the program has no gas property change junction (0).</summary>
    Friend Enum CompTypeEnum
        cInstGasPropChange = 0
        cSpliter = 1
        cPump = 17
    End Enum

    ''' <summary>
    ''' Fluid.FluidType codes as the output text names them: 0 user specified, 1 standard library,
    ''' 2 Chempak fluid, 3 Chempak mixture, 4 steam/water tables, 5 Bayer liquor, 6 NIST REFPROP
    ''' fluid, 7 REFPROP fluid not chosen yet.
    ''' </summary>
    Friend Enum FluidMethodEnum
        fmUserDefined = 0
        fmAFTStandard = 1
        fmChempakSingle = 2
        fmChempakMixture = 3
        fmChempakSteamWater = 4
        fmBayerLiquor = 5
        fmNIST = 6
        fmBLANKNISTFLUID = 7
    End Enum

    ''' <summary>Fluid.IndependentVariableType: 0 states by temperature, 1 by pressure and enthalpy, 2 system data not used.</summary>
    Friend Enum IndependentVariableMethodEnum
        iTemperatureStates = 0
        iTemperaturePHStates = 1
        idonTuseSystemData = 2
    End Enum

    ''' <summary>SystemData.FractionUnitsType: mixture fractions by mass (0) or by mole (1).</summary>
    Friend Enum FractionUnitEnum
        fracunitMass = 0
        fracunitMole = 1
    End Enum

    ''' <summary>
    ''' ViscosityData.ViscosityModel (non-Newtonian model), in the order of clsViscosityModel.GetViscText:
    ''' 0 none, 1 Duffy pulp, 2 Brazil Hydrotransport (BH), 3 power law, 4 Bingham plastic,
    ''' 5 arbitrary fixed, 7 slurry (Darby/Chhabra), 8 Herschel-Bulkley, 9 water and air.
    ''' </summary>
    Friend Enum ViscosityMethodEnum
        vmNone = 0
        vmDuffy = 1
        vmBrazilHydrotransport = 2
        vmPowerModel = 3
        vmBinghamPlastic = 4
        vmArbitraryFixed = 5
        vmSlurryDarbyChhabra = 7
        vmHerschelBulkley = 8
        vmWaterAir = 9
    End Enum

    ''' <summary>SystemData.SlurryCalcMethod of the settling slurry model: 0 minimal, 1 simplified, 2 detailed.</summary>
    Friend Enum slurrycalcEnum
        slurrycalcMinimal = 0
        slurrycalcSimplified = 1
        slurrycalcDetailed = 2
    End Enum

    ''' <summary>SystemData.SlurryType: 0 a simple (water carrier) slurry.</summary>
    Friend Enum slrSlurryTypeEnum
        slurrytypeSimple = 0
    End Enum

    ''' <summary>Pipe_Cls.PipeOrientation (Pipe_Cls.SetPipeOrientation): horizontal, vertical, angled, or segments of more than one kind.</summary>
    Friend Enum pipeorientationEnum
        pipeorientationHorizontal = 0
        pipeorientationVertical = 1
        pipeorientationAngled = 2
        pipeorientationMixed = 3
    End Enum

    ''' <summary>Pipe roughness type code (RoughnessTypeSelect) 4: the friction factor is given.</summary>
    Friend Enum RoughnessTypeEnum
        roughnessHydraulic = 4
    End Enum

    ''' <summary>Design requirement set families (VisualOutput's design requirement columns).</summary>
    Friend Enum DesignRequirementTypeEnum
        DesReqsPipes = 0
        DesReqsJcts = 1
        DesReqsPmps = 2
        DesReqsValves = 3
    End Enum

    ''' <summary>Property codes of Chempak.AFTGetChempakPropertyPT beyond 1-3 and 5-7 (saturation, density, enthalpy, Cp, viscosity, conductivity): 4 the compressibility factor Z.</summary>
    Friend Enum ChempakCallTypeEnum
        Compressibility = 4
    End Enum

    ''' <summary>True when the settling slurry model is in force (Workspace_Mod.SlurryMode).</summary>
    Friend Function IsSettlingSlurryMode() As Boolean
        Return Workspace_Mod.SlurryMode() = slurrymodeEnum.slurrymodeSettling
    End Function

#Region " Results file "
    ''' <summary>
    ''' The results file of the current run or of the scenario shown (ViewResults points it at the
    ''' scenario file it opens). A run creates it, writes a step per output point and closes it.
    ''' </summary>
    Friend TransOutFile As New TransientOutputFile

    ''' <summary>
    ''' The object lists of a results file. Pipe and Jct hold every pipe and junction; Pump,
    ''' Valve, Hex and Tank the summary objects (by junction tag, valves signed); PipeHT, OptPipe
    ''' and Slurry the pipe tables of those names; the cost reports hold costs by cost type;
    ''' Variable and Goal the goal-seek variables and goals by number.
    ''' </summary>
    Friend Enum TransObjTypeEnum
        TransObjTypePipe = 1
        TransObjTypeJct = 2
        TransObjTypePump = 3
        TransObjTypeValve = 4
        TransObjTypeHex = 5
        TransObjTypeTank = 6
        TransObjTypePipeHT = 7
        TransObjTypeOptPipe = 8
        TransObjTypeSlurry = 9
        TransObjTypePipeCostReport = 10
        TransObjTypeJctCostReport = 11
        TransObjTypeAddLossCostReport = 12
        TransObjTypeVariable = 13
        TransObjTypeGoal = 14
    End Enum

    ''' <summary>Why a scenario's results file cannot join the multi-scenario output (none = it can).</summary>
    Friend Enum MultiScenErrorEnum
        multiscenerrorNone = 0
        multiscenerrorNoOutputFile = 1
        multiscenerrorXTSSteps = 2
        multiscenerrorXTSFrequency = 3
        multiscenerrorXTSStartTime = 4
        multiscenerrorXTSDeltaTime = 5
    End Enum

    ''' <summary>OutputData.MultiScenDisplay: the current scenario only (0) or the selected scenarios (1).</summary>
    Friend Enum SingleMultiScenOutputEnum
        [Single] = 0
        Multi = 1
    End Enum

    ''' <summary>OutputData.MultiScenDisplay as the summary tables name it (same values as SingleMultiScenOutputEnum).</summary>
    Friend Enum JctMultiScenarioDisplayEnum
        DisplayCurrentScenario = 0
        DisplayAllScenarios = 1
    End Enum

    ''' <summary>Values of a pipe's computing points in the results file: X is the distance from the inlet.</summary>
    Friend Enum PipeInternalParameters
        PIPE_INTERNAL_X = 1
    End Enum
#End Region

#Region " Printed output file "
    ''' <summary>Full path of the text file the output goes to (Output Control, batch runs).</summary>
    Friend OutputFilePathName As String = ""
    ''' <summary>Full path of the PDF file the output goes to.</summary>
    Friend OutputPDFFilePathName As String = ""
    ''' <summary>Name, without extension, of the output file of the current scenario.</summary>
    Friend OutputFileName As String = ""
#End Region

    ''' <summary>
    ''' The IDs of the pipe output parameters (PipeOutputParams, set up in
    ''' Output_Mod.SetUpOutputParamObjects); GetPipeOutputVars selects on them. PipePDynamicIn/Out,
    ''' PipeHedstrom, PipeSTPDensity and PipeNormalDensity have no row in that table and take IDs
    ''' the table leaves as hidden placeholders.
    ''' </summary>
    Friend Enum openOutputParameters
        PipeVolFlow = 3
        PipeMassFlow = 4
        PipeVelocity = 7
        PipePStaticIn = 8
        PipePStaticOut = 9
        PipePStagIn = 11
        PipePStagOut = 12
        PipePStaticMax = 14
        PipePStaticMin = 15
        PipePDynamic = 16
        PipeDPStatic = 17
        PipeDPFrictionPipe = 18
        PipeDPMinorLoss = 19
        PipeDPHydro = 21
        PipeDPTotal = 22
        PipeFrictionGradientTotal = 23
        PipeFrictionGradient = 24
        PipeHydroGradient = 25
        PipeHeadGradient = 26
        PipeHGLIn = 27
        PipeHGLOut = 28
        PipeEGLIn = 29
        PipeEGLOut = 30
        PipeHeadLoss = 31
        PipePDynamicIn = 32
        PipePDynamicOut = 33
        PipeTempIn = 35
        PipeTempOut = 36
        PipeTempAvg = 37
        PipeDeltaT = 38
        PipeDensity = 52
        PipeDynViscosity = 61
        PipeThermalConductivity = 64
        PipeSpecificHeat = 67
        PipeVaporPressure = 68
        PipeHeatRate = 69
        PipeHeatFlux = 70
        PipeWallTempIn = 71
        PipeWallTempOut = 72
        PipeWallTempAvg = 73
        PipeResistanceFriction = 74
        PipeEnthalpyFlowIn = 78
        PipeEnthalpyFlowOut = 79
        PipeHTCInternal = 80
        PipeHTCOverall = 81
        PipeHTArea = 82
        PipeFrictionFactor = 86
        PipeReynolds = 89
        PipePrandtl = 92
        PipeKFriction = 99
        PipeKMinor = 100
        PipeKTotal = 101
        PipeLength = 102
        PipeDiameter = 103
        PipeArea = 104
        PipeAmbientTemp = 107
        PipeCost = 121
        PipeDynamicHead = 127
        PipeResidenceTime = 128
        PipeEquivLength = 129
        PipeElevIn = 130
        PipeElevOut = 131
        PipeDesignFactor = 132
        PipeDesignFactorLosses = 133
        PipeDesignFactorHT = 134
        PipeSpecificVolume = 137
        PipeVolAccumulated = 138
        PipeMassAccumulated = 139
        PipeDPFriction = 142
        PipeModelStatus = 143
        PipeSolutionStatus = 144
        PipeSpecialCondition = 145
        PipeSubmergenceMinIn = 146
        PipeSubmergenceMinOut = 147
        PipeDepthIn = 148
        PipeDepthOut = 149
        PipeSubmergenceExcessIn = 150
        PipeSubmergenceExcessOut = 151
        PipeScalingFactor = 153
        PipeVolume = 154
        PipePAmbientIn = 157
        PipePAmbientOut = 158
        PipePStaticMaxGauge = 160
        PipePStaticMinGauge = 161
        PipeHazenWilliamsC = 163
        PipePressMinusVapor = 164
        PipeOuterTempIn = 165
        PipeOuterTempOut = 166
        PipeOuterTempAvg = 167
        PipeHTCExternal = 168
        PipeOriginalCost = 171
        PipeResistanceTotal = 172
        PipeReCritical = 173
        PipeMass = 174
        PipeLaminarCorrection = 175
        PipeHedstrom = 177
        PipeNusseltIntIn = 179
        PipeNusseltIntOut = 180
        PipeNusseltExtIn = 181
        PipeNusseltExtOut = 182
        PipePrandtlExtIn = 183
        PipePrandtlExtOut = 184
        PipeGrashofExtIn = 185
        PipeGrashofExtOut = 186
        PipeRayleighExtIn = 187
        PipeRayleighExtOut = 188
        PipeReynoldsExtIn = 189
        PipeReynoldsExtOut = 190
        PipeDPInlet = 191
        PipeDPOutlet = 192
        PipeKInlet = 193
        PipeKOutlet = 194
        PipeSTPDensity = 195
        PipeNormalDensity = 196
    End Enum

    ''' <summary>Pump curve flow type (Pump.FlowType) of a mass flow curve (FlowTypeVolume = 0 is the volumetric one).</summary>
    Friend Const FlowTypeMass As Integer = 1
    ''' <summary>Special condition 1: the object is closed.</summary>
    Friend Const spconditionClosed As Integer = 1
    ''' <summary>Junction type codes (JunctionCommon.JctType) not yet named among the jcttype constants.</summary>
    Friend Const jcttypeFlowKnown As Integer = 3
    Friend Const jcttypePresKnown As Integer = 4
    Friend Const jcttypeControlValve As Integer = 9
    Friend Const jcttypeCheckValve As Integer = 10
    Friend Const jcttypeHeatExch As Integer = 15
    Friend Const jcttypeJetPump As Integer = 18
    Friend Const jcttypeGeneralComponent As Integer = 20
    ''' <summary>ControlType of a control valve with a constant set point; ptype: a pressure (crack, back or supply pressure) given as a constant (0) or varying (1).</summary>
    Friend Const controltypeConstant As Integer = 0
    Friend Const ptypeConstant As Integer = 0
    Friend Const ptypeVar As Integer = 1

    ''' <summary>Junction type codes (JunctionCommon.JctType), as eJunctionType names them.</summary>
    Friend Enum eJunctionType
        Pump_jct = 17
    End Enum

    ''' <summary>Goal seek and control: its variables and goals (none in a model that does not use it).</summary>
    Friend GSCManager As New GSCMgr
    ''' <summary>The Excel exports set up for after a run.</summary>
    Friend ExcelExportMgr As New ExcelExportManager
    ''' <summary>The visual report settings.</summary>
    Friend VisualOutput As New VisualOutput_Cls
    ''' <summary>The notes shown on the output grids.</summary>
    Friend OutputNotesMgr As New OutputNotesManager
    ''' <summary>The colour map of each workspace layer, by layer ID.</summary>
    Friend ColorMapInfoByLayer As New Dictionary(Of Integer, ColorMapInfo)

    ' The windows the solver reads. Those it reads unconditionally exist from the start.
    Friend FORMGraph As New Graph_Form
    Friend FormGraphTabber As New GraphTabber_Form
    Friend FORMVisual As New Visual_Form
    Friend FORMSizingPanel As New SizingPanel_Form
    ''' <summary>The please-wait message window of long jobs.</summary>
    Friend FormGlobalMesssage As New Cancel_Form
    ''' <summary>The cancel window of a graph run (Nothing when none is open).</summary>
    Friend FormCancelGlobal As Cancel_Form
    ''' <summary>The batch run window (set while a batch runs from it).</summary>
    Friend FormBatchManager As BatchManager_Form
    ''' <summary>The sizing summary (Nothing until a sizing run has made one).</summary>
    Friend FormSizingSummary As SizingSummary_Form

    ''' <summary>
    ''' Cost and sizing levels (CostSettings.CostLevel, CostOrSizingLevel, a junction's
    ''' JctOptimizationLevel and a pipe's OptimizeFlag): 0 none, 2 cost report only, 3 cost in
    ''' the sizing objective, 4 joint (sizing), 5 sized to discrete sizes, 6 sized as a
    ''' dependent design case.
    ''' </summary>
    Friend Enum optlevelEnum
        optlevelNone = 0
        optlevelCostReportOnly = 2
        optlevelOptimize = 3
        optlevelJoint = 4
        optlevelDiscrete = 5
        optlevelDependentDesignCase = 6
    End Enum

    ''' <summary>The cost types of the cost report and the sizing objective (0: a column without cost).</summary>
    Friend Enum optobjCostTypeEnum
        optobjCostTypeNone = 0
        optobjCostTypeMaterial = 1
        optobjCostTypeInstallation = 2
        optobjCostTypeMaintenance = 3
        optobjCostTypeOperation = 4
        optobjCostTypeFlowVolume = 5
        optobjCostTypeInnerSurface = 6
        optobjCostTypePipeWeight = 7
        optobjCostTypePipeFluidWeight = 8
    End Enum

    ''' <summary>
    ''' Slurry output table ids (SlurryOutputParams(1 to 56), the ID of each row): GetSlurryOutputVars
    ''' answers them one by one in the order of the table (21 and 50 to 52 are hidden rows). The
    ''' slurryout* names are other names of the same ids; slurryoutErrorCode and
    ''' slurryoutCausedClosure are the pipe fields of the results file (144 solution status, 145
    ''' special condition) that the slurry rows read their status from.
    ''' </summary>
    Friend Enum SlurryOutputEnum
        slurryoutName = 1
        cSlurryFineSolidsConc_Sm = 2
        cSlurryFineSolidsConc_Cm = 3
        cSlurrySpGr_Sm = 4
        cSlurryDensTDSolid_Sm = 5
        cSlurrySpGr_Sf = 6
        cSlurryFrictLoss_if = 7
        cSlurryFrictLoss_jm = 8
        cSlurryFrictLoss_jf = 9
        cSlurryFluidViscosityDynamic_Cm = 10
        cSlurryFluidViscosityDynamic_Cp = 11
        cSlurryDepoVel_V50 = 12
        cSlurryDepoVel_Vt50 = 13
        cSlurryDepoVel_Vsm50 = 14
        cSlurryTDSolidDiamMax_M = 15
        cSlurryDepoVel_d50 = 16
        cSlurryDepoVel_d85 = 17
        cSlurryIDOD = 18
        cSlurryFrictLen_if = 19
        cSlurryFrictLen_jm = 20
        cSlurryPipeDeltaP = 22
        cSlurryPipeV1 = 23
        cSlurryPipeSolidsFlow = 24
        cSlurryPipeSolidsMassFlow = 25
        slurryoutMdotSolids = 25
        cSlurryPipeLiquidMassFlow = 26
        cSlurryPipeFluidFlow = 27
        cSlurryPipeSolidsFluidFlow = 28
        slurryoutQSolids = 28
        cSlurryPipeLiquidFluidFlow = 29
        cSlurryEquivQhcGpm = 30
        cSlurryFrictAngle = 31
        cSlurryReynoldsWater = 32
        slurryoutRe = 32
        cSlurryTotalSolidsMassFlow = 33
        cSLRfm = 34
        cSLRfw = 35
        cSLRi_24 = 36
        cSLRim_ji = 37
        cSLREquivQhgpm = 38
        cSLRFpi_Vsm50 = 39
        cSlurryVelocity_Sm_Min = 40
        cSLRim_ji_min = 41
        cSLRq_Sq_min = 42
        cSLRMsm150_Min = 43
        cSlurryVelocity_Sf_Min = 44
        cSLRim_jf_min = 45
        cSLRq_Sf_min = 46
        cSLRMsf150_Min = 47
        cSlurryLambdaV1 = 48
        cSlurryVelocity_Sm_Max = 49
        cSLRFp_Vsm50 = 50
        cSLRV1 = 51
        cSLRV2 = 52
        cSLRXfine = 53
        cSLRXpseudoph = 54
        cSLRXhetero = 55
        cSLRXstrat = 56
        slurryoutErrorCode = 144
        slurryoutCausedClosure = 145
    End Enum

    ''' <summary>
    ''' Profile graph parameters as the graphs read them from the results file (profile ids, as
    ''' GraphProfileEnum: PressureStag is 1, the id the profile reads elevations with; EGL 0, mass
    ''' flow 4, velocity 10, volumetric flow 11). A pipe's flow and velocity are one value for both
    ''' ends, so the Up and Down names have the same ids.
    ''' </summary>
    Friend Enum transFilePipeEnum
        transFilePipeVolFlow = 11
        transFilePipeVolFlowUp = 11
        transFilePipeMassFlow = 4
        transFilePipeMassFlowUp = 4
        transFilePipeVelocityUp = 10
        transFilePipeVelocityDown = 10
        transFilePipePressureStag = 1
        transFilePipeEGL = 0
    End Enum

    ''' <summary>SpecialConditionSolver of a junction: 0 both the pressure and the temperature are solved, 1 (closed) neither.</summary>
    Friend Enum TempPressSolverEnum
        SolveBoth = 0
        SkipBoth = 1
    End Enum

    ' Cost report columns (CostReportOutputParams IDs, OutputData.DisplayOrderCostReport().ParamID).
    ' 14 (downtime) and 18, 19 have no name in the report code.
    Friend Const optparamTypeNum As Integer = 1
    Friend Const optparamPipeName As Integer = 2
    Friend Const optparamMatNonRecurCost As Integer = 10
    Friend Const optparamInstNonRecurCost As Integer = 11
    Friend Const optparamNonRecurCost As Integer = 12
    Friend Const optparamMaintCost As Integer = 13
    Friend Const optparamOpCost As Integer = 15
    Friend Const optparamRecurCost As Integer = 16
    Friend Const optparamTotalCost As Integer = 17
    Friend Const optparamFlowVolume As Integer = 20
    Friend Const optparamInnerSurface As Integer = 21
    Friend Const optparamPipeWeight As Integer = 22
    Friend Const optparamPipeFluidWeight As Integer = 23

    ''' <summary>The cost report columns again, as the multi-scenario cost report names them (same IDs as the optparam* constants).</summary>
    Friend Enum optResultsParameterIDs
        optparamIDNodeType = 1
        optparamIDNodeName = 2
        optparamIDTotalRecurringCostMaterial = 10
        optparamIDTotalRecurringCostInstallation = 11
        optparamID_PipeCostBasis = 12
        optparamIDTotalRecurringCostMaintenance = 13
        optparamIDTotalCostOperation = 15
        optparamID_PumpCostTotalRecurring = 16
        optparamID_PumpCostTotal = 17
        optparamIDVolume_PerTime = 20
        optparamIDInSurfaceArea_PerPipe = 21
        optparamIDPipeWeight_PerPipe = 22
        optparamID_PipeFluidWeight_PerPipe = 23
    End Enum

    ''' <summary>
    ''' Tank summary output ids (TankSumOutputParams IDs): 3 to 12 as the table lists them;
    ''' the temperature, gas mass and the second gas volume read by GetTankSumOutputVars are the
    ''' hidden rows 13 to 15.
    ''' </summary>
    Friend Enum OutputUnknownParamEnum
        OutputTankStageFt = 3
        OutputTankElev_Ft = 4
        OutputTankDispPressHGL = 5
        OutputTankGasVolFt3 = 6
        OutputTankLiqVolFt3 = 7
        OutputTankLiqMass = 8
        OutputTankQinAV = 9
        OutputTankMdotIn = 10
        OutputTankVtotal = 11
        OutputTankMtotal = 12
        OutputJctTemperature = 13
        OutputTankGasMass = 14
        OutputTankVgas = 15
    End Enum

    ''' <summary>Heat exchanger summary ids of the text-only rows (HexSumOutputParams IDs).</summary>
    Friend Enum hexsumOutputEnum
        hexsumName = 8
        hexsumFluid = 16
        hexsumHexType = 18
    End Enum

    ''' <summary>
    ''' Junction ModelStatus codes under the names the control valve and pump code uses: 0 the
    ''' junction model is on (flowing, jctstatusFlowing). A control pump tripped at no flow and
    ''' the pump special check are states this program never sets, so they have codes of their own.
    ''' </summary>
    Friend Enum ModelStatusEnum
        ModelTypeOn = 0
        ControlNoFlowTripPump = 12
        PumpSpecialCheck = 13
    End Enum

    ''' <summary>
    ''' Junction ModelStatus codes the valve table tests: Blocked is the plugged state
    ''' (jctstatusPluggedPipe, 10) and every code above it; HeadLossZero is a state this program
    ''' never sets.
    ''' </summary>
    Friend Enum FNFModelStatusEnum
        Blocked = 10
        HeadLossZero = 14
    End Enum

    ''' <summary>Tank.TankType codes as the event code names them: 1 the finite open (atmospheric) tank.</summary>
    Friend Enum TankEnum
        Atmospheric = 1
    End Enum

    ''' <summary>Tank.TankType codes again: 0 the constant pressure (infinite) reservoir, 1 the finite open tank (same code as TankEnum.Atmospheric).</summary>
    Friend Enum TankTypeName
        CONSTPRESS = 0
        Spherical = 1
    End Enum

    ''' <summary>Known-state codes of the Chempak look-ups: the temperature itself (1); 2 and up are Chempak property codes.</summary>
    Friend Enum PropertyEnum
        property_temp = 1
    End Enum

    ''' <summary>The scale tables of a cost database that can be set to use the next higher cost.</summary>
    Friend Enum scaletableEnum
        scaletablePower = 1
        scaletableCv = 2
    End Enum

    ''' <summary>A check box state as a cost database keeps it (same codes as System.Windows.Forms.CheckState).</summary>
    Friend Enum CheckStateEnum
        checkstateUnchecked = 0
        checkstateChecked = 1
    End Enum

    ''' <summary>The global multipliers of a cost database, from 1 (Database_Cls.UserCostMultiplier).</summary>
    Friend Enum globalmultEnum
        globalmultPipeMaterial = 1
        globalmultPipeInstallation = 2
        globalmultPipeMaintenance = 3
        globalmultComponentMaterial = 4
        globalmultComponentInstallation = 5
        globalmultComponentMaintenance = 6
    End Enum

    ''' <summary>Database_Cls.DBCategory of a database the user made himself (its multipliers are not listed).</summary>
    Friend Const cataUser As Integer = 1

    ''' <summary>PathObj index of the folder of the thermophysical property database (the Chempak data).</summary>
    Friend Const gtopdbIndex As Integer = 1

    ''' <summary>The program's data folders, 1-based: 1 (gtopdbIndex) the property database, in the application folder.</summary>
    Friend PathObj() As ProgramFolder = {Nothing, New ProgramFolder(AppDomain.CurrentDomain.BaseDirectory)}

#Region " Graphs "
    ''' <summary>The graph kinds of the graph window.</summary>
    Friend Enum GraphTypeEnum
        Profile = 0
        TransientPipe = 1
        TransientJct = 2
        TransientXTS = 3
        Forces = 4
        PumpVsSystemCurve = 5
        SlurrySystemCurve = 6
    End Enum

    ''' <summary>
    ''' Junction output ids (GetJctOutputVars OutType) the pump graphs read: static pressure (1),
    ''' HGL (7) and EGL (9) at side 1, EGL at side 2 (10), mass flow (29) and volumetric flow (30).
    ''' </summary>
    Friend Enum TypeOutputEnum
        output_static_pressure = 1
        output_HGL = 7
        output_EGL = 9
        output_SWL = 10
        output_Mdotj = 29
        output_Qj = 30
    End Enum

    ''' <summary>Which value of a profile point: the max or min over the run, the steady value, an animation frame, a design-alert limit.</summary>
    Friend Enum paramValEnum
        paramValMax = 0
        paramValMin = 1
        paramValMaxMin = 2
        paramValSteadyState = 3
        paramValAnimateOutfile = 4
        paramValAnimateSolver = 5
        paramValDesignAlertMax = 6
        paramValDesignAlertMin = 7
    End Enum

    ''' <summary>Which grade line of a profile.</summary>
    Friend Enum paramValGradelineEnum
        paramValGradelineNone = 0
        paramValGradelineHGL = 1
        paramValGradelineEGL = 2
    End Enum

    ''' <summary>
    ''' The profile graph parameters (ParameterID of a profile graph, the index of
    ''' PipeProfileParameters). Lengths: EGL, Elevation, HGL; pressures 5 and 6; temperatures 9, 12, 13.
    ''' </summary>
    Friend Enum GraphProfileEnum
        GraphProfileEGL = 0
        GraphProfileElevation = 1
        GraphProfileFrictionFactor = 2
        GraphProfileHGL = 3
        GraphProfileMassFlowrate = 4
        GraphProfilePressureStagnation = 5
        GraphProfilePressureStatic = 6
        GraphProfileResidenceTime = 7
        GraphProfileReynoldsNumber = 8
        GraphProfileTemperature = 9
        GraphProfileVelocity = 10
        GraphProfileVolumetricFlowrate = 11
        GraphProfileTemperatureWall = 12
        GraphProfileTemperatureOuterSurf = 13
    End Enum

    ''' <summary>Transient pipe graph parameters (output ids of the results file's pipe table, openOutputParameters: 4 mass flow; 11, 12 the inlet and outlet stagnation pressures).</summary>
    Friend Enum PipeParamEnum
        massflow = 4
        VelocityInFPS = 11
        VelocityInMPS = 12
    End Enum

    ''' <summary>Transient junction graph parameters (ids of the transient junction table).</summary>
    Friend Enum JctParamEnum
        P = 59
        PStatic = 60
        PDynamic = 62
        PInitial = 63
        HstPHI = 69
        JctCVP = 70
        JctCVpressure = 71
        JctCVpressureatBeginOfTimeStep = 72
        JctCVpressureatEndOfTimeStep = 82
        JctVacuumRelief = 4
        Q = 67
        QFP = 68
        QNet = 3
        OutletFlowInj = 7
        JctVolMdot = 65
        JctHstMdot = 66
        JctTankMdot = 6
        JctActiveZoneIndex = 92
    End Enum

    ''' <summary>The most points a graph series draws; longer series are thinned.</summary>
    Friend Const GraphMaxTotalPoints As Integer = 10000

    ''' <summary>The graph set-up data (scenarios and time ranges).</summary>
    Friend FORMGraphData As New GraphData_Form

    ''' <summary>The progress and cancel box of the graph builders (Graph.FormGraphCancel).</summary>
    Friend ReadOnly Property FormGraphCancel As Graph.GraphCancel_Form
        Get
            Return Graph.GraphForms.FormGraphCancel
        End Get
    End Property

    ''' <summary>View > Graph Results: shows the graph window in the main window, its choices listing the model's pipes and pumps.</summary>
    Friend Sub ShowGraphResults()
        If FORMGraph.IsDisposed Then FORMGraph = New Graph_Form
        If FORMMDI IsNot Nothing AndAlso FORMMDI.IsMdiContainer AndAlso FORMGraph.MdiParent Is Nothing AndAlso Not FORMGraph.Visible Then FORMGraph.MdiParent = FORMMDI
        FORMGraph.ListGraphTypes()
        FORMGraph.FillChoices()
        FORMGraph.Show()
        FORMGraph.BringToFront()
    End Sub
#End Region

    ''' <summary>
    ''' Which diameter of a pipe a size is asked for: as entered, as the solver uses it (after
    ''' sizing) and either of them reduced by scaling on the wall.
    ''' </summary>
    Friend Enum diaChangeEnum
        diaInput = 0
        diaSolver = 1
        diaSolverReduced = 2
        diaInputReduced = 3
    End Enum

    ''' <summary>The heat transfer model of a pipe (Pipe_Cls.HeatTransferModel).</summary>
    Friend Enum HT
        Adiabatic = 0
        Isothermal = 1
        Convection = 2
        HeatFlux = 3
        FixedHeatRate = 4
        Convection_HeatFlux = 5
        Convection_HeatTrace = 6
        BuriedPipe = 7
    End Enum

    ''' <summary>
    ''' The state of a junction or a pipe in the model (ModelStatus, GetJctState): 0 flowing
    ''' and 1 closed, as the solver also writes them as numbers.
    ''' </summary>
    Friend Enum jctstatusEnum
        jctstatusFlowing = 0
        jctstatusClosed = 1
        jctstatusOpen = 2
        jctstatusTankDrainedClosing = 3
        jctstatusTankDrainedOpening = 4
        jctstatusInadequate = 5
        jctstatusOnSuctionSide = 6
        jctstatusClosing = 7
        jctstatusPressureKnown = 8
        jctstatusPipeBreak = 9
        jctstatusPluggedPipe = 10
    End Enum

    ''' <summary>How the pipe's roughness or friction is given (Pipe_Cls.RoughnessTypeSelect, friction models), by the
    ''' type codes of the pipe output text (GetPipeInputVars): 0 absolute roughness (no case of its own: Colebrook), 1 eps/D,
    ''' 2 smooth, 3 Hazen-Williams C, 4 friction factor given, 5 MIT crude, 6 Miller, 8 Weymouth (0.032/d^(1/3)).</summary>
    Friend Enum RoughnessSelectionEnum
        EpsOverD = 1
        Hydraulic_Grade_Line = 3
        E_Factor = 2
        HighE_FactorReduced = 8
        Fann_Constant = 4
        MIT_Crude = 5
        Miller = 6
    End Enum

    ''' <summary>The viscosity model of the fluid (ViscosityData.adh); 5/7/8/9/10 are slurry models (5 settling slurry, as ChkFluidSolids and the slurry outputs test it; 9 the regime fractions).</summary>
    Friend Enum ViscosityIndexEnum
        NEWTONIAN = 0
        BINGHAM_PLASTIC = 1
        POWER_LAW = 2
        HERSCHEL_BULKHEY = 3
        DUFFY = 4
        WILSON_ADDIE_CLIFT = 5
        BINGHAM = 6
        WASPMethod = 7
        TWO_LAYER = 8
        FourComponentModel = 9
        NSLSCALEUP = 10
    End Enum

    ''' <summary>How the ambient pressure varies with elevation (SystemData.AmbientPressureVariation).</summary>
    Friend Enum AmbientPressureVariationEnum
        ConstantPressure = 0
        SubZeroDensity = 1
        UseTable = 2
    End Enum

    ''' <summary>Where a pressure value is taken from (GetPAmbientAt's callers pass 0 for the user data).</summary>
    Friend Enum PressureDataEnum
        UseFromUserData = 0
        UseFromSolver = 1
    End Enum

    ''' <summary>Where the fluid properties come from (the values of SystemData.VariableProperties).</summary>
    Friend Enum enumVariableProperties
        SystemProperties = 0
        FluidProperties = 1
        ChemPak = 2
        MultiPhase = 3
    End Enum

    ''' <summary>How widely fluid properties vary (0 constant, per group, per pipe, per junction).</summary>
    Friend Enum VarPropEnum
        ConstFluidProp = 0
        FluidPropPerPipe = 1
        FluidPropPerGroup = 2
        FluidPropPerJct = 3
    End Enum

    ' Other names the code gives the codes of SystemData.VariableProperties (0 constant
    ' properties, 1 variable, 2 variable with heat transfer, 3 with heat transfer and several fluids).
    Friend Const VariableP_Off As Integer = 0

    Friend Enum PropertiesEnum
        PropertiesConstant = 0
        PropertiesTempDependent = 1
    End Enum

    Friend Enum VariablePropertiesEnum
        FIXED = 0
        TABLES = 1
        varpropOn = 1
    End Enum

    Friend Enum VariablePropertiesTypeEnum
        vpConstant = 0
        vpFluidLibrary = 1
        vpFluidLibraryWithEnergy = 2
        vpFluidLibraryWithEnergyAndMultipleFluids = 3
    End Enum

    Friend Enum vbVariableProp
        CteProperties = 0
        VariableWAveTempProperties = 1
        VariableWTempProfileProperties = 2
        VariableWMatProperties = 3
    End Enum

    ''' <summary>Up to VariabilityPV the properties depend on pressure and volume only (no energy balance).</summary>
    Friend Enum SystemPropertyVariabilityEnum
        VariabilityPV = 1
        VariabilityPH_PT = 2
    End Enum

    ''' <summary>SystemData.ConstantDensity: -1 one constant density, 0 not.</summary>
    Friend Enum vbConstantDensity
        Non_ConstantDensity = 0
        ConstantDensity = -1
    End Enum

    ''' <summary>Solution status codes the back-substitution (XferSolutionVars and friends) writes on pipes and junctions.</summary>
    Friend Enum SolutionStatusEnum
        StatusNotSet = 0
        StatusPipe_OK_Solved = 1
        StatusPipeLastJunctionNotSolved_UsingLastJunction = 2
        StatusPipeLastJunctionNotSolved_UsingLastJunctionAndOpposite = 3
        StatusPipeLastJunctionNotSolved_UsingLastJunctionWasReversed = 4
        StatusJctLastPipeNotSolved_UsingLastPipe = 5
        StatusJctLastPipeNotSolved_UsingLastPipeAndOtherPipe = 6
        StatusJctLastPipeNotSolved_UsingLastPipeWasReversed = 7
        SETJCT_PRESSURE_FLOW = 11
        SETLEG_PRESSURE = 12
        SETLEG_PRESSURE_FLOW = 13
        SETPRESSURE_RECOVERY_FLOW = 14
    End Enum

    ''' <summary>Solution status codes of the isolated-tank checks (SetIsolatedPipeRunPressure).</summary>
    Friend Enum SolStatusName
        None = 0
        IsolatedTankConnectedToPipeRun = 21
        TankBackFlowIsolatesPipeRun = 22
        ReducingFlowFromTank = 23
    End Enum

    ''' <summary>The cross-section of a pipe (Pipe_Cls.Geometry): 3 is a helical coil.</summary>
    Friend Enum GeometryEnum
        circular = 0
        rectangular = 1
        general = 2
        helicalCoil = 3
    End Enum

    ''' <summary>The objects selected in the workspace.</summary>
    Friend SelectedObjs As New SelectedObjects_Cls

    ''' <summary>The tags (numbers) in use by junctions and by pipes.</summary>
    Friend JctTagRegister As New TagRegister_Cls
    Friend PipeTagRegister As New TagRegister_Cls

End Module

''' <summary>A data folder of the program (PathObj).</summary>
Friend Class ProgramFolder

    ''' <summary>The folder's full path.</summary>
    Friend CurrentPath As String = ""

    Friend Sub New(ByVal Path As String)
        CurrentPath = Path
    End Sub

End Class

''' <summary>Flow or mass flow (as FlowTypeEnum).</summary>
Friend Enum VolMassFlowType
    TYPE_VOLFLOW = 0
    TYPE_MASSFLOW = 1
End Enum

''' <summary>Pump kinds the system curve switches a pump to (as PumpTypeEnum: 1 fixed flow).</summary>
Friend Enum PumpTypes
    TYPE_CURVE_PUMP = 0
    TYPE_FLOW_PUMP = 1
    TYPE_MASSFLOW_PUMP = 1
End Enum

''' <summary>How a pump is defined: PumpCurve (0) a curve pump; above it, fixed flow or others.</summary>
Friend Enum PumpDefParamEnum
    PumpCurve = 0
End Enum

''' <summary>ControlValve.ClosedType: 0 never closes (controls), 1 not closed (fully open), 2 closed.</summary>
Friend Enum ControlValveClosedType
    TYPE_NEVER_CLOSES = 0
    TYPE_NOT_CLOSED = 1
End Enum

''' <summary>Junction special conditions the system curve sets (as SpecCondEnum; 2 always fully open).</summary>
Friend Enum SpecialConditionTypeEnum
    NO_SPECIAL_CONDITION = 0
    ALWAYS_FULL_OPEN = 2
End Enum

''' <summary>Unit kinds of output parameters (OutputParameter.UnitType; 6 pressure).</summary>
Friend Enum ModUnitTypeEnum
    ModUnitTypePressAbs = 6
End Enum

''' <summary>The system data class names (SystemData.VariableProperties).</summary>
Friend NotInheritable Class SystemCharacteristicsData
    ''' <summary>VariableProperties: 0 constant (the current global) properties, 1 variable.</summary>
    Friend Enum GlobalOrLocalProperty
        CurrentGlobal = 0
        Local = 1
    End Enum
End Class

''' <summary>The workspace selection: indexes in PipeObj and JctObj of the selected objects, 1-based.</summary>
Friend Class SelectedObjects_Cls

    Private mvarPipes As New List(Of Integer)
    Private mvarJcts As New List(Of Integer)

    Friend ReadOnly Property NumSelectedPipes As Integer
        Get
            Return mvarPipes.Count
        End Get
    End Property

    Friend ReadOnly Property NumSelectedJcts As Integer
        Get
            Return mvarJcts.Count
        End Get
    End Property

    ''' <summary>The index in PipeObj of selected pipe k (1 to NumSelectedPipes).</summary>
    Friend Function GetSelectedPipe(ByVal k As Integer) As Integer
        Return mvarPipes(k - 1)
    End Function

    ''' <summary>The index in JctObj of selected junction k (1 to NumSelectedJcts).</summary>
    Friend Function GetSelectedJct(ByVal k As Integer) As Integer
        Return mvarJcts(k - 1)
    End Function

    Friend Sub AddPipe(ByVal PipeIndex As Integer)
        If Not mvarPipes.Contains(PipeIndex) Then mvarPipes.Add(PipeIndex)
    End Sub

    Friend Sub AddJct(ByVal JctIndex As Integer)
        If Not mvarJcts.Contains(JctIndex) Then mvarJcts.Add(JctIndex)
    End Sub

    Friend Sub Clear()
        mvarPipes.Clear()
        mvarJcts.Clear()
    End Sub

End Class

''' <summary>
''' The tags (numbers) of one kind of object: those in use and those of deleted objects that
''' are held back until CleanUpDeletedTags frees them.
''' </summary>
Friend Class TagRegister_Cls

    Private mvarUsed As New HashSet(Of Integer)
    Private mvarDeleted As New HashSet(Of Integer)

    Friend Sub AddTag(ByVal Tag As Integer)
        mvarUsed.Add(Tag)
        mvarDeleted.Remove(Tag)
    End Sub

    ''' <summary>Marks a tag as deleted; it stays taken until CleanUpDeletedTags.</summary>
    Friend Sub DeleteTag(ByVal Tag As Integer)
        If mvarUsed.Remove(Tag) Then mvarDeleted.Add(Tag)
    End Sub

    Friend Function IsTagUsed(ByVal Tag As Integer) As Boolean
        Return mvarUsed.Contains(Tag) Or mvarDeleted.Contains(Tag)
    End Function

    ''' <summary>Frees the tags of deleted objects (before a run: the results name only live objects).</summary>
    Friend Sub CleanUpDeletedTags()
        mvarDeleted.Clear()
    End Sub

    Friend Sub Clear()
        mvarUsed.Clear()
        mvarDeleted.Clear()
    End Sub

End Class
