' <summary>
' Code lists the solver reads under names of its own: project fluid kinds (Fluid.FluidType: 0
' constant properties, 1 standard, 2 and 3 library (Chempak) fluids, 4 steam, 6 and 7 REFPROP),
' loss models and flow variables of the loss-type junctions, heat exchanger kinds, relief and
' control valve kinds, pipe and junction states. Equal codes have equal values in every list;
' a kind of object this program does not have takes a code no object carries.
' </summary>

''' <summary>Project fluid kinds (Fluid.FluidType) by fluid package.</summary>
Friend Enum eFluidPackageType
    IncompressibleUserDefined = 0
    Refprop = 1
    PCHEM_PT_flash = 2
    PCHEM_TV_flash = 3
    Steam_IF97 = 4
    Refprop_P_T_flash = 6
    Refprop_T_v_flash = 7
End Enum

''' <summary>Project fluid kinds (Fluid.FluidType): 2 a pure library chemical, 3 a library mixture, 6 and 7 REFPROP fluids.</summary>
Friend Enum ProjectFluidTypes
    PureChemical = 2
    NonStandardMixture = 3
    RefPropPureFluid = 6
    RefPropMixture = 7
End Enum

''' <summary>Project fluid kinds (Fluid.FluidType), as clsProjectFluid names them.</summary>
Friend NotInheritable Class clsProjectFluid
    Private Sub New()
    End Sub
    Friend Enum ProjectFluidType
        User = 0
        Standard = 1
        Chempak = 2
        CoolProp = 3
        Steam = 4
        RefProp = 6
        Hydrocarbon = 7
    End Enum
End Class

''' <summary>Fluid.IndependentVariableType: 0 data against temperature (at the pressure of the state).</summary>
Friend Enum IndVarType
    TP = 0
End Enum

''' <summary>Property codes of Chempak.AFTGetChempakPropertyPT for the heat transfer (5 specific heat, 6 viscosity, 7 conductivity).</summary>
Friend Enum HydCalcChempakPropertyEnum
    cpHeat_Capacity_CP = 5
    cpViscosity = 6
    cpThermal_Conductivity = 7
End Enum

''' <summary>The fluid outside a pipe for external convection (Pipe_Cls.AmbientFluidDB).</summary>
Friend Enum AmbientFluidEnum
    UserSpecified = 0
    ChemPak = 1
    SteamWater_IF97 = 2
    Refprop_P_T_flash = 3
    Refprop_H_RHO_Flash = 4
End Enum

''' <summary>Where a wall or insulation conductivity comes from (HTResistance_Cls.ConductivitySourceType): 0 entered by the user.</summary>
Friend Enum TCSourceEnum
    User = 0
End Enum

''' <summary>External convection regimes of a pipe (CalcNusseltNum_Amb).</summary>
Friend Enum pipeExtConvectionEnum
    ForcedConvection = 0
    FreeConvectionHoriz = 1
    FreeConvectionVert = 2
End Enum

''' <summary>The state GetStatusFromClosedBy reads from a ClosedBy tag: open, closed by the user, closed by another object.</summary>
Friend Enum eValveStatus
    Open = 0
    ClosedAsUser = 1
    ControlledByPipe = 2
End Enum

''' <summary>Submerged pump kinds (Pump.SubmergedPump): False a pump that is not submerged.</summary>
Friend Enum Aspen_HYSYS
    noAspen_HYSYSPump = 0
End Enum

''' <summary>Pipe ModelStatus values of the status text: 0 normal, 1 closed by the user, 2 and 3 closed by a valve or pump, 4 and 5 failed closed or open, 6 indeterminate.</summary>
Friend Enum OBJECTSTATUS
    statNORMAL = 0
    statUSERCLOSED = 1
    statCLOSEDVALVE = 2
    statCLOSEDPUMP = 3
    statFAILEDCLOSED = 4
    statFAILEDOPEN = 5
    statINDETERMINENT = 6
End Enum

''' <summary>Junction ModelStatus: 0 a junction that takes part in the solution.</summary>
Friend Enum Model_Status
    ValidJunction = 0
End Enum

''' <summary>Pipe SolutionStatus codes of a pipe whose end pressure is not solved: 8 both ends, 9 the outlet, 10 the inlet (as MaxMinPipePress and InOutJctPress read them).</summary>
Friend NotInheritable Class CommonConstants
    Private Sub New()
    End Sub
    Friend Const RetTanOutPresLL As Integer = 8
    Friend Const RetTanInPresLL As Integer = 9
    Friend Const RetTanOutPresLE As Integer = 10
End Class

''' <summary>The two ends of a pipe as its end arrays index them.</summary>
Friend Enum PipeEndEnum
    InputEndIsIndex1 = 1
    OutputEndIsIndex2 = 2
End Enum

