' Computes junction elevation pressure terms and marches heat transfer along a pipe to find its
' exit temperature, and also holds shared solver helpers for clearing model status, pump speed,
' temperature unit indexes and temperature clamping. CalcPipeExitTemperature walks a pipe's wall
' sections in the flow direction and iterates each section's outlet temperature until it
' converges. It writes the resulting profiles back into PipeWallHT, which later calls read as
' their starting guesses. It gets coefficients from CalcWallTemperatureProfile and specific heat
' from CP_Fathom, and reports non-convergence through the shared SolverError. Option Compare Text
' makes string comparisons, including the unit names matched below, case-insensitive.
Option Compare Text

Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports C1.Win.C1FlexGrid
Imports DevExpress.XtraBars
Imports DevExpress.XtraCharts

Partial Module SolveMod

#Region "Pressure Drop and Energy Difference Equations"

#Region "Energy Change Due to Elevation"
    ''' <summary>
    ''' Returns zero unless the junction uses a second elevation. Otherwise it returns (second
    ''' elevation minus first) times the value HToP gives for the chosen pipe. For example,
    ''' elevations 10 and 14 give 4 times that factor, and the result is negative when the second
    ''' elevation is lower.
    ''' </summary>
    Friend Function DP_JctHydro(ByRef JctIndex As Integer) As Single

        Dim DownPipeNum As Integer

        With JctObj(JctIndex)

            If Not .SecondElevationUsed Then

                DP_JctHydro = 0

            Else
                'Routine to return the pressure drop from the inlet HGL to the outlet or vice versa
                'if the outlet is higher.

                If .NumberOfPipes = 1 Then
                    ' A single-pipe junction contributes an elevation term only when it is a
                    ' submerged pump or an exit. Any other single-pipe junction returns zero.
                    If IsSubmergedPump(JctIndex) Or Is_Exit_Type(JctIndex) Then
                        'for submerged pumps or exit to ground
                        DownPipeNum = .PipeIndex(1)
                        DP_JctHydro = (.JctElevation(2) - .JctElevation(1)) * HToP(DownPipeNum, G, True, False)
                    Else
                        DP_JctHydro = 0 ' Exit pressure is atmospheric...do not consider exit element
                    End If
                Else
                    'For normal junctions
                    DownPipeNum = .PipeIndex(2)

                    ' Two-pipe junctions take fluid properties from the pipe in slot 2.
                    DP_JctHydro = (.JctElevation(2) - .JctElevation(1)) * HToP(DownPipeNum, G, True, False)
                End If

            End If

        End With

    End Function

    ''' <summary>
    ''' Returns the slot (1 or 2) in the junction's pipe list that holds PipeIndex, or 0 if neither
    ''' slot does. Slot 1 is checked first, so a pipe listed in both slots reports 1.
    ''' </summary>
    Private Function FindJctEndPoint(ByRef JctIndex As Integer, ByRef PipeIndex As Integer) As Integer

        With JctObj(JctIndex)

            If .PipeIndex(1) = PipeIndex Then
                FindJctEndPoint = 1
            ElseIf .PipeIndex(2) = PipeIndex Then
                FindJctEndPoint = 2
            Else
                FindJctEndPoint = 0
            End If

        End With

    End Function

#End Region

#End Region

#Region "Heat Transfer Routines"

    ''' <summary>
    ''' Splits the pipe into NumSections equal sections and marches from the inlet end toward the
    ''' outlet end in the flow direction, solving each section's outlet temperature in turn.
    ''' Convection-type models repeat an exponential balance because cp and the coefficients depend
    ''' on the section's average temperature. Heat flux and fixed heat rate models add a set amount
    ''' of energy per section. HeatRateSolver accumulates flow times cp times temperature rise.
    ''' </summary>
    Private Function CalcPipeExitTemperature(ByRef PipeIndex As Integer) As Double

        ' Used as a relative error when the enthalpy-type setting is nonzero and the temperature
        ' is positive, and as an absolute error otherwise.
        Const ConvTolerance As Single = 0.0001
        Const IterationLimit As Integer = 1000

        Dim Tn As Double, Tn_1 As Double
        Dim TprofileAvg As Double
        Dim TwallOutPrev As Double
        Dim CurrentArea As Single, dX As Single
        Dim iterror As Single, itercnt As Integer
        Dim DTaverage As Double
        Dim AbsFlow As Double


        Dim cp As Single
        ' Holds one profile: index 0 is the fluid temperature, 6 is ambient, and 1 to 5 are copied
        ' to and from PipeWallHT rows 1 to 5.
        Dim WallTemp(6) As Double
        Dim hcAvg As Single
        Dim htotal As Double
        Dim ValuecAvg As Single
        Dim ambient_temperature As Double
        Dim hvalue As Single, MinutesValue As Double

        Dim NodeNum As Integer


        Dim OutProfileNode As Integer
        Dim InProfileNode As Integer
        'Steps through the wall sections in the direction of flow
        Dim ElevationStep As Integer
        'Last wall section in the direction of flow
        Dim TotalWallNodes As Integer
        'First wall section in the direction of flow
        Dim N0 As Integer
        'Wall node counter
        Dim WallNodeNum As Integer


        With PipeObj(PipeIndex)

            ' For example, a 100 ft pipe with 10 sections gives dX = 10 ft.
            dX = .LengthTotalFeet / .PipeWallHT.NumSections
            CurrentArea = .WettedPerimeter(diaChangeEnum.diaSolverReduced)

            .HeatRateSolver = 0

            ' Zero flow is treated as downstream. Upstream flow reverses the march: with 10
            ' sections it starts at node 10 and steps down to node 0.
            If .OutputFlowPipe >= 0 Then
                'Downstream 
                OutProfileNode = 1
                InProfileNode = 2
                N0 = 0
                TotalWallNodes = .PipeWallHT.NumSections
                ElevationStep = 1

            Else
                'Upstream
                OutProfileNode = 2
                InProfileNode = 1
                N0 = .PipeWallHT.NumSections
                TotalWallNodes = 0
                ElevationStep = -1
            End If

            ' Only the magnitude is used, since the direction has already been fixed by N0 and
            ' ElevationStep.
            AbsFlow = System.Math.Abs(.OutputFlowPipe)

            Select Case .HeatTransferModel
                Case HT.Convection, HT.Convection_HeatFlux, HT.Convection_HeatTrace, HT.BuriedPipe
                    .OverallHeatTransferCoefficientSolver = 0

                    Tn = .OutputTemperatureStag(OutProfileNode)
                    ambient_temperature = .AmbientTemperatureDegR

                    For WallNodeNum = 1 To 5
                        WallTemp(WallNodeNum) = .PipeWallHT(WallNodeNum, N0)
                    Next
                    WallTemp(0) = Tn
                    WallTemp(6) = ambient_temperature
                    ' Offset between the stored fluid temperature at the start node and the
                    ' current inlet temperature. Subtracting it shifts the stored profile to make
                    ' first guesses. For example, stored 520 against inlet 510 gives 10, so a
                    ' stored node at 530 starts at 520.
                    TwallOutPrev = .PipeWallHT(0, N0) - .OutputTemperatureStag(OutProfileNode)

                    .PipeWallHT(0, N0) = TemperatureLimit(Tn)
                    .PipeWallHT(6, N0) = ambient_temperature

                    'Gives an initial estimate of the wall temperatures
                    CalcWallTemperatureProfile(PipeIndex, AbsFlow, Tn, htotal, ambient_temperature, WallTemp, hvalue, MinutesValue, ValuecAvg, hcAvg, True)

                    ' Seeds the start section's wall nodes from the initial estimate so the first
                    ' section can copy them.
                    For WallNodeNum = 1 To 5
                        .PipeWallHT(WallNodeNum, N0) = WallTemp(WallNodeNum)
                    Next
                    .Output_hcExtAvg = 0

                    ' The start node N0 is the inlet itself, so each pass solves the section that
                    ' ends at NodeNum.
                    For NodeNum = N0 + ElevationStep To TotalWallNodes Step ElevationStep

                        Tn_1 = .PipeWallHT(0, NodeNum) - TwallOutPrev

                        Select Case .HeatTransferModel
                            Case HT.Convection, HT.BuriedPipe
                                ' Convection and buried models use a log mean with ambient; heat
                                ' flux and heat trace use the arithmetic mean.
                                TprofileAvg = GetLogMeanTemperature(Tn, Tn_1, ambient_temperature)

                            Case HT.Convection_HeatFlux, HT.Convection_HeatTrace
                                TprofileAvg = (Tn + Tn_1) / 2
                        End Select

                        itercnt = 0
                        iterror = 1

                        WallTemp(0) = TprofileAvg
                        WallTemp(6) = ambient_temperature

                        For WallNodeNum = 1 To 5
                            ' Starts from the wall profile stored for the previous section in the
                            ' march.
                            WallTemp(WallNodeNum) = .PipeWallHT(WallNodeNum, NodeNum - ElevationStep)
                        Next

                        ' Runs up to IterationLimit + 1 passes, because itercnt is tested before
                        ' it is incremented.
                        While iterror >= ConvTolerance And itercnt <= IterationLimit
                            itercnt = itercnt + 1


                            ' Keeps the previous guess so the convergence test can compare against
                            ' it.
                            DTaverage = Tn_1

                            Select Case .HeatTransferModel
                                Case HT.Convection, HT.BuriedPipe
                                    TprofileAvg = GetLogMeanTemperature(Tn, Tn_1, ambient_temperature)

                                Case HT.Convection_HeatFlux, HT.Convection_HeatTrace
                                    TprofileAvg = (Tn + Tn_1) / 2
                            End Select

                            'Calculates the heat transfer coefficients
                            CalcWallTemperatureProfile(PipeIndex, AbsFlow, TprofileAvg, htotal, ambient_temperature, WallTemp, hvalue, MinutesValue, ValuecAvg, hcAvg, True)
                            ' Jumps past the result assignment, so the function returns its
                            ' default of 0.
                            If SolverError <> 0 Then GoTo errorout
                            ' Specific heat is evaluated at the section's average temperature and
                            ' its own average pressure.
                            cp = CP_Fathom(CSng(TprofileAvg), .OutputPipePressureAverage(NodeNum), PipeObj(PipeIndex).FluidIndex)

                            If AbsFlow <> 0.0 Then
                                ' Exponential approach toward ambient plus MinutesValue. For
                                ' example, ambient 500, MinutesValue 0, inlet 600 and an exponent
                                ' of 0.1 give 500 + 100 × 0.9048 = 590.48. The same 3600 divisor
                                ' is applied when hvalue is averaged below.
                                Tn_1 = MinutesValue + ambient_temperature - (ambient_temperature - Tn + MinutesValue) * System.Math.Exp(-hvalue * CurrentArea * dX / (3600 * AbsFlow * cp))
                            Else
                                ' With no flow the outlet equals the inlet, which also avoids
                                ' dividing by zero.
                                Tn_1 = Tn
                            End If

                            Tn_1 = TemperatureLimit(Tn_1)
                            'No denominator for enthalpy mode
                            If ComponentData.SolutionData.TemperatureEnthalpyType <> 0 Then
                                ' For example, 600 against a previous guess of 599.9 gives
                                ' 0.000167, which is still at or above tolerance, so iteration
                                ' continues.
                                If Tn_1 > 0 Then
                                    iterror = CSng(System.Math.Abs((Tn_1 - DTaverage) / Tn_1))
                                Else
                                    iterror = CSng(System.Math.Abs(Tn_1 - DTaverage))
                                End If
                            Else
                                ' In this mode the error is the absolute temperature change.
                                iterror = CSng(System.Math.Abs(Tn_1 - DTaverage))
                            End If

                        End While 'Iteration loop

                        ' The error is flagged, but the section's last value is kept and the march
                        ' continues.
                        If itercnt > IterationLimit Then SolverError = SolverErrorEnum.PIPE_fluidVariablePropertiesHeatTransfer_ERROR

                        ' Positive when the fluid gains heat across the section.
                        .HeatRateSolver = .HeatRateSolver + AbsFlow * cp * (Tn_1 - Tn)

                        'Estimates the temperature profile for the wall to be used in the next iteration
                        Tn = TemperatureLimit(Tn_1)
                        'Temporary Coefficient of Heat Transfer (Btu/sec/ft^2/R)
                        .OverallHeatTransferCoefficientSolver = hvalue + .OverallHeatTransferCoefficientSolver


                        ' Recomputes the profile at the converged outlet temperature with the
                        ' final flag False. That profile is what gets stored for this node.
                        CalcWallTemperatureProfile(PipeIndex, AbsFlow, Tn, htotal, ambient_temperature, WallTemp, hvalue, MinutesValue, ValuecAvg, hcAvg, False)

                        .Output_hcExtAvg = .Output_hcExtAvg + hcAvg

                        'Stores the wall temperature
                        For WallNodeNum = 0 To 6
                            .PipeWallHT(WallNodeNum, NodeNum) = WallTemp(WallNodeNum)
                        Next

                    Next

                    ' Averages the external coefficient over all sections.
                    .Output_hcExtAvg = .Output_hcExtAvg / .PipeWallHT.NumSections

                    .OverallHeatTransferCoefficientSolver = .OverallHeatTransferCoefficientSolver / .PipeWallHT.NumSections / 3600

                Case HT.HeatFlux, HT.FixedHeatRate

                    Select Case .HeatTransferModel
                        Case HT.HeatFlux
                            ' The total rate is set directly: flux × length × wetted perimeter ×
                            ' design factor, or the fixed rate × design factor.
                            .HeatRateSolver = .PipeHeatFlux * .LengthTotalFeet * CurrentArea * .DesignFactorHeatTransfer
                        Case HT.FixedHeatRate
                            .HeatRateSolver = .PipeHeatRate * .DesignFactorHeatTransfer
                    End Select
                    Tn = .OutputTemperatureStag(OutProfileNode)
                    ' Same profile-shift offset as in the convection branch.
                    TwallOutPrev = .PipeWallHT(0, N0) - .OutputTemperatureStag(OutProfileNode)
                    .PipeWallHT(0, N0) = TemperatureLimit(Tn)
                    For NodeNum = (N0 + ElevationStep) To TotalWallNodes Step ElevationStep

                        Tn_1 = .PipeWallHT(0, NodeNum) - TwallOutPrev

                        iterror = 1

                        itercnt = 0

                        While iterror >= ConvTolerance And itercnt <= IterationLimit

                            itercnt = itercnt + 1
                            DTaverage = Tn_1
                            TprofileAvg = Avg_D(Tn, Tn_1)
                            TprofileAvg = TemperatureLimit(TprofileAvg)

                            ' Uses OutputPipePressureAverage(-1) for every section, not the
                            ' per-section pressure.
                            cp = CP_Fathom(CSng(TprofileAvg), .OutputPipePressureAverage(-1), PipeObj(PipeIndex).FluidIndex)

                            'fluid heat transfer equation is completely different from insulated equation
                            If AbsFlow <> 0.0 Then
                                Select Case .HeatTransferModel
                                    Case HT.HeatFlux
                                        ' Each section receives its share of the energy divided by
                                        ' flow and cp. For example, a fixed rate of 100, factor 1,
                                        ' 10 sections, flow 2 and cp 0.5 give 100 × 0.1 / 2 / 0.5
                                        ' = 10 degrees per section.
                                        Tn_1 = Tn + (.PipeHeatFlux * .DesignFactorHeatTransfer * (dX * CurrentArea / AbsFlow)) / cp
                                    Case HT.FixedHeatRate
                                        Tn_1 = Tn + (.PipeHeatRate * .DesignFactorHeatTransfer * (dX / .LengthTotalFeet / AbsFlow)) / cp
                                End Select
                            Else
                                Tn_1 = Tn
                            End If

                            Tn_1 = TemperatureLimit(Tn_1)
                            'No denominator for enthalpy mode
                            If ComponentData.SolutionData.TemperatureEnthalpyType <> 0 Then
                                If Tn_1 > 0 Then
                                    iterror = CSng(System.Math.Abs((Tn_1 - DTaverage) / Tn_1))
                                Else
                                    iterror = CSng(System.Math.Abs(Tn_1 - DTaverage))
                                End If
                            Else
                                iterror = CSng(System.Math.Abs(Tn_1 - DTaverage))
                            End If

                        End While 'Iteration Loop

                        If itercnt > IterationLimit Then SolverError = SolverErrorEnum.PIPE_fluidVariablePropertiesHeatTransfer_ERROR

                        Tn = TemperatureLimit(Tn_1)

                        ' Only the fluid node (row 0) is stored in these models.
                        .PipeWallHT(0, NodeNum) = Tn

                    Next 'Loop for whole pipe

            End Select

        End With

        ' The result is the last section's outlet, meaning the far end in the flow direction.
        CalcPipeExitTemperature = Tn_1
errorout:

    End Function
#End Region

    ''' <summary>
    ''' Calls the three diameter-dependent setup routines in sequence.
    ''' </summary>
    Private Sub SetupSolverOnlyArrays_DiameterDependent()

        ConductivityObj.SetupObj()
        UpdateSolverLossFactors()
        SetSolidInformationInPipes()

    End Sub

    ''' <summary>
    ''' With JctIndex &gt; 0 only that junction is checked; otherwise junctions 1 to MaxJctIndex are
    ''' scanned. Returns True at the first type 17 junction whose pump flags a viscosity correction.
    ''' In settling slurry mode any derate method of 1 or more also counts; in other modes only
    ''' method 3 does.
    ''' </summary>
    Friend Function ViscousPumpCorrectionsExist(Optional ByRef JctIndex As Integer = 0) As Boolean

        Dim NodeCount As Integer
        Dim N0 As Integer, N1 As Integer

        ViscousPumpCorrectionsExist = False

        If JctIndex > 0 Then
            N0 = JctIndex
            N1 = JctIndex
        Else
            N0 = 1
            N1 = MaxJctIndex
        End If

        For NodeCount = N0 To N1
            With JctObj(NodeCount)
                If .JctType = 17 Then
                    If .JPump.ViscosityCorrection = -1 Then
                        ViscousPumpCorrectionsExist = True
                        Exit For
                    ElseIf SlurryMode = slurrymodeEnum.slurrymodeSettling Then
                        If .JPump.SlurryDerateMethod >= 1 Then
                            ViscousPumpCorrectionsExist = True
                            Exit For
                        End If
                    ElseIf .JPump.SlurryDerateMethod = 3 Then
                        ViscousPumpCorrectionsExist = True
                        Exit For
                    End If
                End If
            End With
        Next NodeCount

    End Function

#Region " Shared Functions "

    ''' <summary>
    ''' Sets ModelStatus to 0 on every junction and pipe and resets per-type states. Relief valves
    ''' are set to 1, while control valves, check valves, pumps and sprays are set to 0. Closed-by
    ''' tags are cleared only when requested, and never for type 11 junctions.
    ''' </summary>
    Friend Sub ClearModelStatus(Optional ByRef ResetClosedByTags As Boolean = False)

        Dim i As Integer
        Dim j As Integer
        Dim MaxIndex As Integer

        MaxIndex = MaxJctIndex

        For i = 1 To MaxIndex
            With JctObj(i)
                .ModelStatus = 0

                If .JctType = 9 Then
                    .JControlValve.ValveState = 0
                ElseIf .JctType = 10 Then
                    .JCheckValve.ValveState = 0
                ElseIf .JctType = 21 Then
                    .JReliefValve.ValveState = 1
                ElseIf .JctType = 17 Then
                    .JPump.PumpState = 0
                ElseIf .JctType = 16 Then
                    .JSpray.FlowState = 0
                End If

                If Not .JctType = 11 And ResetClosedByTags Then .JctClosedBy = ""
            End With
        Next i

        MaxIndex = MaxPipeIndex

        For j = 1 To MaxIndex
            With PipeObj(j)
                .ModelStatus = 0
                If ResetClosedByTags Then .PipeClosedBy = ""
            End With
        Next


        ' Writes a debug line only when the debug flag selects this level.
        If GeneralDebugFlag = gendebugEnum.gendebugInterCancel Then WriteDebugLineToFile("Leaving ClearModelStatus Error = " & Err.Description, 0, "", 1, 0, False)

    End Sub

    ''' <summary>
    ''' Checks the cases in order: a special condition gives 0, no head data gives 1, a fixed-flow
    ''' pump without runout units gives 1, a controlling pump gets a computed speed, and otherwise
    ''' the stored solver speed is used. The controlling case also writes its speed to SpeedSolver
    ''' and LastSpeed.
    ''' </summary>
    Friend Function GetPumpSpeed(ByVal JctIndex As Integer, Optional ByVal IgnoreSpecialCondition As Boolean = False) As Single

        Dim TrialSpeed As Single
        Dim PumpRef As Pump
        Dim tmpPumpAddr As Integer


        ' Cleared so that the final check sees only error numbers set after entry.
        Err.Clear()

        PumpRef = JctObj(JctIndex).JPump

        If JctObj(JctIndex).SpecialConditionSolver >= 1 And Not IgnoreSpecialCondition Then
            'Turn Off Pumps During Power Outage

            GetPumpSpeed = 0

        ElseIf PumpRef.CurrentConfig = 0 Then
            'No head data

            GetPumpSpeed = 1

        ElseIf PumpRef.IsFixedFlowPump And Not UnitsExist(PumpRef.PumpConfig(PumpRef.CurrentConfig).RunoutFlowUnits) Then
            'Fixed Flow Pump After Trailing Edge

            GetPumpSpeed = 1

        ElseIf PumpRef.IsPumpControlling Then

            tmpPumpAddr = 0
            TrialSpeed = Solver3.CalcCtrlPumpSpeed(JctIndex, tmpPumpAddr)
            PumpRef.SpeedSolver = TrialSpeed
            PumpRef.LastSpeed = TrialSpeed
            GetPumpSpeed = TrialSpeed
        Else

            GetPumpSpeed = PumpRef.SpeedSolver

        End If

        ' A negative speed or an error number above zero falls back to 1.
        If (GetPumpSpeed < 0 Or Err.Number > 0) Then
            'If the pump was not turned on before control valves calculation or other problem, set speed to default of 1
            GetPumpSpeed = 1
        End If

    End Function

#End Region

    ''' <summary>
    ''' Because comparison is case-insensitive, "DEG. C" also maps to 1. An empty or unknown string
    ''' gives 4, the same as "deg. R". If CP_TEMPERATURE_UNITS equals an earlier string, the earlier
    ''' case wins.
    ''' </summary>
    Friend Function GetTemperatureUnitsIndex(Optional ByRef TempUnits As String = "") As Integer

        'Purpose determines which index of the Temperature Units the user selected

        'Calls none

        Select Case TempUnits
            Case "deg. C"
                GetTemperatureUnitsIndex = 1
            Case "deg. F"
                GetTemperatureUnitsIndex = 2
            Case CP_TEMPERATURE_UNITS
                GetTemperatureUnitsIndex = 3
            Case "deg. R"
                GetTemperatureUnitsIndex = 4
            Case Else
                GetTemperatureUnitsIndex = 4
        End Select


    End Function

    ''' <summary>
    ''' Clamps the value to the range from MinTemperatureLimit to MaxTemperatureLimit unless limits
    ''' are ignored. For example, with a maximum of 1000, an input of 1200 returns 1000. The
    ''' comparisons are late-bound on Object.
    ''' </summary>
    Friend Function TemperatureLimitVariant(ByRef InTemp As Object) As Object

        TemperatureLimitVariant = InTemp
        If IgnoreTPLimits Then
            'user is in variablity study environment, return exact number
        Else
            If InTemp > MaxTemperatureLimit Then TemperatureLimitVariant = MaxTemperatureLimit
            If InTemp < MinTemperatureLimit Then TemperatureLimitVariant = MinTemperatureLimit
        End If


    End Function


End Module
