' Code lists the solver and its reports compare junction, pipe and output values with. The loss
' types of the loss junctions share one code list (the numbers the code compares LossType
' with): 0 Cv known, 1 K known, 2 variable K (A + B·Q^X), 3 curve fit of pressure drop against
' flow, 4 Cd known (orifice relation), 5 curve fit from a table, 7 Kv known, 8 handbook variable
' K (relief valve Cv table), 9 three-K, 10 equivalent length. A curve given as a table has
' CurveFitType 2 (curvefittypeEnums.curvefittypeXYInterpolation).

''' <summary>Which pipe's area a junction loss is based on (JunctionTypeBase.BaseAreaType): 0 upstream, 1 downstream, 2 a user area.</summary>
Friend Enum BaseAreaTypeEnum
    baseareaUpstream = 0
    baseareaDownstream = 1
    baseareaUser = 2
End Enum

''' <summary>Check valve loss types (CheckValve.LossType).</summary>
Friend Enum checkValveLossTypeEnum
    lossTypeCvKnown = 0
    lossTypekKnown = 1
    lossTypeVariable = 2
    lossTypeVariableTable = 5
    lossTypeKvKnown = 7
End Enum

''' <summary>Control valve fully open loss types (ControlValve.LossType): 0 Cv, 1 K, 7 Kv.</summary>
Friend Enum controlValveLossTypeEnum
    valveLosscv = 0
    valveLossk = 1
    valveLosskv = 7
End Enum

''' <summary>Control valve loss type of a valve given by an open-percent table only (negative, below every loss type).</summary>
Friend Enum CvLossTypeEnum
    cvLossTable = -1
End Enum

''' <summary>Valve loss types (Valve.LossType).</summary>
Friend Enum valveLossTypeEnum
    lossTypeCvKnown = 0
    lossTypekKnown = 1
    lossTypeVariableK = 2
    lossTypeCurveFit = 3
    lossTypeKvKnown = 7
    lossTypeVariableKHandbook = 8
    lossTypeThreeK = 9
    lossTypeEquivLength = 10
    ' Curve kinds of other programs: no setup, no loss of their own here.
    lossTypeDrillingMudCurveFit = 11
    lossTypeStatoilCurveFit = 12
    lossTypeStatic2CurveFit = 13
    lossTypeDynamicCurveFit = 14
End Enum

''' <summary>Relief valve loss types (ReliefValve.LossType).</summary>
Friend Enum reliefValveLossTypeEnum
    lossTypeCvKnown = 0
    lossTypekKnown = 1
    lossTypeVariableK = 2
    lossTypeCurveFit = 3
    lossTypeOrificeBasic = 4
    lossTypeCurveFitTable = 5
    lossTypeKvKnown = 7
    lossTypeVariableKHandbook = 8
End Enum

''' <summary>General component loss types (GenComp.LossType).</summary>
Friend Enum genCompLossEnum
    lossTypekKnown = 1
    lossTypeVariableK = 2
    lossTypeCurveFit = 3
End Enum

''' <summary>Screen loss types (JunctionScreen.LossType).</summary>
Friend Enum ScreenLossTypeEnum
    lossTypekKnown = 1
    lossTypeVariableK = 2
    lossTypeCurveFit = 3
End Enum

''' <summary>Venturi loss types (Venturi.LossType).</summary>
Friend Enum venturiLossTypeEnum
    lossVenturikKnown = 1
    lossVenturiVariableK = 2
    lossVenturiCurveFit = 3
    lossVenturiCdKnown = 4
End Enum

''' <summary>
''' Loss types of an orifice used as a flow meter (Orifice.LossType). RJct hands them to
''' FindKFactor, so they keep its codes (kLossTypeEnum): a Cd or K is a constant K, a variable K
''' is 2, a curve fit is 3.
''' </summary>
Friend Enum FLOBasicTypeEnum
    lossTypeCdKnown = 0
    lossTypekKnown = 1
    lossTypeVariableK = 2
    lossTypeCurveFit = 3
