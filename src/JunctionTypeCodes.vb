' <summary>
' The junction type codes under the many names the code gives them. Every name stands for the
' code of JunctionCommon.JctType (ComponentData.jcttypeEnum): 1 branch, 2 tank, 3 assigned flow,
' 4 assigned pressure, 5 area change, 6 elbow, 7 tee/wye, 8 valve, 9 control valve, 10 check valve,
' 12 orifice, 13 screen, 14 venturi, 15 heat exchanger, 16 spray, 17 pump, 18 jet pump,
' 19 volume balance, 20 general component, 21 relief valve, 22 flow/temperature control,
' 27 three-way valve, 28 weir; 0 for kinds of junction this program does not have. Equal codes
' have equal values in every enum.
' </summary>
''' <summary>Junction type codes, as JunctionCommon.JctType holds them (1-29; 0 = a kind of junction this program does not have).</summary>
Friend Enum JctTypeEnum
    GrnwaterWell = 0
    jctDead = 0
    jctDeadEnd = 0
    jctFSLV = 0
    jctPipeExchanger = 0
    jcttyp_BreakVacuum = 0
    jcttyp_debris = 0
    jcttyp_Lift = 0
    jcttyp_Swing = 0
    jcttyp_transfer = 0
    jcttypeBOUNDARYPIPEFLOWLEG = 0
    jcttypeCrossing = 0
    jcttypeDEADEND = 0
    jcttypeDiffuserSimple = 0
    jcttypeESPARE5 = 0
    jcttypeORIFICECALC = 0
    jcttypePIPESTARTNODE = 0
    jcttypePMOV = 0
    jcttypeSolidSinkPMOV = 0
    jcttypeVent = 0
    jTpAnalysisEnd = 0
    jTpCentGADValve = 0
    jTpFHGLKnown2PhaseMix = 0
    jTpFHGLKnown3PhaseMix = 0
    jTpGADValve = 0
    jTpHoldCharlieTransvalve = 0
    jTpStartPoint = 0
    jTpThermalMix = 0
    jcttyp_Dead = 1
    jcttypeBranch = 1
    jTpFHGLKnown = 1
    jctDef = 2
    jctPressureTank = 2
    jctTank = 2
    jcttyp_Inf = 2
    jcttypeReservoir = 2
    jcttypeTANK = 2
    jcttypeTANKTOATMOSPHERE = 2
    jTpReservoir = 2
    TankJct = 2
    jctExternalSourceSink = 3
    jctFlowKnown = 3
    jcttyp_FlowKnown = 3
    jcttypeFLOWJUNCTION = 3
    jcttypeMovingLeg = 3
    jTpSource = 3
    jcttyp_CalcSVBndry = 4
    jcttyp_Known = 4
    jTpPressureKnown = 4
    StaticPressure = 4
    jcttypePIPEEXPANSION = 5
    jctVarArea = 5
    jcttyp_Elbow = 6
    jcttypeElbow = 6
    jctSplit = 7
    jcttyp_Tee = 7
    jcttypeTeeWye = 7
    jcttypeValveEnterOnlyWye = 7
    jcttypeWye = 7
    jcttyp_Valve = 8
    jctTypeGenValve = 8
    jcttypeValve = 8
    jctValveBlock = 8
    jctValveDownstream = 8
    jTpHandValve = 8
    VAL_JCT = 8
    ControlValve = 9
    ControlValveJct = 9
    jctControlValve = 9
    jctPress = 9
    jctPRValve = 9
    jcttyp_ControlValve = 9
    jcttypeBALANCING_VALVE = 8
    jctTypeControlValve = 9
    jcttypeFCV = 9
    jctValveControlVPFCV = 9
    jTpControlValve = 9
    CHECK_JCT = 10
    jctNRV = 10
    jcttyp_CheckValve = 10
    jctTypeCheckValve = 10
    jTpCheckValve = 10
    jcttyp_Orifice = 12
    jcttypeORIFICE = 12
    ORIFICE_JCT = 12
    jctFilter = 13
    jcttyp_Screen = 13
    SCREEN_JCT = 13
    jcttyp_Venturi = 14
    VENTURI = 14
    HEAT_EXCHANGER = 15
    heatx = 15
    jcttyp_HeatExchanger = 15
    jcttypeHEX = 15
    jcttypeHxer = 15
    jTpHeatExchanger = 15
    jctSpray = 16
    jcttyp_PipeBranchJoin = 16
    jcttypeSPARE17 = 16
    jcttypeSpray = 16
    jcttypeSprinkler = 16
    jTpSpray = 16
    SPRAY_JUNCT = 16
    SprayJct = 16
    SprayNozzle = 16
    jctFlowPump = 17
    jctPump = 17
    jcttypeFlowPump = 17
    jcttypePUMP = 17
    jTpPump = 17
    Pump = 17
    jctJetPump = 18
    jcttypeJetPump = 18
    jctVBal = 19
    GENERAL_COMP = 20
    jcttyp_Turbine = 20
    jcttyp_ReliefValve = 21
    jcttypeRELIEF_VALVE = 21
    jctTypeReliefValve = 21
    jTpRVN = 21
    RELIEF_VALVE = 21
    ReliefValveJct = 21
    DivertibleMixer = 27
    jcttyp_3WayValve = 27
    jctTypeThreeWayValve = 27
    jTpThreeWV = 27
    ThreeWayValve = 27
    jcttypeWEIR = 28
    jctWeir = 28
End Enum

''' <summary>Junction type codes, as JunctionCommon.JctType holds them (1-29; 0 = a kind of junction this program does not have).</summary>
Friend Enum JunctionTypeEnum
    jBurner = 0
    jClosed = 0
    jClosedEnd = 0
    jCoilHeat = 0
    jCompressor = 0
    JctTypeBPS = 0
    JctTypeDandlPt = 0
    JctTypeFBPy = 0
    JctTypeFBPy_TPO = 0
    JctTypeTBPS_TPO = 0
    JctTypeTBPy = 0
    JctTypeYard = 0
    JctTypeYard_LPO = 0
    jLinked = 0
    jOpen = 0
    jOutlet = 0
    jReceiver = 0
    BranchJct = 1
    Header = 1
    HeaderJct = 1
    jEnd = 1
    jTank = 2
    Tank = 2
    TankJct = 2
    jFlowKnown = 3
    jPressKnown = 4
    jValve = 8
    PlugValveJct = 8
    ValveJct = 8
    ControlValve = 9
    jControlValve = 9
    jCheckValve = 10
    jOrifice = 12
    jFilter = 13
    jScreen = 13
    jVenturi = 14
    jHeatExch = 15
    jSpray = 16
    SprayJct = 16
    jPump = 17
    Pump = 17
    PumpJct = 17
    jGenComp = 20
    jReliefValve = 21
    ThreeWayValve = 27
    Weir = 28
