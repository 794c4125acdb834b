''' <summary>
''' Pump junction data (type code 17, JunctionCommon.JPump). The pump is one of:
''' PumpType 0 a curve pump at fixed speed, 1 fixed volumetric flow, 2 fixed pressure rise,
''' 3 variable speed, 4 controlled (ControlType: 0 speed, 1 flow, 2 volumetric flow,
''' 3 discharge pressure, 4 discharge head, 5 suction pressure, 6 suction head), 5 positive
''' displacement, 6 fixed mass flow. PumpCategory: 0 centrifugal, 1 positive displacement,
''' 2 takeoff from an upstream pump, 3 control, 4 pump as turbine.
''' The head curve of the current configuration (PumpConfig(CurrentConfig)) is a polynomial of
''' the flow per pump; UpdatePumpCurveData brings it to the running speed and impeller with the
''' affinity laws (flow ∝ N·D, head ∝ (N·D)²), the viscosity/slurry factors CQ and CH, the
''' number of pumps in parallel and in series, and to solver units (psi against lbm/s); then
''' GetPumpDP evaluates it.
''' </summary>
Partial Friend Class Pump
    Inherits JunctionTypeBase

    ''' <summary>One pipe on the suction path of a positive displacement pump and its acceleration head (ft).</summary>
    Friend Structure PDAccHeadItem
        Friend PipeTag As Integer
        Friend PDAccHead As Single
    End Structure

    ' Inputs (model file)
    Friend PumpType As Integer
    Friend PumpCategory As Integer
    ''' <summary>Curve flow: 0 volumetric, 1 mass (BaseFlowEnum), in FlowUnits.</summary>
    Friend FlowType As Integer
    Friend FlowUnits As String = "None"
    ''' <summary>Curve rise: 0 head, 1 pressure, in PressureUnits.</summary>
    Friend PressureType As Integer
    Friend PressureUnits As String = "None"
    ''' <summary>Efficiency/power data: 0 efficiency curves (pumppowerEnum), in PowerUnits.</summary>
    Friend PowerType As Integer
    Friend PowerUnits As String = "None"
    ''' <summary>Fixed flow (PumpType 1, 6) or fixed rise (PumpType 2), in DesignFlowHeadUnits.</summary>
    Friend DesignFlowHead As Single
    Friend DesignFlowHeadUnits As String = "None"
    ''' <summary>Speed as a fraction of the rated speed (1 = 100 %), and the lowest allowed.</summary>
    Friend Speed As Single = 1.0F
    Friend MinPumpSpeed As Single
    Friend RatedPumpSpeedRPM As Single
    ''' <summary>Impeller: ImpellerVariationType 0 fixed, 1 ratio (ImpellerRatio), 2 continuous size (ImpellerSize).</summary>
    Friend ImpellerVariationType As Integer
    Friend ImpellerRatio As Single = 1.0F
    Friend ImpellerSize As Single
    Friend ImpellerData As Single
    ''' <summary>Controlled pump: ControlType (see the class summary), the set point and its units.</summary>
    Friend ControlType As Integer
    Friend ControlValue As Single
    Friend ControlUnits As String = "None"
    ''' <summary>1 = control only when the set point is exceeded, 2 = only when not reached, 0 = always.</summary>
    Friend ControlIfExceeded As Integer
    ''' <summary>Whether the control pressure is stagnation (ckbStagnant) or static.</summary>
    Friend ControlPressureStagnation As Integer
    Friend NumberParallelPumps As Integer = 1
    Friend NumberSeriesPumps As Integer = 1
    Friend IntegralCheckValve As Boolean
    ''' <summary>Viscosity correction (CorrList; 0 none, -1 at the maximum efficiency flow).</summary>
    Friend ViscosityCorrection As Integer
    Friend UserPumpCH As Single = 1.0F
    Friend UserPumpCQ As Single = 1.0F
    Friend UserPumpCE As Single = 1.0F
    Friend SlurryDeratePercentFines As Single
    Friend SlurryDerateImpellerLink As Integer
    Friend MaxEfficiencyType As Integer
    Friend MaxEfficiencyFlow As Single
    Friend MaxEfficiencyFlowUnits As String = "None"
    Friend NominalEfficiency As Single
    Friend NominalEfficiencyUnits As String = "None"
    Friend NominalNPSH As Single
    Friend NominalNPSHUnits As String = "None"
    Friend SubmergedPump As Boolean
    Friend SubmergedPumpSurfaceType As Integer
    Friend SubmergedPumpDepth As Single
    Friend SubmergedPumpDepthUnits As String = "None"
    Friend SubmergedPumpPressure As Single
    Friend SubmergedPumpPressureUnits As String = "None"
    Friend SubmergedPumpTemperature As Single
    Friend SubmergedPumpTemperatureUnits As String = "None"
    ''' <summary>Heat added to the fluid: 0 from ideal power, 1 from efficiency, 2 fixed (ThermalPercentage in ThermalPercentageUnits).</summary>
    Friend ThermalEffType As Integer
    Friend ThermalPercentage As Single
    Friend ThermalPercentageUnits As String = "None"
    Friend CalcPDAccHead As Boolean
    Friend PD_FlowrateType As Integer
    Friend PD_SpeedRPM As Single
    Friend PDAccHead_C As Single
    Friend PDAccHead_K As Single = 1.0F
    Friend PDAccHead_SpeedRPM As Single
    Friend RatedSpeed As Single
    ''' <summary>Tag (junction number) of the pump a takeoff pump draws from (-1 none), and of the one downstream.</summary>
    Friend UpstreamJctForTakeoffCalcs As Integer = -1
    Friend DownstreamJctForTakeoffCalcs As Integer = -1
    Friend TransientModel As Integer
    Friend PctDependentValues As Integer
    ''' <summary>Best efficiency point from the user (FlowUnits, PressureUnits).</summary>
    Friend BEP_Flow As Single
    Friend BEP_DH As Single
    Friend NoLoadMassFlow As Single = 1.0F
    Friend CurrentConfig As Integer

    ' Solver state
    Friend SpeedSolver As Single = 1.0F
    Friend ImpellerSizeSolver As Single
    Friend ImpellerRatioSolver As Single
    Friend SlurryDerateImpellerSizeSolver As Single
    ''' <summary>Viscosity/slurry factors on head, flow and efficiency (1 = none).</summary>
    Friend PumpCH As Single = 1.0F
    Friend PumpCQ As Single = 1.0F
    Friend PumpCE As Single = 1.0F
    ''' <summary>Flow (gal/min) at which the viscosity factors are taken; -1 = at the running flow.</summary>
    Friend PumpCH_Flow As Single = -1.0F
    Friend PumpFlowSolver As Double
    Friend PumpCalFlow As Single
    Friend ControlValueSolver As Single
    Friend PumpControlFlow As Single
    Friend PressureRiseSolver As Single
    Friend DischargePressureSolver As Single
    Friend SuctionPressureSolver As Single
    Friend SubmergedPressureSolver As Double
    Friend SubmergedTemperatureSolver As Single
    Friend HeatRateFixed As Single
    Friend IsPumpControlling As Boolean
    Friend PumpIsControllingTransient As Boolean
    Friend IntegralCheckValveClosed As Boolean
    Friend PumpState As Integer
    Friend LastSpeed As Single
    Friend CloseFlowrateSolver As Single
    Friend DeltaPressureSolver As Single
    Friend SteadySpeed As Single = 1.0F
    Friend SteadyFlowOnePump As Single
    Friend SteadyPressureDownstream As Single
    Friend SteadyPressureUpstream As Single
    Friend SteadyPressureRise As Single
    Friend SlurryFlowMultiplier As Single = 1.0F
    Friend NPSHRefElevationFt As Single

    ' Outputs
    Friend OutputAccHeadTotal As Single
    Friend OutputMassFlowAcc As Double
    Friend OutputVolFlowAcc As Double
    Friend OutputIdealPowerAcc As Double
    Friend OutputShaftPowerAcc As Double
    Friend OutputOverallPowerAcc As Double
    Friend OutputMotorPowerAcc As Double
    Friend PDAccHeadPipeList As New Dictionary(Of Integer, PDAccHeadItem)

    Private mvarSlurryDerateMethod As Integer
    Private mvarConfigs As New List(Of PumpConfig) From {New PumpConfig}
    ' The speed and impeller ratios and the density the solver curve was last built for.
    Private mvarSpeedRatio As Single = 1.0F
    Private mvarDiaRatio As Single = 1.0F
    Private mvarCurveCQ As Single = 1.0F
    Private mvarCurveCE As Single = 1.0F
    Private mvarCurveRho As Double = 62.4

    Friend Sub New()
        MyBase.New(17, 2)
        JctTypeVerNum = 1
    End Sub

    Protected Overrides Sub SetDefaults()
        PumpType = 0 : PumpCategory = 0
        FlowType = ComponentData.ParameterData.FlowType : FlowUnits = "None"
        PressureType = ComponentData.ParameterData.PressureType : PressureUnits = "None"
        PowerType = 0 : PowerUnits = "None"
        DesignFlowHeadUnits = "None" : ControlUnits = "None"
        Speed = 1.0F : ImpellerRatio = 1.0F
        NumberParallelPumps = 1 : NumberSeriesPumps = 1
        UserPumpCH = 1.0F : UserPumpCQ = 1.0F : UserPumpCE = 1.0F
        UpstreamJctForTakeoffCalcs = -1 : DownstreamJctForTakeoffCalcs = -1
        ClearConfigs()
        AddPumpConfig()
        CurrentConfig = 1
    End Sub

    ''' <summary>Slurry derating method: 0 none, 1-2 correlations, 3 the user's factors.</summary>
    Friend Property SlurryDerateMethod As Integer
        Get
            Return mvarSlurryDerateMethod
        End Get
        Set(ByVal Value As Integer)
            mvarSlurryDerateMethod = Value
        End Set
    End Property

    ''' <summary>How many configurations the pump has (PumpConfig(1 to NumConfigs)).</summary>
    Friend ReadOnly Property NumConfigs As Integer
        Get
            Return mvarConfigs.Count - 1
        End Get
    End Property

    ''' <summary>Configuration Index (1-based); 0 or an index out of range gives an empty configuration.</summary>
    Friend Function PumpConfig(ByVal Index As Integer) As PumpConfig
        If Index < 1 Or Index > NumConfigs Then Return mvarConfigs(0)
        Return mvarConfigs(Index)
    End Function

    ''' <summary>The same as PumpConfig(Index).</summary>
    Friend Function get_PumpConfig(ByVal Index As Integer) As PumpConfig
        Return PumpConfig(Index)
    End Function

    ''' <summary>Removes every configuration.</summary>
    Friend Sub ClearConfigs()
        mvarConfigs = New List(Of PumpConfig) From {New PumpConfig}
        CurrentConfig = 0
    End Sub

    ''' <summary>Adds an empty configuration at the end.</summary>
    Friend Sub AddPumpConfig()
        mvarConfigs.Add(New PumpConfig)
    End Sub

    ''' <summary>Pumps sharing the flow (the flow per pump is the junction flow over this).</summary>
    Friend ReadOnly Property NumPumps As Integer
        Get
            Return Math.Max(NumberParallelPumps, 1)
        End Get
    End Property

    Friend ReadOnly Property IsFixedFlowPump As Boolean
        Get
            Return PumpType = pumptypeFixedFlow Or PumpType = clsJunction.PumpTypeEnum.FixedMassFlowPump
        End Get
    End Property

    Friend ReadOnly Property IsControlFlowPump As Boolean
        Get
            Return PumpType = pumptypeControl And (ControlType = 1 Or ControlType = 2)
        End Get
    End Property

    Friend ReadOnly Property IsControlDischargePressurePump As Boolean
        Get
            Return PumpType = pumptypeControl And (ControlType = 3 Or ControlType = 4)
        End Get
    End Property

    Friend ReadOnly Property IsControlSuctionPressurePump As Boolean
        Get
            Return PumpType = pumptypeControl And (ControlType = 5 Or ControlType = 6)
        End Get
    End Property

    ''' <summary>The nominal efficiency as a fraction (0 when not entered).</summary>
    Friend ReadOnly Property NominalEfficiencyDecimal As Single
        Get
            If Not UnitsExist(NominalEfficiencyUnits) Then Return 0
            Return CSng(NominalEfficiency * Convert_To_Decimal(NominalEfficiencyUnits))
        End Get
    End Property

    ''' <summary>The nominal NPSH required in feet.</summary>
    Friend ReadOnly Property NominalNPSHFeet As Single
        Get
            If Not UnitsExist(NominalNPSHUnits) Then Return 0
            Return CSng(NominalNPSH * Convert_To_Feet(NominalNPSHUnits))
        End Get
    End Property

    ''' <summary>True when configuration ConfigIndex (0 = the current one) has an efficiency curve.</summary>
    Friend Function EfficiencyDataExists(ByVal ConfigIndex As Integer) As Boolean
        If ConfigIndex <= 0 Then ConfigIndex = CurrentConfig
        Return PumpConfig(ConfigIndex).EfficiencyDataExists
    End Function

    ''' <summary>The speed ratio the curve was last built for (1 = rated).</summary>
    Friend Function GetSpeedRatio() As Single
        Return mvarSpeedRatio
    End Function

    ''' <summary>The impeller diameter ratio the curve was last built for (1 = as on the curve).</summary>
    Friend Function GetImpellerDiameterRatio() As Single
        Return mvarDiaRatio
    End Function

    ''' <summary>
    ''' Copies the inputs into the solver fields: speed, impeller, control set point (psia or
    ''' lbm/s), fixed flow, submerged conditions; when ForceUpdate also the steady values the
    ''' transient percentages refer to.
    ''' </summary>
    Friend Sub InitializeSolverVariables(ByVal ForceUpdate As Boolean)
        Dim Rho As Double = JctDensity()
        Dim Cfg As PumpConfig = PumpConfig(CurrentConfig)
        SpeedSolver = If(Speed > 0, Speed, 0.0F)
        ImpellerRatioSolver = If(ImpellerVariationType = 1 And ImpellerRatio > 0, ImpellerRatio, 0.0F)
        ImpellerSizeSolver = 0
        If ImpellerVariationType = 2 And UnitsExist(Cfg.ImpellerDiaUnits) And ImpellerSize > 0 Then
            ImpellerSizeSolver = CSng(ImpellerSize * Convert_To_Feet(Cfg.ImpellerDiaUnits))
        End If
        If IsFixedFlowPump And UnitsExist(DesignFlowHeadUnits) Then
            PumpFlowSolver = FlowToLbmPerSec(DesignFlowHead, DesignFlowHeadUnits, Rho) * NumPumps
        End If
        If PumpType = pumptypeFixedHead And UnitsExist(DesignFlowHeadUnits) Then
            PressureRiseSolver = CSng(DeltaToPsi(DesignFlowHead, DesignFlowHeadUnits, Rho) * Math.Max(NumberSeriesPumps, 1))
        End If
        ControlValueSolver = 0
        If PumpType = pumptypeControl And UnitsExist(ControlUnits) Then
            Select Case ControlType
                Case 0
                    ControlValueSolver = ControlValue * CSng(Convert_To_Decimal(ControlUnits))
                    SpeedSolver = ControlValueSolver
                Case 1, 2
                    ControlValueSolver = CSng(FlowToLbmPerSec(ControlValue, ControlUnits, Rho))
                    PumpControlFlow = ControlValueSolver
                Case Else
                    If IsUnitsInFamily(0, ControlUnits) Then
                        ControlValueSolver = CSng(ConvertPressure(ControlValue * Convert_To_Feet(ControlUnits) * Rho * SolverGravity() * SolveMod.pCon, "psig", "", -1))
                    Else
                        ControlValueSolver = CSng(ConvertPressure(ControlValue, ControlUnits, "", -1))
                    End If
                    If ControlType <= 4 Then DischargePressureSolver = ControlValueSolver Else SuctionPressureSolver = ControlValueSolver
            End Select
        End If
        If SubmergedPump And UnitsExist(SubmergedPumpPressureUnits) Then
            SubmergedPressureSolver = ConvertPressure(SubmergedPumpPressure, SubmergedPumpPressureUnits, "", -1)
            If UnitsExist(SubmergedPumpDepthUnits) Then SubmergedPressureSolver += SubmergedPumpDepth * Convert_To_Feet(SubmergedPumpDepthUnits) * Rho * SolverGravity() * SolveMod.pCon
        End If
        If ForceUpdate Then
            SteadySpeed = SpeedSolver
            SteadyFlowOnePump = CSng(PumpFlowSolver / NumPumps)
            SteadyPressureDownstream = DischargePressureSolver
            SteadyPressureUpstream = SuctionPressureSolver
            SteadyPressureRise = PressureRiseSolver
        End If
        UpdatePumpCurveData(ImpellerSizeSolver, ImpellerRatioSolver, SpeedSolver, PumpCH, PumpCQ, PumpCE)
    End Sub

    ''' <summary>Resets the solver state and copies the inputs into it at the start of a run.</summary>
    Friend Overrides Sub SetupInitialSolverData(ByRef SolverType As analysisTypeEnum)
        IsPumpControlling = False
        PumpIsControllingTransient = False
        IntegralCheckValveClosed = False
        PumpState = 0
        LastSpeed = 0
        SlurryFlowMultiplier = 1.0F
        PumpCH = 1.0F : PumpCQ = 1.0F : PumpCE = 1.0F
        OutputAccHeadTotal = 0
        OutputMassFlowAcc = 0 : OutputVolFlowAcc = 0
        OutputIdealPowerAcc = 0 : OutputShaftPowerAcc = 0 : OutputOverallPowerAcc = 0 : OutputMotorPowerAcc = 0
        If UnitsExist(SubmergedPumpTemperatureUnits) Then SubmergedTemperatureSolver = CSng(ConvertTemperature(SubmergedPumpTemperature, SubmergedPumpTemperatureUnits, ""))
        If UnitsExist(ThermalPercentageUnits) And ThermalEffType = 2 Then HeatRateFixed = CSng(ThermalPercentage * Convert_To_Btu_p_s(ThermalPercentageUnits))
        InitializeSolverVariables(True)
    End Sub

    ''' <summary>
    ''' Builds the solver curve (PumpConfig(CurrentConfig).CurveFitConstantSolver) for a speed
    ''' ratio SpeedRatio, an impeller given as a size ImpSize (ft) or a ratio ImpRatio (a ratio
    ''' wins; neither gives 1), and the factors CH (head), CQ (flow) and CE (efficiency):
    ''' DP(psi) = Ns·fh·r²·CH·H(fq·mdot/(Np·r·CQ)), with r = speed × impeller ratio, fh the rise
    ''' unit to psi, fq lbm/s to the curve's flow unit, Np and Ns the pumps in parallel and series.
    ''' </summary>
    Friend Sub UpdatePumpCurveData(ByVal ImpSize As Single, ByVal ImpRatio As Single, ByVal SpeedRatio As Single, ByVal CH As Single, ByVal CQ As Single, ByVal CE As Single)
        Dim Cfg As PumpConfig = PumpConfig(CurrentConfig)
        mvarCurveRho = JctDensity()
        If ImpRatio > 0 Then
            mvarDiaRatio = ImpRatio
        ElseIf ImpSize > 0 And Cfg.ImpellerDiaSolver > 0 Then
            mvarDiaRatio = ImpSize / Cfg.ImpellerDiaSolver
        Else
            mvarDiaRatio = 1.0F
        End If
        mvarSpeedRatio = SpeedRatio
        mvarCurveCQ = If(CQ > 0, CQ, 1.0F)
        mvarCurveCE = If(CE > 0, CE, 1.0F)
        If CH <= 0 Then CH = 1.0F
        Dim R As Double = mvarSpeedRatio * mvarDiaRatio
        If R <= 0 Then
            For i As Integer = 0 To Global.CodeBase.PumpConfig.MaxCurveFitConsts - 1
                Cfg.CurveFitConstantSolver(i) = 0
            Next
            Exit Sub
        End If
        Dim Fh As Double = DeltaToPsi(1.0, PressureUnits, mvarCurveRho) * Math.Max(NumberSeriesPumps, 1) * R * R * CH
        Dim Fq As Double = CurveFlowPerLbmPerSec() / (NumPumps * R * mvarCurveCQ)
        Dim Term As Double = 1.0
        For i As Integer = 0 To Global.CodeBase.PumpConfig.MaxCurveFitConsts - 1
            If i < Cfg.NumCurveFitConsts Then
                Cfg.CurveFitConstantSolver(i) = CSng(Fh * Cfg.CurveFitConstant(i) * Term)
            Else
                Cfg.CurveFitConstantSolver(i) = 0
            End If
            Term *= Fq
        Next
    End Sub

    ''' <summary>The curve's flow unit per lbm/s, at the density the curve was built for.</summary>
    Private Function CurveFlowPerLbmPerSec() As Double
        If Not UnitsExist(FlowUnits) Then Return 1.0
        If FlowType = 1 Or Not IsUnitsInFamily(4, FlowUnits) Then Return 1.0 / Convert_To_lbm_s(FlowUnits, -1)
        Return 1.0 / (mvarCurveRho * Convert_To_CFS(FlowUnits))
    End Function

    ''' <summary>The flow per pump in the curve's units at rated speed and impeller for a junction flow Mdot (lbm/s).</summary>
    Private Function RatedCurveFlow(ByVal Mdot As Double) As Double
        Dim R As Double = mvarSpeedRatio * mvarDiaRatio
        If R <= 0 Then Return 0
        Return Mdot * CurveFlowPerLbmPerSec() / (NumPumps * R * mvarCurveCQ)
    End Function

    ''' <summary>The pressure rise (psi) at junction flow Mdot (lbm/s) on the curve of the last UpdatePumpCurveData.</summary>
    Friend Function GetPumpDP(ByVal Mdot As Double) As Double
        Dim Cfg As PumpConfig = PumpConfig(CurrentConfig)
        If PumpType = pumptypeFixedHead Then Return PressureRiseSolver
        Dim DP As Double = 0
        For i As Integer = Global.CodeBase.PumpConfig.MaxCurveFitConsts - 1 To 0 Step -1
            DP = DP * Mdot + Cfg.CurveFitConstantSolver(i)
        Next
        Return DP
    End Function

    ''' <summary>
    ''' Builds the curve of a pump running as a turbine (reverse flow) for SpeedRatio: the same
    ''' affinity scaling as UpdatePumpCurveData with the current impeller and factors.
    ''' </summary>
    Friend Sub UpdatePATCurveData(ByVal SpeedRatio As Single)
        UpdatePumpCurveData(ImpellerSizeSolver, ImpellerRatioSolver, SpeedRatio, PumpCH, PumpCQ, PumpCE)
    End Sub

    ''' <summary>
    ''' The pressure drop (psi, positive) of a pump as turbine at a turbine flow MdotTurbine (lbm/s,
    ''' positive in the turbine direction): the curve's rise at that flow taken as a loss. With
    ''' ForceCoupled the runner turns with the flow, so the loss is never below zero.
    ''' </summary>
    Friend Function GetPumpAsTurbineDP(ByVal MdotTurbine As Double, ByVal ForceCoupled As Boolean) As Double
        Dim DP As Double = GetPumpDP(Math.Abs(MdotTurbine)) * Math.Sign(MdotTurbine)
        If ForceCoupled And DP < 0 Then DP = 0
        Return DP
    End Function

    ''' <summary>The control set point (psia, stagnation) for a dynamic pressure DynPress (psi) at the control point.</summary>
    Friend Function PumpControlPressure(ByVal DynPress As Double) As Double
        Dim SetPoint As Double = If(IsControlSuctionPressurePump, SuctionPressureSolver, DischargePressureSolver)
        If SetPoint = 0 Then SetPoint = ControlValueSolver
        If ControlPressureStagnation = 0 Then Return SetPoint + DynPress
        Return SetPoint
    End Function

    ''' <summary>Re-reads the control set point of a controlled pump into the solver fields.</summary>
    Friend Sub UpdateSolverControlPoint()
        Select Case ControlType
            Case 1, 2
                PumpControlFlow = ControlValueSolver
            Case 3, 4
                DischargePressureSolver = ControlValueSolver
            Case 5, 6
                SuctionPressureSolver = ControlValueSolver
        End Select
    End Sub

    ''' <summary>Efficiency (fraction) at flow Mdot (lbm/s, one pump's flow); with ApplyCE the factor CE is applied.</summary>
    Friend Function GetPumpEfficiency(ByVal Mdot As Double, ByVal ApplyCE As Boolean) As Double
        Dim Eff As Double = PumpConfig(CurrentConfig).EfficiencyAt(RatedCurveFlow(Mdot * NumPumps))
        If Eff <= 0 Then Eff = NominalEfficiencyDecimal
        If ApplyCE Then Eff *= mvarCurveCE
        Return Eff
    End Function

    ''' <summary>NPSH required (ft) at junction flow Flow (lbm/s), scaled with (speed × impeller)².</summary>
    Friend Function GetPumpNPSH(ByVal Flow As Double) As Single
        Dim Cfg As PumpConfig = PumpConfig(CurrentConfig)
        If Not Cfg.NPSHDataExists Then Return NominalNPSHFeet
        Dim R As Double = mvarSpeedRatio * mvarDiaRatio
        Return CSng(Cfg.NPSHAt(RatedCurveFlow(Flow)) * R * R)
    End Function

    ''' <summary>Shaft power (Btu/s) of one pump at flow Mdot (lbm/s, one pump's flow); -1 without an efficiency.</summary>
    Friend Function GetPumpPower(ByVal Mdot As Single) As Single
        Dim Eff As Double = GetPumpEfficiency(Mdot, True)
        Dim DP As Double = GetPumpDP(Mdot * NumPumps) / Math.Max(NumberSeriesPumps, 1)
        Dim Ideal As Double = IdealPower(Mdot, DP)
        If PumpCategory = 4 Then Return CSng(Ideal * If(Eff > 0, Eff, 1.0))
        If Eff <= 0 Then Return -1
        Return CSng(Ideal / Eff)
    End Function

    ''' <summary>Power (Btu/s) to raise Mdot (lbm/s) by DP (psi): volume flow × DP.</summary>
    Private Function IdealPower(ByVal Mdot As Double, ByVal DP As Double) As Double
        If mvarCurveRho <= 0 Then Return 0
        Return Mdot / mvarCurveRho * DP * 144.0 / 778.169
    End Function

    ''' <summary>
    ''' A pump summary value at the flow of pipe PipeIndex: OutType pumpsumPumpEff gives the
    ''' efficiency (fraction), pumpsumIdealPower, pumpsumShaftPower, pumpsumOverallPower and
    ''' pumpsumMotorPower the power of all pumps (Btu/s). -1 when it cannot be had.
    ''' </summary>
    Friend Function GetPowerEffValueAt(ByVal OutType As pumpsumOutputEnum, ByVal PipeIndex As Integer, ByVal ViscDataExist As Boolean, ByVal RunningSolver As Boolean, ByVal UseCurrentCurve As Boolean, ByVal ApplyDesignFactor As Boolean) As Double
        If PipeIndex < 1 Or PipeIndex > MaxPipeIndex Then Return -1
        Dim Mdot As Double = PipeObj(PipeIndex).OutputFlowPipe
        Dim MdotOne As Double = Mdot / NumPumps
        Dim Eff As Double = GetPumpEfficiency(MdotOne, ViscDataExist)
        Dim DP As Double = GetPumpDP(Mdot)
        If ApplyDesignFactor And ParentJct IsNot Nothing Then DP *= ParentJct.DesignFactor
        Dim Ideal As Double = IdealPower(Mdot, DP)
        Select Case OutType
            Case pumpsumOutputEnum.pumpsumPumpEff
                Return If(Eff > 0, Eff, -1)
            Case pumpsumOutputEnum.pumpsumIdealPower
                Return Ideal
            Case pumpsumOutputEnum.pumpsumShaftPower, pumpsumOutputEnum.pumpsumOverallPower, pumpsumOutputEnum.pumpsumMotorPower
                If Eff <= 0 Then Return -1
                Return Ideal / Eff
            Case Else
                Return -1
        End Select
    End Function

    ''' <summary>
    ''' The best efficiency point of configuration ConfigIndex: BEPPercent gets the highest
    ''' efficiency (percent) between no flow and runout (0 without efficiency data).
    ''' </summary>
    Friend Sub UpdateBEP(ByVal ConfigIndex As Integer, ByVal SpeedType As Integer, ByVal Rho As Double, ByRef BEPPercent As Single)
        Dim QBest As Double
        BEPPercent = CSng(BestEfficiency(PumpConfig(ConfigIndex), QBest) * 100.0)
    End Sub

    ''' <summary>The flow (curve units) of the highest efficiency over the curve, and that efficiency.</summary>
    Private Function BestEfficiency(ByVal Cfg As PumpConfig, ByRef QBest As Double) As Double
        Dim QMax As Double = If(Cfg.RunoutFlow > 0, Cfg.RunoutFlow, If(Cfg.MaxGraphX > 0, Cfg.MaxGraphX, 0))
        Dim Best As Double = 0
        QBest = 0
        If Not Cfg.EfficiencyDataExists Or QMax <= 0 Then Return 0
        For k As Integer = 0 To 200
            Dim Q As Double = QMax * k / 200.0
            Dim E As Double = Cfg.EfficiencyAt(Q)
            If E > Best Then Best = E : QBest = Q
        Next
        Return Best
    End Function

    ''' <summary>
    ''' The best efficiency point flow of one pump (ft3/s) at rated speed and impeller: the user's
    ''' BEP when given, else the flow of the highest efficiency; 0 when neither is known.
    ''' SpeedType (PumpSpeedEnum) None asks for no speed adjustment.
    ''' </summary>
    Friend Function GetBEP(ByVal SpeedType As Integer) As Single
        Dim Cfg As PumpConfig = PumpConfig(CurrentConfig)
        Dim Rho As Double = JctDensity()
        If Cfg.BEPUser > 0 And UnitsExist(Cfg.BEPUserUnits) Then Return CSng(FlowToLbmPerSec(Cfg.BEPUser, Cfg.BEPUserUnits, Rho) / Rho)
        If BEP_Flow > 0 And UnitsExist(FlowUnits) Then Return CSng(FlowToLbmPerSec(BEP_Flow, FlowUnits, Rho) / Rho)
        Dim QBest As Double
        If BestEfficiency(Cfg, QBest) <= 0 Then Return 0
        Return CSng(FlowToLbmPerSec(QBest, FlowUnits, Rho) / Rho)
    End Function

    ''' <summary>The runout (end of curve) flow of one pump in FlowUnits, for the current impeller and flow factor.</summary>
    Friend Function GetEndOfCurveAdjusted() As Single
        Dim Cfg As PumpConfig = PumpConfig(CurrentConfig)
        Dim Runout As Double = Cfg.RunoutFlow
        If UnitsExist(Cfg.RunoutFlowUnits) And UnitsExist(FlowUnits) Then
            Dim Rho As Double = JctDensity()
            Runout = FlowToLbmPerSec(Cfg.RunoutFlow, Cfg.RunoutFlowUnits, Rho) * CurveFlowPerLbmPerSecAt(Rho)
        End If
        Return CSng(Runout * mvarDiaRatio * mvarCurveCQ)
    End Function

    Private Function CurveFlowPerLbmPerSecAt(ByVal Rho As Double) As Double
        If FlowType = 1 Or Not IsUnitsInFamily(4, FlowUnits) Then Return 1.0 / Convert_To_lbm_s(FlowUnits, -1)
        Return 1.0 / (Rho * Convert_To_CFS(FlowUnits))
    End Function

    ''' <summary>
    ''' True when the pump's rise never grows with flow between no flow and MaxMdot (lbm/s of the
    ''' junction) at speed SpeedRatio, allowing a rise of Tolerance (fraction of the shut-off rise).
    ''' </summary>
    Friend Function DoesPumpCurveAlwaysDecend(ByVal MaxMdot As Double, ByVal SpeedRatio As Single, ByVal Tolerance As Single) As Boolean
        Dim Cfg As PumpConfig = PumpConfig(CurrentConfig)
        Dim R As Double = SpeedRatio * mvarDiaRatio
        If R <= 0 Then Return True
        Dim QMax As Double = MaxMdot * CurveFlowPerLbmPerSec() / (NumPumps * R * mvarCurveCQ)
        Dim H0 As Double = Cfg.HeadAt(0)
        Dim Allow As Double = Math.Abs(H0) * Tolerance
        Dim Prev As Double = H0
        For k As Integer = 1 To 100
            Dim H As Double = Cfg.HeadAt(QMax * k / 100.0)
            If H > Prev + Allow Then Return False
            Prev = Math.Min(Prev, H)
        Next
        Return True
    End Function

    ''' <summary>Resets the viscosity/slurry factors, which depend on the fluid's density and viscosity.</summary>
    Friend Sub UpdateDensityDependentValues()
        mvarCurveRho = JctDensity()
        If ViscosityCorrection = -1 And UnitsExist(MaxEfficiencyFlowUnits) And MaxEfficiencyType > 0 Then
            PumpCH_Flow = CSng(MaxEfficiencyFlow * Convert_To_CFS(MaxEfficiencyFlowUnits) / 0.00222801)
        Else
            PumpCH_Flow = -1.0F
        End If
    End Sub

    Protected Overrides Sub WriteTypeFields(ByVal SB As System.Text.StringBuilder)
        AddField(SB, PumpType) : AddField(SB, PumpCategory)
        AddField(SB, FlowType) : AddField(SB, FlowUnits)
        AddField(SB, PressureType) : AddField(SB, PressureUnits)
        AddField(SB, PowerType) : AddField(SB, PowerUnits)
        AddField(SB, DesignFlowHead) : AddField(SB, DesignFlowHeadUnits)
        AddField(SB, Speed) : AddField(SB, MinPumpSpeed) : AddField(SB, RatedPumpSpeedRPM)
        AddField(SB, ImpellerVariationType) : AddField(SB, ImpellerRatio) : AddField(SB, ImpellerSize) : AddField(SB, ImpellerData)
        AddField(SB, ControlType) : AddField(SB, ControlValue) : AddField(SB, ControlUnits)
        AddField(SB, ControlIfExceeded) : AddField(SB, ControlPressureStagnation)
        AddField(SB, NumberParallelPumps) : AddField(SB, NumberSeriesPumps) : AddField(SB, IntegralCheckValve)
        AddField(SB, ViscosityCorrection) : AddField(SB, mvarSlurryDerateMethod)
        AddField(SB, UserPumpCH) : AddField(SB, UserPumpCQ) : AddField(SB, UserPumpCE)
        AddField(SB, SlurryDeratePercentFines) : AddField(SB, SlurryDerateImpellerLink)
        AddField(SB, MaxEfficiencyType) : AddField(SB, MaxEfficiencyFlow) : AddField(SB, MaxEfficiencyFlowUnits)
        AddField(SB, NominalEfficiency) : AddField(SB, NominalEfficiencyUnits)
        AddField(SB, NominalNPSH) : AddField(SB, NominalNPSHUnits)
        AddField(SB, SubmergedPump) : AddField(SB, SubmergedPumpSurfaceType)
        AddField(SB, SubmergedPumpDepth) : AddField(SB, SubmergedPumpDepthUnits)
        AddField(SB, SubmergedPumpPressure) : AddField(SB, SubmergedPumpPressureUnits)
        AddField(SB, SubmergedPumpTemperature) : AddField(SB, SubmergedPumpTemperatureUnits)
        AddField(SB, ThermalEffType) : AddField(SB, ThermalPercentage) : AddField(SB, ThermalPercentageUnits)
        AddField(SB, CalcPDAccHead) : AddField(SB, PD_FlowrateType) : AddField(SB, PD_SpeedRPM)
        AddField(SB, PDAccHead_C) : AddField(SB, PDAccHead_K) : AddField(SB, PDAccHead_SpeedRPM)
        AddField(SB, RatedSpeed)
        AddField(SB, UpstreamJctForTakeoffCalcs) : AddField(SB, DownstreamJctForTakeoffCalcs)
        AddField(SB, TransientModel) : AddField(SB, PctDependentValues)
        AddField(SB, BEP_Flow) : AddField(SB, BEP_DH) : AddField(SB, NoLoadMassFlow)
        AddField(SB, NumConfigs) : AddField(SB, CurrentConfig)
        For i As Integer = 1 To NumConfigs
            SB.Append(mvarConfigs(i).BuildData())
        Next
    End Sub

    Protected Overrides Sub ReadTypeFields(ByVal DataString As String, ByRef IPos As Integer, ByVal SepType As Integer, ByRef ErrFlag As Integer)
        Dim Count As Integer
        ReadField(DataString, IPos, SepType, PumpType, ErrFlag) : ReadField(DataString, IPos, SepType, PumpCategory, ErrFlag)
        ReadField(DataString, IPos, SepType, FlowType, ErrFlag) : ReadField(DataString, IPos, SepType, FlowUnits, ErrFlag)
        ReadField(DataString, IPos, SepType, PressureType, ErrFlag) : ReadField(DataString, IPos, SepType, PressureUnits, ErrFlag)
        ReadField(DataString, IPos, SepType, PowerType, ErrFlag) : ReadField(DataString, IPos, SepType, PowerUnits, ErrFlag)
        ReadField(DataString, IPos, SepType, DesignFlowHead, ErrFlag) : ReadField(DataString, IPos, SepType, DesignFlowHeadUnits, ErrFlag)
        ReadField(DataString, IPos, SepType, Speed, ErrFlag) : ReadField(DataString, IPos, SepType, MinPumpSpeed, ErrFlag) : ReadField(DataString, IPos, SepType, RatedPumpSpeedRPM, ErrFlag)
        ReadField(DataString, IPos, SepType, ImpellerVariationType, ErrFlag) : ReadField(DataString, IPos, SepType, ImpellerRatio, ErrFlag)
        ReadField(DataString, IPos, SepType, ImpellerSize, ErrFlag) : ReadField(DataString, IPos, SepType, ImpellerData, ErrFlag)
        ReadField(DataString, IPos, SepType, ControlType, ErrFlag) : ReadField(DataString, IPos, SepType, ControlValue, ErrFlag) : ReadField(DataString, IPos, SepType, ControlUnits, ErrFlag)
        ReadField(DataString, IPos, SepType, ControlIfExceeded, ErrFlag) : ReadField(DataString, IPos, SepType, ControlPressureStagnation, ErrFlag)
        ReadField(DataString, IPos, SepType, NumberParallelPumps, ErrFlag) : ReadField(DataString, IPos, SepType, NumberSeriesPumps, ErrFlag) : ReadField(DataString, IPos, SepType, IntegralCheckValve, ErrFlag)
        ReadField(DataString, IPos, SepType, ViscosityCorrection, ErrFlag) : ReadField(DataString, IPos, SepType, mvarSlurryDerateMethod, ErrFlag)
        ReadField(DataString, IPos, SepType, UserPumpCH, ErrFlag) : ReadField(DataString, IPos, SepType, UserPumpCQ, ErrFlag) : ReadField(DataString, IPos, SepType, UserPumpCE, ErrFlag)
        ReadField(DataString, IPos, SepType, SlurryDeratePercentFines, ErrFlag) : ReadField(DataString, IPos, SepType, SlurryDerateImpellerLink, ErrFlag)
        ReadField(DataString, IPos, SepType, MaxEfficiencyType, ErrFlag) : ReadField(DataString, IPos, SepType, MaxEfficiencyFlow, ErrFlag) : ReadField(DataString, IPos, SepType, MaxEfficiencyFlowUnits, ErrFlag)
        ReadField(DataString, IPos, SepType, NominalEfficiency, ErrFlag) : ReadField(DataString, IPos, SepType, NominalEfficiencyUnits, ErrFlag)
        ReadField(DataString, IPos, SepType, NominalNPSH, ErrFlag) : ReadField(DataString, IPos, SepType, NominalNPSHUnits, ErrFlag)
        ReadField(DataString, IPos, SepType, SubmergedPump, ErrFlag) : ReadField(DataString, IPos, SepType, SubmergedPumpSurfaceType, ErrFlag)
        ReadField(DataString, IPos, SepType, SubmergedPumpDepth, ErrFlag) : ReadField(DataString, IPos, SepType, SubmergedPumpDepthUnits, ErrFlag)
        ReadField(DataString, IPos, SepType, SubmergedPumpPressure, ErrFlag) : ReadField(DataString, IPos, SepType, SubmergedPumpPressureUnits, ErrFlag)
        ReadField(DataString, IPos, SepType, SubmergedPumpTemperature, ErrFlag) : ReadField(DataString, IPos, SepType, SubmergedPumpTemperatureUnits, ErrFlag)
        ReadField(DataString, IPos, SepType, ThermalEffType, ErrFlag) : ReadField(DataString, IPos, SepType, ThermalPercentage, ErrFlag) : ReadField(DataString, IPos, SepType, ThermalPercentageUnits, ErrFlag)
        ReadField(DataString, IPos, SepType, CalcPDAccHead, ErrFlag) : ReadField(DataString, IPos, SepType, PD_FlowrateType, ErrFlag) : ReadField(DataString, IPos, SepType, PD_SpeedRPM, ErrFlag)
        ReadField(DataString, IPos, SepType, PDAccHead_C, ErrFlag) : ReadField(DataString, IPos, SepType, PDAccHead_K, ErrFlag) : ReadField(DataString, IPos, SepType, PDAccHead_SpeedRPM, ErrFlag)
        ReadField(DataString, IPos, SepType, RatedSpeed, ErrFlag)
        ReadField(DataString, IPos, SepType, UpstreamJctForTakeoffCalcs, ErrFlag) : ReadField(DataString, IPos, SepType, DownstreamJctForTakeoffCalcs, ErrFlag)
        ReadField(DataString, IPos, SepType, TransientModel, ErrFlag) : ReadField(DataString, IPos, SepType, PctDependentValues, ErrFlag)
        ReadField(DataString, IPos, SepType, BEP_Flow, ErrFlag) : ReadField(DataString, IPos, SepType, BEP_DH, ErrFlag) : ReadField(DataString, IPos, SepType, NoLoadMassFlow, ErrFlag)
        ReadField(DataString, IPos, SepType, Count, ErrFlag) : ReadField(DataString, IPos, SepType, CurrentConfig, ErrFlag)
        mvarConfigs = New List(Of PumpConfig) From {New PumpConfig}
        For i As Integer = 1 To Math.Max(Count, 0)
            Dim Cfg As New PumpConfig
            Cfg.ParseData(DataString, IPos, SepType, ErrFlag)
            mvarConfigs.Add(Cfg)
        Next
        If CurrentConfig > NumConfigs Then CurrentConfig = NumConfigs
    End Sub

    ''' <summary>Slurry de-rating with a user impeller (SlurryDerateImpellerLink not 0): its diameter and units.</summary>
    Friend SlurryDerateImpellerSize As Single
    Friend SlurryDerateImpellerSizeUnits As String = "None"
    ''' <summary>Slurry efficiency de-rating: type 0 the same as the head de-rating, otherwise the user's value SlurryEffDeratingValue.</summary>
    Friend SlurryEffDeratingType As Integer
    Friend SlurryEffDeratingValue As Single

End Class
