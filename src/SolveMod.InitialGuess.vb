' Builds the solver's starting point before iteration. Each junction with a fixed pressure gets
' its stagnation pressure set and its hydraulic head (elevation plus pressure above ambient) added
' to a running sum. The mean of that sum is then spread, with small alternating offsets, over the
' unknown-pressure junctions. With heat transfer on, temperatures are spread between the lowest
' and highest boundary temperatures. Leg flows come from user initial flows or a default velocity,
' pump head arrays are built from those flows, and pipe temperatures and fluid properties are
' refreshed. The helper functions average HToP over a junction's pipes and classify pump junctions
' for the pressure pass.
Imports CodeBase.ComponentData
Imports CodeBase.Global_Common_Classes

Partial Module SolveMod

    ''' <summary>
    ''' Sets initial pressures, temperatures and leg flows in place on JctObj, PipeObj and
    ''' SolverLegObj. The optional flag only controls progress messages on the iterate form.
    ''' </summary>
    Private Sub InitialGuess(Optional ByRef ShowFormIterateMessages As Boolean = False)
        'Initialize the model
        Dim JJ As Double
        Dim IB As Integer 'index the number of junctions
        Dim iT As Integer
        Dim DeltaT As Double 'temperature difference
        Dim TP As Double 'temperature update
        Dim TempMinUser As Double 'minimum temperature
        Dim TempMaxUser As Double 'maximum temperature
        Dim Flow As Single
        Dim Qv As Single
        Dim L As Integer 'general index variable
        Dim K As Integer 'general index variable
        Dim NoKnownPressureCount As Integer
        Dim ETempAvg As Single
        Dim RZZ As Integer 'pipe index
        Dim Gp As Single
        Dim MyTank As Tank
        Dim MyWeir As Weir
        Dim MyValve As Valve
        Dim MyOrifice As Orifice
        Dim MyPump As Pump
        Dim MySpray As Spray
        Dim MyRV As ReliefValve
        Dim MyCV As ControlValve
        Dim MyFCV As ControlValve
        Dim PressurePipeIndex As Integer 'pipe index to obtain pressures
        Dim Pamb As Single

        'Initialize the model
        TotalTHIterations = 0
        ' These counters and HistoryNumber restart at zero on every initialization, so the tallies
        ' cover only the current solve.
        TotalFlowIterations = 0
        TotalPIterations = 0
        TotalOptimizationCalls = 0
        HistoryNumber = 0
        ' The handler is active only when ErrorTrap is set; otherwise runtime errors propagate to
        ' the caller.
        If ErrorTrap Then On Error GoTo ErrorHandler

        If ShowFormIterateMessages Then
            AddMessageToIterateForm("Initializing model...")
            ' Scrolls the list to its newest item, and DoEvents lets the form repaint before the
            ' long initialization runs.
            FORMSolutionProgress.LST_Message.TopIndex = FORMSolutionProgress.LST_Message.Items.Count - 1
            Application.DoEvents()
        End If

        ' These run before the junction pass, and NEQNS is compared against the junction count
        ' after that pass.
        SetNEQNS()
        CalcLegHydroPress()

        ' Gp sums, for each fixed-pressure junction, the head in feet: elevation plus (pressure
        ' minus ambient) converted through the first pipe's PToH factor. It is later divided by
        ' NoKnownPressureCount.
        Gp = 0.0

        'Loop through all junctions
        For IB = 1 To MaxJctIndex
            ' First pass over junctions: each fixed-pressure type writes OutputPressureStag, adds
            ' its head to Gp and bumps NoKnownPressureCount. Ambient pressure is always taken at
            ' the junction's own elevation or liquid level.
            Select Case JctObj(IB).JctType
                Case 2 'tank
                    MyTank = JctObj(IB).JTank
                    ' Reference-pressure tanks on a fixed-flow system curve get no seeded pressure
                    ' and add nothing to Gp.
                    If MyTank.IsReferencePressure And Not JctObj(IB).SystemCurveIsFixedFlow Then
                        JctObj(IB).OutputPressureStag = MyTank.SurfacePressureSolver
                        PressurePipeIndex = JctObj(IB).PipeIndex(1)
                        Pamb = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation _
                                        , 0, 0, JctObj(IB).JTank.LiquidElevationFt(LiqLevelEnum.LiqLevelInitial), 0)
                        ' Example: liquid level 50 ft with 23 ft of head above ambient adds 73 to
                        ' Gp.
                        Gp = Gp + JctObj(IB).JTank.LiquidElevationFt(LiqLevelEnum.LiqLevelInitial) + (JctObj(IB).OutputPressureStag - Pamb) * PToH(PressurePipeIndex, G)
                    End If
                    MyTank = Nothing
                    ' The count rises for every reference-pressure tank, including fixed-flow ones
                    ' that skipped the Gp update, so such tanks enlarge the divisor without adding
                    ' head.
                    If JctObj(IB).JTank.IsReferencePressure Then NoKnownPressureCount = NoKnownPressureCount + 1

                Case 28 'weir
                    MyWeir = JctObj(IB).JWeir
                    ' A weir adds head to Gp only when it is not fixed-flow, but it is counted
                    ' either way below.
                    If Not JctObj(IB).SystemCurveIsFixedFlow Then
                        JctObj(IB).OutputPressureStag = MyWeir.SurfacePressureSolver
                        PressurePipeIndex = JctObj(IB).PipeIndex(1)
                        Pamb = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation _
                                        , 0, 0, JctObj(IB).JWeir.LiquidUpElevationFt, 0)
                        Gp = Gp + JctObj(IB).JWeir.LiquidUpElevationFt + (JctObj(IB).OutputPressureStag - Pamb) * PToH(PressurePipeIndex, G)
                    End If
                    MyWeir = Nothing
                    NoKnownPressureCount = NoKnownPressureCount + 1
                Case 4 'known pressure
                    ' Known-pressure junctions are always seeded and counted, using the first
                    ' connected pipe for the head conversion.
                    JctObj(IB).OutputPressureStag = JctObj(IB).JPresKnown.PressureSolver
                    PressurePipeIndex = JctObj(IB).PipeIndex(1)
                    Pamb = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation _
                                        , 0, 0, JctObj(IB).JctElevation(1), 0)
                    Gp = Gp + (JctObj(IB).OutputPressureStag - Pamb) * PToH(PressurePipeIndex, G) + JctObj(IB).JctElevation(1)
                    NoKnownPressureCount = NoKnownPressureCount + 1
                Case 8 'valve
                    'treat the first leg connected to the valve to determine the pressure
                    If Is_Exit_Type(IB) Then
                        Pamb = JctObj(IB).OutputPressureStag - GetPAmbientAt(PressureAmbientLocationEnum.UseElevation _
                                        , 0, 0, JctObj(IB).JctElevation(1), 0)
                        MyValve = JctObj(IB).JValve
                        PressurePipeIndex = JctObj(IB).PipeIndex(1)
                        Pamb = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation _
                                        , 0, 0, JctObj(IB).JctElevation(1), 0)
                        ' Type 0 gives back pressure as a head: it is converted to feet, elevation
                        ' is subtracted, and the result is scaled by HToP plus ambient. Example:
                        ' 30 ft at 10 ft elevation gives 20 ft of head times HToP, plus Pamb.
                        ' Other types are a pressure, converted directly.
                        If MyValve.BackPressureType = 0 Then
                            JctObj(IB).OutputPressureStag = HToP(PressurePipeIndex, G, True, False) * (Convert_To_Feet(MyValve.BackPressureUnits) * MyValve.BackPressure - JctObj(IB).JctElevation(1)) + Pamb
                        Else
                            JctObj(IB).OutputPressureStag = ConvertPressure(MyValve.BackPressure, MyValve.BackPressureUnits, "", -1)
                        End If
                        Gp = Gp + (JctObj(IB).OutputPressureStag - Pamb) * PToH(PressurePipeIndex, G) + JctObj(IB).JctElevation(1)
                        MyValve = Nothing
                        NoKnownPressureCount = NoKnownPressureCount + 1
                    End If
                Case 12 'orifice
                    'treat the first leg connected to the Orifice to determine the pressure
                    If Is_Exit_Type(IB) Then
                        MyOrifice = JctObj(IB).JOrifice
                        PressurePipeIndex = JctObj(IB).PipeIndex(1)
                        Pamb = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation _
                                        , 0, 0, JctObj(IB).JctElevation(1), 0)
                        ' Same head-or-pressure rule as the valve back pressure, applied to the
                        ' orifice's back pressure fields.
                        If MyOrifice.BackPressureType = 0 Then
                            JctObj(IB).OutputPressureStag = HToP(PressurePipeIndex, G, True, False) * (Convert_To_Feet(MyOrifice.BackPressureUnits) * MyOrifice.BackPressure - JctObj(IB).JctElevation(1)) + Pamb
                        Else
                            JctObj(IB).OutputPressureStag = ConvertPressure(MyOrifice.BackPressure, MyOrifice.BackPressureUnits, "", -1)
                        End If
                        Gp = Gp + (JctObj(IB).OutputPressureStag - Pamb) * PToH(PressurePipeIndex, G) + JctObj(IB).JctElevation(1)
                        MyOrifice = Nothing
                        NoKnownPressureCount = NoKnownPressureCount + 1
                    End If
                Case 21 'relief valve
                    'treat the first leg connected to the valve to determine the pressure
                    If Is_Exit_Type(IB) Then
                        MyRV = JctObj(IB).JReliefValve
                        PressurePipeIndex = JctObj(IB).PipeIndex(1)
                        Pamb = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation _
                                        , 0, 0, JctObj(IB).JctElevation(1), 0)
                        ' Only relief valves with ReliefValveType 2 or 3 are seeded. A
                        ' CrackPressureType other than 0 or 1 leaves the previous pressure in
                        ' place, but the junction is still added to Gp and counted.
                        If ReliefValveType(IB) = 2 Or ReliefValveType(IB) = 3 Then
                            Select Case MyRV.CrackPressureType
                                Case 0
                                    JctObj(IB).OutputPressureStag = HToP(PressurePipeIndex, G, True, False) * (Convert_To_Feet(MyRV.BackPressureUnits) * MyRV.BackPressure - JctObj(IB).JctElevation(1)) + Pamb
                                Case 1 'a pressure
                                    JctObj(IB).OutputPressureStag = ConvertPressure(MyRV.BackPressure, MyRV.BackPressureUnits, "", -1)
                            End Select
                            Gp = Gp + (JctObj(IB).OutputPressureStag - Pamb) * PToH(PressurePipeIndex, G) + JctObj(IB).JctElevation(1)
                            NoKnownPressureCount = NoKnownPressureCount + 1
                        End If
                        MyRV = Nothing
                    End If
                Case 9 'control valve
                    ' Control valves with SpecialCondition 6 are neither seeded nor counted.
                    If JctObj(IB).SpecialCondition = 6 Then
                        'nothing to do for this valve for this iteration
                    ElseIf JctIsPRV(IB) Then
                        MyCV = JctObj(IB).JControlValve
                        PressurePipeIndex = JctObj(IB).PipeIndex(1)
                        JctObj(IB).OutputPressureStag = MyCV.PressureControlSolver
                        Pamb = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation _
                                        , 0, 0, JctObj(IB).JctElevation(1), 0)
                        Gp = Gp + (JctObj(IB).OutputPressureStag - Pamb) * PToH(PressurePipeIndex, G) + JctObj(IB).JctElevation(1)
                        ' The seeded pressure is also stored in the valve's PrSet.
                        MyCV.PrSet = JctObj(IB).OutputPressureStag
                        MyCV = Nothing
                        NoKnownPressureCount = NoKnownPressureCount + 1
                    ElseIf JctIsPSV(IB) Then
                        MyFCV = JctObj(IB).JControlValve
                        PressurePipeIndex = JctObj(IB).PipeIndex(1)
                        JctObj(IB).OutputPressureStag = MyFCV.PressureControlSolver
                        Pamb = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation _
                                        , 0, 0, JctObj(IB).JctElevation(1), 0)
                        Gp = Gp + (JctObj(IB).OutputPressureStag - Pamb) * PToH(PressurePipeIndex, G) + JctObj(IB).JctElevation(1)
                        MyFCV.PrSet = JctObj(IB).OutputPressureStag
                        MyFCV = Nothing
                        NoKnownPressureCount = NoKnownPressureCount + 1
                    ElseIf JctIsFCV(IB) Then
                        'nothing to do
                    End If
                Case 17 'pump
                    'treat the first leg connected to the pump to determine the pressure
                    If JctIsControlDischargePressurePump(IB) Then
                        ' A discharge-pressure-controlled pump that is running is seeded from
                        ' PumpControlPressure(0) and contributes head like any fixed boundary.
                        JctObj(IB).OutputPressureStag = JctObj(IB).JPump.PumpControlPressure(0)
                        PressurePipeIndex = JctObj(IB).PipeIndex(1)
                        Pamb = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation _
                                        , 0, 0, JctObj(IB).JctElevation(1), 0)
                        Gp = Gp + (JctObj(IB).OutputPressureStag - Pamb) * PToH(PressurePipeIndex, G) + JctObj(IB).JctElevation(1)
                        NoKnownPressureCount = NoKnownPressureCount + 1
                    ElseIf JctIsControlSuctionPressurePump(IB) Then
                        'Pump is controlled based on its upstream pressure
                        MyPump = JctObj(IB).JPump
                        ' A suction-controlled pump gets its pressure and is counted, but it adds
                        ' nothing to Gp, which lowers the average.
                        JctObj(IB).OutputPressureStag = MyPump.PumpControlPressure(0)
                        NoKnownPressureCount = NoKnownPressureCount + 1
                        MyPump = Nothing
                    ElseIf IsSubmergedPump(IB) Then
                        MyPump = JctObj(IB).JPump
                        PressurePipeIndex = JctObj(IB).PipeIndex(1)
                        Pamb = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation _
                                        , 0, 0, JctObj(IB).JctElevation(1), 0)
                        ' Three surface options: a head (converted to feet as for valves); surface
                        ' pressure plus the head of the submergence depth; or otherwise a plain
                        ' pressure.
                        If JctObj(IB).JPump.SubmergedPumpSurfaceType = SubmergedPumpSurfaceTypeEnum.Head Then
                            JctObj(IB).OutputPressureStag = HToP(PressurePipeIndex, G, True, False) * (Convert_To_Feet(MyPump.SubmergedPumpPressureUnits) * MyPump.SubmergedPumpPressure - JctObj(IB).JctElevation(1)) + Pamb
                        ElseIf JctObj(IB).JPump.SubmergedPumpSurfaceType = SubmergedPumpSurfaceTypeEnum.SurfaceConditions Then
                            JctObj(IB).OutputPressureStag = ConvertPressure(MyPump.SubmergedPumpPressure, MyPump.SubmergedPumpPressureUnits, "", -1) +
                             HToP(PressurePipeIndex, G, True, False) * (Convert_To_Feet(MyPump.SubmergedPumpDepthUnits) * MyPump.SubmergedPumpDepth)
                        Else
                            JctObj(IB).OutputPressureStag = ConvertPressure(MyPump.SubmergedPumpPressure, MyPump.SubmergedPumpPressureUnits, "", -1)
                        End If
                        Gp = Gp + (JctObj(IB).OutputPressureStag - Pamb) * PToH(PressurePipeIndex, G) + JctObj(IB).JctElevation(1)
                        NoKnownPressureCount = NoKnownPressureCount + 1

                        MyPump = Nothing
                    End If

                Case 16 'spray
                    MySpray = JctObj(IB).JSpray
                    PressurePipeIndex = JctObj(IB).PipeIndex(1)
                    Pamb = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation _
                                        , 0, 0, JctObj(IB).JctElevation(1), 0)
                    ' Every spray junction is seeded and counted, with no exit-type check.
                    If MySpray.ExitPressureType = 0 Then
                        JctObj(IB).OutputPressureStag = HToP(PressurePipeIndex, G, True, False) * (Convert_To_Feet(MySpray.ExitPressureUnits) * MySpray.ExitPressure - JctObj(IB).JctElevation(1)) + Pamb
                    Else
                        JctObj(IB).OutputPressureStag = ConvertPressure(MySpray.ExitPressure, MySpray.ExitPressureUnits, "", -1)
                    End If
                    Gp = Gp + (JctObj(IB).OutputPressureStag - Pamb) * PToH(PressurePipeIndex, G) + JctObj(IB).JctElevation(1)
                    NoKnownPressureCount = NoKnownPressureCount + 1
                    MySpray = Nothing
            End Select

            ' ModelStatus 1, 3 and 4 all zero the junction flow; the temperature pass later skips
            ' known-flow junctions whose FlowJct is not positive.
            If JctObj(IB).ModelStatus = 1 Then
                JctObj(IB).FlowJct = 0.0
            ElseIf JctObj(IB).ModelStatus = 3 Or JctObj(IB).ModelStatus = 4 Then
                JctObj(IB).FlowJct = 0.0
            End If
        Next IB

        K = 1

        ' Seeding needs more junctions than equations. Otherwise control jumps straight to
        ' ErrorHandler, which flags a general solver error and shows the message box.
        If MaxJctIndex > NEQNS Then
            ' ETempAvg holds the mean head in feet over the counted fixed-pressure junctions, not
            ' a temperature.
            ETempAvg = Gp / NoKnownPressureCount
        Else
            GoTo ErrorHandler
        End If

        'Loop through all junctions
        For IB = 1 To MaxJctIndex
            'Set the initial guess to their respective gradients. If the initial guess is preset, then use that value.
            If JctObj(IB).LegsAtJctSigned(1) <> 0 Then
                ' Skips junctions with no legs, known-pressure junctions, topping junctions, and
                ' spray junctions that have no equation number.
                If Not IsKnownPressure(IB) And Not IsSetToppingJct(IB) And (Not (JctObj(IB).JctType = 16) Or JctObj(IB).JctEqnNumber > 0) Then
                    If Not UnitsExist(JctObj(IB).InitialPressureUnits) Then
                        ' K flips sign on each seeded junction, so guesses alternate around the
                        ' mean by 0.1% times IB. Example: with a mean of 100 ft, IB 1 gives 99.9
                        ' ft and IB 2 gives 100.2 ft. This keeps neighbouring guesses from being
                        ' identical.
                        K = -1 * K
                        JJ = ETempAvg * (1 + K * 0.001 * IB)
                        ' A mean head near zero would give near-zero guesses, so IB times 0.1 ft
                        ' is used instead.
                        If Math.Abs(JJ) < 0.01 Then JJ = IB * 0.1
                        Pamb = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation _
                                        , 0, 0, JctObj(IB).JctElevation(1), 0)
                        JctObj(IB).OutputPressureStag = HToP(JctObj(IB).PipeIndex(1), G, True, False) * (JJ - JctObj(IB).JctElevation(1)) + Pamb
                    Else
                        ' A user initial pressure overrides the spread guess: type 0 is a head
                        ' converted like the boundary heads, and other types are a pressure
                        ' converted directly.
                        If JctObj(IB).InitialPressureType = 0 Then
                            JJ = Convert_To_Feet(JctObj(IB).InitialPressureUnits) * JctObj(IB).InitialPressure
                            Pamb = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation _
                                        , 0, 0, JctObj(IB).JctElevation(1), 0)
                            JctObj(IB).OutputPressureStag = HToP(JctObj(IB).PipeIndex(1), G, True, False) * (JJ - JctObj(IB).JctElevation(1)) + Pamb
                        Else
                            JctObj(IB).OutputPressureStag = ConvertPressure(JctObj(IB).InitialPressure, JctObj(IB).InitialPressureUnits, "", -1)
                        End If
                    End If
                End If
            End If

        Next IB

        'code to transfer solute variables
        If ChempakFluidIndex() > 0 Or SystemData.ProjectFluid(1).FluidType = 4 Then
            Dim II As Integer
            II = 0
            ' Runs only when ChempakFluidIndex is positive or the first project fluid has
            ' FluidType 4. The reset of controlled-discharge-pressure junctions follows the
            ' transfer within the same branch.
            Call XferSolutionVars(II, True, True, False, 0)
            Call ResetControlledDischargePressureJcts()
        End If

        'Initialize the model in terms of temperature
        If IsHeatTransferModeled() Then
            'Ascertain the temperature limits
            TempMaxUser = -99999.0
            ' The sentinel values ensure the first boundary temperature found replaces both
            ' limits.
            TempMinUser = 99999.0
            'Check all junctions to determine the minimum and maximum temperature
            For IB = 1 To MaxJctIndex
                Select Case JctObj(IB).JctType
                    'Check the the temperatures of the tanks
                    Case 2
                        ' Converting with an empty target unit puts each boundary temperature in
                        ' the solver's base unit before it is compared.
                        TP = ConvertTemperature(JctObj(IB).JTank.Temperature, JctObj(IB).JTank.TemperatureUnits, "")
                        If (TempMaxUser < TP) Then TempMaxUser = TP
                        If (TempMinUser > TP) Then TempMinUser = TP
                        ' iT counts junctions that supplied a temperature; with none, the whole
                        ' temperature spread is skipped.
                        iT = iT + 1

                        'The temperatures of the junctions with a known pressure condition
                    Case 4
                        TP = ConvertTemperature(JctObj(IB).JPresKnown.Temperature, JctObj(IB).JPresKnown.TemperatureUnits, "")
                        If (TempMaxUser < TP) Then TempMaxUser = TP
                        If (TempMinUser > TP) Then TempMinUser = TP
                        iT = iT + 1

                    Case 1
                        ' Branches and known-flow junctions give a temperature only when their
                        ' inflow is positive, since only inflow carries a boundary temperature in.
                        If JctObj(IB).JBranch.BoundaryFlow > 0.0 Then
                            TP = ConvertTemperature(JctObj(IB).JBranch.BoundaryTemperature, JctObj(IB).JBranch.BoundaryTemperatureUnits, "")
                            If (TempMaxUser < TP) Then TempMaxUser = TP
                            If (TempMinUser > TP) Then TempMinUser = TP
                            iT = iT + 1
                        End If

                    Case 3
                        If JctObj(IB).FlowJct > 0.0 Then
                            TP = ConvertTemperature(JctObj(IB).JFlowKnown.Temperature, JctObj(IB).JFlowKnown.TemperatureUnits, "")
                            If (TempMaxUser < TP) Then TempMaxUser = TP
                            If (TempMinUser > TP) Then TempMinUser = TP
                            iT = iT + 1
                        End If
                End Select
            Next IB

            K = 1

            ' The spread assumes at least one boundary temperature was found, so both limits are
            ' real values.
            If iT > 0 Then
                'Calculate the change in temperature based on the difference between maximum and minimum temperature.
                DeltaT = (TempMaxUser - TempMinUser) / MaxJctIndex

                'Initialize the temperature for the rest of the junctions
                For IB = 1 To MaxJctIndex
                    If IsKnownTemperature(IB) Then
                        'nothing to do
                    Else
                        If Not UnitsExist(JctObj(IB).InitialTemperatureUnits) Then
                            ' Temperatures rise linearly with index. Example: a minimum of 60, a
                            ' maximum of 100 and 10 junctions give DeltaT 4, so IB 3 gets 72 and
                            ' IB 10 reaches the maximum.
                            TP = TempMinUser + IB * DeltaT
                            If Math.Abs(TP) < 0.01 Then TP = IB * 0.1
                            JctObj(IB).OutputTemperatureStag = TP
                        Else
                            JctObj(IB).OutputTemperatureStag = ConvertTemperature(JctObj(IB).InitialTemperature, JctObj(IB).InitialTemperatureUnits, "")
                        End If
                        ' Both user-given and spread temperatures pass through TemperatureLimit
                        ' before they are stored.
                        JctObj(IB).OutputTemperatureStag = TemperatureLimit(JctObj(IB).OutputTemperatureStag)
                    End If
                Next IB
            End If

        End If

        'Assign initial guess to SolverLegObj flow rates and temperatures
        For L = 1 To NumSolverLegObjs
            With SolverLegObj(L)
                ' Set legs take their known flow, summed legs keep their current FlowLeg, and
                ' closed and topping legs start at zero. All four skip the pipe scan via alldone.
                If .LegType = SolverLegObject.legtypeEnum.legtypeSet Then
                    .FlowLeg = FindKnownFlowInLeg(L)
                    GoTo alldone
                ElseIf .LegType = SolverLegObject.legtypeEnum.legtypeSummed Then
                    GoTo alldone
                ElseIf .LegType = SolverLegObject.legtypeEnum.legtypeClosed Then
                    .FlowLeg = 0.0
                    GoTo alldone
                ElseIf .LegType = SolverLegObject.legtypeEnum.legtypeTopping Then
                    .FlowLeg = 0.0
                    GoTo alldone
                End If

                Flow = 0.0

                ' Flow becomes the largest initial mass flow among the leg's pipes. Volumetric and
                ' velocity inputs are turned into mass flow with the pipe density, and velocity
                ' also uses the solver-reduced area.
                For RZZ = 1 To .NumPipes
                    PressurePipeIndex = .PipeIndex(RZZ)
                    With PipeObj(PressurePipeIndex)
                        If UnitsExist(.InitialFlowUnits) Then
                            If .InitialFlowType = 0 Then
                                'initial flow as a volumetric flowrate
                                Qv = .rho * Convert_To_CFS(.InitialFlowUnits) * .InitialFlow
                                If Math.Abs(Qv) > Flow Then Flow = Qv
                            ElseIf .InitialFlowType = 1 Then
                                'initial mass flowrate
                                Qv = Convert_To_lbm_s(.InitialFlowUnits, -1) * .InitialFlow
                                If Math.Abs(Qv) > Flow Then Flow = Qv
                            ElseIf .InitialFlowType = 2 Then
                                'initial velocity
                                Qv = .rho * Convert_to_FPS(.InitialFlowUnits) * .InitialFlow * .Area(diaChangeEnum.diaSolverReduced)
                                If Qv > Flow Then Flow = Qv
                            End If
                        ElseIf SlurryMode() = slurrymodeEnum.slurrymodeSettling Then
                            ' With no user flow in settling slurry mode, a positive SSLVsmEstimate
                            ' is scaled by VsmMultiplier, density and area into a mass flow
                            ' candidate.
                            Qv = SSLVsmEstimate(PressurePipeIndex)
                            If Qv > 0.0 Then
                                Qv = Qv * SolutionData.VsmMultiplier * .rho * .Area(diaChangeEnum.diaSolverReduced)
                                If Qv > Flow Then Flow = Qv
                            End If
                        End If
                    End With
                Next RZZ
                If Flow <> 0.0 Then
                    .FlowLeg = Flow
                Else
                    'Constant flow in the pipes connected to the leg
                    PressurePipeIndex = .PipeIndex(1)
                    ' The default is a velocity of 5 through the first pipe. Example: rho 62.4 and
                    ' area 0.1 give 31.2, doubled to 62.4 in settling slurry mode.
                    .FlowLeg = 5 * PipeObj(PressurePipeIndex).rho * PipeObj(PressurePipeIndex).Area(diaChangeEnum.diaSolverReduced)
                    'slurry flow - increase the initial guess as the slurry flowrates are
                    'usually much higher than single phase flowrates
                    If SlurryMode() = slurrymodeEnum.slurrymodeSettling Then
                        .FlowLeg *= 2.0
                    End If
                End If

            End With