End Enum

''' <summary>Junction type codes, as JunctionCommon.JctType holds them (1-29; 0 = a kind of junction this program does not have).</summary>
Friend Enum JunctionTypes
    bypass = 0
    groundHeat = 0
    innerBoundary = 0
    jctThermalOnly = 0
    junctionIsentropic = 0
    mainEnergy = 0
    outputFlow = 0
    pipeEnd = 0
    pipeEndWithInput = 0
    pipeSpecific = 0
    pipeSpecificHdl = 0
    superHeat = 0
    junctionOpen = 1
    boundaryWithStagnation = 2
    flowRateKnown = 3
    stagnationPressure = 4
    contractionLoss = 5
    frictionLoss = 5
    junctionElbow = 6
    valve = 8
    diaChangeJct = 9
    CheckValve = 10
    cvLoss = 10
    orificeLoss = 12
    screen = 13
    venturi = 14
    heatExchanger = 15
    elemtypeSkinnyJunc = 16
    sprinkler = 16
    genericComponent = 20
    ReliefValve = 21
End Enum

''' <summary>Junction type codes, as JunctionCommon.JctType holds them (1-29; 0 = a kind of junction this program does not have).</summary>
Friend Enum JunctionType
    DeadEnd = 0
    Entrain = 0
    JT_exit = 2
    JT_EndWithOneJct = 4
    JT_MeterRunStation = 0
    JT_SURGE = 0
    LINK_LEVEL_JCT = 0
    P_COMP_JCT = 0
    RES_TEE_JCT = 0
    SpecGrav = 0
    TURBINE = 0
    VacuumBrkr = 0
    X_3LEG_DEADEND_JCT = 0
    BoundaryJct = 1
    JT_pressureBC = 1
    NODE = 1
    RESERVOIR_JCT = 2
    Tank = 2
    ASSIGNED_FLOW_JCT = 3
    JT_startPoint = 3
    NodeFlow = 3
    NodeSource = 3
    SOURCE_JCT = 3
    NodeGrade = 4
    NODEPRESSURE = 4
    PRESSURE_JCT = 4
    TEE = 7
    JT_BALLVALVE = 8
    JT_inlineValve = 8
    VALVE_JCT = 8
    CV = 9
    FCV_JCT = 9
    jcPRCV = 9
    PCV_JCT = 9
    PRV = 9
    PSV = 9
    JTCheckValve = 10
    JT_Strainer = 13
    STRAINER = 13
    FlowCtrlHeatX = 15
    SPRAY = 16
    tSpray = 16
    jcPump = 17
    JT_FIXED_FLOW_PUMP = 17
    JT_FIXED_POWER_PUMP = 17
    JT_rotaryPump = 17
    PUMP = 17
    PUMP_JCT = 17
    JET_PUMP = 18
    jtJETPUMP = 18
    JT_ReliefValve = 21
    RV = 21
    tControl = 22
    Weir = 28
