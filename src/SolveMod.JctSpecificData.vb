' Prepares the junctions for the solver before iteration starts. For each index from 1 to
' MaxJctIndex it clears the junction flow, then, by JctType, converts user inputs and their units
' into solver quantities: fixed flows, setpoint and exit pressures, stagnation temperatures, tank
' densities and curve-fit constants. SetJctLossData runs once before the loop, and
' SpecialJctsInModel is cleared first and then raised by the branches that handle special
' junctions. Results go into shared state: the JctObj entries, Temperature_InFlowPipe, P_Exit and
' JctConstant. InitializeOK decides whether control valve and pump control state is
' re-initialized, SetPressureTemperature whether fixed temperatures are applied, and a final
' ModelStatus check zeroes flows for status 1, 3 or 4.
Partial Module SolveMod


    ''' <summary>
    ''' Works through every junction from 1 to MaxJctIndex: it first resets FlowJct to zero, then
    ''' fills in type-specific solver values, and finally lets ModelStatus override the flow.
    ''' Passing InitializeOK as False keeps the current control valve override state and pump
    ''' IsPumpControlling flag instead of resetting them, and passing SetPressureTemperature as
    ''' False leaves the stagnation temperatures of tank, pressure-known, valve, orifice and spray
    ''' junctions unchanged.
    ''' </summary>
    Private Sub SetJctSpecificData(Optional ByRef InitializeOK As Boolean = True, Optional ByRef ResetConcentration As Boolean = False, Optional ByRef SetPressureTemperature As Boolean = True)

        ' Cleared before the loop so the flag reflects only the current model. The branches raise
        ' it for type 9, for type 10 with SpecialCondition 0, for spray with SpecialCondition 7,
        ' for pumps with an integral check valve, PumpCategory 4 or pressure control with
        ' ControlIfExceeded of 1 or more, and for type 21.
        SpecialJctsInModel = False

        Dim AdjustmentPipeIndex As Integer = 0
        ' Called once, before any per-junction value is set, with the fixed arguments 0, True and
        ' False.
        SetJctLossData(AdjustmentPipeIndex, True, False)

        ' These locals are shared by all cases; Z and tempP are reloaded with an ambient pressure
        ' wherever a branch needs one, so they carry no value from one junction to the next.
        Dim I As Integer, tempP As Single, tempP2 As Single, Jd As Integer
        Dim iCurveConst As Integer, Z As Single, z2 As Single
        '
        ' *************************************************
        ' Set junction specific data before starting solution iteration
        ' *************************************************
        '
        For Jd = 1 To MaxJctIndex
            '
            JctObj(Jd).FlowJct = 0
            ' Visual Basic Select Case does not fall through, so each empty Case line (5, 6, 7,
            ' 11, 13, 14, 19, 20, 22 to 27) is a separate branch that does nothing, and those
            ' junctions keep the zero flow set just above.
            Select Case JctObj(Jd).JctType
                Case 1
                    With JctObj(Jd).JBranch
                        ' The boundary flow is copied as given. A temperature is applied only when
                        ' heat transfer is modeled and this flow is nonzero, so a zero-flow
                        ' boundary leaves Temperature_InFlowPipe unchanged.
                        JctObj(Jd).FlowJct = .BoundaryFlowSolver
                        If IsHeatTransferModeled() And JctObj(Jd).FlowJct <> 0.0 Then
                            ' The boundary temperature is converted from its own units and then
                            ' clamped by TemperatureLimit before the solver sees it.
                            Temperature_InFlowPipe(Jd) = Units_Mod.ConvertTemperature(.BoundaryTemperature, .BoundaryTemperatureUnits, "")
                            Temperature_InFlowPipe(Jd) = TemperatureLimit(Temperature_InFlowPipe(Jd))
                        End If
                    End With
                Case 2
                    With JctObj(Jd).JTank
                        ' Picks the tank density in order. The density of pipe 1 is used when
                        ' properties are not variable or ConstantDensity is -1, the input density
                        ' converted to lbm/ft3 is used when its units exist, and 1.0 is the
                        ' fallback when the units are missing.
                        If (SystemData.VariableProperties = 0) Or (SystemData.ConstantDensity = -1) Then
                            .TankDensity = PipeObj(1).rho
                        ElseIf (UnitsExist(.DensityUnits)) Then
                            .TankDensity = .Density * Convert_To_lbm_ft3(.DensityUnits)
                        Else
                            .TankDensity = 1.0
                        End If
                        ' Runs after TankDensity is assigned, so the depth update works with the
                        ' density chosen just above.
                        .UpdatePipeDepthData(False)
                        '
                        If .UpdateDensityWithTemperature Then
                            ' Called from inside the loop, so it runs once for each tank that sets
                            ' UpdateDensityWithTemperature, with arguments that do not depend on
                            ' Jd.
                            Solver3.UpdateTankDensities(0, True)
                        End If
                        '
                        If IsHeatTransferModeled() And SetPressureTemperature Then
                            ' The stagnation temperature is converted and clamped, and the static
                            ' temperature is then copied from it, so both start equal.
                            JctObj(Jd).OutputTemperatureStag = Units_Mod.ConvertTemperature(.Temperature, .TemperatureUnits, "")
                            JctObj(Jd).OutputTemperatureStag = TemperatureLimit(JctObj(Jd).OutputTemperatureStag)
                            JctObj(Jd).OutputTemperatureStatic = JctObj(Jd).OutputTemperatureStag
                        End If
                    End With
                Case 3
                    With JctObj(Jd).JFlowKnown
                        ' Without flow units the known flow is forced to zero. Otherwise Position
                        ' 0 keeps the sign and Position 1 negates it; for example, a FlowSolver of
                        ' 5 becomes -5 for Position 1. Any other Position keeps the value as
                        ' given.
                        If UnitsExist(.FlowUnits) Then
                            JctObj(Jd).FlowJct = .FlowSolver
                            Select Case .Position
                                Case 0                'inflow
                                    If IsHeatTransferModeled() Then
                                        ' TemperatureSolver is only clamped here, not converted,
                                        ' and the same value seeds both the inflow temperature and
                                        ' the junction output temperatures.
                                        Temperature_InFlowPipe(Jd) = TemperatureLimit(.TemperatureSolver)
                                        JctObj(Jd).OutputTemperatureStag = Temperature_InFlowPipe(Jd)
                                        JctObj(Jd).OutputTemperatureStatic = JctObj(Jd).OutputTemperatureStag
                                    End If
                                Case 1               'out flow
                                    JctObj(Jd).FlowJct = -JctObj(Jd).FlowJct
                            End Select
                        Else
                            JctObj(Jd).FlowJct = 0.0
                        End If
                    End With
                    '
                Case 4
                    With JctObj(Jd).JPresKnown
                        ' This type gets no flow, only temperatures. The inflow temperature and
                        ' the output stagnation and static temperatures are all set from the
                        ' clamped TemperatureSolver.
                        If IsHeatTransferModeled() And SetPressureTemperature Then
                            Temperature_InFlowPipe(Jd) = TemperatureLimit(.TemperatureSolver)
                            JctObj(Jd).OutputTemperatureStag = Temperature_InFlowPipe(Jd)
                            JctObj(Jd).OutputTemperatureStag = TemperatureLimit(JctObj(Jd).OutputTemperatureStag)
                            JctObj(Jd).OutputTemperatureStatic = JctObj(Jd).OutputTemperatureStag
                        End If
                    End With
                '
                Case 5
                Case 6
                Case 7
                Case 8
                    ' Only type 8 reaches this block, because Cases 5, 6 and 7 above are separate
                    ' empty branches.
                    With JctObj(Jd).JValve
                        ' The back temperature is applied only when the junction passes
                        ' Is_Exit_Type, heat transfer is modeled and SetPressureTemperature is
                        ' True.
                        If IsHeatTransferModeled() And Is_Exit_Type(Jd) And SetPressureTemperature Then
                            JctObj(Jd).OutputTemperatureStag = Units_Mod.ConvertTemperature(.BackTemperature, .BackTemperatureUnits, "")
                            JctObj(Jd).OutputTemperatureStag = TemperatureLimit(JctObj(Jd).OutputTemperatureStag)
                            JctObj(Jd).OutputTemperatureStatic = JctObj(Jd).OutputTemperatureStag
                        End If
                    End With
                Case 9
                    With JctObj(Jd).JControlValve
                        ' Any junction of this type marks the model as having special junctions,
                        ' whatever its settings.
                        SpecialJctsInModel = True
                        If InitializeOK Then  'note: this was OK for steady-state solver, but won't work for transient solver so modified
                            ' The override state restarts from OverrideAtSteady, and
                            ' SetupOverrideData then runs against that restored state.
                            .OverrideState = .OverrideAtSteady
                            .SetupOverrideData()
                        End If
                        ' ValveType 0 and 1 get a pressure setpoint with zero flow. ValveType 2
                        ' gets a fixed mass flow, which is forced to zero when ValveState is 2.
                        ' ValveType 3 always gets zero flow. Other ValveType values keep only the
                        ' flow reset from the top of the loop.
                        Select Case .ValveType
                            Case 0, 1
                                If UnitsExist(.ControlUnits) Then
                                    If .ControlType = 0 Then    'Pressure
                                        ' Z holds the ambient pressure at the junction's first
                                        ' elevation, so a head setpoint becomes an absolute
                                        ' pressure.
                                        Z = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(Jd).JctElevation(1), 0)
                                        ' The head above the junction is turned into pressure and
                                        ' the ambient pressure is added. For example, a
                                        ' ControlValue of 100 ft at an elevation of 20 ft gives
                                        ' HToP times 80 ft, plus Z.
                                        .PrSet = HToP(JctObj(Jd).PipeIndex(1), G, True, False) * (Convert_To_Feet(.ControlUnits) * .ControlValue - JctObj(Jd).JctElevation(1)) + Z
                                    Else
                                        .PrSet = Units_Mod.ConvertPressure(.ControlValue, .ControlUnits, "", -1.0F)
                                    End If
                                Else
                                    ' Missing control units leave a zero setpoint rather than an
                                    ' unconverted value.
                                    .PrSet = 0.0
                                End If
                                JctObj(Jd).FlowJct = 0.0
                            Case 2
                                If UnitsExist(.ControlUnits) Then
                                    If .ControlType = 0 Then    'FLow Rate
                                        ' A volumetric setpoint is converted to cubic feet per
                                        ' second and multiplied by the average density at the
                                        ' junction, which gives a mass flow like the one in the
                                        ' Else branch.
                                        JctObj(Jd).FlowJct = Solver3.AvgRhoAtJct(Jd) * .ControlValue * Convert_To_CFS(.ControlUnits)
                                    Else
                                        JctObj(Jd).FlowJct = .ControlValue * Convert_To_lbm_s(.ControlUnits, -1)
                                    End If
                                Else
                                    JctObj(Jd).FlowJct = 0.0
                                End If
                                If .ValveState = 2 Then JctObj(Jd).FlowJct = 0.0
                            Case 3 'Shutoff valves
                                JctObj(Jd).FlowJct = 0.0
                        End Select
                        ' Checked after the ValveType branch, so an active high-flow override
                        ' replaces whatever flow or zero was assigned above.
                        If .OverrideState = cvoverrideStateEnum.cvoverrideStateOverrideActive Then
                            If .OverrideFunction = cvoverrideFunctionEnum.cvoverrideFunctionHighFlow Then JctObj(Jd).FlowJct = .OverrideControlSolver
                        End If
                    End With
                Case 10
                    ' Type 10 marks the model as special only when its SpecialCondition is 0.
                    If JctObj(Jd).SpecialCondition = 0 Then
                        SpecialJctsInModel = True
                    End If
                Case 11
                Case 12
                    With JctObj(Jd).JOrifice
                        ' Only the stagnation output temperature is assigned for this type.
                        If IsHeatTransferModeled() And Is_Exit_Type(Jd) And SetPressureTemperature Then
                            JctObj(Jd).OutputTemperatureStag = Units_Mod.ConvertTemperature(.BackTemperature, .BackTemperatureUnits, "")
                            JctObj(Jd).OutputTemperatureStag = TemperatureLimit(JctObj(Jd).OutputTemperatureStag)
                        End If
                    End With
                Case 13
                Case 14
                Case 15
                    'check validity of curve fits and raw data values vs. assigned units
                    With JctObj(Jd).JHeatExch
                        If IsHeatTransferModeled() Then
                            ' Constants are converted only when heat transfer is modeled and
                            ' SpecialConditionSolver is not 2. Only HexType 12 does any work; the
                            ' other listed types are accepted without change.
                            If JctObj(Jd).SpecialConditionSolver <> 2 Then
                                Select Case .HexType
                                    Case 7, 8
                                    Case 0, 10, 11
                                    Case 12
                                        If (.HeatRateCurveFitType = 1) Then
                                            ' Each constant c(i) of the flow polynomial is
                                            ' multiplied by the heat-rate factor and divided by
                                            ' the flow factor raised to the power i. The
                                            ' polynomial can then take flow in solver units and
                                            ' still give the heat rate in solver units. For
                                            ' example, c(0) is only scaled by the heat factor,
                                            ' while c(2) is also divided by the flow factor
                                            ' squared.
                                            For iCurveConst = 0 To .NumHeatRateCurveFitConsts - 1
                                                Select Case .HeatRateFlowType
                                                    Case 0
                                                        .HeatRateCurveFitConstantSolver(iCurveConst) = (.HeatRateCurveFitConstant(iCurveConst) * Convert_To_Btu_p_s(.HeatRateCurveUnits)) / Math.Pow(Convert_To_CFS(.HeatRateFlowUnits), iCurveConst)
                                                    Case 1
                                                        .HeatRateCurveFitConstantSolver(iCurveConst) = (.HeatRateCurveFitConstant(iCurveConst) * Convert_To_Btu_p_s(.HeatRateCurveUnits)) / Math.Pow(Convert_To_lbm_s(.HeatRateFlowUnits, -1), iCurveConst)
                                                End Select
                                            Next
                                        ElseIf (.HeatRateCurveFitType = 2) Then
                                            ' A data set index of 0 or less means the file name
                                            ' was not found, and the arrays are then left
                                            ' unconverted.
                                            I = ComponentData.RawDataManager.GetDataSetIndex(.HeatRateRawDataFileName)
                                            If (I > 0) Then
                                                ComponentData.RawDataManager(I).SetupArraysInSolverUnits(-1.0F, -1.0F, -1.0F, False)
                                            End If
                                        End If
                                    Case 1 To 6, 9
                                    ' Any HexType not listed above only reaches WriteLog, and no
                                    ' constants are converted for it.
                                    Case Else
                                        'Unused
                                        WriteLog()
                                End Select
                            End If
                        End If
                    End With
                '
                Case 16
                    With JctObj(Jd).JSpray
                        If UnitsExist(.ExitPressureUnits) Then
                            ' The exit pressure is built by ConvertExitValueToPressure from the
                            ' exit type, value and units. Missing units give an exit pressure of
                            ' zero.
                            P_Exit(Jd) = ConvertExitValueToPressure(Jd, .ExitPressureType, .ExitPressure, .ExitPressureUnits, 2)
                        Else
                            P_Exit(Jd) = 0.0
                        End If
                        If IsHeatTransferModeled() And SetPressureTemperature Then
                            JctObj(Jd).OutputTemperatureStag = Units_Mod.ConvertTemperature(.ExitTemperature, .ExitTemperatureUnits, "")
                            JctObj(Jd).OutputTemperatureStag = TemperatureLimit(JctObj(Jd).OutputTemperatureStag)
                            JctObj(Jd).OutputTemperatureStatic = JctObj(Jd).OutputTemperatureStag
                        End If
                        ' A spray junction marks the model as special only with SpecialCondition
                        ' 7.
                        If JctObj(Jd).SpecialCondition = 7 Then SpecialJctsInModel = True
                    End With
                Case 17
                    With JctObj(Jd).JPump
                        If .IntegralCheckValve Then SpecialJctsInModel = True
                        If JctObj(Jd).JPump.PumpCategory = 4 Then SpecialJctsInModel = True
                        ' The user CQ, CH and CE factors apply only with SlurryDerateMethod 3. All
                        ' other methods set them to 1.0, so these multipliers have no effect.
                        If .SlurryDerateMethod = 3 Then           '   3 = Use Clift equations with viscosity correction
                            .PumpCQ = .UserPumpCQ
                            .PumpCH = .UserPumpCH
                            .PumpCE = .UserPumpCE
                        Else            '   All other methods
                            .PumpCQ = 1.0
                            .PumpCH = 1.0
                            .PumpCE = 1.0
                        End If
                        ' Density-dependent values are refreshed only for pumps that
                        ' JctIsControlOrFlowPump accepts.
                        If JctIsControlOrFlowPump(Jd, False) Then
                            .UpdateDensityDependentValues()
                        End If
                        ' PumpCH_Flow is computed from the converted best-efficiency flow only
                        ' when ViscosityCorrection is -1, the flow units exist and
                        ' MaxEfficiencyType is positive. Otherwise it is set to -1.
                        If (.ViscosityCorrection = -1) And UnitsExist(.MaxEfficiencyFlowUnits) And (.MaxEfficiencyType > 0) Then
                            .PumpCH_Flow = .MaxEfficiencyFlow * Convert_To_CFS(.MaxEfficiencyFlowUnits) / 0.0022280100000000003
                        Else
                            .PumpCH_Flow = -1
                        End If
                        '/////////////  Slurry Pump modification /////////////////////
                        '   Initialize pressure and temperature for submerged pumps
                        .SubmergedPressureSolver = 0.0
                        .SubmergedTemperatureSolver = 0.0
                        ' Both submerged solver values were just set to zero, so a pump that is
                        ' not submerged keeps zero for both.
                        If .SubmergedPump Then
                            ' With surface conditions, the surface pressure is converted to solver
                            ' units and the hydrostatic pressure of the depth is added. The sum is
                            ' converted back to the pump's own pressure units, so
                            ' ConvertExitValueToPressure receives a value in the same units as in
                            ' the Else branch.
                            If .SubmergedPumpSurfaceType = SubmergedPumpSurfaceTypeEnum.SurfaceConditions Then
                                ' Change surface pressure to specified pressure at depth
                                tempP2 = Units_Mod.ConvertPressure(Units_Mod.ConvertPressure(.SubmergedPumpPressure, .SubmergedPumpPressureUnits, "", -1.0F) + HToP(JctObj(Jd).PipeIndex(1), G, True, False) * (Convert_To_Feet(.SubmergedPumpDepthUnits) * .SubmergedPumpDepth), "", .SubmergedPumpPressureUnits, -1.0F)
                                .SubmergedPressureSolver = ConvertExitValueToPressure(Jd, .SubmergedPumpSurfaceType, tempP2, .SubmergedPumpPressureUnits, 1)
                            Else
                                .SubmergedPressureSolver = ConvertExitValueToPressure(Jd, .SubmergedPumpSurfaceType, .SubmergedPumpPressure, .SubmergedPumpPressureUnits, 1)
                            End If
                            ' The submerged temperature, in deg. R, comes from the first of three
                            ' sources that applies. With heat transfer it is the pump's own
                            ' temperature. Otherwise it is the system temperature, when its units
                            ' exist, there is at least one project fluid and the first fluid has
                            ' IndependentVariableType 0. Failing both, it is the fixed 530.
                            If IsHeatTransferModeled() Then
                                .SubmergedTemperatureSolver = Units_Mod.ConvertTemperature(.SubmergedPumpTemperature, .SubmergedPumpTemperatureUnits, "deg. R")
                            ElseIf (UnitsExist(SystemData.TemperatureUnits)) AndAlso (SystemData.NumberOfProjectFluids > 0) AndAlso (SystemData.ProjectFluid(1).IndependentVariableType = 0) Then
                                .SubmergedTemperatureSolver = Units_Mod.ConvertTemperature(SystemData.Temperature, SystemData.TemperatureUnits, "deg. R")
                            Else
                                .SubmergedTemperatureSolver = 530    ' R = 70 deg. F
                            End If
                        End If
                        '//////////////////////////////////////////////////////////
                        If .PumpType = 1 And UnitsExist(.DesignFlowHeadUnits) Then        'Constant Flow
                            JctObj(Jd).FlowJct = .DesignFlowHead * (PipeObj(JctObj(Jd).PipeIndex(1)).rho * Convert_To_CFS(.DesignFlowHeadUnits)) * .NumberParallelPumps
                            JctObj(Jd).FlowJct = JctObj(Jd).FlowJct * .SlurryFlowMultiplier
                        ElseIf .PumpType = 2 And UnitsExist(.DesignFlowHeadUnits) Then
                            JctObj(Jd).FlowJct = (.DesignFlowHead * Convert_To_lbm_s(.DesignFlowHeadUnits, -1)) * .NumberParallelPumps
                            JctObj(Jd).FlowJct = JctObj(Jd).FlowJct * .SlurryFlowMultiplier
                        ElseIf .PumpType = 3 And UnitsExist(.DesignFlowHeadUnits) Then
                            JctConstant(Jd, 0) = (HToP(JctObj(Jd).PipeIndex(1), 32.17404, True, False) * Convert_To_Feet(.DesignFlowHeadUnits)) * .DesignFlowHead * .NumberSeriesPumps
                        ElseIf .PumpType = 4 And UnitsExist(.DesignFlowHeadUnits) Then
                            JctConstant(Jd, 0) = Convert_To_psid(.DesignFlowHeadUnits) * .DesignFlowHead * .NumberSeriesPumps
                        ' Types 5 and 6 use DesignFlowHead with no unit conversion and no units
                        ' check.
                        ElseIf .PumpType = 5 OrElse .PumpType = 6 Then
                            JctConstant(Jd, 0) = .DesignFlowHead * .NumberSeriesPumps
                        ElseIf UnitsExist(.PressureUnits) And UnitsExist(.FlowUnits) Then
                            If .IsControlDischargePressurePump Or .IsControlSuctionPressurePump Then
                                ' Only a control pressure pump with ControlIfExceeded of 1 or more
                                ' marks the model as special; with InitializeOK it also starts in
                                ' the not-controlling state.
                                If .ControlIfExceeded >= 1 Then
                                    SpecialJctsInModel = True
                                    If InitializeOK Then .IsPumpControlling = False
                                End If
                            ElseIf .IsControlFlowPump Then
                                ' PumpControlFlow is used with no unit conversion and then scaled
                                ' by SlurryFlowMultiplier.
                                JctObj(Jd).FlowJct = .PumpControlFlow
                                JctObj(Jd).FlowJct = JctObj(Jd).FlowJct * .SlurryFlowMultiplier
                            End If
                        End If
                        ' Set to zero for every pump on each call. Only ThermalEffType 2, with
                        ' heat transfer modeled and SpecialConditionSolver 0, then gives it a
                        ' converted fixed heat rate.
                        .HeatRateFixed = 0.0   'needed to do heat with pumps
                        If IsHeatTransferModeled() And (JctObj(Jd).SpecialConditionSolver = 0) Then
                            Select Case .ThermalEffType
                                Case 2
                                    .HeatRateFixed = .ThermalPercentage * Convert_To_Btu_p_s(.ThermalPercentageUnits)
                            End Select
                        End If
                    End With
                Case 18
                    With JctObj(Jd).JJetPump
                        ' A head supply pressure (type 0) is converted with HToP and feet only,
                        ' with no elevation or ambient pressure added. A pressure value (type 1)
                        ' is converted directly. Another type leaves the previous
                        ' JetPumpSupplyPressure, and missing units give zero.
                        If UnitsExist(.SupplyPressureUnits) Then
                            Select Case .SupplyPressureType
                                Case 0
                                    .JetPumpSupplyPressure = HToP(JctObj(Jd).PipeIndex(1), G, True, False) * .SupplyPressure * Convert_To_Feet(.SupplyPressureUnits)
                                Case 1
                                    .JetPumpSupplyPressure = Units_Mod.ConvertPressure(.SupplyPressure, .SupplyPressureUnits, "", -1.0F)
                            End Select
                        Else
                            .JetPumpSupplyPressure = 0.0
                        End If
                        If UnitsExist(.SupplyFlowUnits) Then
                            Select Case .SupplyFlowType
                                Case 0
                                    ' A volumetric supply flow is multiplied by the density of the
                                    ' junction's first pipe, which gives a mass flow like the type
                                    ' 1 branch. An unlisted SupplyFlowType keeps the zero flow
                                    ' from the top of the loop.
                                    JctObj(Jd).FlowJct = (PipeObj(JctObj(Jd).PipeIndex(1)).rho * .SupplyFlow) * Convert_To_CFS(.SupplyFlowUnits)
                                Case 1
                                    JctObj(Jd).FlowJct = .SupplyFlow * Convert_To_lbm_s(.SupplyFlowUnits, -1)
                            End Select
                        Else
                            JctObj(Jd).FlowJct = 0.0
                        End If
                        If IsHeatTransferModeled() Then
                            Temperature_InFlowPipe(Jd) = Units_Mod.ConvertTemperature(.SupplyTemperature, .SupplyTemperatureUnits, "")
                        End If
                    End With
                Case 19
                Case 20
                Case 21
                    With JctObj(Jd).JReliefValve
                        ' Each relief valve marks the model as special. All seven pressures are
                        ' then set to zero, so any that the inputs below do not set reach the
                        ' solver as zero.
                        SpecialJctsInModel = True
                        .PrCrack = 0.0
                        .PrCrackLow = 0.0
                        .PrCrackDiff = 0.0
                        .PrBlowdown = 0.0
                        .PrBlowdownDiff = 0.0
                        .PrOverpressure = 0.0
                        .PrOverpressureDiff = 0.0
                        ' Local sensing needs crack pressure units, and remote sensing needs units
                        ' for the high remote setpoint. Without them, all seven pressures stay
                        ' zero.
                        If ((Not .UseRemoteSensing) And (UnitsExist(.CrackPressureUnits))) Or (.UseRemoteSensing And UnitsExist(.RemoteSetpointHighUnits)) Then
                            Select Case .CrackPressureType
                                Case 0
                                    ' A balanced valve gets absolute pressures: the head minus the
                                    ' elevation, turned into pressure, plus the ambient pressure
                                    ' at that elevation. An unbalanced valve gets differential
                                    ' pressures from the head alone, with no elevation or ambient
                                    ' term.
                                    If .Balanced Then
                                        Z = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(Jd).JctElevation(1), 0)
                                        If (.UseRemoteSensing) Then
                                            ' With remote sensing, the crack pressures use the
                                            ' remote pipe's elevation and that pipe's own ambient
                                            ' pressure. The low setpoint is used only with surge
                                            ' anticipation.
                                            z2 = PipeObj(PipeIndexFromTag(.RemotePipeNumber)).PipeElevationFeet(.RemoteLocationType)
                                            tempP = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, z2, 0)
                                            .PrCrack = HToP(PipeIndexFromTag(.RemotePipeNumber), G, True, False) * (Convert_To_Feet(.RemoteSetpointHighUnits) * .RemoteSetpointHigh - z2) + tempP
                                            If (.UseSurgeAnticipation) Then
                                                .PrCrackLow = HToP(PipeIndexFromTag(.RemotePipeNumber), G, True, False) * (Convert_To_Feet(.RemoteSetpointLowUnits) * .RemoteSetpointLow - z2) + tempP
                                            Else
                                                .PrCrackLow = 0.0
                                            End If
                                        Else
                                            .PrCrack = HToP(JctObj(Jd).PipeIndex(1), G, True, False) * (Convert_To_Feet(.CrackPressureUnits) * .CrackPressure - JctObj(Jd).JctElevation(1)) + Z
                                        End If
                                        ' The blowdown and overpressure always refer to the
                                        ' junction's own elevation and Z, even when the crack
                                        ' pressure is sensed remotely.
                                        .PrBlowdown = HToP(JctObj(Jd).PipeIndex(1), G, True, False) * (Convert_To_Feet(.BlowdownPressureUnits) * .BlowdownPressure - JctObj(Jd).JctElevation(1)) + Z
                                        If UnitsExist(.OverPressureUnits) Then .PrOverpressure = HToP(JctObj(Jd).PipeIndex(1), G, True, False) * (Convert_To_Feet(.OverPressureUnits) * .OverPressure - JctObj(Jd).JctElevation(1)) + Z
                                    Else
                                        .PrCrackDiff = HToP(JctObj(Jd).PipeIndex(1), G, True, False) * .CrackPressure * Convert_To_Feet(.CrackPressureUnits)
                                        .PrBlowdownDiff = HToP(JctObj(Jd).PipeIndex(1), G, True, False) * .BlowdownPressure * Convert_To_Feet(.BlowdownPressureUnits)
                                        If UnitsExist(.OverPressureUnits) Then .PrOverpressureDiff = HToP(JctObj(Jd).PipeIndex(1), G, True, False) * .OverPressure * Convert_To_Feet(.OverPressureUnits)
                                    End If
                                Case 1
                                    Z = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(Jd).JctElevation(1), 0)
                                    If .Balanced Then
                                        If (.UseRemoteSensing) Then
                                            ' With the pressure input type, the balanced values
                                            ' are converted directly to psia and the unbalanced
                                            ' values to psid, with no elevation correction.
                                            .PrCrack = Units_Mod.ConvertPressure(.RemoteSetpointHigh, .RemoteSetpointHighUnits, "psia", -1.0F)
                                            If (.UseSurgeAnticipation) Then
                                                .PrCrackLow = Units_Mod.ConvertPressure(.RemoteSetpointLow, .RemoteSetpointLowUnits, "psia", -1.0F)
                                            Else
                                                .PrCrackLow = 0.0
                                            End If
                                        Else
                                            .PrCrack = Units_Mod.ConvertPressure(.CrackPressure, .CrackPressureUnits, "psia", -1.0F)
                                        End If
                                        If UnitsExist(.BlowdownPressureUnits) Then .PrBlowdown = Units_Mod.ConvertPressure(.BlowdownPressure, .BlowdownPressureUnits, "psia", -1.0F)
                                        If UnitsExist(.OverPressureUnits) Then .PrOverpressure = Units_Mod.ConvertPressure(.OverPressure, .OverPressureUnits, "psia", -1.0F)
                                    Else
                                        .PrCrackDiff = Units_Mod.ConvertPressure(.CrackPressure, .CrackPressureUnits, "psid", -1.0F)
                                        If UnitsExist(.BlowdownPressureUnits) Then .PrBlowdownDiff = Units_Mod.ConvertPressure(.BlowdownPressure, .BlowdownPressureUnits, "psid", -1.0F)
                                        If UnitsExist(.OverPressureUnits) Then .PrOverpressureDiff = Units_Mod.ConvertPressure(.OverPressure, .OverPressureUnits, "psid", -1.0F)
                                    End If
                            End Select
                        End If
                        ' The back pressure is read the same way as the crack pressure. With
                        ' CrackPressureType 0 it is treated as a head and turned into an absolute
                        ' pressure at the junction elevation; with type 1 it is converted
                        ' directly.
                        If UnitsExist(.BackPressureUnits) Then
                            Select Case .CrackPressureType
                                Case 0
                                    Z = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(Jd).JctElevation(1), 0)
                                    P_Exit(Jd) = HToP(JctObj(Jd).PipeIndex(1), G, True, False) * (Convert_To_Feet(.BackPressureUnits) * .BackPressure - JctObj(Jd).JctElevation(1)) + Z
                                Case 1
                                    P_Exit(Jd) = Units_Mod.ConvertPressure(.BackPressure, .BackPressureUnits, "", -1.0F)
                            End Select
                            '
                            If .ValveType = 2 Then
                                ' For ValveType 2, the output stagnation pressure is set to the
                                ' exit pressure only when SpecialConditionSolver is 2 or
                                ' ValveState is 0.
                                If (JctObj(Jd).SpecialConditionSolver = 2) Or (.ValveState = 0) Then
                                    JctObj(Jd).OutputPressureStag = P_Exit(Jd)
                                End If
                            End If
                        End If
                    End With
                Case 22
                Case 23
                Case 24
                Case 25
                Case 26
                Case 27
                Case 28
                    With JctObj(Jd).JWeir
                        ' The weir always takes the density of pipe 1, with none of the property
                        ' checks the tank branch makes. UpdatePipeDepthData runs last, after both
                        ' liquid elevations are set in feet.
                        .TankDensity = PipeObj(1).rho
                        .LiquidUpElevationFt = .NotchElevation * Convert_To_Feet(.NotchElevationUnits)
                        .LiquidDownElevationFt = JctObj(Jd).JctElevation(2) * Convert_To_Feet(JctObj(Jd).ElevationUnits)
                        .UpdatePipeDepthData()
                    End With
            End Select

            'Set FlowJct = 0 for unassigned nodes (i.e., Normal, Terminal, etc.)
            If JctObj(Jd).ModelStatus = 1 Then
                ' This check runs after the Select, so ModelStatus 1, 3 or 4 discards any flow
                ' that a type branch assigned, such as a pump, jet pump or control valve flow.
                ' Pressures and temperatures set above are kept.
                JctObj(Jd).FlowJct = 0.0
            ElseIf (JctObj(Jd).ModelStatus = 3) Or (JctObj(Jd).ModelStatus = 4) Then
                JctObj(Jd).FlowJct = 0.0 'Set Solver Flow also to zero so zeroflow detection works
            End If
        Next Jd

    End Sub

End Module
