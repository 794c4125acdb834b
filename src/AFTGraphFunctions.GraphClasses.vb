' Holds the settings and data objects behind graphs, with helpers that turn them into labels, plot
' lists and value ranges. A standard instruction builds a pipe label from its profile flow paths,
' and each path is a FlowPathSimple whose pipe indices point into PipeObj. The pump-versus-system
' instruction keeps per-pump curve sets keyed by pump tag and can snapshot junctions into
' temporary restoration objects. AFTGraphData owns a list of AFTSeries, and each series carries an
' AFTGraphParameterInfo and a display axis. Graph-wide extrema are built from each series' own
' extrema, and the reorder methods rebuild the Series list in place.
Imports System.Text
Partial Module AFTGraphFunctions
    Partial Class AFTGraphInstruction_Standard
        Inherits AFTGraphInstruction
#Region " String"

        ''' <summary>
        ''' Builds text that is appended after an existing title, so a non-empty result begins with
        ''' ", ". Groups are joined by ", ". A group with fewer than three pipes lists them in path
        ''' order, e.g. pipes 4 and 7 give "Pipe 4, 7". A larger group shows only its lowest and
        ''' highest numbers, e.g. 12, 5, 9 give "Pipe 5 - 12".
        ''' </summary>
        Friend Function ProfilePipeString() As String
            ' Returns an empty string for any graph that is not a profile, and also when
            ' GetAppNumber is 1 or 6. Because Or does not short-circuit, GetAppNumber is called
            ' even for non-profile graphs.
            If GraphType <> GraphTypeEnum.Profile Or GetAppNumber() = 1 Or GetAppNumber() = 6 Then Return ""
            Dim outputString As String = ", "
            Dim groupCounter As Integer = 0

            ' A group whose path has no pipes adds nothing of its own, though the ", " separator
            ' is still written before it.
            For Each ProfileGroupName In ProfilePlotFlowPathByGroupName.Keys
                If groupCounter > 0 Then outputString &= ", "
                Dim pathCount As Integer = ProfilePlotFlowPathByGroupName(ProfileGroupName).PipeIndices.Count
                If pathCount < 3 Then
                    Dim jPipe As Integer = 0
                    For Each pipe In ProfilePlotFlowPathByGroupName(ProfileGroupName).PipeIndices
                        outputString &= If(jPipe = 0,
                            LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Pipe") &
                            " " & PipeObj(pipe).Number.ToString,
                            ", " & PipeObj(pipe).Number.ToString)
                        jPipe += 1
                    Next
                Else
                    ' The SortedList orders pipes by their number rather than by path order, so
                    ' the first and last keys are the range ends. A pipe number that appears twice
                    ' in one path makes Add throw.
                    Dim dict As New SortedList(Of Integer, Integer)
                    For Each pipe In ProfilePlotFlowPathByGroupName(ProfileGroupName).PipeIndices
                        dict.Add(PipeObj(pipe).Number, PipeObj(pipe).Number)
                    Next
                    outputString &= LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Pipe") & " " &
                    dict.Keys.Item(0).ToString & " - " & dict.Keys.Item(dict.Count - 1).ToString
                End If
                groupCounter += 1
            Next
            Return outputString

        End Function