End Enum

''' <summary>Junction type codes, as JunctionCommon.JctType holds them (1-29; 0 = a kind of junction this program does not have).</summary>
Friend Enum jTypeEnum
    jTypeTank = 2
    jTypeValve = 8
    jTypeControlValve = 9
    jTypePump = 17
    jTypeReliefValve = 21
    jTypeXForm = 28
End Enum

''' <summary>Junction type codes, as JunctionCommon.JctType holds them (1-29; 0 = a kind of junction this program does not have).</summary>
Friend Enum ComponentType
    Reservoir_Junction = 2
    Valve = 8
    Control_Valve = 9
    Check_Valve = 10
    CJunctionWithPUMP = 17
    Pump = 17
    Relief_Valve = 21
End Enum

''' <summary>Junction type codes, as JunctionCommon.JctType holds them (1-29; 0 = a kind of junction this program does not have).</summary>
Friend Enum componentindexEnum
    tPump = 17
    tJetPump = 18
End Enum

''' <summary>Junction type codes, as JunctionCommon.JctType holds them (1-29; 0 = a kind of junction this program does not have).</summary>
Friend Enum vbJctTypeEnum
    JctNotIncludedPipes = 0
    JctSingleFlowControl = 0
    JctPressurePressureBoundary = 4
    JctTeeIn = 7
    JctWye2In1Out = 7
    JctISO_Orifice_Meter = 12
    JctReliefValve = 21
End Enum

''' <summary>Junction type codes, as JunctionCommon.JctType holds them (1-29; 0 = a kind of junction this program does not have).</summary>
Friend Enum JunctionEnum
    Valve = 8
    ControlValve = 9
    Check = 10
    Pump = 17
    RelieftValve = 21
End Enum

''' <summary>Junction type codes, as JunctionCommon.JctType holds them (1-29; 0 = a kind of junction this program does not have).</summary>
Friend Enum CompNum
    HEATEXCHANGERCOMPONENT = 15
    PUMPCOMPONENT = 17
End Enum

''' <summary>Junction type codes, as JunctionCommon.JctType holds them (1-29; 0 = a kind of junction this program does not have).</summary>
Friend Enum ComponentTagEnum
    ComponentTypePump = 17
    ComponentTypeJunctionReliefv = 21
End Enum

''' <summary>Junction type codes, as JunctionCommon.JctType holds them (1-29; 0 = a kind of junction this program does not have).</summary>
Friend Enum ComponentTypesEnum
    ComponentType_ControlValve = 9
End Enum

''' <summary>Junction type codes, as JunctionCommon.JctType holds them (1-29; 0 = a kind of junction this program does not have).</summary>
Friend Enum iJunctionComponentType
    Tank = 2
    Pump = 17
End Enum

''' <summary>Junction type codes and junction states under the names of the old junction class.</summary>
Friend NotInheritable Class clsJunction

    Private Sub New()
    End Sub

    ''' <summary>SpecialConditionSolver values: 2 a pump shut off, 3 and 4 a splitter closed to its first or second branch.</summary>
    Friend Enum SpecialConditionSolverEnum
        PerformClosedPumpSolver = 2
        PerformPCompX65Solver = 3
        PerformPCompY65Solver = 4
    End Enum

    ''' <summary>Special conditions (SpecialCondition, SpecialConditionSolver): 0 none, 1 closed (valve), 2 pump off.</summary>
    Friend Enum SpecialConditions
        none = 0
        FCVClosed = 1
        RVClosed = 1
        PumpOff = 2
    End Enum

    ''' <summary>Junction states, as GlobalDeclarations.jctstatusEnum.</summary>
    Friend Enum jctstatusEnum
        jctstatusFlowing = GlobalDeclarations.jctstatusEnum.jctstatusFlowing
        jctstatusClosed = GlobalDeclarations.jctstatusEnum.jctstatusClosed
        jctstatusOpen = GlobalDeclarations.jctstatusEnum.jctstatusOpen
    End Enum

    ''' <summary>Pump types (Pump.PumpType), as PumpTypeEnum.</summary>
    Friend Enum PumpTypeEnum
        ControlCHCQPump = 4
        ControlFlowRatePump = 4
        ExternalCurveHomologousPump = 8
        ExternalCurvePump = 7
        FixedFlowHeadPump = 1
        FixedMassFlowPump = 6
    End Enum

End Class

''' <summary>Junction type codes of the old junction data.</summary>
Friend NotInheritable Class JunctionData

    Private Sub New()
    End Sub

    ''' <summary>Junction type codes, as JunctionCommon.JctType holds them (1-29; 0 = a kind of junction this program does not have).</summary>
    Friend Enum JType
        Tank = 2
        PressureKnown = 4
        HeatExchanger = 15
        PumpJct = 17
        ReliefValve = 21
    End Enum

End Class
