' Builds data for pump-versus-system graphs. One routine decides whether several pumps' head
' curves would lie on top of each other, so that a single curve can be drawn. A damped Newton
' solver finds the pump flow that gives a target pressure rise. A builder turns the bleed-pump
' curve sets into named chart series. The check and the solver read the shared junction and pipe
' arrays (JctObj, PipeObj), so those arrays must already hold solved output flows. The builder
' also records its two operating points with the graph form's click tracker, which ties those
' records to positions in the returned list.
Option Explicit On
Imports System.Math
Imports CenDataTypes
Imports CFSolvers
Imports FathomCommonRoutines
Imports FathomEventsAndProperties
Imports WSApplication
Imports FathomUnitsConversions

Partial Module AFTGraphFunctions
#Region "     Module Level Variables"
#End Region
    ''' <summary>
    ''' Returns True when one drawn curve can stand for all pumps in the instruction. It returns
    ''' False at once when the feature flag is set or the instruction holds no pumps.
    ''' </summary>
    Private Function CheckPumpCurvesIdentical(Instruction As AFTGraphInstruction_PumpvSystem) As Boolean
        If EnableMisaVoFeatures Then Return False
        '*********************************************************
        'If Pumps have identical head curves, the curves will overlay each other completely, making the graph unreadable
        'Therefore, if all pumps have same device config, or it is a one pump system, then set identical curve flag and draw only one pump curve graph
        '*********************************************************
        Dim N As Integer
        Dim Identical As Boolean
        Dim PumpFlowTotal As Double
        Dim PumpFlowAve As Double
        Dim JIndex, PipeIndex, PipeIDSave As Integer
        Dim PumpTag As Integer
        Dim J2Tag As Integer
        Dim J2Index As Integer
        N = Instruction.PumpCurveSetByTag.Count
        If N = 0 Then
            Return False
        End If
        CheckPumpCurvesIdentical = True
        ' Any pump whose PumpType is not 0 or whose CurrentConfig is 0 clears the flag.
        For Each PumpTag In Instruction.PumpCurveSetByTag.Keys

            JIndex = JctIndexFromTag(PumpTag)
            If (JctObj(JIndex).JPump.PumpType <> 0) Or (JctObj(JIndex).JPump.CurrentConfig = 0) Then CheckPumpCurvesIdentical = False
        Next PumpTag

        ' A lone pump has nothing to compare against, so the type and config test above is the
        ' whole answer.
        If N = 1 Then Exit Function
        PumpFlowTotal = 0.0
        ' The comparison flow is the mean output flow of each pump's first connected pipe. Pipe
        ' indices are stored signed, hence Abs. For example, pumps carrying 10, 20 and 30 give
        ' PumpFlowAve = 20.
        For Each PumpTag In Instruction.PumpCurveSetByTag.Keys
            JIndex = JctIndexFromTag(PumpTag)
            PipeIndex = Abs(JctObj(JIndex).PipeIndex(1))
            PumpFlowTotal = PumpFlowTotal + PipeObj(PipeIndex).OutputFlowPipe
        Next PumpTag
        PumpFlowAve = PumpFlowTotal / N
        CheckPumpCurvesIdentical = True
        ' Every ordered pair of distinct pumps is compared at that mean flow, so each pair is
        ' checked twice. One mismatch makes the result False.
        For Each PumpTag In Instruction.PumpCurveSetByTag.Keys
            JIndex = JctIndexFromTag(PumpTag)
            For Each J2Tag In Instruction.PumpCurveSetByTag.Keys
                If PumpTag = J2Tag Then Continue For
                J2Index = JctIndexFromTag(J2Tag)
                If Not (PumpConfigurationHeadDataAreSame(JIndex, J2Index, PumpFlowAve, 12)) Then CheckPumpCurvesIdentical = False
            Next J2Tag

        Next PumpTag
        Return CheckPumpCurvesIdentical
    End Function

    ''' <summary>
    ''' Damped Newton search for the flow at which the pump's pressure rise equals DPTarget. Each
    ''' step uses a central-difference slope of PumpDP, optionally less the station piping loss. It
    ''' returns the last flow iterate and sets ErrFlag when it gives up.
    ''' </summary>
    Private Function FindPumpFlowForGivenDP(ByRef JctIndex As Integer, ByRef Speed As Single, ByRef DPTarget As Single, ByRef ErrFlag As Boolean, Optional ByRef FlowGuess As Single = 0.0, Optional ByRef ShowCorrectedCurves As Boolean = False, Optional ByRef PumpStationPipingdP As RawDataSet = Nothing) As Single
        '*********************************************************
        'Purpose:  
        'Newton's method to find flow for a given delta P across pump
        '   to find flow for given DP:  x - CDP/slope = x - fx/fx' 
        '       x is the initial flow guess
        '*********************************************************
        'ErrFlag is set true if the flow is not found
        'FlowGuess is the inital guess
        'DPTarget is the delta Pressure to target
        'IntegerMod.JctIndex is the index into the lift station's Junction Array for the pump
        ' Speed is the speed in Rads/sec
        '***********************************************
        'Returns the solution flow
        Dim FlowGuessOld As Single
        Dim Tolerance As Single
        Dim MaxIterations As Single
        Dim HeadParameter As Single = 0.1
        Dim delta As Single = 1000
        Dim N As Integer = 5000
        Dim DeltaP1, DeltaP2, Slope, dQ0, dQ1, dfdx, Dfdxm1 As Double
        Tolerance = 0.001

        ErrFlag = False
        ' A non-positive guess becomes 0.01. Because FlowGuess is ByRef, the caller's variable
        ' changes too, and the flat-curve fallback below keys on this value.
        If FlowGuess <= 0.0 Then FlowGuess = 0.01
        dQ0 = FlowGuess
        Dim J As Integer = 0
        ' Each pass makes one damped Newton step. The loop stops when the relative change in flow
        ' falls below Tolerance or after N passes. delta starts at 1000 so the first pass always
        ' runs.
        Do Until delta < Tolerance Or J > N
            Incr(J)
            FlowGuessOld = CSng(dQ0)
            Dim K As Integer = 0
            ' Finds a negative slope at dQ0, doubling the flow while the slope is non-negative,
            ' for at most about 100 tries.
            Do
                K = K + 1
                ' The residual is pump DP at the current flow minus the target. With
                ' ShowCorrectedCurves, the piping loss interpolated at that flow is also
                ' subtracted, so the root is where pump DP less piping loss equals DPTarget.
                DeltaP1 = PumpDP(JctIndex, dQ0, True, False, Speed, False, False) - DPTarget
                If ShowCorrectedCurves Then DeltaP1 = DeltaP1 - PumpStationPipingdP.GetInterpolatedValue(CSng(dQ0), 1, True, False, 0)
                dQ1 = dQ0 * 1.01 'find slope at 1% above flow point 
                Dim dQm1 = dQ0 * 0.99 'and at 1% below flow point 
                Dfdxm1 = PumpDP(JctIndex, dQ1, True, False, Speed, False, False)
                Dim DeltaPm1 = PumpDP(JctIndex, dQm1, True, False, Speed, False, False)
                If ShowCorrectedCurves Then
                    Dfdxm1 = Dfdxm1 - PumpStationPipingdP.GetInterpolatedValue(dQ1, 1, True, False, 0)
                    DeltaPm1 = DeltaPm1 - PumpStationPipingdP.GetInterpolatedValue(dQm1, 1, True, False, 0)
                End If
                ' Central difference over plus or minus 1% of flow. For dQ0 = 100 it samples 99
                ' and 101 and divides by 2. A NaN slope is treated as flat.
                Slope = (Dfdxm1 - DeltaPm1) / (dQ1 - dQm1)
                If Double.IsNaN(Slope) Then Slope = 0
                ' A flat slope is retried over plus or minus 10%. If it is still flat and the
                ' search started from the default 0.01 guess, it restarts from the current output
                ' flow of the pump's second pipe.
                If NearRealNumbers(Slope, 0.0, 0.99999) Then

                    dQ1 = dQ0 * 1.1 'find slope at 10% above flow point 
                    dQm1 = dQ0 * 0.9 'and at 10% below flow point 
                    Dfdxm1 = PumpDP(JctIndex, dQ1, True, False, Speed, False, False)
                    DeltaPm1 = PumpDP(JctIndex, dQm1, True, False, Speed, False, False)
                    If ShowCorrectedCurves Then
                        Dfdxm1 = Dfdxm1 - PumpStationPipingdP.GetInterpolatedValue(dQ1, 1, True, False, 0)
                        DeltaPm1 = DeltaPm1 - PumpStationPipingdP.GetInterpolatedValue(dQm1, 1, True, False, 0)
                    End If
                    Slope = (Dfdxm1 - DeltaPm1) / (dQ1 - dQm1)
                    If NearRealNumbers(Slope, 0.0, 0.99999) And NearRealNumbers(FlowGuess, 0.01, 0.99999) Then
                        dQ0 = PipeObj(Abs(JctObj(JctIndex).PipeIndex(2))).OutputFlowPipe
                        dQ1 = dQ0 * 1.1 'find slope at 10% above flow point 
                        dQm1 = dQ0 * 0.9 'and at 10% below flow point 
                        Dfdxm1 = PumpDP(JctIndex, dQ1, True, False, Speed, False, False)
                        DeltaPm1 = PumpDP(JctIndex, dQm1, True, False, Speed, False, False)
                        If ShowCorrectedCurves Then
                            Dfdxm1 = Dfdxm1 - PumpStationPipingdP.GetInterpolatedValue(dQ1, 1, True, False, 0)
                            DeltaPm1 = DeltaPm1 - PumpStationPipingdP.GetInterpolatedValue(dQm1, 1, True, False, 0)
                        End If
                        Slope = (Dfdxm1 - DeltaPm1) / (dQ1 - dQm1)
                    End If

                    ' Still flat after the retries, so the Newton step would divide by a zero
                    ' slope. The user is warned, ErrFlag is set and the current flow is returned.
                    If NearRealNumbers(Slope, 0.0, 0.99999) Then
                        'This graph could not be made because the pump head curve has a region 
                        '   that is flat. Recovery from this is not possible at this time.
                        '   Change the PumpCurve Data slightly so the curve is not flat.
                        Dim ErrMsg As String = "Error calculating composite " & PumpTypeText & " curve for " _
                                    & JctObj(JctIndex).NumberAndName(True, 1, True) & "."
                        ErrMsg = ErrMsg & " The " & PumpTypeText & " head curve has a region that is flat which cannot be solved with this graphing method."
                        ErrMsg = ErrMsg & " If you change the " & PumpTypeText & " data slghtly to make it sloped it may resolve this error."
                        ShowMessage(ErrMsg, vbOKOnly, vbExclamation, Nothing, HelpSource.HelpEnum.None, MessageBoxDefaultButton.Button1, Nothing)
                        ErrFlag = True
                        Return CSng(dQ0)
                    End If
                End If
                ' A rising slope means the flow sits left of the falling part of the curve.
                ' Doubling moves right, and FlowGuessOld keeps the flow before the last doubling
                ' so the damped step below starts from there.
                If Slope >= 0 Then
                    FlowGuessOld = CSng(dQ0)
                    dQ0 = dQ0 * 2
                End If
            Loop Until Slope < 0 Or K > 100
            ' Newton step, then damping by HeadParameter. With no doubling, dQ0 = FlowGuessOld =
            ' 100, DeltaP1 = 50 and Slope = -2 give a full step to 125. The damped result is 100 +
            ' 0.1 × 25 = 102.5.
            dQ0 = dQ0 - DeltaP1 / Slope
            dQ0 = FlowGuessOld + HeadParameter * (dQ0 - FlowGuessOld)

            ' A negative flow is pulled back to 0.1, and damping drops to 0.01 for all later
            ' steps, so the search moves in small steps instead of overshooting again.
            If dQ0 < 0 Then
                dQ0 = 0.1
                HeadParameter = 0.01
            End If
            If Double.IsNaN(dQ0) Then dQ0 = 0.01
            ' Convergence is measured as relative change. It falls back to absolute change when
            ' the new flow is exactly zero, to avoid dividing by zero.
            If Not dQ0 = 0 Then
                delta = CSng(Abs((dQ0 - FlowGuessOld) / dQ0))
            Else
                delta = CSng(Abs(dQ0 - FlowGuessOld))
            End If
        Loop
        ' Hitting the pass cap writes the log and sets ErrFlag. The value returned is still the
        ' last iterate dQ0.
        If J > N Then
            WriteLog()
            FindPumpFlowForGivenDP = FlowGuess
            ErrFlag = True
        End If
        FindPumpFlowForGivenDP = CSng(dQ0)
    End Function
#Region "PvS does not depend on time (Interstage Valve) Functions"
#Region "BuildPvSSeries_Interstage Functions"

    ''' <summary>
    ''' Turns the bleed-pump curve data into five chart series: bleed head, discharge head with the
    ''' bleed open, discharge head with the bleed closed, and two single-point operating series.
    ''' GetBleedPumpCurves' result is read by position: items 0 to 2 are point lists, and item 3
    ''' holds the closed and then the open operating point.
    ''' </summary>
    Public Function BuildPvSSeries_Interstage_AllCurves(Instruction As AFTGraphInstruction_PumpvSystem) As List(Of AFTSeries)
        '*********************************************************
        'Create a pump head curve for a "Bleed Pump".
        '*********************************************************
        Dim SeriesList As New List(Of AFTSeries)
        Dim bleedPumpCurves = GetBleedPumpCurves(Instruction)
        Dim NewSeriesBleedHead As List(Of System.Drawing.PointF) = bleedPumpCurves(0)
        Dim NewSeriesDischargeBleedClosed As List(Of System.Drawing.PointF) = bleedPumpCurves(1)
        Dim NewSeriesDischargeBleedOpen As List(Of System.Drawing.PointF) = bleedPumpCurves(2)
        Dim ClosedBleedPumpOperatingPoint As System.Drawing.PointF = bleedPumpCurves(3)(0)
        Dim OpenBleedPumpOperatingPoint As System.Drawing.PointF = bleedPumpCurves(3)(1)

        Dim NewSeries1 = New AFTSeries()
        Dim NewSeries2 = New AFTSeries()
        Dim NewSeries3 = New AFTSeries()
        Dim NewSeriesClosedOperatingPoint = New AFTSeries()
        Dim NewSeriesOpenOperatingPoint = New AFTSeries()

        ' Each point is split into parallel X and Y lists in the same order, so index i of XData
        ' and YData is one point.
        For Each currentDataPoint As System.Drawing.PointF In NewSeriesBleedHead
            NewSeries1.XData.Add(currentDataPoint.X)
            NewSeries1.YData.Add(currentDataPoint.Y)
        Next
        NewSeries1.Name = "Bleed Head"

        For Each currentDataPoint As System.Drawing.PointF In NewSeriesDischargeBleedClosed
            NewSeries3.XData.Add(currentDataPoint.X)
            NewSeries3.YData.Add(currentDataPoint.Y)
        Next
        NewSeries3.Name = "Discharge Head [Bleed Closed]"

        For Each currentDataPoint As System.Drawing.PointF In NewSeriesDischargeBleedOpen
            NewSeries2.XData.Add(currentDataPoint.X)
            NewSeries2.YData.Add(currentDataPoint.Y)
        Next
        NewSeries2.Name = "Discharge Head [Bleed Open]"

        NewSeriesClosedOperatingPoint.XData.Add(ClosedBleedPumpOperatingPoint.X)
        NewSeriesClosedOperatingPoint.YData.Add(ClosedBleedPumpOperatingPoint.Y)
        NewSeriesClosedOperatingPoint.Name = "Bleed Operation"

        NewSeriesOpenOperatingPoint.XData.Add(OpenBleedPumpOperatingPoint.X)
        NewSeriesOpenOperatingPoint.YData.Add(OpenBleedPumpOperatingPoint.Y)
        NewSeriesOpenOperatingPoint.Name = "Discharge Operation"
        'Add MSP Tracker to track clicking on operating points
        FORMGraph.MSPRecords.Add(New Graph_UC.SeriesAndPointIndex((3), 0, ClosedBleedPumpOperatingPoint.Y))
        FORMGraph.MSPRecords.Add(New Graph_UC.SeriesAndPointIndex((4), 0, OpenBleedPumpOperatingPoint.Y))
        SeriesList.Add(NewSeries1)
        SeriesList.Add(NewSeries2)
        SeriesList.Add(NewSeries3)
        SeriesList.Add(NewSeriesClosedOperatingPoint)
        SeriesList.Add(NewSeriesOpenOperatingPoint)
        Return SeriesList
    End Function

#End Region
#End Region
End Module