''' <summary>Pipe output parameter IDs of kinds of output this program does not have; no parameter carries them.</summary>
Friend Enum OutputTypeEnumPipe
    outpipeGPM_Fluid_Name = -1
    outpipeGridDirection = -2
    outpipeOuterHADTCoeff = -5
    outpipeAsphltCntAbv212F = -4
    outpipeAsphltCntBlw212F = -3
    outpipeHeatFlowLenUpStrPt = -6
End Enum

''' <summary>The junction kinds GetJctRestrictedArea looks at (JunctionCommon.JctType codes); 0 no junction type.</summary>
Friend Enum eJunc
    NotDefined = 0
    tank = 2
    valve = 8
    valveCheck = 10
    orifice = 12
    screen = 13
    pump = 17
    reliefValve = 21
End Enum

''' <summary>Heat exchanger kinds (HeatExchanger.HexType), as the thermal code names them: 0 fixed heat rate, 1-6 and 9 a second stream by flow arrangement (CalcHexEffectiveness), 7 fixed discharge temperature, 8 fixed temperature rise, 10 fixed enthalpy rise, 12 heat rate curve; 13 and 14 closed loop kinds.</summary>
Friend NotInheritable Class ThermalHeatExchanger
    Private Sub New()
    End Sub
    Friend Enum hextypeEnum
        hextypeThermalHeatRate = 0
        hextypeThermalCountercurrent = 1
        hextypeThermalDischargeTemperature = 7
        hextypeThermalTemperatureRise = 8
        hextypeThermalTube = 9
        hextypeThermalEnthalpyRise = 10
        hextypeThermalHeatRateCurveFit = 12
        hextypeClosedLoop1 = 13
        hextypeClosedLoop2 = 14
    End Enum
End Class

''' <summary>Heat exchanger data codes: HexType 0 an applied (fixed) heat rate.</summary>
Friend NotInheritable Class HeatExchangerData
    Private Sub New()
    End Sub
    Friend Enum HexTypeData
        AppliedHeatRate = ThermalHeatExchanger.hextypeEnum.hextypeThermalHeatRate
    End Enum
End Class

''' <summary>Heat exchanger special conditions: 1 removed (closed), 2 heat transfer ignored (isentropic).</summary>
Friend Enum HeatExchCond
    Removed = 1
End Enum

''' <summary>Junction special conditions (SpecialCondition/SpecialConditionSolver): 0 none, 2 heat exchanger without heat transfer, 5 a pump or valve that does not control.</summary>
Friend Enum JctSpecialConditionEnum
    NO_SPECIAL_CONDITION = 0
    specialJctCondNone = 0
    specialJctCondHexIsentropic = 2
    NOT_CONTROLLING = 5
    ShuttOff = 1
    JctEmptyLeg = 8
End Enum

''' <summary>Spray special condition of a spray pipe (a kind this program does not have).</summary>
Friend Enum EPANETSubCategorySpray
    TSMPIPE = -1
End Enum

''' <summary>Spray.FlowState: 0 open (flowing).</summary>
Friend Enum PipeStateOptions
    pipestatusOPEN = 0
End Enum

''' <summary>Pump control state codes (Pump_Mod.PumpCtrlState, as PumpCtrlStateEnum): 3 at most a pump that is on and not controlling, 5 and above controlling.</summary>
Friend Enum PumpControlStates
    controlset = SolveMod.PumpCtrlStateEnum.PumpCtrlStatePressureExceeded
End Enum

''' <summary>Pump control state codes (as PumpCtrlStateEnum): at most PumpStateNotSet a pump whose control has not taken over.</summary>
Friend Enum PumpStateEnum
    PumpStateNotSet = SolveMod.PumpCtrlStateEnum.PumpCtrlStatePressureNotExceeded
End Enum

''' <summary>Pump codes: PumpCategory 4 a pump run as a turbine.</summary>
Friend NotInheritable Class PumpData
    Private Sub New()
    End Sub
    Friend Enum PumpCat
        TurbineOrEnergyRecovery = 4
    End Enum
End Class

''' <summary>Pump types (Pump.PumpType): 0 a curve pump, 3 a variable speed (motor driven) curve pump.</summary>
Friend NotInheritable Class clsPump
    Private Sub New()
    End Sub
    Friend Enum PumpTypeEnum
        CentrifugalType = 0
        MDPtype = 3
    End Enum
End Class