#End Region

        ''' <summary>
        ''' A start and stop point, each stored as a (time step, seconds) pair, plus a file data
        ''' frequency. The parameterless constructor leaves both pairs at (0, 0) and the frequency
        ''' at 0.
        ''' </summary>
        Friend Class TimeRangeInfo
            Friend StartTimeSecondsByTimeStep As New KeyValuePair(Of Integer, Single)(0, 0),
                StopTimeSecondsByTimeStep As New KeyValuePair(Of Integer, Single)(0, 0),
                FileDataFrequency As Integer = 0
            Public Sub New()
            End Sub
            ''' <summary>
            ''' The seconds arrive as strings and are converted implicitly to Single when the pairs
            ''' are built, so non-numeric text fails at construction.
            ''' </summary>
            Public Sub New(StartTimeStep As Integer,
                           StartTimeSeconds As String, StopTimeStep As Integer, StopTimeSeconds As String,
                           FileDataFrequencyIn As Integer)
                StartTimeSecondsByTimeStep = New KeyValuePair(Of Integer, Single)(StartTimeStep, StartTimeSeconds)
                StopTimeSecondsByTimeStep = New KeyValuePair(Of Integer, Single)(StopTimeStep, StopTimeSeconds)
                FileDataFrequency = FileDataFrequencyIn
            End Sub
        End Class

        ''' <summary>
        ''' An ordered path of pipe and junction indices. ProfilePipeString resolves PipeIndices
        ''' through PipeObj, so the entries are indices, not pipe numbers.
        ''' </summary>
        Friend Class FlowPathSimple
            Friend PipeIndices As List(Of Integer), JctIndices As List(Of Integer)
            Public Sub New()
                PipeIndices = New List(Of Integer)
                JctIndices = New List(Of Integer)
            End Sub
        End Class

        Friend Enum AnimationMode
            None
            Solver
            Output
        End Enum
    End Class

    ''' <summary>
    ''' Describes one plotted parameter: its identity, its X and Y units with their unit families,
    ''' and its display flags. LinkedParameters can nest further parameter descriptions.
    ''' </summary>
    Friend Class AFTGraphParameterInfo
        Friend ParameterName As String
        Friend ParameterID As Integer
        Friend XUnits As String
        Friend XUnitFamily As Integer
        Friend YUnits As String
        Friend YUnitFamily As Integer
        Friend FormatIndex As Integer
        Friend ShowDesignAlerts As Boolean
        Friend ShowMax, ShowMin, ShowSteadyState As Boolean
        Friend LinkedParameters As List(Of AFTGraphParameterInfo)
        ''' <summary>
        ''' ID and unit families default to -1, and max/min display is on while steady state and
        ''' design alerts are off. FormatIndex is not set, so it stays 0.
        ''' </summary>
        Public Sub New()
            ParameterName = ""
            ParameterID = -1
            XUnits = ""
            XUnitFamily = -1
            YUnits = ""
            YUnitFamily = -1
            ShowDesignAlerts = False
            ShowMax = True
            ShowMin = True
            ShowSteadyState = False
            LinkedParameters = New List(Of AFTGraphParameterInfo)
        End Sub
        ''' <summary>
        ''' Applies the same display-flag defaults as the parameterless constructor, so only the
        ''' identity and units differ between the two.
        ''' </summary>
        Public Sub New(ParameterNameIn As String, ParameterIDIn As Integer, XUnitsIn As String, XUnitFamilyIn As Integer,
                       YUnitsIn As String, YUnitFamilyIn As Integer)
            ParameterName = ParameterNameIn
            ParameterID = ParameterIDIn
            XUnits = XUnitsIn
            XUnitFamily = XUnitFamilyIn
            YUnits = YUnitsIn
            YUnitFamily = YUnitFamilyIn
            ShowDesignAlerts = False
            ShowMax = True
            ShowMin = True
            ShowSteadyState = False
            LinkedParameters = New List(Of AFTGraphParameterInfo)
        End Sub
        ''' <summary>
        ''' Replaces all four display flags at once, and leaves the name, ID and units unchanged.
        ''' </summary>
        Friend Sub UpdateParameterSettings(NewShowDesignAlerts As Boolean, NewShowMax As Boolean, NewShowMin As Boolean,
                                           NewShowSteadyState As Boolean)
            ShowDesignAlerts = NewShowDesignAlerts : ShowMax = NewShowMax
            ShowMin = NewShowMin : ShowSteadyState = NewShowSteadyState
        End Sub
    End Class

    ''' <summary>
    ''' Unit labels for X, Y and second Y, plus the force set IDs to plot. The momentum and friction
    ''' flags both start True, and ForceSetIDs starts empty.
    ''' </summary>
    Friend Class AFTGraphForceInfo
        Friend ForceSetIDs As List(Of Integer), XUnits As String, YUnits As String, Y2Units As String
        Friend IncludeMomentum As Boolean
        Friend IncludeFriction As Boolean
        Public Sub New(XUnitsIn As String, YUnitsIn As String, Y2UnitsIn As String)
            ForceSetIDs = New List(Of Integer)
            XUnits = XUnitsIn
            YUnits = YUnitsIn
            Y2Units = Y2UnitsIn
            IncludeMomentum = True
            IncludeFriction = True
        End Sub
    End Class

    ''' <summary>
    ''' Settings for a pump-versus-system graph, with per-pump curve sets and control-valve ignore
    ''' flags keyed by pump or junction tag.
    ''' </summary>
    Friend Class AFTGraphInstruction_PumpvSystem
        Inherits AFTGraphInstruction
        Friend PumpSysCurveType As PumpSystemCurveTypeEnum
        Friend PumpCurveSetByTag As Dictionary(Of Integer, PumpSystemCurveSeriesSet)

        Friend FlowType As FlowTypeEnum, FlowUnits As String, PressureType As PressureTypeEnum, PressureUnits As String
        Friend IgnoreControlValveByTag As Dictionary(Of Integer, Boolean)
        Friend FlowRange As Tuple(Of Boolean, Single, Single)
        Friend CurveGenerationType As PumpSystemCurveGenerationEnum, ShowEfficiencyCurves As Boolean
        Friend NumberOfPointsPerCurve As Integer, ShowIndividualPumpCurves As Boolean, ShowCompositeCurveCombinations As Boolean
        Friend PumpData() As GraphData_Form.JctInfo
        Friend PumpStationInfo As List(Of PumpStationClass)
        Friend CurveExplanation As New StringBuilder
        Friend AORPORProc As New Graph.AORPORProcessor
        Friend SlurryInfo As SlurryInfo

        Friend SlurryFlowPath As AFTGraphInstruction_Standard.FlowPathSimple, SlurryFlowParamName As String,
            SlurryPressureParamName As String

        Friend SlurryShowWaterCurve, SlurryShowPumpCurve As Boolean

        ''' <summary>
        ''' Only the two tag dictionaries are created here. PumpData, PumpStationInfo, SlurryInfo
        ''' and the flow path stay Nothing until the caller assigns them.
        ''' </summary>
        Public Sub New()
            IgnoreControlValveByTag = New Dictionary(Of Integer, Boolean)
            PumpCurveSetByTag = New Dictionary(Of Integer, PumpSystemCurveSeriesSet)
        End Sub

        ''' <summary>
        ''' Scans PumpData for the first entry whose Number, converted to Double, equals the tag.
        ''' PumpData must be assigned before the call. When nothing matches, the function returns
        ''' its default value.
        ''' </summary>
        Friend Function GetPumpData(PumpTag As Integer) As GraphData_Form.JctInfo
            For Each pump In PumpData
                If CDbl(pump.Number) = PumpTag Then
                    GetPumpData = pump
                    Exit For
                End If
            Next
        End Function

        ''' <summary>
        ''' Returns Nothing when no station list is set or EnableMisaVoFeatures is off. Otherwise it
        ''' converts the tag to a junction index and returns the first station built on that
        ''' junction.
        ''' </summary>
        Friend Function GetPumpStationData(PumpTag As Integer) As PumpStationClass
            If PumpStationInfo Is Nothing Then Return Nothing
            If EnableMisaVoFeatures Then
                Dim pumpIndex As Integer = JctIndexFromTag(PumpTag)
                For Each station In PumpStationInfo
                    If station.PumpJctIndex = pumpIndex Then Return station
                Next
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns whichever key the dictionary enumerates first, or -1 when no curve sets exist.
        ''' </summary>
        Friend Function GetFirstCurveSetPumpTag() As Integer
            For Each tag In PumpCurveSetByTag.Keys
                Return tag
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Makes one temporary junction per key in IgnoreControlValveByTag, whatever that key's
        ''' Boolean value is, by initializing it with type 9 and copying from the live junction.
        ''' There is no index check here, so every tag must resolve to a valid junction index.
        ''' </summary>
        Friend Function CreateControlValveRestorationPoints() As Dictionary(Of Integer, JunctionCommon)
            Dim restorePoints As New Dictionary(Of Integer, JunctionCommon)
            For Each tag In IgnoreControlValveByTag.Keys
                Dim jctIndex As Integer = JctIndexFromTag(tag)
                restorePoints.Add(tag, New JunctionCommon)
                restorePoints(tag).InitializeJctType(9)
                restorePoints(tag).ThisIsATempObj = True
                restorePoints(tag).CopyMeFrom(JctObj(jctIndex), 5)
            Next
            Return restorePoints
        End Function

        ''' <summary>
        ''' Copies a single pump junction, addressed by index rather than tag, into a temporary
        ''' type-17 junction.
        ''' </summary>
        Friend Function CreatePumpRestorationPoint(PumpIndex As Integer) As JunctionCommon
            Dim restorePoint As New JunctionCommon
            restorePoint.InitializeJctType(17)
            restorePoint.ThisIsATempObj = True
            restorePoint.CopyMeFrom(JctObj(PumpIndex), 5)
            Return restorePoint
        End Function

        ''' <summary>
        ''' Same snapshot as CreatePumpRestorationPoint, done for every curve-set tag. Tags that
        ''' JctIndexFromTag maps to a negative index are skipped, so the result can hold fewer
        ''' entries than PumpCurveSetByTag.
        ''' </summary>
        Friend Function CreatePumpRestorationPoints() As Dictionary(Of Integer, JunctionCommon)
            Dim restorePoints As New Dictionary(Of Integer, JunctionCommon)
            For Each tag In PumpCurveSetByTag.Keys
                Dim jctIndex As Integer = JctIndexFromTag(tag)
                If jctIndex < 0 Then Continue For
                Dim restorePoint As New JunctionCommon
                restorePoint.InitializeJctType(17)
                restorePoint.ThisIsATempObj = True
                restorePoint.CopyMeFrom(JctObj(jctIndex), 5)
                restorePoints.Add(tag, restorePoint)
            Next
            Return restorePoints
        End Function

        ''' <summary>
        ''' Removes the set stored under key 99999999 and hands it back, so later loops over
        ''' PumpCurveSetByTag, such as the restoration and AreAny checks, no longer see it. A second
        ''' call returns Nothing.
        ''' </summary>
        Friend Function GetCompositeCurveSetAndDetach() As PumpSystemCurveSeriesSet
            If Not PumpCurveSetByTag.ContainsKey(99999999) Then Return Nothing
            Dim compositeSet As PumpSystemCurveSeriesSet = PumpCurveSetByTag(99999999)
            PumpCurveSetByTag.Remove(99999999)
            Return compositeSet
        End Function

        ''' <summary>
        ''' With EnableMisaVoFeatures on, this is True if any curve set shows its corrected curve
        ''' (CheckCorrections) or its catalog curve. With the feature off, only
        ''' ShowIndividualPumpCurves counts, and a corrections check is always False.
        ''' </summary>
        Friend Function AreAnyIndividualPumpsShown(CheckCorrections As Boolean) As Boolean
            If EnableMisaVoFeatures Then
                For Each tag In PumpCurveSetByTag.Keys
                    If CheckCorrections Then
                        If PumpCurveSetByTag(tag).ShowCorrected Then Return True
                    Else
                        If PumpCurveSetByTag(tag).ShowCatalog Then Return True
                    End If
                Next
            Else
                If ShowIndividualPumpCurves Then
                    If CheckCorrections Then Return False Else Return True
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Always False while EnableMisaVoFeatures is off, whatever the Show100Curve flags hold.
        ''' </summary>
        Friend Function AreAnyFullSpeedPumpsShown() As Boolean
            If EnableMisaVoFeatures Then
                For Each tag In PumpCurveSetByTag.Keys
                    If PumpCurveSetByTag(tag).Show100Curve Then Return True
                Next
            Else
                Return False
            End If
            Return False
        End Function

        ''' <summary>
        ''' Mirrors AreAnyFullSpeedPumpsShown, using ShowMinCurve instead.
        ''' </summary>
        Friend Function AreAnyMinSpeedPumpsShown() As Boolean
            If EnableMisaVoFeatures Then
                For Each tag In PumpCurveSetByTag.Keys
                    If PumpCurveSetByTag(tag).ShowMinCurve Then Return True
                Next
            Else
                Return False
            End If
            Return False
        End Function

        Friend Enum PumpSystemCurveGenerationEnum
            Enhanced
            Traditional
        End Enum

        Friend Enum PumpSystemCurveTypeEnum
            SinglePump
            Parallel
            Series
            InterstageBleed
        End Enum

        Friend Enum PlotType
            CurveAsDefined
            CurveAt100
            CurveAtMin
            AOR
            POR
            Corrected
            Correction
        End Enum

        ''' <summary>
        ''' Per-pump display flags. ShowCurve defaults True and the rest default False, including
        ''' the three left without initializers.
        ''' </summary>
        Friend Class PumpSystemCurveSeriesSet
            Friend ShowCurve As Boolean = True,
                   Show100Curve As Boolean = False, ShowMinCurve As Boolean = False,
                   ShowAOR As Boolean = False, ShowPOR As Boolean = False,
                   ShowCatalog, ShowCorrected, ShowCorrection As Boolean
            ''' <summary>
            ''' Each dictionary entry is one curve group, keyed 0, 1, 2 and so on by using the
            ''' current Count as the next key. The list starts with the base curve and is followed
            ''' by its overlays. Example with the feature on, Show100Curve, ShowCatalog and ShowAOR
            ''' set, and pump speed 1: {0: [CurveAt100, AOR], 1: [CurveAsDefined, AOR]}. At any
            ''' other speed, entry 1 is just [CurveAsDefined].
            ''' </summary>
            Friend Function GetCurvesToPlotByLoop(PumpIndex As Integer) As Dictionary(Of Integer, List(Of PlotType))
                GetCurvesToPlotByLoop = New Dictionary(Of Integer, List(Of PlotType))
                If EnableMisaVoFeatures Then
                    If Show100Curve Then
                        GetCurvesToPlotByLoop.Add(GetCurvesToPlotByLoop.Count, New List(Of PlotType))
                        GetCurvesToPlotByLoop.Item(GetCurvesToPlotByLoop.Count - 1).Add(PlotType.CurveAt100)
                        If ShowAOR Then GetCurvesToPlotByLoop.Item(GetCurvesToPlotByLoop.Count - 1).Add(PlotType.AOR)
                        If ShowPOR Then GetCurvesToPlotByLoop.Item(GetCurvesToPlotByLoop.Count - 1).Add(PlotType.POR)
                    End If
                    ' Under the feature, the catalog group replaces the ShowCurve group used in
                    ' the other branch. It is the only group that can carry Corrected and
                    ' Correction. JctObj(PumpIndex) is read only here.
                    If ShowCatalog Then
                        GetCurvesToPlotByLoop.Add(GetCurvesToPlotByLoop.Count, New List(Of PlotType))
                        GetCurvesToPlotByLoop.Item(GetCurvesToPlotByLoop.Count - 1).Add(PlotType.CurveAsDefined)
                        If JctObj(PumpIndex).JPump.Speed = 1 Then
                            'We only plot AOR and POR for the catalog curve if pump was drawn at full speed
                            If ShowAOR Then GetCurvesToPlotByLoop.Item(GetCurvesToPlotByLoop.Count - 1).Add(PlotType.AOR)
                            If ShowPOR Then GetCurvesToPlotByLoop.Item(GetCurvesToPlotByLoop.Count - 1).Add(PlotType.POR)
                        End If
                        If ShowCorrected Then
                            GetCurvesToPlotByLoop.Item(GetCurvesToPlotByLoop.Count - 1).Add(PlotType.Corrected)
                        End If
                        If ShowCorrection Then
                            GetCurvesToPlotByLoop.Item(GetCurvesToPlotByLoop.Count - 1).Add(PlotType.Correction)
                        End If
                    End If
                    If ShowMinCurve Then
                        GetCurvesToPlotByLoop.Add(GetCurvesToPlotByLoop.Count, New List(Of PlotType))
                        GetCurvesToPlotByLoop.Item(GetCurvesToPlotByLoop.Count - 1).Add(PlotType.CurveAtMin)
                        If ShowAOR Then GetCurvesToPlotByLoop.Item(GetCurvesToPlotByLoop.Count - 1).Add(PlotType.AOR)
                        If ShowPOR Then GetCurvesToPlotByLoop.Item(GetCurvesToPlotByLoop.Count - 1).Add(PlotType.POR)
                    End If
                Else
                    If Show100Curve Then
                        GetCurvesToPlotByLoop.Add(GetCurvesToPlotByLoop.Count, New List(Of PlotType))
                        GetCurvesToPlotByLoop.Item(GetCurvesToPlotByLoop.Count - 1).Add(PlotType.CurveAt100)
                        If ShowAOR Then GetCurvesToPlotByLoop.Item(GetCurvesToPlotByLoop.Count - 1).Add(PlotType.AOR)
                        If ShowPOR Then GetCurvesToPlotByLoop.Item(GetCurvesToPlotByLoop.Count - 1).Add(PlotType.POR)
                    End If
                    If ShowCurve Then
                        GetCurvesToPlotByLoop.Add(GetCurvesToPlotByLoop.Count, New List(Of PlotType))
                        GetCurvesToPlotByLoop.Item(GetCurvesToPlotByLoop.Count - 1).Add(PlotType.CurveAsDefined)
                        If ShowAOR Then GetCurvesToPlotByLoop.Item(GetCurvesToPlotByLoop.Count - 1).Add(PlotType.AOR)
                        If ShowPOR Then GetCurvesToPlotByLoop.Item(GetCurvesToPlotByLoop.Count - 1).Add(PlotType.POR)
                    End If
                    If ShowMinCurve Then
                        GetCurvesToPlotByLoop.Add(GetCurvesToPlotByLoop.Count, New List(Of PlotType))
                        GetCurvesToPlotByLoop.Item(GetCurvesToPlotByLoop.Count - 1).Add(PlotType.CurveAtMin)
                        If ShowAOR Then GetCurvesToPlotByLoop.Item(GetCurvesToPlotByLoop.Count - 1).Add(PlotType.AOR)
                        If ShowPOR Then GetCurvesToPlotByLoop.Item(GetCurvesToPlotByLoop.Count - 1).Add(PlotType.POR)
                    End If
                End If
            End Function
        End Class

    End Class

    ''' <summary>
    ''' One plotted line. PlotSeries defaults True and DisplayAxis defaults to 1, where 2 marks the
    ''' second Y axis in AFTGraphData's extrema.
    ''' </summary>
    Friend Class AFTSeries
        Friend PlotSeries As Boolean = True
        Friend Name As String, XData, YData As List(Of Single)
        Friend ParameterInfo As AFTGraphParameterInfo
        Friend DisplayAxis As Integer
        Friend IsDesignAlertSeries As Boolean
        Public Sub New()
            Name = ""
            XData = New List(Of Single)
            YData = New List(Of Single)
            ParameterInfo = New AFTGraphParameterInfo
            IsDesignAlertSeries = False
            DisplayAxis = 1
        End Sub
        ''' <summary>
        ''' The X and Y values are copied into new lists, so later edits to the caller's lists do
        ''' not change the series. ParameterInfo is kept as the same reference.
        ''' </summary>
        Public Sub New(NameIn As String, XDataIn As List(Of Single), YDataIn As List(Of Single),
                       ParameterInfoIn As AFTGraphParameterInfo, GraphTypeIn As GraphTypeEnum, Optional DisplayAxisIn As Integer = 1)
            Name = NameIn
            XData = New List(Of Single)
            XData.AddRange(XDataIn)
            YData = New List(Of Single)
            YData.AddRange(YDataIn)
            ParameterInfo = ParameterInfoIn
            IsDesignAlertSeries = False
            DisplayAxis = DisplayAxisIn
        End Sub


        ''' <summary>
        ''' Scans X or Y starting from the opposite extreme. An empty list returns Single.MinValue
        ''' for a maximum. For a minimum with ForceYTo0, any positive result becomes 0, and this
        ''' also applies to X because isX is not checked. Example: Y = {3, 8, 5} gives 3 as the
        ''' minimum, returned as 0. A minimum of -2 stays -2. An empty list's Single.MaxValue is
        ''' also returned as 0.
        ''' </summary>
        Friend Function MaxOrMinXOrY(MaxMinFlag As MaxMinEnum, isX As Boolean, Optional ForceYTo0 As Boolean = True) As Single

            MaxOrMinXOrY = If(MaxMinFlag = MaxMinEnum.MaxFlag, Single.MinValue, Single.MaxValue)
            For Each val As Single In If(isX, XData, YData)
                If MaxMinFlag = MaxMinEnum.MaxFlag Then
                    If val > MaxOrMinXOrY Then MaxOrMinXOrY = val
                Else
                    If val < MaxOrMinXOrY Then MaxOrMinXOrY = val
                End If
            Next
            If MaxMinFlag = MaxMinEnum.MinFlag And ForceYTo0 AndAlso MaxOrMinXOrY > 0 Then Return 0
        End Function
    End Class

    Partial Class AFTGraphData
        ''' <summary>
        ''' JunctionLabelInfo and GraphInstruction are left Nothing by the constructor and must be
        ''' assigned by the caller.
        ''' </summary>
        Friend Title As String, XTitle As String, YTitles As List(Of String)
        Friend FormatIndex As Integer
        Friend Series As List(Of AFTSeries), JunctionLabelInfo As Hashtable
        Friend GraphInstruction As AFTGraphInstruction
        Friend AnySkipped As Boolean = False
        Friend MaxNumSkipped As Integer = 1
        Public Sub New()
            Title = ""
            XTitle = ""
            YTitles = New List(Of String)
            Series = New List(Of AFTSeries)
        End Sub

        ''' <summary>
        ''' Combines per-series extrema under an axis filter. With isY2 set, only axis-2 series
        ''' count. For Y without isY2, axis-2 series are skipped. For X, every series counts.
        ''' Because MaxOrMinXOrY is called with ForceYTo0 at its default, a minimum is never above 0
        ''' once any series is included.
        ''' </summary>
        Friend Function MaximumOrMinimumXValueInAnySeries(MaxMinFlag As MaxMinEnum, IsX As Boolean, Optional isY2 As Boolean = False) As Single
            MaximumOrMinimumXValueInAnySeries = If(MaxMinFlag = MaxMinEnum.MaxFlag, Single.MinValue, Single.MaxValue)
            For Each Ser In Series
                If isY2 And Ser.DisplayAxis <> 2 Then Continue For
                If Not IsX And Not isY2 And Ser.DisplayAxis = 2 Then Continue For
                Dim thisValue As Single = Ser.MaxOrMinXOrY(MaxMinFlag, IsX)
                If MaxMinFlag = MaxMinEnum.MaxFlag Then
                    If thisValue > MaximumOrMinimumXValueInAnySeries Then MaximumOrMinimumXValueInAnySeries = thisValue
                Else
                    If thisValue < MaximumOrMinimumXValueInAnySeries Then MaximumOrMinimumXValueInAnySeries = thisValue
                End If
            Next
            ' A result at or below the GetSpecialOutputFlags(3, False) threshold is replaced by 1
            ' for a maximum or 0 for a minimum.
            If MaximumOrMinimumXValueInAnySeries <=
                    GetSpecialOutputFlags(3, False) Then MaximumOrMinimumXValueInAnySeries = If(MaxMinFlag = MaxMinEnum.MaxFlag, 1, 0)
            ' When no series passed the filter, the starting sentinel is still in place, so the
            ' same 1 or 0 fallback is used.
            If MaximumOrMinimumXValueInAnySeries = If(MaxMinFlag = MaxMinEnum.MaxFlag, Single.MinValue, Single.MaxValue) Then _
                MaximumOrMinimumXValueInAnySeries = If(MaxMinFlag = MaxMinEnum.MaxFlag, 1, 0)
        End Function

        ''' <summary>
        ''' Performs a stable partition: non-alert series keep their order at the front, and
        ''' design-alert series keep theirs at the end.
        ''' </summary>
        Friend Sub ReorderDesignAlertSeries()
            Dim tempSeries As New List(Of AFTSeries)
            For i = 0 To 1
                For Each Ser In Series
                    If i = 0 And Ser.IsDesignAlertSeries Then Continue For
                    If i = 1 And Not Ser.IsDesignAlertSeries Then Continue For
                    tempSeries.Add(Ser)
                Next
            Next
            Series = tempSeries
        End Sub

        ''' <summary>
        ''' Performs eight passes, each collecting series by name substring: system curve, composite
        ''' pump curve, corrected individual curve, plain individual curve, correction, POR, AOR,
        ''' then anything left. A series lands in the first pass that matches it. For example, with
        ''' PumpTypeText "Pump", a series named "Composite Pump Curve Corrected" goes in pass 1. The
        ''' matching is case-sensitive.
        ''' </summary>
        Friend Sub ReorderPvSSeries()
            Dim tempSeries As New List(Of AFTSeries)
            For i = 0 To 7
                For Each Ser In Series
                    Dim doAdd As Boolean = False
                    Select Case i
                        Case 0
                            If Ser.Name.Contains("System Curve") Then doAdd = True
                        Case 1
                            If Ser.Name.Contains("Composite " & PumpTypeText & " Curve") Then doAdd = True
                        Case 2
                            If Ser.Name.Contains(PumpTypeText & " Curve Corrected") And Not Ser.Name.Contains("Composite") Then doAdd = True
                        Case 3
                            If Ser.Name.Contains(PumpTypeText & " Curve") And Not Ser.Name.Contains("Composite") And Not Ser.Name.Contains("Correct") Then doAdd = True
                        Case 4
                            If Ser.Name.Contains(PumpTypeText & " Correction") Then doAdd = True
                        Case 5
                            If Ser.Name.Contains("POR") Then doAdd = True
                        Case 6
                            If Ser.Name.Contains("AOR") Then doAdd = True
                        Case 7
                            ' Pass 7 picks up every series not yet placed, so the rebuilt list
                            ' keeps every series.
                            If Not tempSeries.Contains(Ser) Then doAdd = True
                    End Select
                    ' The Contains check stops a series that matches several passes from being
                    ' added twice. AFTSeries defines no Equals, so the check compares references.
                    If doAdd AndAlso Not tempSeries.Contains(Ser) Then tempSeries.Add(Ser)
                Next
            Next
            Series = tempSeries
        End Sub

    End Class

End Module