End Enum

''' <summary>Spray loss types (Spray.LossType): 0 CdA (ltypeConstant), 1 sprinkler K factor (ltypeKFactor), 3 flow against pressure drop curve.</summary>
Friend Enum SprayTypeEnum
    lossTypeCdA = 0
    lossTypeSprinkler = 1
    lossTypeStaticCurveFit = 3
End Enum

''' <summary>Relief valve pressure type of a loss curve: 0 the curve's pressure is a head, 1 a pressure.</summary>
Friend Enum reliefValvePressureTypeEnum
    valveDeltaPPressure = 0
    valveGaugePressure = 1
End Enum

' CurveFitType of each loss junction's curve: 2 a table (raw data set).
Friend Enum checkValveFitTypeEnum
    CheckTableSimple = 2
End Enum
Friend Enum genCompFitTypeEnum
    GenCompTableSimple = 2
End Enum
Friend Enum heatXFitTypeEnum
    HXTableSimple = 2
End Enum
Friend Enum orifFitTypeEnum
    OrifTableSimple = 2
End Enum
Friend Enum reliefValveFitTypeEnum
    RVTableSimple = 2
End Enum
Friend Enum screenFITypeEnum
    ScreenTableSimple = 2
End Enum
Friend Enum sprayFitTypeEnum
    SprayTableSimple = 2
End Enum
Friend Enum valveFitTypeEnum
    ValveTableSimple = 2
End Enum
Friend Enum venturiFitTypeEnum
    VenturiTableSimple = 2
End Enum

''' <summary>Control valve kinds (ControlValve.ValveType, as cvTypeEnum); the three-way divert kind is not one of this program's.</summary>
Friend Enum controlValveTypeEnum
    controlValvePRV = 0
    controlValvePSV = 1
    controlValveFCV = 2
    controlValvePDCV = 3
    controlValve3WayDivert = 4
End Enum

''' <summary>Control set point kinds (ControlValve.ControlType): 0 a static pressure, 1 a stagnation pressure.</summary>
Friend Enum controlTypeEnum
    ControlStaticPressure = 0
    ControlStpPressure = 1
End Enum

''' <summary>How a control valve override value is given (ControlValve.OverrideType): an elevation head or a value.</summary>
Friend Enum cvoverrideTypeEnum
    cvoverrideTypeValue = 0
    cvoverrideTypeElevation = 1
End Enum

''' <summary>
''' Elbow kinds (Elbow.ElbowType): 0 a smooth bend by R/D (Miller's chart below R/D 1),
''' 1 standard 90°, 2 standard 45°, 3 generic, 4 three-K, 5 equivalent length.
''' </summary>
Friend Enum elbowLossTypeEnum
    ellLabel95 = 0
    ell90 = 1
    ell45 = 2
    ellGeneric = 3
    ell3K = 4
    ellEquivLength = 5
End Enum

''' <summary>Orifice kinds (Orifice.OrificeType): up to orifModelDP a K model, orifFLO a Cd with FlowArea.</summary>
Friend Enum orificeTypeEnum
    orifSharpEdged = 0
    orifModelDP = 1
    orifFLO = 2
End Enum

''' <summary>Primary elements (Orifice.OrificeType): up to Orifice a fixed or variable Cd plate.</summary>
Friend Enum PrimaryElementTypeEnum
    Orifice = 1
    FlowMeter = 2
End Enum

''' <summary>Screen kinds (JunctionScreen.ScreenType): below straightScreen the handbook screens.</summary>
Friend Enum straightScreenTypeEnum
    perforatedPlate = 0
    wireScreen = 1
    straightScreen = 2
End Enum

