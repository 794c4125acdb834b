' Builds pump efficiency-versus-flow graph series for pumps in parallel or series, and assembles
' composite parallel-pump curve data by sweeping head. BuildPvSSeries_MultiPump_EfficiencyCurve
' fills one PvS_PumpWorkingData record per pump tag with speed, flow split and unit factors,
' samples efficiency across the instruction's flow range, and turns the sampled lists into
' AFTSeries. GetCompositeCurveRawData takes such records, which must already carry Speed,
' FactorFlowToMDot and FactorDPFromPSID, and returns composite flow against head plus each pump's
' share of flow. It logs its working into the instruction's CurveExplanation. Both read pump and
' pipe state through GlobalDeclarations and ComponentData, and the first may raise
' Instruction.NumberOfPointsPerCurve as a side effect.
Partial Module AFTGraphFunctions


    ''' <summary>
    ''' Returns one efficiency series per pump or a single combined series, depending on the curve
    ''' type and EnableMisaVoFeatures. It returns an empty list when there is nothing to plot. The
    ''' work runs in four passes over PumpCurveSetByTag: densities and speeds, flow split, unit
    ''' factors, then end of curve. The data loop and the drawing step follow, and the later passes
    ''' read values the earlier ones stored in PumpWorkingDataByTag.
    ''' </summary>
    Public Function BuildPvSSeries_MultiPump_EfficiencyCurve(ByVal Instruction As AFTGraphInstruction_PumpvSystem) As List(Of AFTSeries)

        'Efficiency vs. Flow

        Dim retreturn As New List(Of AFTSeries)
        Dim NumberOfPumpCurvesExist As Integer = Instruction.PumpCurveSetByTag.Count

        Dim FluidDensity As Single
        Dim PipeIndex As Integer

        Dim Flow As Single

        Dim IsSingleConfigOverallCurveViewable As Boolean
        Dim CurveFlowType As Integer

        ' Per-pump working state keyed by the same tags as Instruction.PumpCurveSetByTag; every
        ' later loop indexes it with those keys.
        Dim PumpWorkingDataByTag As Dictionary(Of Integer, PvS_PumpWorkingData)

        Dim xMin As Single
        Dim xMax As Single
        Dim FlowStep As Single

        Dim i As Integer

        ' Keyed by pump tag in the per-pump parallel path and by 0 for the single combined or
        ' series curve; FullListEfficiencies uses the same keys in step.
        Dim FullListFlows As Dictionary(Of Integer, List(Of Single))
        Dim FullListEfficiencies As Dictionary(Of Integer, List(Of Single))
        Dim NumberOfPoints As Integer

        ' Captures the point count before the end-of-curve pass can raise
        ' Instruction.NumberOfPointsPerCurve, so FlowStep stays based on the original count.
        Dim MasterNumberOfPointsPerCurve As Integer

        Dim DoShowOverallSystemCurve As Boolean
        Dim DoAllPumpsHaveUniqueCurveData As Boolean

        Dim SystemEffy As Single
        Dim SystemFlow As Single

        Dim GroupCount As Integer

        Dim GraphAtSpeed As Single

        Dim AddThisCount As Integer

        Dim FirstPump As PvS_PumpWorkingData

        ' ********************* INTIALIZE *****************************

        If NumberOfPumpCurvesExist = 0 OrElse GetAppNumber("") = 6 Or GetAppNumber("") = 20 Then
            ' Nothing is plotted when no pump curves are set or when GetAppNumber reports 6 or 20.
            Return retreturn
        End If

        If Instruction.PumpSysCurveType = AFTGraphInstruction_PumpvSystem.PumpSystemCurveTypeEnum.Parallel Then
            ' CurveFlowType 1 divides the flow range among the pumps; 0 runs the full range
            ' through each pump.
            CurveFlowType = 1
        Else
            CurveFlowType = 0
        End If

        DoAllPumpsHaveUniqueCurveData = False

        PumpWorkingDataByTag = New Dictionary(Of Integer, PvS_PumpWorkingData)

        For Each KEY As Integer In Instruction.PumpCurveSetByTag.Keys

            Dim PumpCr As New PvS_PumpWorkingData
            With PumpCr
                .PumpIndex = JctIndexFromTag(KEY)
                ' Despite its name, the flag turns True as soon as any one pump has efficiency
                ' data for its current configuration.
                If GlobalDeclarations.JctObj(.PumpIndex).JPump.EfficiencyDataExists(GlobalDeclarations.JctObj(.PumpIndex).JPump.CurrentConfig) = True Then DoAllPumpsHaveUniqueCurveData = True
            End With
            PumpWorkingDataByTag.Add(KEY, PumpCr)

        Next

        ' With no efficiency data on any pump the empty list is returned before any unit factors
        ' are computed.
        If DoAllPumpsHaveUniqueCurveData = False Then Return retreturn



        Dim TotSystemFlowAtPumpsSpeedCalc As Single
        TotSystemFlowAtPumpsSpeedCalc = 0
        With Instruction

            For Each KEY As Integer In .PumpCurveSetByTag.Keys

                With PumpWorkingDataByTag(KEY)

                    ' Abs removes the sign stored with the connected pipe index so it can index
                    ' PipeObj.
                    PipeIndex = System.Math.Abs(GlobalDeclarations.JctObj(.PumpIndex).PipeIndex(1))

                    If ComponentData.SystemData.VariableProperties = 0 Then
                        FluidDensity = ComponentData.SystemData.Density * Units_Mod.Convert_To_lbm_ft3(ComponentData.SystemData.DensityUnits)
                    Else
                        ' FluidDensity is overwritten on each pass; after this loop it holds the
                        ' value for the last pump visited, and the factor pass below reads that
                        ' value.
                        FluidDensity = SolveMod.GetRhoAtJct(.PumpIndex, PipeIndex)
                    End If

                    ' Feet To Pressure
                    .HToP = FluidDensity * ComponentData.SystemData.Gravity * 0.0069444438888889

                    ' HToP above depends on this pump's FluidDensity and is kept per pump for the
                    ' pressure conversions below.
                    .Speed = GetPumpSpeedLocal(.PumpIndex, False)

                    ' The outlet flows are summed so the next loop can turn each pump's flow into
                    ' a fraction of the total.
                    TotSystemFlowAtPumpsSpeedCalc = TotSystemFlowAtPumpsSpeedCalc + GlobalDeclarations.PipeObj(PipeIndex).OutputFlowPipe

                End With

            Next

            For Each KEY As Integer In .PumpCurveSetByTag.Keys

                With PumpWorkingDataByTag(KEY)

                    If Instruction.CurveGenerationType = AFTGraphInstruction_PumpvSystem.PumpSystemCurveGenerationEnum.Enhanced And CurveFlowType = 1 Then 'Parallel

                        PipeIndex = System.Math.Abs(GlobalDeclarations.JctObj(.PumpIndex).PipeIndex(1))
                        ' Enhanced parallel curves split by actual solved flow: outlet flows of 30
                        ' and 10 give factors 0.75 and 0.25.
                        .FlowSplitFactor = GlobalDeclarations.PipeObj(PipeIndex).OutputFlowPipe / TotSystemFlowAtPumpsSpeedCalc

                    Else

                        ' Otherwise every pump gets an even share, for example 0.5 each with two
                        ' pumps.
                        .FlowSplitFactor = 1 / NumberOfPumpCurvesExist

                    End If

                End With

            Next

            IsSingleConfigOverallCurveViewable = False
            IsSingleConfigOverallCurveViewable = CheckPumpCurvesIdentical(Instruction)
            ' The second assignment replaces the first, so the flag reflects only
            ' CheckPumpCurvesIdentical.
            MasterNumberOfPointsPerCurve = .NumberOfPointsPerCurve

            Select Case CurveFlowType

                Case 1  'flow is split among all Pumps that have a curve 

                    ' In parallel, the range is per pump: FlowRange 0 to 1200 with two pumps gives
                    ' xMin 0 and xMax 600.
                    xMin = .FlowRange.Item2 / .PumpCurveSetByTag.Count
                    xMax = .FlowRange.Item3 / .PumpCurveSetByTag.Count

                Case 0  'flow is the same for all Pumps that have a curve 

                    xMin = .FlowRange.Item2
                    xMax = .FlowRange.Item3

            End Select

            ' FlowStep spans the range in MasterNumberOfPointsPerCurve points: 0 to 600 with 201
            ' points gives a step of 3.
            FlowStep = (xMax - xMin) / (MasterNumberOfPointsPerCurve - 1)


            '*************************** GET CONVERSION FACTORS *************************
            For Each KEY As Integer In .PumpCurveSetByTag.Keys

                With PumpWorkingDataByTag(KEY)

                    ' FactorFlow maps a graph-unit flow into the pump's own flow units, going
                    ' through cfs or lbm/s. It uses FluidDensity when volume and mass flow types
                    ' differ.
                    Select Case GlobalDeclarations.JctObj(.PumpIndex).JPump.FlowType
                        Case VolMassFlowType.TYPE_VOLFLOW
                            Select Case Instruction.FlowType
                                Case GlobalDeclarations.FlowTypeEnum.TYPE_VOLFLOW
                                    .FactorFlow = (Units_Mod.Convert_From_CFS(GlobalDeclarations.JctObj(.PumpIndex).JPump.FlowUnits) * Units_Mod.Convert_To_CFS(Instruction.FlowUnits))
                                Case GlobalDeclarations.FlowTypeEnum.TYPE_MASSFLOW
                                    .FactorFlow = (Units_Mod.Convert_From_CFS(GlobalDeclarations.JctObj(.PumpIndex).JPump.FlowUnits) * (Units_Mod.Convert_To_lbm_s(Instruction.FlowUnits, -1) / FluidDensity))
                            End Select
                        Case VolMassFlowType.TYPE_MASSFLOW
                            Select Case Instruction.FlowType
                                Case GlobalDeclarations.FlowTypeEnum.TYPE_VOLFLOW
                                    .FactorFlow = (Units_Mod.Convert_from_lbm_s(GlobalDeclarations.JctObj(.PumpIndex).JPump.FlowUnits, -1, -1, -1) * (Units_Mod.Convert_To_CFS(Instruction.FlowUnits) * FluidDensity))
                                Case GlobalDeclarations.FlowTypeEnum.TYPE_MASSFLOW
                                    .FactorFlow = (Units_Mod.Convert_from_lbm_s(GlobalDeclarations.JctObj(.PumpIndex).JPump.FlowUnits, -1, -1, -1) * Units_Mod.Convert_To_lbm_s(Instruction.FlowUnits, -1))
                            End Select
                    End Select

                    ' FactorFlowToMDot turns a graph-unit flow into the mass-flow basis that is
                    ' passed to GetPumpEfficiency here and to FindPumpFlowForGivenDP in
                    ' GetCompositeCurveRawData.
                    Select Case Instruction.FlowType
                        Case GlobalDeclarations.FlowTypeEnum.TYPE_VOLFLOW
                            .FactorFlowToMDot = Units_Mod.Convert_To_CFS(Instruction.FlowUnits) * FluidDensity
                        Case GlobalDeclarations.FlowTypeEnum.TYPE_MASSFLOW
                            .FactorFlowToMDot = Units_Mod.Convert_To_lbm_s(Instruction.FlowUnits, -1)
                    End Select

                    ' FactorDp maps the pump's pressure units to the graph's. HToP bridges head in
                    ' feet and pressure when one side is head and the other is pressure.
                    Select Case GlobalDeclarations.JctObj(.PumpIndex).JPump.PressureType
                        Case PressureTypes.TYPE_HGL
                            Select Case Instruction.PressureType
                                Case GlobalDeclarations.PressureTypeEnum.TYPE_HGL
                                    .FactorDp = Units_Mod.Convert_To_Feet(GlobalDeclarations.JctObj(.PumpIndex).JPump.PressureUnits) * Units_Mod.Convert_From_Feet(Instruction.PressureUnits)
                                Case GlobalDeclarations.PressureTypeEnum.TYPE_PRESSURE
                                    .FactorDp = Units_Mod.Convert_To_Feet(GlobalDeclarations.JctObj(.PumpIndex).JPump.PressureUnits) * .HToP * Units_Mod.ConvertPressure(1, "", Instruction.PressureUnits, -1)
                            End Select
                        Case PressureTypes.TYPE_PRESSURE
                            Select Case Instruction.PressureType
                                Case GlobalDeclarations.PressureTypeEnum.TYPE_HGL
                                    .FactorDp = Units_Mod.ConvertPressure(1, GlobalDeclarations.JctObj(.PumpIndex).JPump.PressureUnits, "", -1) / .HToP * Units_Mod.Convert_From_Feet(Instruction.PressureUnits)
                                Case GlobalDeclarations.PressureTypeEnum.TYPE_PRESSURE
                                    .FactorDp = Units_Mod.ConvertPressure(1, GlobalDeclarations.JctObj(.PumpIndex).JPump.PressureUnits, Instruction.PressureUnits, -1)
                            End Select
                    End Select

                    ' FactorDPFromPSID turns a psid value into graph pressure units.
                    ' GetCompositeCurveRawData relies on it for shutoff head and composite head.
                    Select Case Instruction.PressureType
                        Case GlobalDeclarations.PressureTypeEnum.TYPE_HGL
                            .FactorDPFromPSID = Units_Mod.Convert_From_Feet(Instruction.PressureUnits) / .HToP
                        Case GlobalDeclarations.PressureTypeEnum.TYPE_PRESSURE
                            .FactorDPFromPSID = Units_Mod.ConvertPressure(1, "", Instruction.PressureUnits, -1)
                    End Select

                End With

            Next

            '*************************** GET "EndOfCurve" *************************
            For Each KEY As Integer In .PumpCurveSetByTag.Keys

                With PumpWorkingDataByTag(KEY)

                    ' Speed is read again and the end-of-curve flags are reset so that nothing
                    ' left over from an earlier call affects the data loop.
                    .Speed = GetPumpSpeedLocal(.PumpIndex, False)
                    .PumpAtEndOfCurve = False
                    .DoesPumpNeedCurve = False

                    If Instruction.ShowEfficiencyCurves = True Then
                        ' This check uses configuration 0, while the earlier data check used the
                        ' pump's current configuration.
                        If GlobalDeclarations.JctObj(.PumpIndex).JPump.EfficiencyDataExists(0) = True Then .DoesPumpNeedCurve = True
                    End If

                    ' Dividing by FactorFlow brings the adjusted end of curve into graph flow
                    ' units so it can be compared directly with the sampled Flow.
                    .EndOfCurve = GlobalDeclarations.JctObj(.PumpIndex).JPump.GetEndOfCurveAdjusted() / .FactorFlow

                End With

            Next

            ' With this feature on, the point count may grow so the sampling reaches every pump's
            ' end of curve. FlowStep does not change, so the extra points run past xMax at the
            ' same spacing.
            If GlobalDeclarations.EnableMisaVoFeatures = True Then

                For Each KEY As Integer In .PumpCurveSetByTag.Keys

                    With PumpWorkingDataByTag(KEY)
                        ' An EndOfCurve of 0 or less leaves the point count alone.
                        If .EndOfCurve > 0 Then

                            Select Case CurveFlowType
                                Case 1  'flow is split among all Pumps that have a curve 

                                    ' In parallel xMin, FlowStep and EndOfCurve are all per pump.
                                    ' Example: EndOfCurve 600, xMin 0 and step 3 give 201.
                                    NumberOfPoints = CInt(((.EndOfCurve - xMin) / FlowStep) + 1)

                                Case 0  'flow is the same for all Pumps that have a curve 

                                    ' Example: EndOfCurve 900, xMin 0 and step 3 give 301 points.
                                    NumberOfPoints = CInt(((.EndOfCurve - xMin) / FlowStep) + 1)

                            End Select

                            ' This changes the caller's Instruction. A count equal to the current
                            ' one is written back unchanged, and a lower one is ignored.
                            If NumberOfPoints > (Instruction.NumberOfPointsPerCurve - 1) Then Instruction.NumberOfPointsPerCurve = NumberOfPoints
                        End If

                    End With

                Next
            End If

        End With

        ' Default is one combined curve; the per-pump parallel path below switches this off.
        DoShowOverallSystemCurve = True

        ' ********************** DATA LOOP *****************************

        FullListFlows = New Dictionary(Of Integer, List(Of Single))
        FullListEfficiencies = New Dictionary(Of Integer, List(Of Single))

        ' The loop runs NumberOfPointsPerCurve + 1 times. With 201 points, xMin 0 and step 3, Flow
        ' goes from 0 to 603.
        For i = 1 To Instruction.NumberOfPointsPerCurve + 1

            Flow = ((i - 1) * FlowStep) + xMin

            Select Case CurveFlowType

                Case 1  'Parallel

                    ' Used below to average the summed pump efficiencies.
                    AddThisCount = NumberOfPumpCurvesExist

                    If GlobalDeclarations.EnableMisaVoFeatures = True Then

                        DoShowOverallSystemCurve = False

                        For Each Key2 As Integer In Instruction.PumpCurveSetByTag.Keys
                            With PumpWorkingDataByTag(Key2)

                                ' A pump is held at its end of curve once Flow passes it; an
                                ' EndOfCurve of 0 or less never clamps.
                                If Flow > .EndOfCurve And .EndOfCurve > 0 Then
                                    .FlowToUse = .EndOfCurve
                                    .PumpAtEndOfCurve = True
                                Else
                                    .FlowToUse = Flow
                                End If

                                ' GetPumpEfficiency's result is scaled by 100 to a percentage, and
                                ' negative values are floored at 0.
                                .Efficiency = GlobalDeclarations.JctObj(.PumpIndex).JPump.GetPumpEfficiency(.FlowToUse * .FactorFlowToMDot, True) * 100
                                If .Efficiency < 0 Then .Efficiency = 0

                            End With

                        Next Key2

                        ' Lists are created lazily per tag, so a pump that never passes the checks
                        ' below still gets an empty list.
                        For Each Key2 As Integer In Instruction.PumpCurveSetByTag.Keys

                            If FullListFlows.ContainsKey(Key2) = False Then
                                FullListFlows.Add(Key2, New List(Of Single))
                                FullListEfficiencies.Add(Key2, New List(Of Single))
                            End If

                            With PumpWorkingDataByTag(Key2)

                                ' xMax is per pump here, so multiplying by the pump count compares
                                ' Flow against the full range.
                                If Flow <= xMax * NumberOfPumpCurvesExist Then
                                    ' A clamped pump still passes, because FlowToUse then equals
                                    ' EndOfCurve, so its last point repeats for each later Flow.
                                    If .FlowToUse <= .EndOfCurve Then

                                        FullListFlows.Item(Key2).Add(.FlowToUse)
                                        FullListEfficiencies.Item(Key2).Add(.Efficiency)
                                        .LastFlow = .FlowToUse
                                        .LastEff = .Efficiency

                                    End If
                                End If

                            End With

                        Next Key2

                    Else
                        SystemEffy = 0
                        SystemFlow = 0

                        If FullListFlows.ContainsKey(0) = False Then
                            FullListFlows.Add(0, New List(Of Single))
                            FullListEfficiencies.Add(0, New List(Of Single))
                        End If

                        For Each Key2 As Integer In Instruction.PumpCurveSetByTag.Keys
                            With PumpWorkingDataByTag(Key2)

                                ' Each pump is held at its own end of curve; Flow stays the
                                ' sampled flow for the pumps after it.
                                If Flow > .EndOfCurve And .EndOfCurve > 0 Then .FlowToUse = .EndOfCurve Else .FlowToUse = Flow

                                ' Per-pump flow is FlowSplitFactor * N * FlowToUse. With an even
                                ' split this equals FlowToUse. With a split of 0.75, 2 pumps and
                                ' FlowToUse 100 it gives 150.
                                .Efficiency = GlobalDeclarations.JctObj(.PumpIndex).JPump.GetPumpEfficiency(.FlowSplitFactor * NumberOfPumpCurvesExist * .FlowToUse * .FactorFlowToMDot, True) * 100
                                If .Efficiency < 0 Then .Efficiency = 0
                                SystemEffy = SystemEffy + .Efficiency
                                ' With an even split across 2 pumps and FlowToUse 100, each adds
                                ' 100 and SystemFlow becomes 200, the total through the pumps.
                                SystemFlow = SystemFlow + .FlowSplitFactor * NumberOfPumpCurvesExist * .FlowToUse

                            End With

                        Next Key2

                        FullListFlows(0).Add(SystemFlow)
                        ' The combined efficiency is a plain average over the pumps, not weighted
                        ' by each pump's flow.
                        FullListEfficiencies(0).Add(SystemEffy / AddThisCount)

                    End If


                Case 0  'Series
                    ' Only the first Pump is sampled
                    For Each KEY As Integer In Instruction.PumpCurveSetByTag.Keys
                        ' Only the first tag in dictionary order is used; in series every pump
                        ' sees the same Flow, so only that pump's efficiency is plotted.
                        FirstPump = PumpWorkingDataByTag(KEY)
                        Exit For
                    Next

                    If FullListFlows.ContainsKey(0) = False Then
                        FullListFlows.Add(0, New List(Of Single))
                        FullListEfficiencies.Add(0, New List(Of Single))
                    End If

                    FirstPump.Efficiency = GlobalDeclarations.JctObj(FirstPump.PumpIndex).JPump.GetPumpEfficiency(Flow * FirstPump.FactorFlowToMDot, True) * 100
                    If FirstPump.Efficiency < 0 Then FirstPump.Efficiency = 0
                    ' The x value is the sampled Flow itself, with no split or clamping.
                    FullListFlows(0).Add(Flow)
                    FullListEfficiencies(0).Add(FirstPump.Efficiency)

            End Select

        Next

        '**********************  DRAW GRAPH *****************************
        GroupCount = 1

        ' In the combined and series paths key 0 is the only key, so a single series is produced.
        For Each KEY As Integer In FullListFlows.Keys

            If DoShowOverallSystemCurve = True Then
                If FullListFlows(0).Count < 0 Then
                    Exit For
                End If
            Else
                ' In per-pump mode, once one series exists and the curves are identical, the first
                ' pump with points and DoesPumpNeedCurve ends the loop, so identical pumps yield
                ' one series.
                If (PumpWorkingDataByTag(KEY).DoesPumpNeedCurve And FullListFlows(KEY).Count > 0) AndAlso (IsSingleConfigOverallCurveViewable And retreturn.Count > 0) Then
                    Exit For
                End If
            End If

            Dim skey As Integer

            If DoShowOverallSystemCurve = True Then
                skey = 0
            Else
                skey = KEY
            End If

            ' For the combined curve the label uses the speed of the last pump in dictionary
            ' order.
            If skey = 0 Then
                For Each pKeySPd As Integer In PumpWorkingDataByTag.Keys
                    GraphAtSpeed = PumpWorkingDataByTag(pKeySPd).Speed
                Next
            Else
                GraphAtSpeed = PumpWorkingDataByTag(KEY).Speed
            End If

            ' The label joins the key, "Efficiency", "A" and the speed times 100; key 0 at Speed 1
            ' gives "0:Efficiency:A:100%".
            Dim result2 As String = skey & ":Efficiency:A:" & GraphAtSpeed * 100 & "%"

            ' The series passes the lists built in the data loop as its x and y values.
            Dim Filter As New AFTSeries(result2, FullListFlows(skey), FullListEfficiencies(skey), Nothing, GlobalDeclarations.GraphTypeEnum.PumpVsSystemCurve, 2) 'Label, XValues, YValues, ByVal GraphTypeTag, SourceSection

            retreturn.Add(Filter)

        Next KEY

        Graph.FormGraphCancel.DisplayStatus("", True)

        Return retreturn

    End Function

    ''' <summary>
    ''' Builds composite parallel curve data by sweeping head from the highest shutoff head down to
    ''' zero in 201 levels. At each level it finds every pump's flow, sums the flows and records
    ''' each pump's share. Group 1 of the result is composite flow against head; groups 2 onward
    ''' hold each pump's split fraction against composite flow. ErrFlag is passed by reference to
    ''' every FindPumpFlowForGivenDP call.
    ''' </summary>
    Private Function GetCompositeCurveRawData(ByVal PumpWorkingDataByTag As Dictionary(Of Integer, PvS_PumpWorkingData), ByRef Instruction As AFTGraphInstruction_PumpvSystem, ByRef ErrFlag As Boolean, ByVal GetCorrectedCurve As Boolean) As RawDataSet

        Dim SBuild As Text.StringBuilder = Instruction.CurveExplanation
        Dim CompositeCurveRawData As New RawDataSet
        Dim MDot_Array() As Single 'Composite head at each point, in graph units
        Dim Split_Array() As Single 'Composite flow at each point, in graph units
        ' Holds split fractions per pump and level, or -1 where the head is above that pump's
        ' shutoff.
        Dim AllPumpsFlowAtGivenHead As Dictionary(Of Integer, Single())
        ' Holds each pump's flow per head level in the mass-flow basis: 0 at shutoff and -1 above
        ' shutoff.
        Dim AllPumpsFlowAtGivenHead_ForMath As Dictionary(Of Integer, Single())
        Dim AllPumpsShutoffHead As Dictionary(Of Integer, Single)
        Dim HeadAtShutoff As Single
        Const NumberOfPointsPerCurve As Integer = 200 'sets the graphs resolution
        Dim StartNumberOfSystemsEndOfCurve As Integer
        Dim FlowArray() As Single
        Dim SplitArray() As Single
        Dim ShutoffHead As Single

        ' One Y group for the composite curve plus one per pump.
        CompositeCurveRawData.ResetNumYGroups(PumpWorkingDataByTag.Count + 1)

        Dim CorrectedCompositeCurveRawData As New RawDataSet
        If GetCorrectedCurve = True Then CorrectedCompositeCurveRawData.ResetNumYGroups(PumpWorkingDataByTag.Count + 1)

        ' With fewer than two pumps there is nothing to combine, so the groups are set but no
        ' points are added.
        If Not (PumpWorkingDataByTag.Count > 1) Then
            CommonFiles.WriteLog()
            Return CompositeCurveRawData
        End If

        ReDim MDot_Array(NumberOfPointsPerCurve)
        ReDim Split_Array(NumberOfPointsPerCurve)
        AllPumpsFlowAtGivenHead_ForMath = New Dictionary(Of Integer, Single())
        AllPumpsFlowAtGivenHead = New Dictionary(Of Integer, Single())
        AllPumpsShutoffHead = New Dictionary(Of Integer, Single)

        For Each pKeySPd As Integer In PumpWorkingDataByTag.Keys
            ' Each ReDim creates a new array, so every pump gets its own arrays rather than
            ' sharing one.
            ReDim FlowArray(NumberOfPointsPerCurve)
            AllPumpsFlowAtGivenHead_ForMath.Add(pKeySPd, FlowArray)
            ReDim SplitArray(NumberOfPointsPerCurve)
            AllPumpsFlowAtGivenHead.Add(pKeySPd, SplitArray)
            AllPumpsShutoffHead.Add(pKeySPd, 0)
        Next


        ' SBuild refers to the instruction's own StringBuilder, so everything appended here ends
        ' up in Instruction.CurveExplanation.
        SBuild.AppendLine().AppendLine()
        SBuild.AppendLine("*** Creating " & If(GetCorrectedCurve = True, "Corrected ", "") & "Composite " & PumpTypeText & " Curve ***")
        SBuild.AppendLine().Append("Shutoff Pressure/Head")

        HeadAtShutoff = 0

        'First - Determine actual head at Shutoff. This is the HIGHEST head. 
        For Each pKeySPd As Integer In PumpWorkingDataByTag.Keys
            With PumpWorkingDataByTag(pKeySPd)
                'Determine Shutoff pressure for the pump curve

                ShutoffHead = PumpDP(.PumpIndex, 0, True, False, .Speed, False, False)
                ' The value is PumpDP at zero flow and the pump's Speed, logged as psid and again
                ' in graph units through FactorDPFromPSID.
                AllPumpsShutoffHead(pKeySPd) = ShutoffHead

                Dim StringValue As String = vbTab & GlobalDeclarations.JctObj(.PumpIndex).NumberAndName(True, 1, True) & "  " &
                      FormattedNumber(ShutoffHead, ShutoffHead, ShutoffHead, -1) & " psid (" & FormattedNumber(ShutoffHead * .FactorDPFromPSID, ShutoffHead * .FactorDPFromPSID, ShutoffHead * .FactorDPFromPSID, -1) & ")"

                SBuild.Append(vbCrLf & StringValue)

                ' The sweep starts at the highest shutoff head, so pumps with lower shutoff join
                ' the curve only as the head drops.
                HeadAtShutoff = Maximum(HeadAtShutoff, ShutoffHead)
            End With
        Next

        ' Starting at 1 forces the count at the top level. Afterwards it is recounted each level
        ' while above 0, tracking pumps still above their shutoff, and it stays at 0 once every
        ' pump is valid.
        StartNumberOfSystemsEndOfCurve = 1

        SBuild.AppendLine().AppendLine()
        SBuild.Append("dP(psid), [mdot, split" & If(GetCorrectedCurve = True, ", dPmod]", "]") & "CompFlow (graph units), CompHead (graph units)")

        'Step 1 for Each head, determine which curves are valid, and their split and flow at the head
        For Head As Integer = NumberOfPointsPerCurve To 0 Step -1

            ' Levels are even fractions of the top head: level 100 of 200 with HeadAtShutoff 80
            ' gives 40.
            Dim CurveHead As Single = CSng(Head / NumberOfPointsPerCurve * HeadAtShutoff)

            For Each pKeySPd As Integer In PumpWorkingDataByTag.Keys
                With PumpWorkingDataByTag(pKeySPd)

                    If NearRealNumbers(AllPumpsShutoffHead(pKeySPd), CurveHead, 0.99999) = True Then
                        'Shutoff condition
                        AllPumpsFlowAtGivenHead_ForMath(pKeySPd)(Head) = 0

                    ElseIf CurveHead >= AllPumpsShutoffHead(pKeySPd) Then
                        'Bounds checking
                        AllPumpsFlowAtGivenHead_ForMath(pKeySPd)(Head) = -1

                    Else
                        ' Lower levels pass the flow found one level higher, which is already
                        ' filled because the loop runs downward. The top level passes 0 instead.
                        If Head = NumberOfPointsPerCurve Then

                            AllPumpsFlowAtGivenHead_ForMath(pKeySPd)(Head) = FindPumpFlowForGivenDP(.PumpIndex, .Speed, CurveHead, ErrFlag, 0, False, Nothing)

                        ElseIf GetCorrectedCurve = True Then

                            AllPumpsFlowAtGivenHead_ForMath(pKeySPd)(Head) = FindPumpFlowForGivenDP(.PumpIndex, .Speed, CurveHead, ErrFlag, AllPumpsFlowAtGivenHead_ForMath(pKeySPd)(Head + 1), GetCorrectedCurve, Instruction.GetPumpStationData(pKeySPd).PumpStationPipingdP)

                        Else

                            'the last false is do not do the Corrected Curve
                            AllPumpsFlowAtGivenHead_ForMath(pKeySPd)(Head) = FindPumpFlowForGivenDP(.PumpIndex, .Speed, CurveHead, ErrFlag, AllPumpsFlowAtGivenHead_ForMath(pKeySPd)(Head + 1), False, Nothing)

                        End If

                    End If

                    ' Each pump adds the head converted by its own FactorDPFromPSID, and the
                    ' division after the loop averages these; with equal factors the result is
                    ' just CurveHead in graph units.
                    MDot_Array(Head) = MDot_Array(Head) + (CurveHead * .FactorDPFromPSID)

                    If AllPumpsFlowAtGivenHead_ForMath(pKeySPd)(Head) > 0 Then
                        'Prevents passing of negative value as the 0 datasets do not have negative values in there and if the flow is less than 0 it makes the graph look ilke it goes backwards
                        Split_Array(Head) = Split_Array(Head) + ((AllPumpsFlowAtGivenHead_ForMath(pKeySPd)(Head) / .FactorFlowToMDot))
                    End If

                End With

            Next

            ' The averaged head becomes the Y value of the composite point at this level.
            MDot_Array(Head) = MDot_Array(Head) / PumpWorkingDataByTag.Count

            If StartNumberOfSystemsEndOfCurve > 0 Then
                StartNumberOfSystemsEndOfCurve = 0
                For Each pKeySPd As Integer In PumpWorkingDataByTag.Keys
                    If AllPumpsFlowAtGivenHead_ForMath(pKeySPd)(Head) < 0 Then
                        StartNumberOfSystemsEndOfCurve = StartNumberOfSystemsEndOfCurve + 1
                    End If

                Next
            End If

            Dim ExceedsValidSystemFlow As Boolean = True

            Dim S As String = ""
            For Each pKeySPd As Integer In PumpWorkingDataByTag.Keys
                With PumpWorkingDataByTag(pKeySPd)
                    ' Pumps above shutoff are marked -1. When total flow is 0, the valid pumps
                    ' share evenly: 3 pumps with 1 above shutoff give 0.5 each. A lone valid pump
                    ' gets 1.
                    If AllPumpsFlowAtGivenHead_ForMath(pKeySPd)(Head) < 0 Then
                        AllPumpsFlowAtGivenHead(pKeySPd)(Head) = -1
                    ElseIf Split_Array(Head) = 0 Then
                        AllPumpsFlowAtGivenHead(pKeySPd)(Head) = 1 / (PumpWorkingDataByTag.Count - StartNumberOfSystemsEndOfCurve)
                    ElseIf (PumpWorkingDataByTag.Count - StartNumberOfSystemsEndOfCurve) = 1 Then
                        AllPumpsFlowAtGivenHead(pKeySPd)(Head) = 1
                    Else
                        ' Otherwise the share is the pump's graph-unit flow over the total: 30 and
                        ' 10 give 0.75 and 0.25.
                        AllPumpsFlowAtGivenHead(pKeySPd)(Head) = (AllPumpsFlowAtGivenHead_ForMath(pKeySPd)(Head) / .FactorFlowToMDot) / Split_Array(Head)
                    End If
                    ' ExceedsValidSystemFlow only suppresses the separator before the first pump's
                    ' values in the log line.
                    S = S & If(ExceedsValidSystemFlow = False, ",    ", "") & AllPumpsFlowAtGivenHead_ForMath(pKeySPd)(Head).ToString & ", " & AllPumpsFlowAtGivenHead(pKeySPd)(Head).ToString
                    ' The corrected log adds the station piping dP, interpolated at the pump's
                    ' flow.
                    If GetCorrectedCurve = True Then S = S & ", " & Instruction.GetPumpStationData(pKeySPd).PumpStationPipingdP.GetInterpolatedValue(AllPumpsFlowAtGivenHead_ForMath(pKeySPd)(Head), 1, True, False, 0).ToString
                    ExceedsValidSystemFlow = False
                End With
            Next
            S = S & ",    " & Split_Array(Head).ToString & ", " & MDot_Array(Head).ToString
            SBuild.Append(vbCrLf & S)

        Next

        CompositeCurveRawData.ClearAllXYData()
        ' Points are added from the shutoff level down to zero head, so the composite curve runs
        ' from low flow to high flow. Per-pump groups follow dictionary key order.
        For N As Integer = NumberOfPointsPerCurve To 0 Step -1           'Each point in overall curve.
            CompositeCurveRawData.AddXYData(Split_Array(N), MDot_Array(N), 1, 0, False)

            Dim N2 As Integer = 1

            For Each pKeySPd As Integer In PumpWorkingDataByTag.Keys
                CompositeCurveRawData.AddXYData(Split_Array(N), AllPumpsFlowAtGivenHead(pKeySPd)(N), N2 + 1, -1, False)
                N2 += 1
            Next

        Next

        ' Only the uncorrected dataset object is returned; in corrected mode its points come from
        ' the corrected flows.
        Return CompositeCurveRawData

    End Function

End Module
