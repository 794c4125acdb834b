Partial Friend Module GlobalDeclarations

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

    ''' <summary>Transient pipe graph parameters (output ids of the results file's pipe table, openOutputParameters: 4 mass flow; 11, 12 the inlet and outlet stagnation pressures, which the pipe history takes as pressures).</summary>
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

End Module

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