''' <summary>Where a valve's loss data come from (Valve.ValveSource): 0 the user, 1 the handbook.</summary>
Friend Enum valveSourceEnum
    valveSourceUser = 0
    valveSourceHandbook = 1
End Enum

''' <summary>Relief valve kinds (ReliefValve.ValveType, as ReliefValveType(j) reports them): 0 internal, 1 an exit valve that sprays to the atmosphere.</summary>
Friend Enum ReliefValveTypeEnum
    valveInternal = 0
    tInternal = 0
    valveSpray = 1
    tSpray = 1
End Enum

''' <summary>Special conditions of junctions and pipes (SpecialCondition, SpecialConditionSolver).</summary>
Friend Enum SpecialConditionEnum
    scNone = 0
    solvCondLegOK = 0
    SCBothBranchesClosed = 1
    INOPERATIVE = 2
    SpecCondSprayOff = 2
    SCFirstBranchClosed = 3
    SCSecondBranchClosed = 4
    Double_Loop_Junction = 5
    ''' <summary>A pipe of a drained tank that carries no flow, and one whose flow comes back.</summary>
    scNoFlowEmpty = 6
    scNoFlowRestore = 7
End Enum

''' <summary>Finite tank time stepping (TransientControl.DifferenceMethod): 0 one pass per step, 1 iterate the levels to convergence (CalcMethodEnum).</summary>
Friend Enum ControlModeEnum
    StoneWebster = 0
    HEC = 1
End Enum

''' <summary>Tank transient models (Tank.TransientModel, as Tank.TransientTypes).</summary>
Friend Enum TransientFluidModelEnum
    NotApplicable = 0
    InertialModel = 1
    CapacitanceModel = 2
    PressureLimitModel = 3
End Enum

''' <summary>Tank KnownParametersInitially: 1 the surface pressure is known (as KnownParameterEnums.kpSurfPress).</summary>
Friend Enum KnownParameterEnum
    ko_both = 0
    ko_pres_sa = 1
    ko_elev = 2
End Enum

''' <summary>SystemData.VariableProperties codes whose viscosities are converted to solver units.</summary>
Friend Enum VariablePropertyActiveEnum
    None = 0
    ProjectFluid = 1
    AllFluids = 3
End Enum

''' <summary>Viscosity models (ViscosityData.adh, as ViscosityIndexEnum): 0 Newtonian.</summary>
Friend Enum ViscosityTypeEnum
    TTE = 0
End Enum

''' <summary>Viscosity model (ViscosityData.adh) under which a pipe keeps its own fluid with fixed properties (the value of ViscosityIndexEnum.WILSON_ADDIE_CLIFT).</summary>
Friend Enum ThermalLiquidIndices
    VDT_SPECIFIC_VISCOSITY_MODEL = 5
End Enum

''' <summary>Fluid kinds (Fluid.FluidType): 2 and 3 the library (Chempak) fluids.</summary>
Friend Enum GlobalFluidType
    CHEMPAK = 2
    CHEMPAK_MIX = 3
End Enum

''' <summary>
''' Heat exchanger heat transfer models (HeatExchanger.HexType, the codes of
''' ThermalHeatExchanger.hextypeEnum): 0 a fixed heat rate, 1 counter flow and 2 parallel flow
''' of a thermal link (LMTD), 7 a fixed outlet temperature, 8 a fixed temperature change,
''' 10 a fixed enthalpy change, 11 a temperature change curve, 12 a heat rate curve; -1 no heat
''' transfer model.
''' </summary>
Friend Enum HexTypeEnum
    NoHeatTransfer = -1
    HeatRateFixed = 0
    CounterFlowTypeSec = 1
    ParallelFlowTypeSec = 2
    OutletTempFixed = 7
    TempChangeFixed = 8
    EnthalpyChangeFixed = 10
    TempChangeCurve = 11
    HeatRateCurve = 12
End Enum

