''' <summary>
''' The solution control (ComponentData.SolutionData): convergence tolerances, relaxation,
''' iteration limit and matrix method of the steady solver.
''' </summary>
Friend Class SolutionData_Cls

    ''' <summary>Flow tolerance: 0 relative change, 1 absolute change.</summary>
    Friend FlowType As Integer
    Friend AbsFlow As Single = 0.0001F
    Friend AbsFlowType As Integer
    Friend FlowUnits As String = "lbm/sec"
    Friend RelFlow As Single = 0.0001F
    ''' <summary>Pressure tolerance: 0 absolute, 1 relative, 2 either, 3 both.</summary>
    Friend PressureType As Integer = 1
    Friend AbsPressure As Single = 0.0001F
    Friend AbsPressureType As Integer
    Friend PressureUnits As String = "psia"
    Friend RelPressure As Single = 0.0001F
    ''' <summary>0 user relaxation (FlowRelaxation, PressureRelaxation), otherwise automatic.</summary>
    Friend RelaxationType As Integer
    Friend FlowRelaxation As Single = 1.0F
    Friend PressureRelaxation As Single = 1.0F
    Friend MaxIterations As Integer = 50000
    Friend MatrixMethod As Integer
    Friend FlowBalance As Boolean = True
    Friend EnergyBalance As Boolean = True
    ''' <summary>1 keeps the iteration history of the run.</summary>
    Friend KeepHistory As Integer

    ''' <summary>The number of heat transfer sections of each pipe (10 by default, as for heat exchangers).</summary>
    Friend NumPipeThermSections As Integer = 10

    ''' <summary>Temperature/enthalpy tolerance: type 0 relative, 1 absolute; with its units.</summary>
    Friend TemperatureEnthalpyType As Integer
    Friend AbsTemperatureEnthalpy As Single = 0.0001F
    Friend RelTemperatureEnthalpy As Single = 0.0001F
    Friend TemperatureEnthalpyUnits As String = "deg. R"
    ''' <summary>Pressure and temperature limits of the run (below -9999 none).</summary>
    Friend MaxPressureLimit As Single = -99999.0F
    Friend MinPressureLimit As Single = -99999.0F
    Friend MaxMinPressureLimitUnits As String = "psia"
    Friend MaxTemperatureLimit As Single = -99999.0F
    Friend MinTemperatureLimit As Single = -99999.0F
    Friend MaxMinTemperatureLimitUnits As String = "deg. F"
    Friend MaxIterBetweenFlowChangeLowering As Integer = 1000
    Friend UseAutoRelaxWhenFixed As Boolean
    Friend UseExhaustivePressureTolerance As Boolean
    ''' <summary>Multiplier on the settling velocity for the initial flow guess of slurries.</summary>
    Friend VsmMultiplier As Single = 2.0F
    Friend NumHEXThermSections As Integer = 10

End Class
