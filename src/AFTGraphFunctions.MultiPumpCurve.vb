' Builds the plotted pump-curve series for a pump-vs-system graph of several pumps run in series
' or in parallel, and returns them as AFTSeries. Each pump gets a PvS_PumpWorkingData entry keyed
' by its junction tag, which collects its density, conversion factors, speed and end of curve. A
' flow sweep over the instruction's range then fills flow and head lists. When the curves are
' identical, one pump's head is scaled into curves for combinations of 1 to N pumps; otherwise
' each pump is computed on its own. Points are fed to Instruction.AORPORProc in the order AddPump,
' ProcessPoints, FinalizePoints, and legend-labelled series are built for the catalog and
' corrected curves.
Option Strict Off
Option Explicit On


Partial Module AFTGraphFunctions

    '*****************************************************************************************
    '*Function Name: BuildPvSSeries_MultiPump_PumpCurve()													 *
    '*                                                                                        *
    '*Description: This function is used to build the series of a pump vs. system graph where*
    '*              only the pump curve is plotted.                                           *
    '*                                                                                        *
    '*****************************************************************************************
    Public Function BuildPvSSeries_MultiPump_PumpCurve(Instruction As AFTGraphInstruction_PumpvSystem, ShowCorrected As Boolean, ShowOriginalCurves As Boolean, PumpSpeed As Graph.AORPORProcessor.PumpSpeedEnum) As List(Of AFTSeries)
        ' Stays empty, and is returned that way, unless the SameCurves block further down runs.
        Dim Series As New List(Of AFTSeries)

        'Store the internally used variables in the local enumerated variables
        Dim NumberOfCurves As Integer = Instruction.PumpCurveSetByTag.Count
        Dim NumberOfPtsPerCurve As Integer = Instruction.NumberOfPointsPerCurve
        Dim PumpOrientation As Integer
        ' Orientation 1 means parallel; every other curve type is handled as series (0).
        If Instruction.PumpSysCurveType = AFTGraphInstruction_PumpvSystem.PumpSystemCurveTypeEnum.Parallel Then
            PumpOrientation = 1
        Else
            PumpOrientation = 0
        End If

        ' Only the explanation text is written here; the per-pump lines are added in the loop
        ' below.
        Instruction.CurveExplanation.Append(ControlChars.Cr & PumpTypeText & "s included in curve:")

        'For each pump in the system, create a PumpWorkingData class for the iteration calculations
        Dim PumpWorkData As New Dictionary(Of Integer, PvS_PumpWorkingData) 'PumpWorkingData in AFTGraphFunctions Module (Jct number, data)
        For Each PSCurveTag As Integer In Instruction.PumpCurveSetByTag.Keys
            Dim PumpData As New PvS_PumpWorkingData

            With PumpData
                ' PumpWorkData is keyed by junction tag, while PumpIndex holds the array index
                ' that JctObj and the pump routines need.
                .PumpIndex = JctIndexFromTag(PSCurveTag)
                If EnableMisaVoFeatures Then
                    ' Station data is only loaded under EnableMisaVoFeatures.
                    .PumpStationInfo = Instruction.GetPumpStationData(PSCurveTag)
                End If
            End With
            Instruction.CurveExplanation.Append(ControlChars.Cr & ControlChars.Tab & JctObj(PumpData.PumpIndex).NumberAndName(True, 1, True))
            ' Adding in PumpCurveSetByTag key order lets the loops below look up every key of that
            ' set here.
            PumpWorkData.Add(PSCurveTag, PumpData)
        Next

        'Get the conversion data for each pump to process points
        Dim Density As Single
        For Each Tag As Integer In PumpWorkData.Keys

            With PumpWorkData(Tag)
                ' With constant properties, every pump shares the system density converted by
                ' Convert_To_lbm_ft3. Otherwise each pump's density is read at its junction
                ' through its first pipe, PipeIndex(1), taken as an absolute value.
                If ComponentData.SystemData.VariableProperties = 0 Then
                    Density = ComponentData.SystemData.Density * Convert_To_lbm_ft3(ComponentData.SystemData.DensityUnits)
                Else
                    Density = GetRhoAtJct(.PumpIndex, Math.Abs(JctObj(.PumpIndex).PipeIndex(1)))
                End If

                ' HToP is density times gravity times a fixed factor. It is set once per pump and
                ' does not change during the sweep.
                .HToP = Density * ComponentData.SystemData.Gravity * 0.0069444438888889

            End With

        Next

        'Declare Variables
        Dim SameCurves As Boolean = (PumpWorkData.Count > 0)
        For Each PCTag As Integer In Instruction.PumpCurveSetByTag.Keys
            If JctObj(PumpWorkData(PCTag).PumpIndex).JPump.PumpType > 0 Then SameCurves = False
        Next
        ' Chooses the path for the whole sweep: one shared DP from the first pump, or a separate
        ' DP for each pump.
        Dim CurvesIdentical As Boolean = CheckPumpCurvesIdentical(Instruction)
        Dim StartingFlow As Single
        Dim EndingFlow As Single
        Select Case PumpOrientation
            Case 1
                ' For parallel pumps the range is split evenly. For example, a range of 0 to 900
                ' with 3 pumps gives 0 to 300 per curve.
                StartingFlow = Instruction.FlowRange.Item2 / NumberOfCurves
                EndingFlow = Instruction.FlowRange.Item3 / NumberOfCurves
            Case 0
                StartingFlow = Instruction.FlowRange.Item2
                EndingFlow = Instruction.FlowRange.Item3
        End Select
        ' The increment comes from the unshifted range, so the zero-start shift below moves every
        ' point up by one increment. With 0 to 300 and 10 points the increment is 33.33, and the
        ' flows then run from 33.33 to 333.33.
        Dim FlowIncrement As Single = (EndingFlow - StartingFlow) / (NumberOfPtsPerCurve - 1)
        'If No flow was entered, offset starting point  (EnableMisaVoFeatures) added to remove unwanted low point at the start of the composite curve
        If StartingFlow = 0 And Not EnableMisaVoFeatures Then StartingFlow = FlowIncrement

        ' After the first density loop, Density holds only the last pump's value. With variable
        ' properties it is therefore read again for each pump before the factors are computed.
        For Each PCTag As Integer In Instruction.PumpCurveSetByTag.Keys
            ' With variable properties each pump gets its own density, as in the loop above.
            If ComponentData.SystemData.VariableProperties <> 0 Then Density = GetRhoAtJct(PumpWorkData(PCTag).PumpIndex, Math.Abs(JctObj(PumpWorkData(PCTag).PumpIndex).PipeIndex(1)))
            ' The speed loop reads .FactorFlow and the sweep reads .FactorFlowToMDot and
            ' .FactorDPFromPSID, so this call has to come before both.
            GetPumpConversionFactors(Instruction, PumpWorkData(PCTag), Density)
        Next

        For Each PCTag As Integer In Instruction.PumpCurveSetByTag.Keys
            With PumpWorkData(PCTag)
                Dim CurrentSpeed As Single = GetPumpSpeedLocal(.PumpIndex, False)
                ' Reset on each call, because only the non-identical sweep sets it.
                .PumpAtEndOfCurve = False
                Select Case PumpSpeed
                    Case Graph.AORPORProcessor.PumpSpeedEnum.FullSpeed
                        .Speed = 1.0#
                        ' A full-speed catalog curve is flagged only when the pump is not already
                        ' at speed 1 and Show100Curve is set.
                        If CurrentSpeed <> 1.0# And Instruction.PumpCurveSetByTag(PCTag).Show100Curve Then .DoesPumpNeedCatalogCurve = True
                        ' The end of curve is rescaled by Speed / CurrentSpeed. For a pump now
                        ' running at 0.8, the full-speed end lies 1.25 times farther out.
                        .EndOfCurve = JctObj(.PumpIndex).JPump.GetEndOfCurveAdjusted / .FactorFlow * .Speed / CurrentSpeed
                    Case Graph.AORPORProcessor.PumpSpeedEnum.MinSpeed
                        ' A minimum speed is used only when it lies strictly between 0 and 1 and
                        ' ShowMinCurve is set. Otherwise the speed falls back to 1 and no catalog
                        ' curve is flagged.
                        If JctObj(.PumpIndex).JPump.MinPumpSpeed > 0 And JctObj(.PumpIndex).JPump.MinPumpSpeed < 1 And Instruction.PumpCurveSetByTag(PCTag).ShowMinCurve Then
                            .Speed = JctObj(.PumpIndex).JPump.MinPumpSpeed
                            .DoesPumpNeedCatalogCurve = True
                        Else
                            .Speed = 1.0#
                        End If
                        .EndOfCurve = JctObj(.PumpIndex).JPump.GetEndOfCurveAdjusted / .FactorFlow * .Speed / CurrentSpeed
                    ' Every speed mode other than full or minimum plots at the current speed. This
                    ' is the only branch that can flag a corrected curve, so corrected series
                    ' appear only in this mode.
                    Case Else
                        .Speed = CurrentSpeed
                        If Instruction.PumpCurveSetByTag(PCTag).ShowCatalog Or Instruction.PumpCurveSetByTag(PCTag).ShowCurve Then .DoesPumpNeedCatalogCurve = True
                        If Instruction.PumpCurveSetByTag(PCTag).ShowCorrected Then .DoesPumpNeedCorrectedCurve = True
                        .EndOfCurve = JctObj(.PumpIndex).JPump.GetEndOfCurveAdjusted / .FactorFlow
                End Select
            End With
        Next

        Dim NumberOfPointsNeeded As Integer
        If EnableMisaVoFeatures Then
            For Each Jct As Integer In Instruction.PumpCurveSetByTag.Keys
                Dim PumpWData As PvS_PumpWorkingData = PumpWorkData(Jct)
                ' A zero or negative EndOfCurve means no end limit, so it adds no points.
                If PumpWData.EndOfCurve > 0 Then
                    'Count the number of additional points needed
                    Select Case PumpOrientation
                        Case 1  'Parallel Pumps
                            ' These are the points needed to reach this pump's end of curve. For
                            ' example, an end of 500, a start of 0, an increment of 33.33 and 3
                            ' curves give 500/100 + 1 = 6. The Single result is rounded into the
                            ' Integer.
                            NumberOfPointsNeeded = ((PumpWData.EndOfCurve - StartingFlow) / (FlowIncrement * NumberOfCurves)) + 1

                        Case 0  'Series Pumps
                            NumberOfPointsNeeded = ((PumpWData.EndOfCurve - StartingFlow) / FlowIncrement) + 1
                    End Select

                    ' The point count only grows; the increment stays fixed. Extra points
                    ' therefore reach past EndingFlow, and the range checks further down drop any
                    ' that overshoot.
                    If NumberOfPointsNeeded > NumberOfPtsPerCurve Then NumberOfPtsPerCurve = NumberOfPointsNeeded

                End If
            Next
        End If

        '-----------------
        ' Plot Dialog Data
        '-----------------
        Dim CurveNumber As Integer
        Dim Flow As Single
        Dim LastDP As Single
        Dim LastFlow As Single
        Dim LFlow As Single
        Dim LDP As Single

        If SameCurves Then
            For Each PCTag As Integer In PumpWorkData.Keys
                ' Every pump is registered with the processor before any ProcessPoints call for
                ' it.
                Instruction.AORPORProc.AddPump(PumpWorkData(PCTag).PumpIndex, PumpSpeed, False, Instruction.FlowUnits, Instruction.FlowType, PumpWorkData(PCTag).Speed)
            Next
            'Setup variables outside loop
            Dim FlowData As New Dictionary(Of Integer, List(Of Single))
            Dim HeadData As New Dictionary(Of Integer, List(Of Single))
            Dim HeadDataMod As New Dictionary(Of Integer, List(Of Single))

            ' FirstJ is the first key of PumpWorkData. In the identical-curve path its DP stands
            ' for every pump.
            Dim FirstJ As Integer
            For Each PCTag As Integer In PumpWorkData.Keys
                FirstJ = PCTag
                Exit For
            Next

            ' One list per key for flow, head and corrected head. In the identical path, key k
            ' later holds the curve for k combined pumps.
            For Each PCTag As Integer In Instruction.PumpCurveSetByTag.Keys
                FlowData.Add(PCTag, New List(Of Single))
                HeadData.Add(PCTag, New List(Of Single))
                HeadDataMod.Add(PCTag, New List(Of Single))
            Next

            Dim Pt As Integer
            Dim PtTag As Integer

            'For every flow in the range on increments
            For Pt = 1 To NumberOfPtsPerCurve
                'Get the flow
                Flow = (Pt - 1) * FlowIncrement + StartingFlow

                'If Pumps in parallel then figure out the flow into each
                If PumpOrientation = 1 Then Flow *= NumberOfCurves

                If CurvesIdentical Then
                    With PumpWorkData(FirstJ)

                        'Check for end of curve
                        If Flow > .EndOfCurve And .EndOfCurve > 0 Then Flow = .EndOfCurve

                        'Get the DP for the given system flow, and pump
                        .DP = PumpDP(.PumpIndex, Flow * .FactorFlowToMDot, True, False, .Speed, True, False) * .FactorDPFromPSID

                        'Somthing odd happens at the end of the Pump curve.  Possible solve transient issue.
                        If .DP < 0 Then
                            ' A negative DP takes the last non-negative DP, and the flow goes back
                            ' to match it. If the first point is negative, both fall back to their
                            ' initial value of zero.
                            .DP = LastDP
                            Flow = LastFlow
                        Else
                            LastDP = .DP
                            LastFlow = Flow
                        End If

                        'Get the modified DP for the system flow on this pump
                        If ShowCorrected Then
                            ' PumpStationInfo is only filled when EnableMisaVoFeatures is on, so
                            ' ShowCorrected depends on that setting.
                            .DPMod = .DP - .PumpStationInfo.PumpStationPipingdP.GetInterpolatedValue(Flow * .FactorFlowToMDot, 1, True, False, 0) * .FactorDPFromPSID
                            If .DPMod < 0 Then .DPMod = 0
                        End If
                    End With
                Else
                    'Identical curves do not need updating every point
                    'Same Work as above but need to calculate the resultant flow at each point
                    For Each PCTag As Integer In Instruction.PumpCurveSetByTag.Keys
                        With PumpWorkData(PCTag)
                            ' Each pump is capped at its own end of curve, so FlowToUse can differ
                            ' between pumps at the same sweep point.
                            If Flow > .EndOfCurve And .EndOfCurve > 0 Then
                                .FlowToUse = .EndOfCurve
                                .PumpAtEndOfCurve = True
                            Else
                                .FlowToUse = Flow
                            End If
                            .DP = PumpDP(.PumpIndex, .FlowToUse * .FactorFlowToMDot, True, False, .Speed, True, False) * .FactorDPFromPSID
                            ' LastDP and LastFlow are shared by all pumps in this loop. A negative
                            ' DP therefore takes the value last stored by whichever pump ran
                            ' before, and it also rewinds the shared Flow.
                            If .DP < 0 Then
                                .DP = LastDP
                                Flow = LastFlow
                            Else
                                LastDP = .DP
                                LastFlow = Flow
                            End If
                            If ShowCorrected Then
                                .DPMod = .DP - .PumpStationInfo.PumpStationPipingdP.GetInterpolatedValue(.FlowToUse * .FactorFlowToMDot, 1, True, False, 0) * .FactorDPFromPSID
                                If .DPMod < 0 Then .DPMod = 0
                            End If
                        End With
                    Next
                End If

                'Series must be evaluated as a flow for a curve and then fill the Flow and Head variables as above using the resultant as the new flow
                If CurvesIdentical Then
                    ' PtTag counts keys from 1, and CurveNumber counts keys the same way later.
                    ' This lets legend "(n Operating)" match the number of pumps combined.
                    PtTag = 1
                    'Setting sentinal value for loop; for express study mode only
                    For Each PCTag As Integer In Instruction.PumpCurveSetByTag.Keys
                        ' PtTag is the number of identical pumps combined into this key's curve:
                        ' 1, 2, 3 in key order. The loop stops once PtTag passes the pump count,
                        ' so every key, including a single pump, can get points. Without
                        ' ShowCompositeCurveCombinations only the first key (one pump) is filled.
                        If PtTag > Instruction.PumpCurveSetByTag.Count Then Exit For
                        With PumpWorkData(PCTag)

                            If PtTag = 1 Or Instruction.ShowCompositeCurveCombinations Then
                                If Not FlowData.ContainsKey(PCTag) Then
                                    FlowData.Add(PCTag, New List(Of Single))
                                    HeadData.Add(PCTag, New List(Of Single))
                                End If
                                Select Case PumpOrientation
                                    Case 1
                                        ' Parallel pumps add flow at equal head. With a range of 0
                                        ' to 900 and 3 pumps, Flow 300 plots at 300, 600 and 900
                                        ' for PtTag 1 to 3. Flow 900 with PtTag 2 gives 1800,
                                        ' which is above 900 and is dropped.
                                        If Flow * PtTag <= EndingFlow * NumberOfCurves Then
                                            LFlow = Flow * PtTag
                                            LDP = PumpWorkData(FirstJ).DP
                                            .LastFlow = LFlow
                                            .LastDP = LDP
                                            FlowData(PCTag).Add(LFlow)
                                            HeadData(PCTag).Add(LDP)
                                            ' The full lists gathered so far are passed each time,
                                            ' not just the newest point.
                                            Instruction.AORPORProc.ProcessPoints(.PumpIndex, FlowData(PCTag), HeadData(PCTag), PumpSpeed, False)
                                            If ShowCorrected Then HeadDataMod(PCTag).Add(PumpWorkData(FirstJ).DPMod)
                                        End If
                                    Case 0
                                        If Flow <= EndingFlow Then
                                            LFlow = Flow
                                            ' Series pumps add head at equal flow. A single-pump
                                            ' DP of 40 plots as 120 for PtTag 3, and the corrected
                                            ' head is scaled the same way.
                                            LDP = PumpWorkData(FirstJ).DP * PtTag
                                            .LastFlow = LFlow
                                            .LastDP = LDP
                                            FlowData(PCTag).Add(LFlow)
                                            HeadData(PCTag).Add(LDP)
                                            Instruction.AORPORProc.ProcessPoints(.PumpIndex, FlowData(PCTag), HeadData(PCTag), PumpSpeed, False)
                                            If ShowCorrected Then HeadDataMod(PCTag).Add(PumpWorkData(FirstJ).DPMod * PtTag)
                                        End If
                                End Select
                            End If
                        End With
                        PtTag += 1
                    Next
                Else
                    For Each PCTag As Integer In Instruction.PumpCurveSetByTag.Keys
                        With PumpWorkData(PCTag)
                            ' Both orientations use the same bound here: the total range end,
                            ' EndingFlow times the curve count.
                            If Flow <= EndingFlow * NumberOfCurves Then
                                ' A capped flow equals EndOfCurve, so the end point itself passes
                                ' this test. When the flow stays capped, that point is added again
                                ' at each later sweep step.
                                If .FlowToUse <= .EndOfCurve Then
                                    LFlow = .FlowToUse
                                    LDP = .DP
                                    .LastFlow = LFlow
                                    .LastDP = LDP
                                    FlowData(PCTag).Add(LFlow)
                                    HeadData(PCTag).Add(LDP)
                                    Instruction.AORPORProc.ProcessPoints(.PumpIndex, FlowData(PCTag), HeadData(PCTag), PumpSpeed, False)
                                    If ShowCorrected Then HeadDataMod(PCTag).Add(.DPMod)
                                End If
                            End If
                        End With
                    Next
                End If
            Next

            ' CurveNumber advances for every key, even keys that add no series, so it stays in
            ' step with PtTag.
            CurveNumber = 1
            If ShowOriginalCurves Then

                For Each PCTag As Integer In Instruction.PumpCurveSetByTag.Keys
                    With PumpWorkData(PCTag)

                        ' A catalog series needs both points and the flag set during speed
                        ' selection. Pumps whose minimum speed was not usable add nothing here.
                        If FlowData(PCTag).Count > 0 And .DoesPumpNeedCatalogCurve Then

                            'See if we need to make the Parens at all
                            Dim ShowPctFullOpen As Boolean
                            Dim LegendString As String
                            Select Case PumpSpeed
                                Case Graph.AORPORProcessor.PumpSpeedEnum.FullSpeed
                                    LegendString = PumpTypeText & " Curve " & CommonStrings.AddParen("J" & JctObj(.PumpIndex).Number & " @ 100%", False)
                                    ShowPctFullOpen = True
                                Case Graph.AORPORProcessor.PumpSpeedEnum.MinSpeed
                                    LegendString = PumpTypeText & " Curve " & CommonStrings.AddParen("J" & JctObj(.PumpIndex).Number & " Min @ " & JctObj(.PumpIndex).JPump.MinPumpSpeed * 100 & "%", False)
                                    ShowPctFullOpen = True
                                Case Else
                                    If .Speed <> 1.0# Then
                                        LegendString = PumpTypeText & " Curve " & CommonStrings.AddParen("J" & JctObj(.PumpIndex).Number & " @ " & .Speed * 100 & "%", False)
                                        ShowPctFullOpen = True
                                    Else
                                        LegendString = PumpTypeText & " Curve " & CommonStrings.AddParen("J" & JctObj(.PumpIndex).Number, False)
                                        ShowPctFullOpen = True
                                    End If
                            End Select
                            ' Under EnableMisaVoFeatures, with identical curves, only the first
                            ' key's curve is drawn; combinations from later keys are hidden.
                            If EnableMisaVoFeatures Then
                                If CurveNumber > 1 And CurvesIdentical Then
                                    ShowPctFullOpen = False
                                End If
                            Else
                                ' Without EnableMisaVoFeatures, in the current-speed mode
                                ' (PumpSpeedEnum.None) with identical curves, the per-pump legend
                                ' changes. A full-speed curve is named by how many pumps it
                                ' combines, for example "(3 Operating)".
                                If CurvesIdentical And PumpSpeed = Graph.AORPORProcessor.PumpSpeedEnum.None Then
                                    If .Speed <> 1.0# Then
                                        LegendString = PumpTypeText & " Curve " & CommonStrings.AddParen("J" & JctObj(.PumpIndex).Number & " @ " & .Speed * 100 & "%", False)
                                    Else
                                        LegendString = PumpTypeText & " Curve (" & CurveNumber.ToString & " Operating)"
                                    End If
                                End If
                            End If

                            ' Flow and head lists are handed to the series directly, so the series
                            ' and the processor share them.
                            If ShowPctFullOpen Then Series.Add(New AFTSeries(LegendString, FlowData(PCTag), HeadData(PCTag), Nothing, GraphTypeEnum.PumpVsSystemCurve, 1))
                        End If
                    End With

                    CurveNumber += 1
                Next
            End If
            'Add The Corrected Curve
            CurveNumber = 1
            If ShowCorrected Then

                For Each PCTag As Integer In Instruction.PumpCurveSetByTag.Keys
                    With PumpWorkData(PCTag)
                        ' Corrected series pair FlowData with HeadDataMod. Both lists grow
                        ' together only while ShowCorrected is set, which is the condition of this
                        ' block.
                        If FlowData(PCTag).Count > 0 And .DoesPumpNeedCorrectedCurve Then

                            'See if we need to make the Parens at all
                            Dim ShowPctFullOpen As Boolean
                            Dim LegendString As String
                            Select Case PumpSpeed
                                Case Graph.AORPORProcessor.PumpSpeedEnum.FullSpeed
                                    LegendString = PumpTypeText & " Curve Corrected " & CommonStrings.AddParen("J" & JctObj(.PumpIndex).Number & " @ 100%", False)
                                    ShowPctFullOpen = True
                                Case Graph.AORPORProcessor.PumpSpeedEnum.MinSpeed
                                    LegendString = PumpTypeText & " Curve Corrected " & CommonStrings.AddParen("J" & JctObj(.PumpIndex).Number & " Min @ " & JctObj(.PumpIndex).JPump.MinPumpSpeed * 100 & "%", False)
                                    ShowPctFullOpen = True
                                Case Else
                                    If .Speed <> 1.0# Then
                                        LegendString = PumpTypeText & " Curve Corrected " & CommonStrings.AddParen("J" & JctObj(.PumpIndex).Number & " @ " & .Speed * 100 & "%", False)
                                        ShowPctFullOpen = True
                                    Else
                                        LegendString = PumpTypeText & " Curve Corrected " & CommonStrings.AddParen("J" & JctObj(.PumpIndex).Number, False)
                                        ShowPctFullOpen = True
                                    End If
                            End Select
                            ' Corrected curves are added whenever flagged; the identical-curve
                            ' hiding rule above does not apply here.
                            Series.Add(New AFTSeries(LegendString, FlowData(PCTag), HeadDataMod(PCTag), Nothing, GraphTypeEnum.PumpVsSystemCurve, 1))
                        End If
                    End With
                    CurveNumber += 1
                Next
            End If

            'Finalize the points
            For Each PCTag As Integer In Instruction.PumpCurveSetByTag.Keys
                ' Runs once per pump, after every ProcessPoints call for it.
                Instruction.AORPORProc.FinalizePoints(PumpWorkData(PCTag).PumpIndex, PumpSpeed, False)
            Next

        End If

        'Change the Status Bar Text
        Graph.FormGraphCancel.DisplayStatus("", True)

        ' Holds catalog series first and corrected series after, each in PumpCurveSetByTag key
        ' order.
        Return Series
    End Function

End Module
