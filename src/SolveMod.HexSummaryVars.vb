' Fills a caller-supplied array with one heat-exchanger summary value per output row, with the
' quantity chosen by an output-type code. For each row, GetHexSumJctIndexOrValueFromOutFile either
' names a live junction, whose value is then computed from junction, pipe and heat-exchanger
' solver state, or returns a value for the row in FlowRateVol, which is only scaled, converted or
' replaced. The order of work is fixed: the time step and stored-output switch are settled from
' the analysis type, then the row range from Index, then the unit factor, and only then the
' per-type loop runs. Rows with no meaningful value receive the fill value from
' GetSpecialOutputFlags(3, False).
Option Strict Off

#Region "Imports"

Imports System.IO
Imports System.Runtime.InteropServices

#End Region

Partial Module SolveMod

#Region "Variables"

#End Region

    
    ''' <summary>
    ''' Writes only TempArray(StartRow..EndRow); other elements keep their contents, so TempArray
    ''' must already be sized to at least EndRow. Units names the target unit, and with ConvertUnits
    ''' False values stay in the solver's base units. TimeStep and UseOutputFile are ByVal, so the
    ''' adjustments made below never reach the caller.
    ''' </summary>
    Friend Sub GetHexSumOutputVars(ByRef NumDataObjs As Integer, ByRef RowHexIndex() As Integer, ByRef TempArray() As Double, ByRef OutType As Integer, ByRef Units As String, _
                                   ByRef Index As Integer, Optional ByRef ConvertUnits As Boolean = True, Optional ByVal TimeStep As Integer = -1, Optional ByVal UseOutputFile As Boolean = False)
        ' UnitsConv keeps its default of 0 when ConvertUnits is True and a case sets no factor;
        ' the cases that set no factor also never multiply by it.
        Dim StartRow As Integer, EndRow As Integer, UnitsConv As Single, Jct As Integer, Pipe As Integer
        Dim P1 As Double, P2 As Double
        ' D1 and D2 are Single, so values assigned to them are held at Single precision; Option
        ' Strict Off lets Double results narrow without an explicit conversion.
        Dim D1 As Single, D2 As Single, FlowRateVol As Double
        Dim i As Integer, Temp As Double, HeatExch As HeatExchanger
        ' Local copy of UseOutputFile that the time-step logic may switch on; each row lookup
        ' receives this copy, not the parameter.
        Dim OutputFile As Boolean = UseOutputFile
        ' Scratch buffer for GetJctOutputVars in case 20; it is indexed by junction number, so it
        ' spans 0..MaxJctIndex and only the slot for the current Jct is read.
        Dim Joctoutputvals(MaxJctIndex) As Double

        ' Steady and transient-WH runs ignore the passed TimeStep: an all-rows request (Index =
        ' -1) reading stored output uses step 0, and every other request uses -1.
        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Or FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH Then
            If Index = -1 Then
                If UseOutputFile Then TimeStep = 0 Else TimeStep = -1
            Else
                TimeStep = -1
            End If
        Else
            ' For other analysis types, a request for stored output without a step takes the step
            ' currently shown in FORMOutput, and any non-negative step forces stored output on.
            ' E.g. TimeStep -1, UseOutputFile True and current step 12 end as step 12 with
            ' OutputFile True; TimeStep 5 with UseOutputFile False still turns OutputFile on.
            If TimeStep = -1 And OutputFile Then TimeStep = FORMOutput.CurrentStep
            If TimeStep >= 0 Then OutputFile = True
        End If

        ' Index 3 gives rows 3..3; Index -1 gives 1..MSHexSumOutput.NumItems; Index 0 or below -1
        ' gives 1..NumDataObjs. An end row below 1 makes every loop run zero times.
        If Index > 0 Then
            StartRow = Index
            EndRow = Index
        ElseIf Index = -1 Then
            StartRow = 1
            EndRow = MSHexSumOutput.NumItems
        Else
            StartRow = 1
            EndRow = NumDataObjs
        End If

        ' With conversion off the factor is 1, so the UnitsConv products below return base-unit
        ' values unchanged.
        If ConvertUnits = False Then UnitsConv = 1

        ' Codes without their own Case fall to Case Else and get the fill value, while code 19
        ' leaves the rows untouched.
        Select Case OutType
            Case 1
                'FLOW
                If ConvertUnits Then UnitsConv = Units_Mod.Convert_From_CFS(Units)
                For i = StartRow To EndRow
                    ' Sets Jct to a junction number when the row comes from live solver data;
                    ' otherwise Jct is not positive and FlowRateVol carries the row's value. The
                    ' same call opens every loop below.
                    GetHexSumJctIndexOrValueFromOutFile(Index, i, RowHexIndex, OutType, TimeStep, OutputFile, Jct, FlowRateVol)
                    If Jct > 0 Then
                        ' A junction with SpecialConditionSolver = 1, or closed by any non-empty
                        ' name, reports zero rather than the pipe's solved flow.
                        If JctObj(Jct).SpecialConditionSolver = 1 Or JctObj(Jct).JctClosedBy <> vbNullString Then
                            tempArray(i) = 0
                        Else
                            Pipe = JctObj(Jct).PipeIndex(1)
                            ' Volumetric flow is the mass flow of the junction's first pipe
                            ' divided by that pipe's density, then scaled to Units; e.g. 10 over a
                            ' density of 62.4 gives about 0.160 in the base unit before the
                            ' factor.
                            tempArray(i) = (UnitsConv * PipeObj(Pipe).OutputFlowPipe) / PipeObj(Pipe).Rho
                        End If
                    Else
                        ' Stored flow values are scaled with no threshold check, unlike most other
                        ' cases.
                        tempArray(i) = UnitsConv * FlowRateVol
                    End If
                Next i
            Case 2
                'FLOW PER HYDRO NO OPTION FOR CFS HERE

                If ConvertUnits Then UnitsConv = Units_Mod.Convert_from_lbm_s(Units, -1, -1, -1)
                For i = StartRow To EndRow
                    GetHexSumJctIndexOrValueFromOutFile(Index, i, RowHexIndex, OutType, TimeStep, OutputFile, Jct, FlowRateVol)
                    If Jct > 0 Then
                        If JctObj(Jct).SpecialConditionSolver = 1 Or JctObj(Jct).JctClosedBy <> vbNullString Then
                            tempArray(i) = 0
                        Else
                            Pipe = JctObj(Jct).PipeIndex(1)
                            ' Mass flow is the first pipe's solved flow scaled directly, without
                            ' dividing by density.
                            tempArray(i) = UnitsConv * PipeObj(Pipe).OutputFlowPipe
                        End If
                    Else
                        ' When several scenarios are displayed and this row belongs to a scenario
                        ' other than the current one, flow in units that IsStdNormFlow reports as
                        ' non-zero is not converted; the fill value is shown instead.
                        If ComponentData.OutputData.MultiScenDisplay = 1 AndAlso MSOutputScenarioIndex(MSHexSumOutput.MSOutScenIndex(i)) <> ComponentData.ScenarioMgr.CurrentNumber AndAlso IsStdNormFlow(Units) <> 0 Then
                            tempArray(i) = GetSpecialOutputFlags(3, False)
                        Else
                            tempArray(i) = UnitsConv * FlowRateVol
                        End If
                    End If
                Next i
            ' Code 19 writes nothing, so TempArray keeps whatever the caller placed there.
            Case 19 ' Do nothing

            Case 3
                'PRESSURE
                If ConvertUnits Then UnitsConv = Units_Mod.Convert_From_psid(Units)
                For i = StartRow To EndRow
                    GetHexSumJctIndexOrValueFromOutFile(Index, i, RowHexIndex, OutType, TimeStep, OutputFile, Jct, FlowRateVol)
                    If Jct > 0 Then
                        If JctObj(Jct).SpecialConditionSolver = 1 Or JctObj(Jct).JctClosedBy <> vbNullString Then
                            tempArray(i) = 0
                        Else
                            P1 = DP_Jct(Jct)
                            P2 = DP_JctHydro(Jct)
                            ' The reported change is the junction's total drop minus its
                            ' hydrostatic part; e.g. DP_Jct 12.5 and DP_JctHydro 2.5 give 10 psid
                            ' before conversion.
                            Temp = P1 - P2
                            ' Only differences above the threshold from GetSpecialOutputFlags(0,
                            ' True) are reported; others become the fill value. Conversion here
                            ' goes through ConvertPressure, so UnitsConv serves only stored values
                            ' in this case.
                            If Temp > GetSpecialOutputFlags(0, True) Then
                                If ConvertUnits Then
                                    tempArray(i) = ConvertPressure(Temp, "", Units, -1)
                                Else
                                    tempArray(i) = Temp
                                End If
                            Else
                                tempArray(i) = GetSpecialOutputFlags(3, False)
                            End If
                        End If
                    Else
                        ' Stored values at or below the threshold are passed through unscaled, so
                        ' they are not multiplied as if they were measurements; the same rule
                        ' recurs in the cases below.
                        If FlowRateVol > GetSpecialOutputFlags(0, True) Then tempArray(i) = UnitsConv * FlowRateVol Else tempArray(i) = FlowRateVol
                    End If
                Next i
            Case 4
                'PRESSURE HEAD
                If ConvertUnits Then UnitsConv = Units_Mod.Convert_From_Feet(Units)
                For i = StartRow To EndRow
                    GetHexSumJctIndexOrValueFromOutFile(Index, i, RowHexIndex, OutType, TimeStep, OutputFile, Jct, FlowRateVol)
                    If Jct > 0 Then
                        If JctObj(Jct).SpecialConditionSolver = 1 Or JctObj(Jct).JctClosedBy <> vbNullString Then
                            tempArray(i) = 0
                        Else
                            P1 = DP_Jct(Jct)
                            P2 = DP_JctHydro(Jct)
                            Temp = P1 - P2
                            If Temp > GetSpecialOutputFlags(0, True) Then
                                Pipe = JctObj(Jct).PipeIndex(1)
                                ' Head depends on the fluid of the junction's first pipe, so the
                                ' factor is rebuilt for each row. PToH(Pipe, G) turns the pressure
                                ' difference into head, and the feet-to-Units factor is multiplied
                                ' on when converting. This replaces the UnitsConv value set before
                                ' the loop.
                                If ConvertUnits Then UnitsConv = Units_Mod.Convert_From_Feet(Units) * PToH(Pipe, G) Else UnitsConv = PToH(Pipe, G)
                                tempArray(i) = UnitsConv * Temp
                            Else
                                tempArray(i) = GetSpecialOutputFlags(3, False)
                            End If
                        End If
                    Else
                        If FlowRateVol > GetSpecialOutputFlags(0, True) Then tempArray(i) = UnitsConv * FlowRateVol Else tempArray(i) = FlowRateVol
                    End If
                Next i

            Case 5
                'TEMPERATURE DIFF
                If ConvertUnits Then UnitsConv = Units_Mod.Convert_From_DeltaRankine(Units)
                For i = StartRow To EndRow
                    GetHexSumJctIndexOrValueFromOutFile(Index, i, RowHexIndex, OutType, TimeStep, OutputFile, Jct, FlowRateVol)
                    If Jct > 0 Then
                        ' A temperature difference is only reported when heat transfer is modeled;
                        ' otherwise the row gets the fill value.
                        If IsHeatTransferModeled() Then
                            If ConvertUnits Then
                                ' Each absolute temperature is converted from deg. R before
                                ' subtracting, so scale offsets cancel; e.g. inlet 560 and outlet
                                ' 540 deg. R give 20 deg. R, and also 20 deg. F.
                                tempArray(i) = Units_Mod.ConvertTemperature(InOutJctTemp(Jct, "Inlet", False), "deg. R", Units) - Units_Mod.ConvertTemperature(InOutJctTemp(Jct, "Outlet", False), "deg. R", Units)
                            Else
                                tempArray(i) = InOutJctTemp(Jct, "Inlet", False) - InOutJctTemp(Jct, "Outlet", False)
                            End If
                        Else
                            tempArray(i) = GetSpecialOutputFlags(3, False)
                        End If
                    Else
                        If FlowRateVol > GetSpecialOutputFlags(0, True) Then tempArray(i) = UnitsConv * FlowRateVol Else tempArray(i) = FlowRateVol
                    End If
                Next i
            Case 20
                'HEAT TRANSFER RATE
                If ConvertUnits Then UnitsConv = Units_Mod.Convert_From_DeltaRankine(Units)
                For i = StartRow To EndRow
                    GetHexSumJctIndexOrValueFromOutFile(Index, i, RowHexIndex, OutType, TimeStep, OutputFile, Jct, FlowRateVol)
                    If Jct > 0 Then
                        If IsHeatTransferModeled() Then
                            ' Junction output codes 12 and 13 are fetched one at a time into the
                            ' buffer slot Jct, with conversion done inside GetJctOutputVars. The
                            ' first result is held in Temp before the second call overwrites the
                            ' slot.
                            GetJctOutputVars(Joctoutputvals, 12, Units, Jct, ConvertUnits, -1, False, 3, True)
                            Temp = Joctoutputvals(Jct)
                            If Temp > GetSpecialOutputFlags(0, True) Then
                                GetJctOutputVars(Joctoutputvals, 13, Units, Jct, ConvertUnits, -1, False, 3, True)
                                If Joctoutputvals(Jct) > GetSpecialOutputFlags(0, True) Then
                                    ' The two steps give value12 minus value13; e.g. 500 and 460
                                    ' give 40. If either value is at or below the threshold, the
                                    ' row gets the fill value.
                                    Temp = Joctoutputvals(Jct) - Temp
                                    Temp = -Temp
                                Else
                                    Temp = GetSpecialOutputFlags(3, False)
                                End If
                            Else
                                Temp = GetSpecialOutputFlags(3, False)
                            End If
                            tempArray(i) = Temp
                        Else
                            tempArray(i) = GetSpecialOutputFlags(3, False)
                        End If
                    Else
                        If FlowRateVol > GetSpecialOutputFlags(0, True) Then tempArray(i) = UnitsConv * FlowRateVol Else tempArray(i) = FlowRateVol
                    End If
                Next i
            Case 21
                'TEMPERATURE DROP STAG
                For i = StartRow To EndRow
                    GetHexSumJctIndexOrValueFromOutFile(Index, i, RowHexIndex, OutType, TimeStep, OutputFile, Jct, FlowRateVol)
                    If Jct > 0 Then
                        Pipe = JctObj(Jct).PipeIndex(1)
                        ' With non-negative flow in the first pipe, the value comes from end 1 of
                        ' the second pipe; with reverse flow, it comes from end 2 of the first
                        ' pipe. Case 22 picks the opposite ends.
                        If PipeObj(Pipe).OutputFlowPipe >= 0 Then
                            Temp = PipeObj(JctObj(Jct).PipeIndex(2)).OutputTemperatureStag(1)
                        Else
                            Temp = PipeObj(Pipe).OutputTemperatureStag(2)
                        End If
                    Else
                        Temp = FlowRateVol
                    End If
                    ' Live and stored values are both treated as absolute deg. R temperatures
                    ' here, with no threshold check.
                    If ConvertUnits Then
                        tempArray(i) = ConvertTemperature(Temp, "deg. R", Units)
                    Else
                        tempArray(i) = Temp
                    End If
                Next i
            Case 6
                'TEMPERATURE DROP static
                For i = StartRow To EndRow
                    GetHexSumJctIndexOrValueFromOutFile(Index, i, RowHexIndex, OutType, TimeStep, OutputFile, Jct, FlowRateVol)
                    If Jct > 0 Then
                        Pipe = JctObj(Jct).PipeIndex(1)
                        ' Static temperatures are not reported for incompressible fluids. Continue
                        ' For skips the conversion below, so the fill value is left as written;
                        ' case 14 applies the same rule.
                        If ComponentData.SystemData.ProjectFluid(PipeObj(Pipe).FluidIndex).FluidType = enumFluidType.Incompressible Then
                            tempArray(i) = GetSpecialOutputFlags(3, False)
                            Continue For
                        End If
                        If PipeObj(Pipe).OutputFlowPipe >= 0 Then
                            Temp = PipeObj(JctObj(Jct).PipeIndex(2)).OutputTemperatureStatic(1)
                        Else
                            Temp = PipeObj(Pipe).OutputTemperatureStatic(2)
                        End If
                    Else
                        Temp = FlowRateVol
                    End If
                    If ConvertUnits Then
                        tempArray(i) = ConvertTemperature(Temp, "deg. R", Units)
                    Else
                        tempArray(i) = Temp
                    End If
                Next i

            Case 22
                'TEMPERATURE RISE STAG
                For i = StartRow To EndRow
                    GetHexSumJctIndexOrValueFromOutFile(Index, i, RowHexIndex, OutType, TimeStep, OutputFile, Jct, FlowRateVol)
                    If Jct > 0 Then
                        Pipe = JctObj(Jct).PipeIndex(1)
                        ' Mirror of case 21: forward flow reads end 2 of the first pipe, and
                        ' reverse flow reads end 1 of the second pipe.
                        If PipeObj(Pipe).OutputFlowPipe >= 0 Then
                            Temp = PipeObj(Pipe).OutputTemperatureStag(2)
                        Else
                            Temp = PipeObj(JctObj(Jct).PipeIndex(2)).OutputTemperatureStag(1)
                        End If
                    Else
                        Temp = FlowRateVol
                    End If
                    If ConvertUnits Then
                        tempArray(i) = ConvertTemperature(Temp, "deg. R", Units)
                    Else
                        tempArray(i) = Temp
                    End If
                Next i
            Case 14
                'TEMPERATURE RISE static
                For i = StartRow To EndRow
                    GetHexSumJctIndexOrValueFromOutFile(Index, i, RowHexIndex, OutType, TimeStep, OutputFile, Jct, FlowRateVol)
                    If Jct > 0 Then
                        Pipe = JctObj(Jct).PipeIndex(1)
                        If ComponentData.SystemData.ProjectFluid(PipeObj(Pipe).FluidIndex).FluidType = enumFluidType.Incompressible Then
                            tempArray(i) = GetSpecialOutputFlags(3, False)
                            Continue For
                        End If
                        If PipeObj(Pipe).OutputFlowPipe >= 0 Then
                            Temp = PipeObj(Pipe).OutputTemperatureStatic(2)
                        Else
                            Temp = PipeObj(JctObj(Jct).PipeIndex(2)).OutputTemperatureStatic(1)
                        End If
                    Else
                        Temp = FlowRateVol
                    End If
                    If ConvertUnits Then
                        tempArray(i) = ConvertTemperature(Temp, "deg. R", Units)
                    Else
                        tempArray(i) = Temp
                    End If
                Next i

            Case 7
                'HEAT RATE
                If ConvertUnits Then UnitsConv = Units_Mod.Convert_From_Btu_p_s(Units)
                For i = StartRow To EndRow
                    GetHexSumJctIndexOrValueFromOutFile(Index, i, RowHexIndex, OutType, TimeStep, OutputFile, Jct, FlowRateVol)
                    If Jct > 0 Then
                        Pipe = JctObj(Jct).PipeIndex(1)
                        ' Heat rate needs modeled heat transfer, non-zero flow in the first pipe
                        ' and no special condition on the junction; e.g. a junction with zero
                        ' solved flow gets the fill value even if its heat exchanger holds a rate.
                        If IsHeatTransferModeled() And PipeObj(Pipe).OutputFlowPipe <> 0 And JctObj(Jct).SpecialCondition = 0 Then
                            D1 = InOutJctTemp(Jct, "Inlet", False)
                            D2 = InOutJctTemp(Jct, "Outlet", False)
                            ' Both endpoint temperatures must be above the threshold before the
                            ' solver heat rate is reported; the rate is scaled by the Btu/s
                            ' factor.
                            If D1 > GetSpecialOutputFlags(0, True) And D2 > GetSpecialOutputFlags(0, True) Then
                                tempArray(i) = UnitsConv * JctObj(Jct).JHeatExch.HeatRateSolver
                            Else
                                tempArray(i) = GetSpecialOutputFlags(3, False)
                            End If
                        Else
                            tempArray(i) = GetSpecialOutputFlags(3, False)
                        End If
                    Else
                        If FlowRateVol > GetSpecialOutputFlags(0, True) Then tempArray(i) = UnitsConv * FlowRateVol Else tempArray(i) = FlowRateVol
                    End If
                Next i
            Case 9
                ' TUBE VEL
                If ConvertUnits Then UnitsConv = Units_Mod.Convert_From_FPS(Units)
                For i = StartRow To EndRow
                    GetHexSumJctIndexOrValueFromOutFile(Index, i, RowHexIndex, OutType, TimeStep, OutputFile, Jct, FlowRateVol)
                    If Jct > 0 Then
                        Pipe = JctObj(Jct).PipeIndex(1)
                        ' Tube velocity is computed only for loss type 4; other loss types get the
                        ' fill value.
                        If JctObj(Jct).JHeatExch.LossType = 4 Then
                            HeatExch = JctObj(Jct).JHeatExch
                            ' The per-pass tube count is TotalNumTubes / NumPasses, reduced by the
                            ' blocked percentage; e.g. 200 tubes, 2 passes and 10% blocked leave
                            ' 90 open tubes per pass, so D1 is the absolute mass flow per open
                            ' tube. TotalNumTubes and NumPasses must be non-zero for a finite
                            ' result.
                            If HeatExch.PctBlockedTubes > 0 Then D1 = Math.Abs(PipeObj(Pipe).OutputFlowPipe) / ((HeatExch.TotalNumTubes / HeatExch.NumPasses) * (100 - HeatExch.PctBlockedTubes) / 100) Else D1 = Math.Abs(PipeObj(Pipe).OutputFlowPipe) / (HeatExch.TotalNumTubes / HeatExch.NumPasses)
                            ' Mass flow per tube divided by tube flow area, at the solver-reduced
                            ' diameter, and by density gives base-unit velocity, which the fps
                            ' factor then scales.
                            tempArray(i) = UnitsConv * D1 / (HeatExch.HexTubeObj.Area(diaChangeEnum.diaSolverReduced) * PipeObj(Pipe).Rho)
                            ' Clears only the local reference; the heat exchanger stays attached
                            ' to the junction.
                            HeatExch = Nothing
                        Else
                            tempArray(i) = GetSpecialOutputFlags(3, False)
                        End If
                    Else
                        If FlowRateVol > GetSpecialOutputFlags(0, True) Then
                            tempArray(i) = UnitsConv * FlowRateVol
                        Else
                            tempArray(i) = FlowRateVol
                        End If
                    End If
                Next i
            Case 10
                'SECOND STREAM HEX E OUTLET TE

                For i = StartRow To EndRow
                    GetHexSumJctIndexOrValueFromOutFile(Index, i, RowHexIndex, OutType, TimeStep, OutputFile, Jct, FlowRateVol)
                    If Jct > 0 Then
                        ' Only hex types 1 to 6 and 9 carry a second stream. Types 0, 7, 8, 10, 11
                        ' and 12 get the fill value, and any unlisted type is logged before also
                        ' getting it.
                        Select Case (JctObj(Jct).JHeatExch.HexType)
                            Case 0, 7, 8, 10, 11, 12
                                tempArray(i) = GetSpecialOutputFlags(3, False)
                            Case 1, 2, 3, 4, 5, 6, 9
                                Pipe = JctObj(Jct).PipeIndex(1)
                                With JctObj(Jct).JHeatExch
                                    ' With zero flow or a zero second-stream capacity rate, the
                                    ' outlet equals the inlet, which also keeps the division below
                                    ' from running on zero.
                                    If PipeObj(Pipe).OutputFlowPipe = 0 Or .HexCSecond = 0 Then
                                        Temp = .SecondInletTempSolver
                                    Else
                                        ' Outlet equals inlet minus heat rate over capacity rate;
                                        ' e.g. inlet 520, rate 100 and HexCSecond 10 give 510, and
                                        ' a negative rate raises the outlet.
                                        Temp = -.HeatRateSolver / .HexCSecond + .SecondInletTempSolver
                                    End If
                                End With
                                If ConvertUnits Then
                                    tempArray(i) = ConvertTemperature(Temp, "deg. R", Units)
                                Else
                                    tempArray(i) = Temp
                                End If
                            Case Else
                                WriteLog()
                                tempArray(i) = GetSpecialOutputFlags(3, False)
                        End Select
                    Else
                        ' Stored values above the threshold are converted from deg. R to Units
                        ' whether or not ConvertUnits is set.
                        If FlowRateVol > GetSpecialOutputFlags(0, True) Then
                            Temp = FlowRateVol
                            tempArray(i) = ConvertTemperature(Temp, "deg. R", Units)
                        Else : tempArray(i) = FlowRateVol
                        End If
                    End If
                Next i
            Case 11
                'JUNCTION VOL FLOW ACCUM 
                If ConvertUnits Then UnitsConv = Units_Mod.Convert_From_Feet_Cubed(Units)
                For i = StartRow To EndRow
                    GetHexSumJctIndexOrValueFromOutFile(Index, i, RowHexIndex, OutType, TimeStep, OutputFile, Jct, FlowRateVol)
                    ' Accumulated totals are reported only for non-steady runs. Steady runs get
                    ' the fill value, and step 0 reports zero accumulation.
                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                        tempArray(i) = GetSpecialOutputFlags(3, False)
                    Else
                        If TimeStep = 0 Then
                            tempArray(i) = 0
                        Else
                            If Jct > 0 Then
                                ' Live totals come from the heat exchanger and are scaled only
                                ' when above the threshold, the same rule applied to stored
                                ' values.
                                tempArray(i) = JctObj(Jct).JHeatExch.OutputVolFlowAcc
                                If tempArray(i) > GetSpecialOutputFlags(0, True) Then tempArray(i) = (UnitsConv * tempArray(i))
                            Else
                                If FlowRateVol > GetSpecialOutputFlags(0, True) Then tempArray(i) = UnitsConv * FlowRateVol Else tempArray(i) = FlowRateVol
                            End If
                        End If
                    End If
                Next i
            Case 12
                'JUNCTION MASS FLOW ACCUM 
                If ConvertUnits Then UnitsConv = Units_Mod.Convert_From_lbm(Units)

                For i = StartRow To EndRow
                    GetHexSumJctIndexOrValueFromOutFile(Index, i, RowHexIndex, OutType, TimeStep, OutputFile, Jct, FlowRateVol)
                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                        tempArray(i) = GetSpecialOutputFlags(3, False)
                    Else
                        If TimeStep = 0 Then
                            tempArray(i) = 0
                        Else
                            If Jct > 0 Then
                                tempArray(i) = JctObj(Jct).JHeatExch.OutputMassFlowAcc
                                If tempArray(i) > GetSpecialOutputFlags(0, True) Then tempArray(i) = UnitsConv * tempArray(i)
                            Else
                                If FlowRateVol > GetSpecialOutputFlags(0, True) Then tempArray(i) = UnitsConv * FlowRateVol Else tempArray(i) = FlowRateVol
                            End If
                        End If
                    End If
                Next i
            Case 13
                'JUNCTION ENERGY ACCUM  
                If ConvertUnits Then UnitsConv = Units_Mod.Convert_From_Btu_p_s(Units)

                For i = StartRow To EndRow
                    GetHexSumJctIndexOrValueFromOutFile(Index, i, RowHexIndex, OutType, TimeStep, OutputFile, Jct, FlowRateVol)
                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                        tempArray(i) = GetSpecialOutputFlags(3, False)
                    Else
                        If TimeStep = 0 Then
                            tempArray(i) = 0
                        Else
                            If Jct > 0 Then
                                tempArray(i) = JctObj(Jct).JHeatExch.OutputEnergyAcc
                                If tempArray(i) > GetSpecialOutputFlags(0, True) Then tempArray(i) = (UnitsConv * tempArray(i))
                            Else
                                If FlowRateVol > GetSpecialOutputFlags(0, True) Then tempArray(i) = UnitsConv * FlowRateVol Else tempArray(i) = FlowRateVol
                            End If
                        End If
                    End If
                Next i
            Case 15
                'SECOND STREAM HEX E INLET TE

                For i = StartRow To EndRow
                    GetHexSumJctIndexOrValueFromOutFile(Index, i, RowHexIndex, OutType, TimeStep, OutputFile, Jct, FlowRateVol)
                    If Jct > 0 Then
                        Select Case (JctObj(Jct).JHeatExch.HexType)
                            Case 0, 7, 8, 10, 11, 12
                                tempArray(i) = GetSpecialOutputFlags(3, False)
                            Case 1, 2, 3, 4, 5, 6, 9
                                ' The second stream's inlet temperature comes straight from the
                                ' solver, in deg. R until converted.
                                Temp = JctObj(Jct).JHeatExch.SecondInletTempSolver
                                If ConvertUnits Then
                                    tempArray(i) = ConvertTemperature(Temp, "deg. R", Units)
                                Else
                                    tempArray(i) = Temp
                                End If
                            Case Else
                                WriteLog()
                                tempArray(i) = GetSpecialOutputFlags(3, False)
                        End Select
                    Else
                        If FlowRateVol > GetSpecialOutputFlags(0, True) Then
                            Temp = FlowRateVol
                            tempArray(i) = ConvertTemperature(Temp, "deg. R", Units)
                        Else : tempArray(i) = FlowRateVol
                        End If
                    End If
                Next i
            Case 17
                'LMTD
                'SECOND STREAM HEX LMTD

                For i = StartRow To EndRow
                    GetHexSumJctIndexOrValueFromOutFile(Index, i, RowHexIndex, OutType, TimeStep, OutputFile, Jct, FlowRateVol)
                    If Jct > 0 Then
                        Select Case (JctObj(Jct).JHeatExch.HexType)
                            Case 0, 7, 8, 10, 11, 12
                                tempArray(i) = GetSpecialOutputFlags(3, False)
                            Case 1, 2, 3, 4, 5, 6, 9
                                ' GetLMTDHex gives a temperature difference, so it is scaled by
                                ' the delta-Rankine factor rather than converted with a scale
                                ' offset.
                                Temp = GetLMTDHex(Jct)
                                If ConvertUnits Then
                                    tempArray(i) = Temp * Units_Mod.Convert_From_DeltaRankine(Units)
                                Else
                                    tempArray(i) = Temp
                                End If
                            Case Else
                                WriteLog()
                                tempArray(i) = GetSpecialOutputFlags(3, False)
                        End Select
                    Else
                        If FlowRateVol > GetSpecialOutputFlags(0, True) Then
                            Temp = FlowRateVol
                            ' As in the second-stream inlet and outlet cases, stored values above
                            ' the threshold are scaled whether or not ConvertUnits is set.
                            tempArray(i) = Temp * Units_Mod.Convert_From_DeltaRankine(Units)
                        Else : tempArray(i) = FlowRateVol
                        End If
                    End If
                Next i
            ' Unlisted output codes put the fill value in every requested row, so no row keeps
            ' earlier contents.
            Case Else
                For i = StartRow To EndRow
                    tempArray(i) = GetSpecialOutputFlags(3, False)
                Next i
        End Select

    End Sub

     
End Module
