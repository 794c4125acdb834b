''' <summary>Code lists shared across the program, named by module (GlobalEnums.X).</summary>
Partial Friend Module GlobalEnums

    ''' <summary>Demo options compared with DemoType; same codes as DemoTypeEnum (never 4).</summary>
    Friend Enum DemoVersion
        DEMOFathomD = 2
    End Enum

    ''' <summary>Junction SpecialCondition of a relief valve set as a flow condition (same code as JunctionCommon.specialConditionEnum.FixedFlowValve).</summary>
    Friend Enum BoundaryCondition
        Flow = 3
    End Enum

    ''' <summary>
    ''' Side of a component: suction 1 and discharge 2, the pipe ends as OutputPressureStag
    ''' indexes them (1 inlet, 2 outlet); as FlowKnown.Position, 1 is the flow out of the system.
    ''' </summary>
    Friend Enum PosComp
        PosCompSuc = 1
        PosCompDis = 2
    End Enum

    ''' <summary>
    ''' Valve kinds the solver tests: a relief valve discharging to atmosphere (ReliefValve.ValveType
    ''' 1); a control valve acting as a discharge check valve, which no control valve type code is
    ''' (same code as ValveTypeEnum.Check).
    ''' </summary>
    Friend Enum ValveType
        ValveTypeDisChlkValve = -1
        ValveTypeLiqDischargeToAtm = 1
    End Enum

End Module
