''' <summary>
''' The structures of the model's component data that ComponentData holds.
''' The members of the system, solution, transient, preference, parameter and output data and
''' of the workspace groups that the solver, the output and the graphs use.
''' </summary>
Friend Module ComponentDataStructure

    ''' <summary>
    ''' The system data (ComponentData.SystemData): the fluid properties of a constant-property
    ''' run, the default fluid state and the project fluids.
    ''' </summary>
    Friend Class SystemDataStruct

        ''' <summary>0 constant properties, 1 variable properties, 2 and 3 variable with heat transfer.</summary>
        Friend VariableProperties As Integer
        ''' <summary>-1 (True): one constant density for the whole model even with variable properties.</summary>
        Friend ConstantDensity As Integer
        Friend Density As Single = 62.4F
        Friend DensityUnits As String = "lbm/ft3"
        Friend Viscosity As Single = 1.0F
        Friend ViscosityUnits As String = "centipoise"
        Friend VaporPressure As Single
        Friend VaporPressureUnits As String = "psia"
        ''' <summary>Default fluid temperature and pressure (the state the fluid properties are taken at).</summary>
        Friend Temperature As Single = 70.0F
        Friend TemperatureUnits As String = "deg. F"
        Friend Pressure As Single = 14.696F
        Friend PressureUnits As String = "psia"
        ''' <summary>Ambient pressure in psia (gauge pressures are taken against it).</summary>
        Friend PAmbientPSIA As Single = 14.696F
        ''' <summary>The phase the property libraries are asked for.</summary>
        Friend ChempakPhase As Integer
        ''' <summary>True when the model's data allow heat transfer to be modelled.</summary>
        Friend HeatXferAvailable As Boolean

        ''' <summary>The project fluids, 1 to NumberOfProjectFluids.</summary>
        Friend ProjectFluid() As Fluid = {Nothing}
        Friend NumberOfProjectFluids As Integer

        ''' <summary>Codes of VariableProperties.</summary>
        Friend Enum GlobalEnum
            PROPERTIES_CONSTANT = 0
            PROPERTIES_VARIABLE = 1
        End Enum

        ''' <summary>Gravity as a multiple of standard gravity (1 on earth).</summary>
        Friend Gravity As Single = 1.0F
        ''' <summary>Reynolds numbers below which flow is laminar and above which it is turbulent.</summary>
        Friend ReTransLam As Single = 2300.0F
        Friend ReTransTurb As Single = 4000.0F
        ''' <summary>Fittings' K method (ComponentData.ATKFMethodEnum); set at the first run when undefined.</summary>
        Friend ATKFMethod As Integer
        Friend UseATKFInTurbulent As Boolean
        ''' <summary>How the ambient pressure varies with elevation (AmbientPressureVariationEnum) and its table.</summary>
        Friend AmbientPressureVariation As Integer = AmbientPressureVariationEnum.ConstantPressure
        Friend AmbientPressureTable As New RawDataSet
        ''' <summary>Ambient pressure as entered (PAmbientPSIA holds it in psia), and the air density below zero elevation.</summary>
        Friend AmbientPressure As Single = 14.696F
        Friend AmbientPressureUnits As String = "psia"
        Friend AmbientPressSubZeroDensity As Single = 0.0765F
        Friend AmbientPressSubZeroDensityUnits As String = "lbm/ft3"

        ''' <summary>The sub-zero elevation density in lbm/ft3.</summary>
        Friend ReadOnly Property AmbientPressSubZeroDenity_Lbm_p_ft3 As Single
            Get
                Return AmbientPressSubZeroDensity * Convert_To_lbm_ft3(AmbientPressSubZeroDensityUnits)
            End Get
        End Property
        Friend FractionUnitsType As Integer
        Friend InterpolationAccuracy As Integer
        ''' <summary>Bit set of the corrections for non-Newtonian K (by bit), the method, and the junctions they apply to.</summary>
        Friend KCorrectForNonnewtonian As Integer
        Friend KCorrectForNonnewtonianApplied As Boolean
        Friend KCorrectForNonnewtonianJctsUsed As Integer
        Friend KCorrectForNonnewtonianMethod As Integer
        Friend SlurryCalcMethod As Integer
        Friend SlurryType As Integer
        ''' <summary>The system viscosity model (Newtonian unless a non-Newtonian model is chosen).</summary>
        Friend ViscosityData As New clsViscosityModel

    End Class

End Module