' The label sits inside the loop, so the GoTo jumps above move on to the next leg.
alldone:
        Next L

        ' Dependent flows are updated only when control valves (type 9) or controlled pumps exist,
        ' after all leg flows have been seeded.
        If NumberOfComponentTypes(9) > 0 Or ControlledPumpsExist() Then
            UpdateDependentFlows()
        End If

        UpdateStaticPressureJcts(True)

        ' Runs before the pump loop below, which adds each pump's head onto the leg's existing
        ' PumpDPArray and JetPumpDPArray values.
        ZeroPumpDPInLegs(-1)

        If (NumberOfComponentTypes(17) + NumberOfComponentTypes(18)) > 0 Then
            For IB = 1 To MaxJctIndex
                If JctObj(IB).JctType = 17 Then
                    ' Only pumps with a control state of 3 or lower that are not flow pumps get
                    ' head from the seeded leg flow.
                    If PumpCtrlState(IB) <= 3 And Not JctIsFlowPump(IB) Then
                        If JctObj(IB).JPump.PumpCategory = 4 Then
                            'pump as turbine
                            L = JctObj(IB).JctInWhichLeg
                            ' A pump not inside a solver leg (index 0) has no array to update.
                            If L > 0 Then
                                'pump is in a leg,
                                'positive head loss means DP increase since using generated pressure head convention
                                SolverLegObj(L).PumpDPArray = PumpAsTurbineDP(IB, SolverLegObj(L).FlowLeg, -1, False) + SolverLegObj(L).PumpDPArray
                            End If
                        Else
                            'normal pump

                            'check for unreasonable flow rates in pump.
                            Flow = MaxPumpMDot(IB)
                            L = JctObj(IB).JctInWhichLeg
                            If L > 0 Then
                                'pump is in a leg,
                                'Limit the flowrate delivered by the pump in the leg to
                                'prevent instability in the model.
                                With SolverLegObj(L)
                                    ' A seeded flow above the pump's maximum is halved down from
                                    ' that maximum. Example: FlowLeg 30 with MaxPumpMDot 20
                                    ' becomes 10. This applies only when the maximum is positive
                                    ' and the leg type's numeric value is below 4.
                                    If .FlowLeg > Flow And Flow > 0.0 And CInt(.LegType) < 4 Then
                                        .FlowLeg = Flow / 2
                                    End If
                                    'PumpDPArray is the head delivered in the pump as a function of flow
                                    .PumpDPArray = PumpDP(IB, .FlowLeg, False, False, -1, False, False) + .PumpDPArray
                                End With
                            End If
                        End If
                    End If
                ElseIf JctObj(IB).JctType = 18 Then
                    'find the jet pump leg and update the negative pump head gen
                    PressurePipeIndex = JctObj(IB).PipeIndex(2)
                    ' The jet pump's leg is found through its second pipe, and that leg's jet pump
                    ' head accumulates.
                    L = PipeObj(PressurePipeIndex).PipeInWhichLeg
                    SolverLegObj(L).JetPumpDPArray += JetPumpDP(IB)
                End If
            Next IB
        End If

        'initialize all of the output temperatures to prevent math errors in UpdateTemperature
        If IsHeatTransferModeled() Then
            ' Both ends of every pipe start at its upstream junction's temperature, so later
            ' temperature updates never read an unset value.
            For PressurePipeIndex = 1 To MaxPipeIndex
                IB = PipeObj(PressurePipeIndex).UpstreamJctIndex
                PipeObj(PressurePipeIndex).OutputTemperatureStag(1) = TemperatureLimit(JctObj(IB).OutputTemperatureStag)
                PipeObj(PressurePipeIndex).OutputTemperatureStag(2) = TemperatureLimit(JctObj(IB).OutputTemperatureStag)
            Next

            ' The steps run in order: leg flows go to pipes, properties are recomputed at the new
            ' temperatures, then energy and loss constants follow.
            TransferLegFlowToPipe(0)
            Call ChangeProperties()

            'calculate the kinetic energy correction factor
            CalcPipeJctEnergy(True, False)

            'Check for a solver error
            If FatalSolverErrorExists() Then
                ' A fatal solver error ends initialization here, so spray junctions are not
                ' updated.
                SendFinalMessages()
                Exit Sub
            End If

            ReCalcJctLossConstants()

            'calculate the hydrostatic pressures in each leg for output
            CalcLegHydroPress()
        End If

        ' Spray junctions are updated whether or not heat transfer is modeled.
        UpdateSprayJcts()

        Exit Sub
