''' <summary>Junction type codes as node types (GlobalEnums.NodeType).</summary>
Partial Friend Module GlobalEnums

    ''' <summary>Junction type codes, as JunctionCommon.JctType holds them (1-29; 0 = a kind of junction this program does not have).</summary>
    Friend Enum NodeType
        TGas = 4
        TBranch = 1
        TTank = 2
        TFlowKnown = 3
        TValve = 8
        TValvePowOp = 8
        TControlValve = 9
        TCheckValve = 10
        TSpray = 16
        TPump = 17
        TReliefSpecialBC = 21
        TWeir = 28
    End Enum

End Module
