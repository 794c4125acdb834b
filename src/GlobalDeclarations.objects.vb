''' <summary>
''' The enums and registers of the data model that the solver, the output and the graphs use
''' on pipes, junctions and the system data.
''' </summary>
Partial Friend Module GlobalDeclarations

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
    ''' type codes of the pipe output text (SolveMod.41.vb): 0 absolute roughness (no case of its own: Colebrook), 1 eps/D,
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

    ''' <summary>Solution status codes of the isolated-tank checks (SolveMod.106).</summary>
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