ErrorHandler:
        SolverError = SolverErrorEnum.GENERAL_ERROR
        ' Runtime error 9 is a subscript out of range in Visual Basic. On the first trap it is
        ' stored in SolverError without a message; any other error, or a repeat, shows a message
        ' box.
        If (Err.Number = 9) And (numErrorTraps <= 1) Then
            SolverError = CType(Err.Number, SolverErrorEnum)
        Else
            Dim S As String
            S = "The following error occurred during initialization:" & vbCrLf & vbCrLf
            S &= "".PadLeft(6) & ErrorToString(Err.Number)
            ShowMessage(S, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

    End Sub


    ''' <summary>
    ''' Returns the plain mean of HToP over every pipe at the junction, passing GPipe and both flags
    ''' to each call. Example: pipe factors 0.43 and 0.45 average to 0.44.
    ''' </summary>
    Friend Function HToPJctAvg(ByRef JctIndex As Integer,
                            ByVal GPipe As Single,
                            Optional ByRef OKZero As Boolean = True,
                            Optional ByRef UsePartialPipe As Boolean = False) As Single
        'average of all of the pipe pressures at a junction
        Dim Havg As Single
        Dim Hsum As Single
        Dim JJ As Integer
        Dim KK As Integer
        With JctObj(JctIndex)
            Hsum = 0.0
            Havg = 0.0
            For JJ = 1 To .NumberOfPipes
                KK = .PipeIndex(JJ)
                Hsum = Hsum + HToP(KK, GPipe, OKZero, UsePartialPipe)
            Next JJ
            Havg = Hsum / .NumberOfPipes
        End With

        HToPJctAvg = Havg

    End Function

    ''' <summary>
    ''' True only for a type-17 junction whose pump is flagged as discharge-pressure controlled and
    ''' whose PumpCtrlState is 5 or higher. The initial pressure pass uses this to seed its outlet
    ''' pressure.
    ''' </summary>
    Friend Function JctIsControlDischargePressurePump(ByRef JctIndex As Integer) As Boolean
        JctIsControlDischargePressurePump = False
        If JctObj(JctIndex).JctType = 17 Then
            If JctObj(JctIndex).JPump.IsControlDischargePressurePump Then
                'don't set outlet pressure if pump is off
                If Not PumpCtrlState(JctIndex) < 5 Then
                    JctIsControlDischargePressurePump = True
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Same test as the discharge version, but for the suction-pressure-controlled flag, so a pump
    ''' in a state below 5 is never treated as suction controlled.
    ''' </summary>
    Friend Function JctIsControlSuctionPressurePump(ByRef JctIndex As Integer) As Boolean
        JctIsControlSuctionPressurePump = False
        If JctObj(JctIndex).JctType = 17 Then
            If JctObj(JctIndex).JPump.IsControlSuctionPressurePump Then
                'don't set outlet pressure if pump is off
                If Not PumpCtrlState(JctIndex) < 5 Then
                    JctIsControlSuctionPressurePump = True
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' When ErrorTrap is set, an error while reading the pump jumps to the end and leaves the
    ''' result False.
    ''' </summary>
    Private Function IsSubmergedPump(ByRef JctIndex As Integer) As Boolean
        'function determines if junction is a submerged pump

        If ErrorTrap Then On Error GoTo Exit_Function

        IsSubmergedPump = False
        With JctObj(JctIndex)
            If .JctType = 17 Then
                ' True for a pump whose SubmergedPump setting differs from the enumeration's
                ' no-pump member; every other junction type returns False.
                IsSubmergedPump = (.JPump.SubmergedPump <> Aspen_HYSYS.noAspen_HYSYSPump)
            End If
        End With
Exit_Function:

    End Function

End Module