''' <summary>Assigned flow direction (FlowKnown.Position): 0 into the system, 1 out of it.</summary>
Friend Enum FlowPositionEnum
    Incoming = 0
    Outgoing = 1
End Enum

''' <summary>Resistance law of a control junction (JunctionControl.FlowLimitType): 0 none, 1 against the flow, 2 against flow and temperature.</summary>
Friend Enum FunctionType
    NoFunction = 0
    D_FL_Function = 1
    DT_FL_Function = 2
End Enum

''' <summary>
''' The change CheckValveStateChange looks for, by CheckValve.ValveState: Closed (0, the valve is
''' open, the state a run starts in) whether it closes, Open (1, the valve is closed) whether it
''' opens; the caller turns ValveState 0 into 1 when the valve closes.
''' </summary>
Friend Enum Valstate
    Closed = 0
    Open = 1
End Enum

''' <summary>Spray flow state (Spray.FlowState): 1 all nozzles off.</summary>
Friend Enum SprayFlow2FlowStateEnum
    Open = 0
    Closed = 1
End Enum

''' <summary>Pump control set points (Pump.ControlType): 3 and 4 at the discharge, 5 and 6 at the suction.</summary>
Friend Enum ListControlType
    ControlSpeed = 0
    ControlFlow = 1
    ControlVolumetricFlow = 2
    ControlDischargePressure = 3
    ControlDischargePressureDifferential = 4
    ControlSuctionPressure = 5
    ControlSuctionPressureDifferential = 6
End Enum

''' <summary>Pump control states (SolveMod.PumpCtrlStateEnum): from VPCSFlow on the pump controls.</summary>
Friend Enum VariableSpeedEnum
    VPCSNotControlled = 1
    VPCSFlow = 4
End Enum

''' <summary>Pump efficiency flow for viscosity corrections (Pump.MaxEfficiencyType; -1 none).</summary>
Friend Enum PumpOptFlowEnum
    None = -1
    atBEP = 0
    Fixed = 1
    Variable = 2
End Enum

''' <summary>Source of a pump's preferred operating range (PumpConfig.PORSourceType; below 0 none): the user's by specific speed band, or API 610.</summary>
Friend Enum PORSourceEnum
    porNone = -1
    porFromPumpData = 0
    porFromPumpData1 = 1
    porFromPumpData2 = 2
    porFromPumpData3 = 3
    porFromAPI610 = 4
End Enum

''' <summary>Pump summary columns that show only with viscosity corrections: the head, flow and efficiency factors (pumpsumOutputEnum).</summary>
Friend Enum OutputParamNamesEnum
    pumpTDH_col = 12
    pumpPower_col = 13
    pumpEff_col = 14
End Enum

''' <summary>Junction results read from the results file for a status: 60 the solution status, 61 the solver's special condition.</summary>
Friend Enum OutputListsEnum
    JctPrimary = 60
    JctModelingStatus = 61
End Enum

''' <summary>Junction results read from the results file during a transient: 60 the solution status, 61 the solver's special condition.</summary>
Friend Enum ScenRunningStatusEnum
    scenRunningCalcs = 60
    scenNewTransGridRows = 61
End Enum

''' <summary>OutputData.MultiScenDisplay: 0 one scenario, 1 the selected scenarios.</summary>
Friend Enum MultiScenarioOptionEnum
    MultiScenNone = 0
    MultiScenSelected = 1
End Enum

Friend Enum MultiScenDispType
    multiScenNone = 0
    multiScenSelectedScens = 1
End Enum

''' <summary>Component counts (NumberOfComponentTypes) of the valve kinds: balancing = valve 8, PCV and FCV = control valve 9, PRV = relief valve 21, TCV = three-way valve 27.</summary>
Friend Enum objtypes
    objtypeBalancing = 8
    objtypePCV = 9
    objtypeFCV = 9
    objtypePRV = 21
    objtypeTCV = 27
End Enum

''' <summary>Sizing levels (OptimizationData.OptimizeLevel): 0 none, 2 a cost report only, 3 custom (continuous sizes), 4 comprehensive (discrete sizes from the databases).</summary>
Friend Enum OptimizeLevelEnum
    OptimizeLevelNone = 0
    OptimizeLevelCostReport = 2
    OptimizeLevelContinuous = 3
    OptimizeLevelDiscrete = 4
End Enum

''' <summary>Pipe cross-sections (Pipe_Cls.Geometry): 2 a duct given by its area.</summary>
Friend Enum PipeGeomEnum
    GeomCircular = 0
    GeomRectangular = 1
    GeomDuctArea = 2
    GeomHelicalCoil = 3
End Enum

''' <summary>Where BuildFilePath puts a working file: 1 the program's folder.</summary>
Friend Enum FathomWorkingFileEnum
    DebugWorkingFile = 1
End Enum

''' <summary>Pipe end of GetOuterSurfaceTemp: 1 the inlet, 2 the outlet.</summary>
Friend Enum FlowEndEnum
    fromNode = 1
    toNode = 2
End Enum

''' <summary>Heat transfer layers of a pipe wall (Pipe_Cls.HTResistance), innermost first.</summary>
Friend Enum LocationOrderEnum
    FirstLevel = 1
    SecondLevel = 2
    ThirdLevel = 3
    FourthLevel = 4
    FifthLevel = 5
    SixthLevel = 6
End Enum

''' <summary>Pipe ends (OutputPressureStag(1|2)): 1 the start, 2 the end.</summary>
Friend Enum JunctionEndEnum
    jeStart = 1
    jeEnd = 2
End Enum

''' <summary>Pipes of a two-pipe junction (JunctionCommon.PipeIndex): 1 the first (inlet), 2 the second.</summary>
Friend Enum JunctionSideEnum
    jsleft = 1
    jsright = 2
End Enum

''' <summary>Loss model of GetKCorrectForNonnewtonian for a junction's own loss (-1, the user specific loss).</summary>
Friend Enum PipeYIncludeType
    PipeYIncludeAll = -1
End Enum

''' <summary>TimeStep of GetKCorrectForNonnewtonian: -1 the flows of the current solve.</summary>
Friend Enum calcFlowEnum
    FLOW_SOLVER = -1
End Enum

''' <summary>Junction input comment columns: none in this program's junction results, so no ID matches.</summary>
Friend Enum JunctionOutputParameter
    jprpInputcomment1 = -1
    jprpInputcomment2 = -2
End Enum

''' <summary>Pipe density results (PipeOutputParams IDs): the density and the densities at standard and normal conditions.</summary>
Friend Enum PipeOutputColEnum
    density = 52
    flowdensity_ft15m15 = 195
    flowdensity_ft40m40 = 196
    flowdensity_ft115m115 = 196
    flowdensity_s13p5kPa = 196
End Enum

''' <summary>Junction density results: this program has none, so all name an ID that no junction result uses.</summary>
Friend Enum JctOutputColEnum
    density = 68
    density_ft15m15 = 68
    density_ft40m40 = 68
    density_ft115m115 = 68
    density_s13p5kPa = 68
End Enum

''' <summary>Special output flag numbers (GetSpecialOutputFlags): 0 the threshold below which a value is a flag; 3 "not available", shown as text (no results file to read).</summary>
Friend Enum SpecialOutputFlagEnum
    AccHead = 0
    SpecialOutputFlagText = 3
End Enum

''' <summary>Preferred unit rows (ParameterData.PreferredUnits): 6 pressure.</summary>
Friend Enum LibraryParameters
    pressureUnit = 6
End Enum

''' <summary>Unit families of the data pack (as Units_Mod.eUnitType).</summary>
Friend NotInheritable Class UnitsDataPak
    Friend Enum UnitsEnum
        LengthUnit = 0
        PressureUnit = 6
        DegreeUnit = 7
    End Enum
End Class
