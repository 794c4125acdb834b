' Helpers for the network solver that turn junction and pipe results into balances, residuals,
' friction factors and output values. NetFlowIntoJunction and FlowEnergyIntoJct add up mass,
' volume and enthalpy flow at one junction using the sign each pipe carries in PipeIndexSigned.
' FVector builds the residual vector over the NEQNS junction equations from leg flows and from
' spray, relief and fixed junction flows. fMiller and fMITCrude turn two crude-oil pressure-drop
' correlations into a dimensionless friction factor. GetCtrlVlvKValue, GetJctDeltaValue and
' GetJctGradeLine derive valve and output values from the stored junction and pipe results.
Option Strict Off
Option Explicit On

Imports DevExpress.XtraEditors.Controls
Imports DevExpress.Utils.Menu
Imports System.Math
Imports Fathom.LegObject
Imports ExpressionEvaluator

Partial Module SolveMod

    ''' <summary>
    ''' Returns the tag up to the first "J" found from index 1 on, or failing that the first "P",
    ''' with "+" appended; a letter at index 0 is never matched. "J" is searched first, so "AP2J3"
    ''' gives "AP2+" even though the "P" comes earlier. A tag with neither letter after index 0
    ''' comes back unchanged, and an empty or null tag gives "".
    ''' </summary>
    Private Function FirstClsBy(ByRef ClosedByTag As String) As String
        If String.IsNullOrEmpty(ClosedByTag) Then
            Return ""
        Else
            Dim Pos As Integer = ClosedByTag.IndexOf("J", 1)
            If Pos = -1 Then Pos = ClosedByTag.IndexOf("P", 1)
            If Pos = -1 Then
                Return ClosedByTag
            Else
                Return ClosedByTag.Substring(0, Pos) & "+"
            End If
        End If
    End Function

    ''' <summary>
    ''' Sums flow times enthalpy over the junction's pipes. A positive signed pipe subtracts its
    ''' flow, using stagnation temperature at end 2. A negative one adds its flow, using end 1.
    ''' Pipes whose signed index is zero are skipped. Cp and enthalpy are both taken at the pipe's
    ''' average pressure.
    ''' </summary>
    Private Function FlowEnergyIntoJct(ByRef JctIndex As Integer) As Single
        Dim PipeNum As Integer
        Dim EnergyFlow As Single = 0
        Dim i As Integer
        Dim Cp, Temperature As Single

        For i = 1 To JctObj(JctIndex).NumberOfPipes
            PipeNum = JctObj(JctIndex).PipeIndex(i)
            If JctObj(JctIndex).PipeIndexSigned(i) > 0 Then
                Temperature = PipeObj(PipeNum).OutputTemperatureStag(2)
                Cp = Solver3.CP_Fathom(Temperature, PipeObj(PipeNum).OutputPipePressureAverage(-1), JctObj(JctIndex).FluidIndex)
                EnergyFlow = EnergyFlow - PipeObj(PipeNum).OutputFlowPipe * Enthalpy(Cp, Temperature, PipeObj(PipeNum).OutputPipePressureAverage(-1), JctObj(JctIndex).FluidIndex)
            ElseIf JctObj(JctIndex).PipeIndexSigned(i) < 0 Then
                Temperature = PipeObj(PipeNum).OutputTemperatureStag(1)
                Cp = Solver3.CP_Fathom(Temperature, PipeObj(PipeNum).OutputPipePressureAverage(-1), JctObj(JctIndex).FluidIndex)
                EnergyFlow = EnergyFlow + PipeObj(PipeNum).OutputFlowPipe * Enthalpy(Cp, Temperature, PipeObj(PipeNum).OutputPipePressureAverage(-1), JctObj(JctIndex).FluidIndex)
            End If
        Next

        ' For type 19 junctions the junction's own FlowJct is subtracted, using the junction
        ' temperature and the average pressure of its first pipe.
        If JctObj(JctIndex).JctType = 19 Then
            PipeNum = JctObj(JctIndex).PipeIndex(1)
            Temperature = JctObj(JctIndex).OutputTemperatureStag
            Cp = Solver3.CP_Fathom(Temperature, PipeObj(PipeNum).OutputPipePressureAverage(-1), JctObj(JctIndex).FluidIndex)
            EnergyFlow = EnergyFlow - JctObj(JctIndex).FlowJct * Enthalpy(Cp, Temperature, PipeObj(PipeNum).OutputPipePressureAverage(-1), JctObj(JctIndex).FluidIndex)
        End If

        Return EnergyFlow
    End Function

    ''' <summary>
    ''' FlowType 0 sums flow divided by each pipe's rho and FlowType 1 sums raw flow; any other
    ''' FlowType returns 0. With pipe +3 carrying 5 and pipe -4 carrying 8, FlowType 1 gives -5 + 8
    ''' = 3.
    ''' </summary>
    Friend Function NetFlowIntoJunction(ByVal JctIndex As Integer, Optional ByVal FlowType As Integer = 1) As Single
        Dim PipeNum As Integer
        Dim NetFlow As Single = 0
        Dim i As Integer

        For i = 1 To JctObj(JctIndex).NumberOfPipes
            PipeNum = JctObj(JctIndex).PipeIndexSigned(i)
            With PipeObj(Abs(PipeNum))
                If PipeNum > 0 Then
                    Select Case FlowType
                        Case 0
                            NetFlow = NetFlow - .OutputFlowPipe / .rho
                        Case 1
                            NetFlow = NetFlow - .OutputFlowPipe
                    End Select
                ElseIf PipeNum < 0 Then
                    PipeNum = Abs(PipeNum)
                    Select Case FlowType
                        Case 0
                            NetFlow = NetFlow + .OutputFlowPipe / .rho
                        Case 1
                            NetFlow = NetFlow + .OutputFlowPipe
                    End Select
                End If
            End With
        Next

        ' FlowJct is subtracted only in the FlowType 1 sum, so for type 19 junctions the FlowType
        ' 0 result leaves out the junction's own flow.
        If JctObj(JctIndex).JctType = 19 Then
            Select Case FlowType
                Case 0
                Case 1
                    NetFlow = NetFlow - JctObj(JctIndex).FlowJct
            End Select
        End If

        Return NetFlow
    End Function

    ''' <summary>
    ''' Zero flow returns 1 at once, before velocity, which would be zero, is used as a divisor.
    ''' </summary>
    Private Function fMiller(ByRef PipeIndex As Integer, ByRef mdot As Double) As Single
        If mdot = 0 Then
            fMiller = 1
        Else
            Dim DiaInches, FlowBblHr, dPPerMile, dPTotal, Velocity, ViscCP, SpGr As Single
            Dim Tolerance As Single = 0.0001
            Dim dPPerMileOld As Single
            Dim Iter As Integer
            Dim LogTerm As Single

            With PipeObj(PipeIndex)
                DiaInches = .IDFeet(diaChangeEnum.diaSolverReduced) / 0.08333333
                ' Flow is split over NumParallelPipes, while Velocity uses the full flow over the
                ' reduced area.
                FlowBblHr = mdot / .rho / 0.0015595627777777777 / PipeObj(PipeIndex).NumParallelPipes
                Velocity = mdot / .rho / .Area(diaChangeEnum.diaSolverReduced)
                ViscCP = .mu / 0.00067197
                SpGr = .rho / 62.375

                Iter = 1
                dPPerMile = 10
                dPPerMileOld = 0
                ' Fixed-point iteration on dPPerMile, starting from 10. dPPerMileOld starts at 0,
                ' so the first check gives a relative change of 1 and the loop always runs. It
                ' stops when the relative change drops below 1e-4 or after 100 passes.
                Do Until Abs((dPPerMile - dPPerMileOld) / dPPerMile) < Tolerance Or Iter > 100
                    Iter = Iter + 1
                    dPPerMileOld = dPPerMile
                    LogTerm = CommonNumbers.log10(DiaInches ^ 3 * SpGr * dPPerMile / ViscCP ^ 2) + 4.35
                    dPPerMile = (FlowBblHr * 5.9113 / LogTerm) ^ 2 * SpGr / DiaInches ^ 5
                Loop

                dPTotal = dPPerMile * .LengthTotalFeet / 5280
                ' Writes the total drop in the form 2·dP·D/(L·ρ·V²), scaled by the unit constants,
                ' to give the friction factor the solver uses.
                fMiller = 2 * dPTotal / 0.0069444438888889 * 32.17404 * .IDFeet(diaChangeEnum.diaSolverReduced) / .LengthTotalFeet / .rho / Velocity ^ 2
            End With
        End If
    End Function

    Private Function fMITCrude(ByRef PipeIndex As Integer, ByRef mdot As Double) As Single
        Dim DiaInches, ViscCSt As Single

        If mdot = 0 Then
            fMITCrude = 1
        Else
            Dim FlowBblDay, ReTerm, FricFactor, dPPerMile, dPTotal, Velocity As Single

            With PipeObj(PipeIndex)
                Velocity = mdot / .rho / .Area(diaChangeEnum.diaSolverReduced)
                DiaInches = .IDFeet(diaChangeEnum.diaSolverReduced) / 0.08333333
                FlowBblDay = mdot / .rho / 0.0015595627777777777 / PipeObj(PipeIndex).NumParallelPipes * 24
                ViscCSt = Pump_Mod.Convert_to_CStoke(.mu, .rho)
                ReTerm = 0.0119 * FlowBblDay / DiaInches / ViscCSt

                ' Three ranges of ReTerm. At 0.135 the low formula gives 0.00207/0.135 ≈ 0.015333,
                ' and at 0.4 the high formula gives about 0.010965. These equal FricLow and
                ' FricHigh, so the curve is continuous.
                If ReTerm <= 0.135 Then
                    FricFactor = 0.00207 * (1 / ReTerm)
                ElseIf ReTerm > 0.4 Then
                    FricFactor = 0.0018 + 0.00662 * (1 / ReTerm) ^ 0.355
                Else
                    Dim FricLow As Single = 0.015333333
                    Dim FricHigh As Single = 0.010964878
                    ' The line runs through (0.135, FricLow) and (0.4, FricHigh), since 0.4 −
                    ' 0.265 = 0.135. At ReTerm 0.2675 it gives the midpoint, about 0.013149.
                    Dim Slope As Single = (FricHigh - FricLow) / 0.265
                    Dim Intercept As Single = FricHigh - Slope * 0.4
                    FricFactor = Slope * ReTerm + Intercept
                End If

                dPPerMile = 0.241 * FricFactor * FlowBblDay ^ 2 * (.rho / 62.375) / DiaInches ^ 5
                dPTotal = dPPerMile * .LengthTotalFeet / 5280
                fMITCrude = 2 * dPTotal / 0.0069444438888889 * 32.17404 * .IDFeet(diaChangeEnum.diaSolverReduced) / .LengthTotalFeet / .rho / Velocity ^ 2
            End With
        End If
    End Function

    ''' <summary>
    ''' FVctr is resized to 1..NEQNS, and each entry is the signed flow sum at the junction
    ''' JctNumOfEqn assigns to that equation.
    ''' </summary>
    Private Sub FVector(ByRef FVctr() As Double)
        ReDim FVctr(NEQNS)
        Dim i, j, JctNum, LegNum As Integer
        Dim dPSpray As Double
        Dim OtherJct As Integer
        Dim dP As Double

        For i = 1 To NEQNS
            JctNum = JctNumOfEqn(i)
            FVctr(i) = 0
            For j = 1 To JctObj(JctNum).NumLegsAtJct
                LegNum = JctObj(JctNum).LegsAtJct(j)
                With SolverLegObj(LegNum)
                    ' For variable legs, flow is recovered from pressure:
                    ' sign(dP)·sqrt(|dP|/RLeg). The leg's signed entry picks the far junction and
                    ' the sign of dPAddLeg. For example, dP = -8 with RLeg = 2 adds -2. Other legs
                    ' add their stored FlowLeg with the leg's sign.
                    If .LegType = SolverLegObject.legtypeEnum.legtypeVariable Then
                        If JctObj(JctNum).LegsAtJctSigned(j) > 0 Then
                            OtherJct = .FirstJctIndex
                            dP = JctObj(OtherJct).OutputPressureStag - JctObj(JctNum).OutputPressureStag + .dPAddLeg()
                        Else
                            OtherJct = .LastJctIndex
                            dP = JctObj(OtherJct).OutputPressureStag - JctObj(JctNum).OutputPressureStag - .dPAddLeg()
                        End If
                        If .LegType = SolverLegObject.legtypeEnum.legtypeClosed Then dP = 0
                        FVctr(i) = FVctr(i) + Sign(dP) * Sqrt(Abs(dP) / .RLeg)
                    Else
                        FVctr(i) = FVctr(i) + Sign(JctObj(JctNum).LegsAtJctSigned(j)) * .FlowLeg
                    End If
                End With
            Next

            ' Type 16 and type 21 junctions do not add FlowJct; only the remaining types do.
            If JctObj(JctNum).JctType = 16 Then
                If SprayJctIsOpen(JctNum) And JctObj(JctNum).JSpray.RSpray <> 0 Then
                    dPSpray = P_Exit(JctNum) - JctObj(JctNum).OutputPressureStag
                    FVctr(i) = FVctr(i) + Sign(dPSpray) * Sqrt(Abs(dPSpray / JctObj(JctNum).JSpray.RSpray))
                End If
            ElseIf JctObj(JctNum).JctType = 21 Then
                If JctObj(JctNum).JReliefValve.ValveType = 3 And ReliefValveJctIsOpen(JctNum) And JctObj(JctNum).JReliefValve.RSpray <> 0 Then
                    dPSpray = P_Exit(JctNum) - JctObj(JctNum).OutputPressureStag
                    ' MDotSpray is stored on the junction on every call, as a side effect.
                    ' Subtracting it adds the same signed square-root flow as the spray branch
                    ' above.
                    JctObj(JctNum).JReliefValve.MDotSpray = -Sign(dPSpray) * Sqrt(Abs(dPSpray / JctObj(JctNum).JReliefValve.RSpray))
                    FVctr(i) = FVctr(i) - JctObj(JctNum).JReliefValve.MDotSpray
                End If
            Else
                FVctr(i) = FVctr(i) + JctObj(JctNum).FlowJct
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns 0 for any junction that is not type 9. Otherwise the K value is back-solved from the
    ''' valve's pressure drop, or summed from RJct for both pipes.
    ''' </summary>
    Private Function GetCtrlVlvKValue(ByRef JctIndex As Integer, Optional ByVal ForceNewtonian As Boolean = False) As Single
        Dim PosPipe, NegPipe As Integer
        Dim KValue As Single
        Dim LegNum As Integer
        Dim RValue, KValue2 As Single

        If Not JctObj(JctIndex).JctType = 9 Then
            Return 0
        Else
            PosPipe = 0
            NegPipe = 0
            With JctObj(JctIndex)
                ' Only the first two pipes are checked. If both have the same sign the second
                ' overwrites the first, and the other index stays 0.
                If .PipeIndexSigned(1) > 0 Then
                    PosPipe = .PipeIndex(1)
                ElseIf .PipeIndexSigned(1) < 0 Then
                    NegPipe = .PipeIndex(1)
                End If
                If .PipeIndexSigned(2) > 0 Then
                    PosPipe = .PipeIndex(2)
                ElseIf .PipeIndexSigned(2) < 0 Then
                    NegPipe = .PipeIndex(2)
                End If
            End With

            ' The checks run in order: SpecialCondition 6 first, then PRV, PSV and FCV. Zero flow
            ' in the positive pipe skips the valve formulas and falls to the RJct sum.
            If JctObj(JctIndex).SpecialCondition = 6 Then
                RValue = RJct(JctIndex, PosPipe, PipeObj(PosPipe).OutputFlowPipe, 0, -1, KValue, False, ForceNewtonian)
                RValue = RJct(JctIndex, NegPipe, PipeObj(NegPipe).OutputFlowPipe, 0, -1, KValue2, False, ForceNewtonian)
                KValue += KValue2
            ElseIf JctIsPRV(JctIndex) And PipeObj(PosPipe).OutputFlowPipe <> 0 Then
                ' The same form is used in each valve branch: K = 2·dP·ρ·A²·gc/(mdot²) with the
                ' unit constant, computed from the positive pipe only.
                KValue = DP_PRV(JctIndex) / PipeObj(PosPipe).OutputFlowPipe ^ 2 * (2 * PipeObj(PosPipe).Area(diaChangeEnum.diaSolverReduced) ^ 2 * PipeObj(PosPipe).rho * 32.17404) / 0.0069444438888889
            ElseIf JctIsPSV(JctIndex) And PipeObj(PosPipe).OutputFlowPipe <> 0 Then
                ' For a PSV, DP_PSV is given leg 1 when that leg is signed negative, and leg 2
                ' otherwise.
                If JctObj(JctIndex).LegsAtJctSigned(1) < 0 Then
                    LegNum = JctObj(JctIndex).LegsAtJct(1)
                Else
                    LegNum = JctObj(JctIndex).LegsAtJct(2)
                End If
                KValue = 2 * DP_PSV(JctIndex, LegNum) * (PipeObj(PosPipe).rho * PipeObj(PosPipe).Area(diaChangeEnum.diaSolverReduced) ^ 2) / PipeObj(PosPipe).OutputFlowPipe ^ 2 * 32.17404 / 0.0069444438888889
            ElseIf JctIsFCV(JctIndex) And PipeObj(PosPipe).OutputFlowPipe <> 0 Then
                KValue = 2 * DP_FCV_or_PumpFlow(JctIndex, False) * (PipeObj(PosPipe).rho * PipeObj(PosPipe).Area(diaChangeEnum.diaSolverReduced) ^ 2) / PipeObj(PosPipe).OutputFlowPipe ^ 2 * 32.17404 / 0.0069444438888889
            Else
                RValue = RJct(JctIndex, PosPipe, PipeObj(PosPipe).OutputFlowPipe, 0, -1, KValue, False, ForceNewtonian)
                RValue = RJct(JctIndex, NegPipe, PipeObj(NegPipe).OutputFlowPipe, 0, -1, KValue2, False, ForceNewtonian)
                KValue += KValue2
            End If

            Return KValue
        End If
    End Function

    ''' <summary>
    ''' Picks units from the first output parameter in use, checked in order: junction parameter 6,
    ''' then pipe 18, then pipe 22; otherwise preferred unit 11. A used parameter reports -1, VB's
    ''' True.
    ''' </summary>
    Friend Function GetDPUnits() As String
        Dim Units As String

        If Output_Mod.IsJctOutputParameterUsed(6) = -1 Then
            Units = Output_Mod.GetOutputUnitsForType(ComponentData.objtypesEnum.objtypeJct, 6)
        ElseIf Output_Mod.IsPipeOutputParameterUsed(18) = -1 Then
            Units = Output_Mod.GetOutputUnitsForType(ComponentData.objtypesEnum.objtypePipe, 18)
        ElseIf Output_Mod.IsPipeOutputParameterUsed(22) = -1 Then
            Units = Output_Mod.GetOutputUnitsForType(ComponentData.objtypesEnum.objtypePipe, 22)
        Else
            Units = ComponentData.ParameterData.PreferredUnits(11)
        End If

        Return Units
    End Function

    Private Function GetJctDeltaValue(ByRef DeltaIndex As Integer, ByRef JctTagValue As Integer) As Single
        Dim Result As Single
        Dim OutType, JctNum As Integer
        Dim Units As String
        Dim SwapForTank As Boolean = False
        Dim OutValues(MaxJctIndex) As Double

        ' The sign of the tag picks the side. A positive tag keeps the delta type as it is, unless
        ' the junction is type 2. A negative tag, or any type 2 junction, maps it to its paired
        ' type. A delta type not in the list leaves OutType at 0.
        JctNum = Workspace_Mod.JctIndexFromTag(Abs(JctTagValue))
        If JctObj(JctNum).JctType = 2 Then
            If JctTagValue > 0 Then SwapForTank = True
        End If

        If JctTagValue > 0 And Not SwapForTank Then
            OutType = ComponentData.JctDeltas(DeltaIndex).DeltaType
        Else
            Select Case ComponentData.JctDeltas(DeltaIndex).DeltaType
                Case 1
                    OutType = 2
                Case 3
                    OutType = 4
                Case 7
                    OutType = 8
                Case 9
                    OutType = 10
                Case 14
                    OutType = 15
                Case 36
                    OutType = 51
                Case 12
                    OutType = 13
            End Select
        End If

        Units = ComponentData.JctDeltas(DeltaIndex).JctDeltaUnits.Trim()
        ' The output array covers every junction index, but only this junction's entry is read.
        GetJctOutputVars(OutValues, OutType, Units, JctNum, True, -1, False, 3, True)
        Result = OutValues(JctNum)
        Array.Clear(OutValues, 0, OutValues.Length)

        Return Result
    End Function

    Private Function GetJctGradeLine(ByRef JctIndex As Integer, ByVal OutType As Integer) As Single
        Dim GravAccel As Single = G
        ' Falls back to 32.17404 when G is zero.
        If GravAccel = 0 Then GravAccel = 32.17404
        Dim Pressure As Single
        Dim PipeNum, Side As Integer

        ' Types 7 and 9 use the elevation of side 1, and types 8 and 10 use side 2. Any other
        ' OutType leaves Pressure and Side at 0.
        Select Case OutType
            Case 7
                Pressure = InOutJctPress(JctIndex, 1)
                Side = 1
            Case 8
                Pressure = InOutJctPress(JctIndex, 2)
                Side = 2
            Case 9
                Pressure = InOutJctPress(JctIndex, 3)
                Side = 1
            Case 10
                Pressure = InOutJctPress(JctIndex, 4)
                Side = 2
        End Select

        PipeNum = JctObj(JctIndex).PipeIndex(1)

        ' Pressures below the special-flag threshold are returned raw, so flag values pass through
        ' unconverted.
        If Pressure < Common_Mod.GetSpecialOutputFlags(0, True) Then
            Return Pressure
        ElseIf JctObj(JctIndex).JctType = 2 And Not JctObj(JctIndex).SystemCurveIsFixedFlow Then
            Pressure = JctObj(JctIndex).OutputPressureStag - GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(JctIndex).JTank.LiquidElevationFt(LiqLevelEnum.LiqLevelInitial), 0)
            Return Pressure * PToH(PipeNum, GravAccel) + JctObj(JctIndex).JTank.LiquidElevationFt(LiqLevelEnum.LiqLevelInitial)
        Else
            ' Pressure equal to the flag threshold is returned raw. Otherwise the pressure above
            ' ambient becomes head plus side elevation, so a head of 46 at elevation 100 gives
            ' 146.
            If Pressure > Common_Mod.GetSpecialOutputFlags(0, True) Then
                Pressure -= GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(JctIndex).JctElevation(Side), 0)
                Return Pressure * PToH(PipeNum, GravAccel) + JctObj(JctIndex).JctElevation(Side)
            Else
                Return Pressure
            End If
        End If
    End Function

End Module