''' <summary>Control valve kinds (ControlValve.ValveType): 0 PRV, 1 PSV, 2 FCV, 3 PDCV, 4 three-way control valve.</summary>
Friend Enum CaseControlValve
    valve3Way = 4
End Enum

''' <summary>Control valve codes, as clsControlValve names them (ControlValve.ValveType, override state and function).</summary>
Friend NotInheritable Class clsControlValve
    Private Sub New()
    End Sub
    Friend Enum CValveType
        PRV = 0
        PSV = 1
        FCV = 2
        PDCV = 3
    End Enum
    Friend Enum cvoverrideStateEnum
        cvoverrideStateNormal = GlobalDeclarations.cvoverrideStateEnum.cvoverrideStateNormal
        cvoverrideStateOverrideActive = GlobalDeclarations.cvoverrideStateEnum.cvoverrideStateOverrideActive
    End Enum
    Friend Enum cvoverrideFunctionEnum
        cvoverrideFunctionHighFlow = GlobalDeclarations.cvoverrideFunctionEnum.cvoverrideFunctionHighFlow
        cvoverrideFunctionHighOutletPressure = GlobalDeclarations.cvoverrideFunctionEnum.cvoverrideFunctionHighOutletPressure
        cvoverrideFunctionLowInletPressure = GlobalDeclarations.cvoverrideFunctionEnum.cvoverrideFunctionLowInletPressure
    End Enum
End Class

''' <summary>Relief valve kinds (ReliefValve.ValveType): 1 internal (in-line), as JctIsInternalReliefValveCvVariableOpen tests it.</summary>
Friend NotInheritable Class ReliefValveData
    Private Sub New()
    End Sub
    Friend Enum ValveTypeEnum
        InternalReliefValve = 1
    End Enum
End Class

''' <summary>Relief valve codes as clsReliefValve names them: ValveType 1 in-line (module: its second pipe), 2 exit to a back pressure, 3 discharge (to atmosphere: the junction against P_Exit); the Hendryk and AGA loss curves are loss models this program does not have.</summary>
Friend NotInheritable Class clsReliefValve
    Private Sub New()
    End Sub
    Friend Enum valvetypeEnum
        vlvModule = 1
        vlvAtm = 3
        vlvExit = 2
    End Enum
    Friend Enum vlvLossTypeEnum
        vlvHendryk = -1
        vlvAGACurves = -2
    End Enum
End Class

''' <summary>Relief valve loss models (LossType): 0 K, 7 Kv.</summary>
Friend Enum ReliefValveLossTypes
    CurrentLossCoeff = 0
    Kv = 7
End Enum

''' <summary>Tee/wye loss models (TeeWye.LossType) as clsTeeWye names them; symmetric side branches are a model this program does not have.</summary>
Friend NotInheritable Class clsTeeWye
    Private Sub New()
    End Sub
    Friend Enum TeeWyeLossType
        SymmetricSides = -1
    End Enum
End Class

''' <summary>Elbow kinds (Elbow.ElbowType): 0 a 90 degree bend, 3 a loss given as K, 5 a loss given as an equivalent length (as elbowLossTypeEnum).</summary>
Friend Enum ElbowEnum
    ElbowEnum_90 = 0
    ElbowEnum_K = 3
    ElbowEnum_EquivalentLength = 5
End Enum

''' <summary>ExitType of valves and orifices: 4 an exit to a fixed pressure.</summary>
Friend Enum ExitTypeEnum
    ExitType_4 = 4
End Enum

''' <summary>Spray nozzle special conditions: 1 closed, 3 open thrust nose nozzle.</summary>
Friend Enum NozzleType
    ClosedNozzle = 1
    OpenThrustNoseNozzle = 3
End Enum

''' <summary>Solution data codes: FlowType of the flow tolerance (0 relative, 1 absolute); no flow tolerance is a kind this program does not have.</summary>
Friend NotInheritable Class SolutionInfo
    Private Sub New()
    End Sub
    Friend Enum flowtypeEnum
        NoFlow = -1
    End Enum
End Class

''' <summary>SolutionData.TemperatureEnthalpyType: the convergence test of the temperature or enthalpy (0 absolute, 1 relative, 2 either, 3 both); an enthalpy tolerance is a test this program does not have.</summary>
Friend Enum TemperatureEnthalpyTypeEnum
    typeEnthalpyTolerance = -1
End Enum

''' <summary>Junction SolutionStatus of a solved junction.</summary>
Friend Enum SolutionStatuses
    Solved = 0
End Enum

''' <summary>Where the fluid properties of a pipe come from (SystemData.VariableProperties): 0 the system's fluid for every pipe.</summary>
Friend Enum DataMatrixSourceEnum
    SystemLevel = 0
End Enum

''' <summary>What the Cv data of a relief valve are (ReliefValve.VariableDataType): 0 Cv rising linearly with the pressure drop from blowdown to overpressure, 1 a table of Cv against pressure drop (RawDataSetCv).</summary>
Friend Enum DPSetPtDefnType_Enum
    DischargeCoeff_Exists_AsFunctionOfDP = 0
    CurveOf_Pressure_V_Flowrate_Exists = 1
End Enum

''' <summary>The tab tags of the output window's event pages.</summary>
Friend Enum RCClientID
    dbeeventMessagesByJct = 1
    dbeeventMessagesByTime = 2
End Enum
