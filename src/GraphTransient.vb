' Builds pipe-profile and gradeline plots for a DevExpress chart. Stored results are converted
' into display units with offset + factor × value, using the factor and offset that SetupGraph
' records for each axis. PlotProfile walks each plotted flow path pipe by pipe and segment by
' segment to fill 2-D X/Y arrays, and LoadChart turns the array rows into chart series. Flow paths
' live in 1-based arrays (slot 0 is a default path), and plot-to-path maps tell the routines which
' path each plot shows. SetupProfileOffsets and SetupGradelineOffsets shift paths that share a
' pipe so they line up on X, and SetupMaxMinVals and SetupMaxMinScale derive axis ranges from
' output-file extremes. On the first plot every row and series is built; later frames recompute
' only the rows registered in AnimationPlots and replace those series' points.
Imports DevExpress.XtraCharts
Imports CodeBase.GlobalDeclarations

Friend Class GraphTransient

#Region "Variables"
    ''' <summary>
    ''' Primary Y conversion: a plotted value is OffSetY + FactorY × stored value. SetupGraph fills
    ''' both, and only the temperature case can leave OffSetY other than 0.
    ''' </summary>
    Private FactorY As Single
    Private OffSetY As Single
    ''' <summary>
    ''' Multiplies lengths in feet into X-axis units; PlotProfile scales path offsets, pipe lengths
    ''' and cumulative segment lengths by it for first-axis rows.
    ''' </summary>
    Private FactorX As Single
    ''' <summary>
    ''' SetupGraph sets this to 0 on every call for the primary axis; no shown code reads it.
    ''' </summary>
    Private mvarOffSetX As Single
    ''' <summary>
    ''' Unit names for each primary axis; YUnits also decides in PlotProfile whether a pressure
    ''' value needs ambient-relative conversion.
    ''' </summary>
    Private XUnits As String
    Private YUnits As String
    ''' <summary>
    ''' Point arrays indexed (series row, point column), with rows and columns used from 1.
    ''' PlotProfile sizes them, XData holds -1 where a row has no point, and XData column 0 holds -1
    ''' on rows that LoadChart must move to the second Y axis.
    ''' </summary>
    Private XData(,) As Single
    Private YData(,) As Single

    ''' <summary>
    ''' Axis extents in display units, written by SetupMaxMinVals. All four are reset to 0 at its
    ''' start, so a profile axis with no plots reports 0 to 0.
    ''' </summary>
    Friend Property YMin As Double
    Friend Property YMax As Double
    Friend Property Y2Min As Double
    Friend Property Y2Max As Double

#End Region

    ''' <summary>
    ''' Second-axis counterparts of FactorY, OffSetY, FactorX and the X offset, filled by SetupGraph
    ''' when Y2 is True and used for second-axis rows.
    ''' </summary>
    Private mvarFactorYY2 As Single
    Private mvarOffSetYY2 As Single
    Private mvarFactorXY2 As Single
    Private mvarOffSetXY2 As Single
    ''' <summary>
    ''' Unit names for the second axis; YUnitsY2 decides gauge or absolute pressure handling for
    ''' second-axis rows.
    ''' </summary>
    Private XUnitsY2 As String
    Private YUnitsY2 As String
    ''' <summary>
    ''' Parameter shown on each axis. OutputParameterY2 = -1 means there is no second axis, which
    ''' halves the rows PlotProfile builds and limits SetupMaxMinVals to one axis.
    ''' </summary>
    Private OutputParameter As GraphProfileEnum
    Private OutputParameterY2 As GraphProfileEnum
    ''' <summary>
    ''' Number of appended profile paths; the array holds one more element because slot 0 is a
    ''' default path made at construction.
    ''' </summary>
    Private mvarNumProfileFlowPaths As Integer
    Private mvarProfileFlowPaths() As FlowPath
    ''' <summary>
    ''' Gradeline counterpart of the profile path count and array, with the same slot-0 rule.
    ''' </summary>
    Private mvarNumGradelineFlowPaths As Integer
    Private mvarGradelineFlowPaths() As FlowPath
    ''' <summary>
    ''' LoadChart and the gradeline loaders read every SkipData-th point column; LoadChart turns 0
    ''' into 1 because a VB For loop with Step 0 never ends.
    ''' </summary>
    Friend SkipData As Integer = 1
    ''' <summary>
    ''' Number of profile plots; setting it resizes the plot-to-path map below.
    ''' </summary>
    Private mvarNumProfilePlots As Integer
    Friend NumProfileDesignLimits As Integer
    ''' <summary>
    ''' Column count used when PlotProfile sizes XData and YData; it must cover the longest plotted
    ''' path (see GetMaxPointsInAnyProfileFlowPath).
    ''' </summary>
    Friend NumProfilePoints As Integer
    ''' <summary>
    ''' Maps plot number (from 1) to a profile path index; element 0 is never read through the
    ''' indexed property.
    ''' </summary>
    Private mvarProfileFlowPathIndexForPlot() As Integer
    Private mvarNumGradelinePlots As Integer
    Friend NumGradelineDesignLimits As Integer
    Friend NumGradelinePoints As Integer
    Private mvarGradelineFlowPathIndexForPlot() As Integer
    ''' <summary>
    ''' Maps gradeline plot number to a parameter code that the extent routines switch on (1
    ''' elevation, 0 or 3 inlet/outlet data).
    ''' </summary>
    Private mvarGradelineParameterForPlot() As Integer
    Friend NumStaticPlots As Integer
    ''' <summary>
    ''' Timing totals in seconds, cleared by SetupGraph; PlotProfile adds its array-building time to
    ''' TimeTransferringToGraph before calling LoadChart.
    ''' </summary>
    Friend TimeBuildingArray As Single
    Friend TimeTransferringToGraph As Single

    ''' <summary>
    ''' Chart user control that receives series, point data and junction labels.
    ''' </summary>
    Friend Property FRMGraph As Graph_UC

    ''' <summary>
    ''' Count of appended paths. Index 0 is not counted, so valid indices run from 0 to this value.
    ''' </summary>
    Friend ReadOnly Property NumProfileFlowPaths() As Integer
        Get
            NumProfileFlowPaths = mvarNumProfileFlowPaths
        End Get
    End Property

    Friend ReadOnly Property NumGradelineFlowPaths() As Integer
        Get
            NumGradelineFlowPaths = mvarNumGradelineFlowPaths
        End Get
    End Property

    ''' <summary>
    ''' Records units, conversion factor and offset for the primary axis (Y2 False) or the second
    ''' axis (Y2 True). Call it once per axis before plotting or computing extents. The ByRef
    ''' arguments are only read. The same parameter can get different factors on the two axes when
    ''' their units differ.
    ''' </summary>
    Friend Sub SetupGraph(ByRef TempOutputParameter As GraphProfileEnum, ByRef TempXUnits As String, ByRef TempYUnits As String, ByVal Y2 As Boolean)

        Dim TempFactorY As Single, TempOffSetY As Single

        TempFactorY = 1
        TempOffSetY = 0

        ' Skip possible problem
        If Y2 = True And CommonStrings.UnitsExist(TempYUnits) = False Then
            ' With second-axis units that are not recognised, no conversion is attempted and the
            ' factor stays 1.
            TempFactorY = 1
        Else
            ' Set factor for output parameter
            Select Case TempOutputParameter
                Case GraphProfileEnum.GraphProfilePressureStagnation, GraphProfileEnum.GraphProfilePressureStatic
                    ' Absolute pressure units get a plain factor from 1 psia. Gauge units keep
                    ' factor 1 here because PlotProfile converts each gauge point itself with the
                    ' ambient pressure at that point, which a single factor cannot express.
                    If IsPressAbsolute(TempYUnits) Then
                        TempFactorY = ConvertPressure(1, "psia", TempYUnits, -1)
                    Else
                        TempFactorY = 1
                    End If
                Case GraphProfileEnum.GraphProfileTemperature, GraphProfileEnum.GraphProfileTemperatureOuterSurf, GraphProfileEnum.GraphProfileTemperatureWall
                    ' Temperature is the only case given the offset variable, so it is the only
                    ' one that can make OffSetY or mvarOffSetYY2 nonzero.
                    GetTemperatureConversionConstants(TempYUnits, TempFactorY, TempOffSetY)
                Case GraphProfileEnum.GraphProfileEGL, GraphProfileEnum.GraphProfileElevation, GraphProfileEnum.GraphProfileHGL
                    ' Elevation and the two grade lines are lengths, so they use the same feet
                    ' conversion as the X axis.
                    TempFactorY = Convert_From_Feet(TempYUnits)
                Case GraphProfileEnum.GraphProfileMassFlowrate
                    TempFactorY = Convert_from_lbm_s(TempYUnits, -1, -1, -1)
                Case GraphProfileEnum.GraphProfileVolumetricFlowrate
                    TempFactorY = Convert_From_CFS(TempYUnits)
                Case GraphProfileEnum.GraphProfileVelocity
                    TempFactorY = Convert_From_FPS(TempYUnits)
                ' Residence time uses a seconds conversion. Parameters with no case here, such as
                ' friction factor or Reynolds number, keep factor 1 and offset 0.
                Case GraphProfileEnum.GraphProfileResidenceTime
                    TempFactorY = Convert_From_seconds(TempYUnits)
            End Select
        End If


        ' Each axis keeps its own X factor, recomputed from the X units passed on this call;
        ' PlotProfile uses mvarFactorXY2 to place second-axis rows.
        If Y2 = True Then
            OutputParameterY2 = TempOutputParameter
            XUnitsY2 = TempXUnits
            mvarFactorXY2 = Convert_From_Feet(XUnitsY2)
            mvarOffSetXY2 = 0                            ' Relevant to elevation
            YUnitsY2 = TempYUnits
            mvarFactorYY2 = TempFactorY
            mvarOffSetYY2 = TempOffSetY
        Else
            OutputParameter = TempOutputParameter
            XUnits = TempXUnits
            FactorX = Convert_From_Feet(XUnits)
            mvarOffSetX = 0                            ' Relevant to elevation
            YUnits = TempYUnits
            FactorY = TempFactorY
            OffSetY = TempOffSetY
        End If

        ' Clearing the timers makes each setup start a fresh timing run.
        TimeBuildingArray = 0
        TimeTransferringToGraph = 0

    End Sub

    Friend Property ProfilePlotMaxDesignAlert As Boolean
    Friend Property ProfilePlotMinDesignAlert As Boolean
    Friend Property GradeLinePlotMaxDesignAlert As Boolean
    Friend Property GradeLinePlotMinDesignAlert As Boolean

    ''' <summary>
    ''' Default indexer: returns the path for 0..NumProfileFlowPaths and Nothing for any other
    ''' index. Callers therefore pass 0 or an index created by AddProfileFlowPath.
    ''' </summary>
    Default Friend ReadOnly Property ProfileFlowPaths(ByVal Index As Integer) As FlowPath
        Get
            If Index >= 0 And Index <= mvarNumProfileFlowPaths Then
                ProfileFlowPaths = mvarProfileFlowPaths(Index)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same bounds rule as ProfileFlowPaths, for gradeline paths.
    ''' </summary>
    Friend ReadOnly Property GradelineFlowPaths(ByVal Index As Integer) As FlowPath
        Get
            If Index >= 0 And Index <= mvarNumGradelineFlowPaths Then
                GradelineFlowPaths = mvarGradelineFlowPaths(Index)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Reading returns the stored count; setting resizes the plot-to-path map.
    ''' </summary>
    Friend Property NumProfilePlots() As Integer
        Get
            NumProfilePlots = mvarNumProfilePlots
        End Get
        Set(ByVal Value As Integer)
            ' ReDim Preserve keeps existing mappings when the count grows or shrinks, with one
            ' spare slot because plots are numbered from 1. A count of 0 or less erases the map,
            ' after which ProfileFlowPathIndexForPlot reads 0 for every plot.
            mvarNumProfilePlots = Value
            If mvarNumProfilePlots > 0 Then
                ReDim Preserve mvarProfileFlowPathIndexForPlot(mvarNumProfilePlots)
            Else
                Erase mvarProfileFlowPathIndexForPlot
            End If
        End Set
    End Property

    Friend Property NumGradelinePlots() As Integer
        Get
            NumGradelinePlots = mvarNumGradelinePlots
        End Get
        Set(ByVal Value As Integer)
            ' Resizes or erases both gradeline maps together, so the path map and the parameter
            ' map always have the same length.
            mvarNumGradelinePlots = Value
            If mvarNumGradelinePlots > 0 Then
                ReDim Preserve mvarGradelineFlowPathIndexForPlot(mvarNumGradelinePlots)
                ReDim Preserve mvarGradelineParameterForPlot(mvarNumGradelinePlots)
            Else
                Erase mvarGradelineFlowPathIndexForPlot
                Erase mvarGradelineParameterForPlot
            End If
        End Set
    End Property

    Friend Property GradelineFlowPathIndexForPlot(ByVal Index As Integer) As Integer
        Get
            ' Plot numbers outside 1..NumGradelinePlots read as 0 and writes to them are ignored;
            ' a read of 0 selects the default path in slot 0.
            If Index >= 1 And Index <= NumGradelinePlots Then GradelineFlowPathIndexForPlot = mvarGradelineFlowPathIndexForPlot(Index)
        End Get
        Set(ByVal Value As Integer)
            If Index >= 1 And Index <= NumGradelinePlots Then mvarGradelineFlowPathIndexForPlot(Index) = Value
        End Set
    End Property

    Friend Property ProfileFlowPathIndexForPlot(ByVal Index As Integer) As Integer
        Get
            ' Same bounds rule as the gradeline map. Callers such as
            ' GetMaxPointsInAnyProfileFlowPath treat a negative stored index as "no path".
            If Index >= 1 And Index <= NumProfilePlots Then ProfileFlowPathIndexForPlot = mvarProfileFlowPathIndexForPlot(Index)
        End Get
        Set(ByVal Value As Integer)
            If Index >= 1 And Index <= NumProfilePlots Then mvarProfileFlowPathIndexForPlot(Index) = Value
        End Set
    End Property

    Friend Property GradelineParameterForPlot(ByVal Index As Integer) As Integer
        Get
            ' Parameter code per gradeline plot, bounded like the path map; an out-of-range read
            ' gives 0, which the extent routines treat as head data.
            If Index >= 1 And Index <= NumGradelinePlots Then GradelineParameterForPlot = mvarGradelineParameterForPlot(Index)
        End Get
        Set(ByVal Value As Integer)
            If Index >= 1 And Index <= NumGradelinePlots Then mvarGradelineParameterForPlot(Index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Creates the slot-0 default paths so index 0 is valid before any path is added. New calls
    ''' this after creating its collections.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()

        ' Default to one flowpath
        ReDim mvarProfileFlowPaths(0)
        mvarProfileFlowPaths(0) = New FlowPath
        ReDim mvarGradelineFlowPaths(0)
        mvarGradelineFlowPaths(0) = New FlowPath

    End Sub

    ''' <summary>
    ''' Releases every path, including slot 0, by passing ClearZero True to both clear routines.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()

        Dim ClearZero As Boolean

        ClearZero = True
        ClearProfileFlowPaths(ClearZero)
        ClearZero = True
        ClearGradelineFlowPaths(ClearZero)
    End Sub

    ''' <summary>
    ''' Releases appended paths from the top down and resets the count. The array keeps its length
    ''' until the next Add call shrinks it with ReDim Preserve. Slot 0 survives unless ClearZero is
    ''' True; after that, ProfileFlowPaths(0) returns Nothing until a new default is assigned.
    ''' </summary>
    Friend Sub ClearProfileFlowPaths(Optional ByRef ClearZero As Boolean = False)

        Dim i As Integer

        For i = NumProfileFlowPaths To 1 Step -1
            mvarProfileFlowPaths(i) = Nothing
        Next i

        mvarNumProfileFlowPaths = 0
        If ClearZero Then
            mvarProfileFlowPaths(0) = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Gradeline version of ClearProfileFlowPaths, with the same slot-0 rule.
    ''' </summary>
    Friend Sub ClearGradelineFlowPaths(Optional ByRef ClearZero As Boolean = False)

        Dim i As Integer

        For i = NumGradelineFlowPaths To 1 Step -1
            mvarGradelineFlowPaths(i) = Nothing
        Next i

        mvarNumGradelineFlowPaths = 0
        If ClearZero Then
            mvarGradelineFlowPaths(0) = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Grows the array by one and creates the new path at the new top index, so the first added
    ''' path is at 1. Example: after two calls the paths sit at 1 and 2 and NumProfileFlowPaths is
    ''' 2.
    ''' </summary>
    Friend Sub AddProfileFlowPath()

        mvarNumProfileFlowPaths = mvarNumProfileFlowPaths + 1
        ReDim Preserve mvarProfileFlowPaths(mvarNumProfileFlowPaths)
        mvarProfileFlowPaths(mvarNumProfileFlowPaths) = New FlowPath

    End Sub

    ''' <summary>
    ''' Appends a gradeline path the same way; the first added path is at 1.
    ''' </summary>
    Friend Sub AddGradelineFlowPath()

        mvarNumGradelineFlowPaths = mvarNumGradelineFlowPaths + 1
        ReDim Preserve mvarGradelineFlowPaths(mvarNumGradelineFlowPaths)
        mvarGradelineFlowPaths(mvarNumGradelineFlowPaths) = New FlowPath

    End Sub


    ''' <summary>
    ''' Time-stepping settings for one entry of TransOutInfoTransientInfo: step length, start and
    ''' stop in seconds, step count, a frequency value and the analysis type.
    ''' </summary>
    Friend Structure TransientInfo
        Dim TimeStepSeconds As Single
        Dim NumberOfTimeSteps As Integer
        Dim Frequency As Integer
        Dim StartTimeSeconds As Single
        Dim StopTimeSeconds As Single
        Dim XTSFlag As analysisTypeEnum
    End Structure

    ''' <summary>
    ''' Lookup tables keyed by integer, created empty in New so callers never find them Nothing.
    ''' </summary>
    Friend Property TransOutInfoPipes() As Dictionary(Of Integer, Dictionary(Of Integer, Integer))
    Friend Property TransOutInfoJcts() As Dictionary(Of Integer, Dictionary(Of Integer, Integer))
    Friend Property TransOutInfoPipeTransWHOutType() As Dictionary(Of Integer, List(Of Integer))
    Friend Property PipeNumComputeSec() As Dictionary(Of Integer, List(Of Integer))
    Friend Property TransOutInfoPipeSecNums() As Dictionary(Of Integer, Dictionary(Of Integer, Integer))
    Friend Property TransOutInfoTransientInfo() As Dictionary(Of Integer, TransientInfo)
    ''' <summary>
    ''' Creates every collection before Class_Initialize_Renamed, so the plot lists, the animation
    ''' table and the slot-0 paths all exist before any setup or plot call.
    ''' </summary>
    Friend Sub New()

        MyBase.New()

        TransOutInfoPipes = New Dictionary(Of Integer, Dictionary(Of Integer, Integer))
        TransOutInfoJcts = New Dictionary(Of Integer, Dictionary(Of Integer, Integer))
        TransOutInfoPipeTransWHOutType = New Dictionary(Of Integer, List(Of Integer))
        PipeNumComputeSec = New Dictionary(Of Integer, List(Of Integer))
        TransOutInfoPipeSecNums = New Dictionary(Of Integer, Dictionary(Of Integer, Integer))
        TransOutInfoTransientInfo = New Dictionary(Of Integer, TransientInfo)


        ' ProfilePlots lists plot types, and its entry 0 never becomes a row because PlotProfile
        ' starts at entry 1. ProfileGroups lists one profile path index per group of rows.
        ProfilePlots = New List(Of paramValEnum)
        ProfileGroups = New List(Of Integer)
        GradelinePlots = New List(Of paramValGradelineEnum)
        GradelineGroups = New List(Of Integer)
        ' AnimationPlots maps the row number of each output-file animation row to itself.
        ' PlotProfile fills it on the first plot, and LoadChart later refreshes only those rows.
        AnimationPlots = New Hashtable()

        Class_Initialize_Renamed()

    End Sub

    Friend Property ProfilePlots() As List(Of paramValEnum)
    Friend Property ProfileGroups() As List(Of Integer)
    Friend Property GradelinePlots() As List(Of paramValGradelineEnum)
    Friend Property GradelineGroups() As List(Of Integer)
    Friend Property AnimationPlots As Hashtable
    ''' <summary>
    ''' Running extremes of the values PlotProfile plots on each axis. CheckMaxorMin updates them,
    ''' and they are reset to the opposite Single limits whenever PlotProfile rebuilds its arrays.
    ''' </summary>
    Friend Property MinY1() As Single
    Friend Property MinY2() As Single
    Friend Property MaxY1() As Single
    Friend Property MaxY2() As Single

#Region "Transient Graph"

    ''' <summary>
    ''' Widens MaxY1 or MinY1 when Y is 1, and MaxY2 or MinY2 for any other Y; isMax picks which
    ''' bound is tested, so a maximum never lowers a minimum. Example: MaxY1 at 120 becomes 130
    ''' after a call with 130, Y = 1 and isMax True, while a call with 110 leaves it at 120.
    ''' </summary>
    Friend Sub CheckMaxorMin(ByVal value As Single, ByVal Y As Integer, ByVal isMax As Boolean)
        If isMax Then
            If Y = 1 Then
                If value > MaxY1 Then MaxY1 = value
            Else
                If value > MaxY2 Then MaxY2 = value
            End If
        Else
            If Y = 1 Then
                If value < MinY1 Then MinY1 = value
            Else
                If value < MinY2 Then MinY2 = value
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills XData and YData for every ProfilePlots entry from 1, for every ProfileGroups path and,
    ''' when a second parameter exists, for both axes, then hands the arrays to LoadChart. Rows are
    ''' numbered in that nesting order (axis, group, plot type). On the first plot or a
    ''' multi-scenario plot it also lays out X positions and junction labels; otherwise it
    ''' recomputes only animation rows at the requested time step.
    ''' </summary>
    Friend Sub PlotProfile(Optional ByRef Time As Single = 0, Optional ByRef localTimeStep As Integer = -1, Optional ByRef FirstPlot As Boolean = False, Optional ByRef DesignAlerts() As String = Nothing, Optional ScenarioIndex As Integer = 0, Optional IsMultiScenario As Boolean = False)

        Dim Junctags As Integer, Pipetag As Integer, TimeStep As Integer, Index As Integer, Plot As Integer, Plot1 As Integer, Plot2 As Integer, PipeIndex As Integer, JctIndex As Integer
        Dim JunctionIndex As Integer, PipeNum As Integer, TransFileIndex As Integer
        Dim StartPoint As Single, TempValue As Single, FullPipe As Boolean, Value As Single, SegNode As Integer, Segment As Integer, seg As Integer, NumSegs As Integer
        Dim Addit As Single, MaxAlertText As String, MinAlertText As String, DesignAlertOK As Boolean, NumStaticPlots As Integer
        Dim Sgn As Integer
        Dim TempYScaleFactor As Single, YScaleFactor As Single, YScaleOffset As Single
        Dim time0 As Single

        Dim ExtraPoints = New Hashtable()  ' Doubled segments for viewing design limit intersects
        Dim JctLables = New Hashtable()
        Dim designLimitOffset As Single
        Dim designAlertArray As MaxMinEnum
        Dim CurrentOutputParameter As GraphProfileEnum
        Dim designAlertUnitsOfMeasure As String
        Dim CurrentFactorY As Single, CurrentffSetY As Single, CurrentffactY As Single
        Dim setupMaxMinFlag As Boolean = False


        ' Number of axes to build; all second-axis rows come after all first-axis rows.
        Dim CalcSeries As Integer
        If OutputParameterY2 = -1 Then
            CalcSeries = 1
        Else
            CalcSeries = 2
        End If

        ' Start of the interval added to TimeTransferringToGraph below.
        time0 = DateAndTime.Timer
        ' A time step is resolved only when an output-file animation row exists. A localTimeStep
        ' of 0 or more is used as given; otherwise the file step nearest Time is used. Without
        ' such a row, TimeStep stays 0, the same step used for steady-state rows.
        If ProfilePlots.Contains(paramValEnum.paramValAnimateOutfile) Then
            TimeStep = localTimeStep
            If TimeStep < 0 Then TimeStep = CInt(TransOutFile.GetNearestTimeStepInFile(Time))
        End If
        If setupMaxMinFlag Then
            NumProfilePoints = GetMaxPointsInAnyProfileFlowPath(TimeStep)
            FORMGraph.GraphGrTransObj.NumProfilePoints = NumProfilePoints
        End If

        ' Set up YData & XData Size
        If FirstPlot Or IsMultiScenario Or setupMaxMinFlag Then
            ' The extremes and arrays are reset only when the X layout is built, so a refresh
            ' keeps the old XData and the X positions stay fixed between frames. Example:
            ' NumProfilePlots 2, three groups and a second axis give 2 × 3 × 2 = 12 rows, 1 to 6
            ' for the first axis and 7 to 12 for the second. The loops below must not produce more
            ' rows than this.
            MinY1 = Single.MaxValue
            MinY2 = Single.MaxValue
            MaxY1 = Single.MinValue
            MaxY2 = Single.MinValue
            ReDim YData(NumProfilePlots * ProfileGroups.Count * CalcSeries, NumProfilePoints)
            ReDim XData(NumProfilePlots * ProfileGroups.Count * CalcSeries, NumProfilePoints)
            For Plot1 = 1 To NumProfilePlots * ProfileGroups.Count * CalcSeries
                ' -1 marks a column with no point. Rows for shorter paths keep -1 in their tail,
                ' and LoadChart skips those columns.
                For Segment = 1 To NumProfilePoints
                    XData(Plot1, Segment) = -1
                Next Segment
                ' Second-axis rows get -1 in column 0 unless both parameters are EGL, HGL or
                ' elevation. LoadChart uses that flag to move the flagged series to a second Y
                ' axis, so head and elevation pairs share one axis.
                If CalcSeries = 2 And Plot1 > NumProfilePlots * ProfileGroups.Count Then
                    If (OutputParameter = GraphProfileEnum.GraphProfileEGL Or OutputParameter = GraphProfileEnum.GraphProfileHGL Or OutputParameter = GraphProfileEnum.GraphProfileElevation) And (OutputParameterY2 = GraphProfileEnum.GraphProfileEGL Or OutputParameterY2 = GraphProfileEnum.GraphProfileHGL Or OutputParameterY2 = GraphProfileEnum.GraphProfileElevation) Then
                    Else
                        XData(Plot1, 0) = -1
                    End If
                End If
            Next Plot1
        End If
        ' Junction labels are rebuilt only on the first plot, together with the X layout they
        ' depend on.
        If FirstPlot = True Then FRMGraph.JunctionLabels.Clear()

        NumStaticPlots = NumProfilePlots

        If OutputParameterY2 = -1 Then
            If ProfilePlotMaxDesignAlert = True Then NumStaticPlots = NumStaticPlots - 1
            If ProfilePlotMinDesignAlert = True Then NumStaticPlots = NumStaticPlots - 1
        Else
            If ProfilePlotMaxDesignAlert = True Then NumStaticPlots = NumStaticPlots - 2
            If ProfilePlotMinDesignAlert = True Then NumStaticPlots = NumStaticPlots - 2
        End If

        ' Index is the running row number across axes, groups and plot types. It advances even for
        ' rows skipped on a refresh, so every row keeps the number it had on the first plot.
        Index = 1
        For Plot1 = 1 To CalcSeries
            ' CurrentFactorY receives the axis's X factor (FactorX or mvarFactorXY2) and scales
            ' lengths; CurrentffactY and CurrentffSetY are that axis's Y conversion.
            If Plot1 = 1 Then
                CurrentOutputParameter = OutputParameter
                CurrentFactorY = FactorX
                CurrentffactY = FactorY
                CurrentffSetY = OffSetY
                designAlertUnitsOfMeasure = YUnits
            Else
                CurrentOutputParameter = OutputParameterY2
                CurrentFactorY = mvarFactorXY2
                CurrentffactY = mvarFactorYY2
                CurrentffSetY = mvarOffSetYY2
                designAlertUnitsOfMeasure = YUnitsY2
            End If
            ' Load XY array
            For Plot2 = 0 To ProfileGroups.Count - 1
                ' Plot starts at 1, so entry 0 of ProfilePlots never produces a row.
                For Plot = 1 To ProfilePlots.Count - 1
                    JunctionIndex = ProfileGroups(Plot2)
                    ' Static rows (max, min, steady state, design alerts) are computed only on the
                    ' first plot; later calls recompute only the two animation kinds.
                    If FirstPlot Or ProfilePlots(Plot) = paramValEnum.paramValAnimateOutfile Or ProfilePlots(Plot) = paramValEnum.paramValAnimateSolver Then
                        If FirstPlot Or IsMultiScenario Or setupMaxMinFlag Then
                            ' The path's start on X is its FlowPathLengthFeetOffSet from
                            ' SetupProfileOffsets, in feet, scaled into X units.
                            StartPoint = CurrentFactorY * ProfileFlowPaths(JunctionIndex).FlowPathLengthFeetOffSet
                        End If
                        ' SegNode is the column counter for the whole path and runs on across
                        ' pipes. Each pipe adds NumSegs + 1 columns, so a shared junction appears
                        ' twice at the same X. Example: pipes of 3 and 2 segments fill columns 1
                        ' to 4 and 5 to 7.
                        SegNode = 0
                        For PipeNum = 1 To ProfileFlowPaths(JunctionIndex).NumPipes
                            PipeIndex = ProfileFlowPaths(JunctionIndex).PipeIndex(PipeNum)
                            JctIndex = ProfileFlowPaths(JunctionIndex).JctIndex(PipeNum)
                            Pipetag = ProfileFlowPaths(JunctionIndex).PipeTag(PipeNum)
                            Junctags = ProfileFlowPaths(JunctionIndex).JctTag(PipeNum)
                            ' Sgn sets the walk direction through the pipe. With 1, segments run
                            ' from 0 to NumSegs; with any other value they run in reverse, so the
                            ' path is drawn in path order however the pipe is numbered.
                            Sgn = FindPipeEndpoint(PipeIndex, JctIndex)
                            ' The pipe's output-file index, used below for its length, segment
                            ' count and cumulative lengths.
                            TransFileIndex = TransOutFile.GetObjIndexFromTag(TransObjTypeEnum.TransObjTypePipe, Pipetag, 0)
                            If FirstPlot Or IsMultiScenario Or setupMaxMinFlag Then
                                ' Pipe length in X units. It places the far end of the pipe and
                                ' advances StartPoint once the pipe is done.
                                TempValue = CurrentFactorY * TransOutFile.GetPipeInputValue(TransFileIndex, TransientOutputFile.PipeInputDataEnum.pipeinputLenTotFeet, 0)
                            End If
                            seg = SegNode
                            ' Multi-scenario plots take segment counts from the output file, other
                            ' plots from the pipe objects; either way the count must fit the
                            ' NumProfilePoints columns.
                            If IsMultiScenario Then
                                NumSegs = CInt(TransOutFile.GetPipeInputValue(TransFileIndex, TransientOutputFile.PipeInputDataEnum.pipeinputNumLenSegs, 0))
                            Else
                                NumSegs = PipeObj(PipeIndex).NumLengthSegments
                            End If
                            For Segment = 0 To NumSegs
                                SegNode = SegNode + 1
                                If Sgn = 1 Then
                                    seg = Segment
                                Else
                                    seg = NumSegs - Segment
                                End If
                                Select Case ProfilePlots(Plot)
                                    ' A MaxMin entry draws the minimum when its position in
                                    ' ProfilePlots is even and the maximum when it is odd, so a
                                    ' consecutive pair of MaxMin entries gives both envelopes.
                                    ' Example: entries 1 and 2 give the max row, then the min row.
                                    Case paramValEnum.paramValMaxMin
                                        If CommonNumbers.IsEvenNumber(Plot) Then
                                            Value = CurrentffSetY + CurrentffactY * GetMaxMinValue(PipeIndex, seg, CurrentOutputParameter, MaxMinEnum.MinFlag)
                                            CheckMaxorMin(Value, Plot1, False)
                                        Else
                                            Value = CurrentffSetY + CurrentffactY * GetMaxMinValue(PipeIndex, seg, CurrentOutputParameter, MaxMinEnum.MaxFlag)
                                            CheckMaxorMin(Value, Plot1, True)
                                        End If
                                    Case paramValEnum.paramValMax
                                        ' A steady analysis has no transient envelope, so max and
                                        ' min rows plot 0 there.
                                        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                                            Value = 0
                                        Else
                                            Value = CurrentffSetY + CurrentffactY * GetMaxMinValue(PipeIndex, seg, CurrentOutputParameter, MaxMinEnum.MaxFlag)
                                        End If
                                        CheckMaxorMin(Value, Plot1, True)
                                    Case paramValEnum.paramValMin
                                        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                                            Value = 0
                                        Else
                                            Value = CurrentffSetY + CurrentffactY * GetMaxMinValue(PipeIndex, seg, CurrentOutputParameter, MaxMinEnum.MinFlag)
                                        End If
                                        CheckMaxorMin(Value, Plot1, False)
                                    Case paramValEnum.paramValAnimateOutfile
                                        ' On the first plot each output-file animation row
                                        ' registers its row number so that LoadChart can refresh
                                        ' it on later frames. The ContainsKey test is needed
                                        ' because this line runs once per segment of the row.
                                        If FirstPlot And AnimationPlots.ContainsKey(Index) = False Then
                                            AnimationPlots.Add(Index, Index)
                                        End If
                                        Value = CurrentffSetY + CurrentffactY * GetSingleValue(ProfilePlots(Plot), Pipetag, seg, CurrentOutputParameter, TimeStep, IsMultiScenario)
                                    Case paramValEnum.paramValSteadyState
                                        ' Steady-state rows always read time step 0, whatever
                                        ' TimeStep holds.
                                        Value = CurrentffSetY + CurrentffactY * GetSingleValue(ProfilePlots(Plot), Pipetag, seg, CurrentOutputParameter, 0, IsMultiScenario)
                                    ' For design-alert rows, the pipe reports whether a limit
                                    ' exists and returns the limit through Value and the alert
                                    ' text. Only the text for the row's own kind (max or min) is
                                    ' filled; the other stays empty.
                                    Case paramValEnum.paramValDesignAlertMax, paramValEnum.paramValDesignAlertMin
                                        MaxAlertText = ""
                                        MinAlertText = ""
                                        If ProfilePlots(Plot) = paramValEnum.paramValDesignAlertMax Then
                                            designAlertArray = MaxMinEnum.MaxFlag
                                            DesignAlertOK = PipeObj(PipeIndex).DesignAlertExists_FathomArrow(CurrentOutputParameter, designAlertArray, Value, MaxAlertText)
                                        Else
                                            designAlertArray = MaxMinEnum.MinFlag
                                            DesignAlertOK = PipeObj(PipeIndex).DesignAlertExists_FathomArrow(CurrentOutputParameter, designAlertArray, Value, MinAlertText)
                                        End If
                                        ' Texts are stored only when an array was passed and a
                                        ' limit exists. Slots 0 and 1 hold the max and min text
                                        ' for the first axis, slots 2 and 3 those for the second,
                                        ' so a caller plotting two axes must pass at least four
                                        ' slots.
                                        If DesignAlerts Is Nothing Or DesignAlertOK = False Then
                                        Else
                                            If MaxAlertText = "" Then
                                            Else
                                                If Plot1 = 1 Then
                                                    DesignAlerts(0) = MaxAlertText
                                                Else
                                                    DesignAlerts(2) = MaxAlertText
                                                End If
                                            End If

                                            If MinAlertText = "" Then
                                            Else
                                                If Plot1 = 1 Then
                                                    DesignAlerts(1) = MinAlertText
                                                Else
                                                    DesignAlerts(3) = MinAlertText
                                                End If
                                            End If
                                        End If

                                        ' Without a limit the point gets Single.MinValue;
                                        ' otherwise the limit is converted to display units like
                                        ' any other plotted value.
                                        If DesignAlertOK = False Then
                                            Value = Single.MinValue
                                        Else
                                            Value = CurrentffSetY + CurrentffactY * Value
                                        End If
                                End Select
                                ' X positions are written only while the layout is being built; a
                                ' refresh keeps the existing ones.
                                If FirstPlot Or IsMultiScenario Or setupMaxMinFlag Then
                                    If Sgn = 1 Then
                                        ' Segment 0 and the last segment use StartPoint and
                                        ' StartPoint plus the pipe length directly, so adjacent
                                        ' pipes meet exactly; inner points add the scaled
                                        ' cumulative length to that segment.
                                        If seg = 0 Then
                                            XData(Index, SegNode) = StartPoint
                                        ElseIf seg = NumSegs Then
                                            XData(Index, SegNode) = StartPoint + TempValue
                                        Else
                                            If IsMultiScenario Then
                                                XData(Index, SegNode) = StartPoint + CurrentFactorY * TransOutFile.GetPipeCumLengthToSeg(TransFileIndex, seg)
                                            Else
                                                XData(Index, SegNode) = StartPoint + CurrentFactorY * PipeObj(PipeIndex).LengthCumulative(seg)
                                            End If
                                        End If
                                        ' Keeps X non-decreasing along a forward-walked row: a
                                        ' point placed left of the previous one takes the previous
                                        ' X. Example: previous 250.4 and computed 250.3 give
                                        ' 250.4.
                                        If SegNode > 1 Then
                                            If XData(Index, SegNode) < XData(Index, SegNode - 1) Then XData(Index, SegNode) = XData(Index, SegNode - 1)
                                        End If
                                    ElseIf Sgn = 2 Then
                                        If seg = 0 Then
                                            XData(Index, SegNode) = StartPoint + TempValue
                                        ElseIf seg = NumSegs Then
                                            XData(Index, SegNode) = StartPoint
                                        Else
                                            If IsMultiScenario Then
                                                XData(Index, SegNode) = StartPoint + CurrentFactorY * (TransOutFile.GetPipeInputValue(TransFileIndex, TransientOutputFile.PipeInputDataEnum.pipeinputLenTotFeet, 0) - TransOutFile.GetPipeCumLengthToSeg(TransFileIndex, seg))
                                            Else
                                                XData(Index, SegNode) = StartPoint + CurrentFactorY * (PipeObj(PipeIndex).LengthTotalFeet - PipeObj(PipeIndex).LengthCumulative(seg))
                                            End If
                                        End If
                                    End If
                                End If
                                ' For gauge pressure units SetupGraph left the factor at 1, so
                                ' Value is still in psia here and is converted relative to an
                                ' ambient pressure. With constant ambient pressure the single
                                ' system value (or the file's value) is used; otherwise the
                                ' ambient pressure at the segment's elevation is used.
                                Select Case CurrentOutputParameter
                                    Case GraphProfileEnum.GraphProfilePressureStagnation, GraphProfileEnum.GraphProfilePressureStatic
                                        If Not IsPressAbsolute(designAlertUnitsOfMeasure) Then
                                            If ComponentData.SystemData.AmbientPressureVariation = AmbientPressureVariationEnum.ConstantPressure Then
                                                If IsMultiScenario Then
                                                    designLimitOffset = TransOutFile.GetPAmbientTransValue(0)
                                                Else
                                                    designLimitOffset = ComponentData.SystemData.PAmbientPSIA
                                                End If
                                            Else
                                                ' The elevation lookup returns the segment end
                                                ' elevation in feet whatever the row's plot type,
                                                ' and that elevation then yields the ambient
                                                ' pressure.
                                                designLimitOffset = GetSingleValue(ProfilePlots(Plot), Pipetag, seg, GraphProfileEnum.GraphProfileElevation, TimeStep, IsMultiScenario)
                                                If IsMultiScenario Then
                                                    designLimitOffset = TransOutFile.GetPAmbientTransValue(designLimitOffset)
                                                Else
                                                    designLimitOffset = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, designLimitOffset, 0)
                                                End If
                                            End If
                                            Value = ConvertPressure(Value, "psia", designAlertUnitsOfMeasure, designLimitOffset)
                                        End If
                                    ' Temperature needs no step here; its factor and offset were
                                    ' already applied when Value was computed.
                                    Case GraphProfileEnum.GraphProfileTemperature

                                    Case GraphProfileEnum.GraphProfileTemperatureWall

                                    Case GraphProfileEnum.GraphProfileTemperatureOuterSurf

                                End Select
                                ' YData is written on every pass, including a refresh, and that is
                                ' all an animation frame changes.
                                YData(Index, SegNode) = Value
                            Next Segment
                            ' The next pipe starts where this one ends.
                            If FirstPlot Or IsMultiScenario Or setupMaxMinFlag Then StartPoint = StartPoint + TempValue
                            ' Labels are keyed by junction index, so a junction shared by several
                            ' rows, groups or axes gets one label, taken from the first row that
                            ' reaches it.
                            If FirstPlot Then
                                ' The path's first junction is added only while the table is still
                                ' empty, that is, for the first pipe of the first row built. It is
                                ' placed at column 1.
                                If JctLables.Count = 0 Then
                                    Dim jctTemp As New JunctionLabelData(ProfileFlowPaths(JunctionIndex).JctIndex(1), 1, 0, Index - 1)
                                    If JctLables.ContainsKey(jctTemp.JctIndex) = True Then
                                    Else
                                        JctLables.Add(jctTemp.JctIndex, jctTemp)
                                    End If
                                End If
                                ' Each pipe's downstream junction, JctIndex(PipeNum + 1), is
                                ' stored with this pipe's last column and the zero-based row
                                ' number. A path's junction list therefore needs one more entry
                                ' than it has pipes.
                                Dim jctTemp2 As New JunctionLabelData(ProfileFlowPaths(JunctionIndex).JctIndex(PipeNum + 1), SegNode, SegNode - 1, Index - 1)
                                If JctLables.ContainsKey(jctTemp2.JctIndex) = True Then
                                Else
                                    JctLables.Add(jctTemp2.JctIndex, jctTemp2)
                                End If
                            End If
                        Next PipeNum
                    End If

                    ' Advances the row even when this plot type was skipped, keeping row numbers
                    ' stable.
                    Index += 1
                Next Plot
            Next Plot2
        Next Plot1
        Dim jctemp3 As JunctionLabelData
        ' Converts each label's stored column into an X distance from its row. XSeriesIndex + 1
        ' restores the 1-based row, and XValue, still a column number at this point, indexes
        ' XData.
        If FirstPlot = True Then
            For Each jctemp3 In JctLables.Values
                jctemp3.XValue = XData(jctemp3.XSeriesIndex + 1, jctemp3.XValue)
                FRMGraph.JunctionLabels.Add(jctemp3)

            Next

        End If
        ' The interval covers array building only; LoadChart's work is not included.
        TimeTransferringToGraph = TimeTransferringToGraph + DateAndTime.Timer - time0

        ' LoadChart receives the whole arrays and, on a refresh, reads only the rows listed in
        ' AnimationPlots. ExtraPoints is passed empty from here.
        LoadChart(XData, YData, FirstPlot, ExtraPoints, ScenarioIndex)
    End Sub


    Public Function GetSinglePipeValue(ByRef Param As transFilePipeEnum, ByRef Pipetag As Integer, ByRef nSec As Long, Optional ByRef Time As Single = 0, Optional ByRef localTimeStep As Long = -1, Optional ByRef Units As String = "None", Optional ByRef ReturnInBaseUnits As Boolean = False) As Single

    End Function

    Public Function GetMaxMinSummaryValue(ByRef Param As transFilePipeEnum, ByRef PipeTag As Integer, ByRef nSec As Long, ByRef MaxMin As MaxMinEnum, Optional ByRef Units As String = "None", Optional ByRef ReturnInBaseUnits As Boolean = False) As Single

    End Function

    ''' <summary>
    ''' Copies array rows to chart series, one series per row from row 1. On FirstPlot it creates
    ''' the series; otherwise it clears and refills the points of animation rows only. Columns with
    ''' X = -1 are skipped and only every SkipData-th column is read. An Extrapoints entry keyed by
    ''' (row, column) adds a second point at the same X.
    ''' </summary>
    Public Sub LoadChart(x As Single(,), y As Single(,), FirstPlot As Boolean, Optional ByVal Extrapoints As Hashtable = Nothing, Optional ScenarioIndex As Integer = 0)

        If SkipData = 0 Then SkipData = 1

        ' Layout, repaint refresh and hit testing are paused, and BeginInit opens a bulk update;
        ' ResumeLayout and EndInit below close it.
        FRMGraph.GRA_Data.SuspendLayout()
        FRMGraph.GRA_Data.RefreshDataOnRepaint = False
        FRMGraph.GRA_Data.CacheToMemory = True
        FRMGraph.GRA_Data.RuntimeHitTesting = False
        FRMGraph.GRA_Data.BeginInit()

        Dim TempPlotVisibility As Boolean
        Dim TempMovedtoY2Index As Integer = -1
        If FirstPlot Then
            ' Only scenario 0 clears existing series; later scenarios append theirs after the
            ' earlier ones.
            If ScenarioIndex = 0 Then
                FRMGraph.GRA_Data.Series.Clear()
            End If
            ' Row 0 is never plotted; x.GetUpperBound(0) is the last row built by PlotProfile.
            For NumSeries = 1 To x.GetUpperBound(0)
                Dim split As Series = FRMGraph.GraphSeriesSwiftNew()
                ' A failure while adding points is logged, and the series is still added, so
                ' series positions stay aligned with rows.
                Try
                    For SegNum = 1 To y.GetUpperBound(1) Step SkipData
                        If x(NumSeries, SegNum) <> -1 Then
                            FRMGraph.GraphSeriesAddPoint(split, x(NumSeries, SegNum), y(NumSeries, SegNum), True)
                            If Extrapoints Is Nothing Then
                            Else
                                If Extrapoints.ContainsKey(New Drawing.Point(NumSeries, SegNum)) = True Then
                                    FRMGraph.GraphSeriesAddPoint(split, x(NumSeries, SegNum), CSng(Extrapoints(New Drawing.Point(NumSeries, SegNum))), True)
                                End If
                            End If
                        End If
                    Next SegNum
                Catch ex As Exception
                    WriteLog(ex)
                End Try
                FRMGraph.GRA_Data.Series.Add(split)
                ' Remembers the first row with -1 in column 0, which is the first second-axis row
                ' flagged by PlotProfile.
                If x(NumSeries, 0) = -1 Then
                    If TempMovedtoY2Index = -1 Then TempMovedtoY2Index = NumSeries
                End If
            Next NumSeries
        Else
            For NumSeries = 1 To x.GetUpperBound(0)
                ' Rows not in AnimationPlots are static and keep the points they got on the first
                ' plot.
                If AnimationPlots.ContainsKey(NumSeries) Then
                    Try
                        Dim TempSeries As Series
                        ' Series position for the row. Scenario 0 uses row - 1. Later scenarios
                        ' skip the earlier scenarios' series, counting ProfilePlots.Count - 1
                        ' series per axis, doubled when OutputParameterY2 > 0. Example: 3
                        ' ProfilePlots entries, a second axis, scenario 2 and row 3 give (2 + 2) ×
                        ' 2 + 2 = 10.
                        If ScenarioIndex = 0 Then
                            TempSeries = FRMGraph.GRA_Data.Series(NumSeries - 1)
                        Else
                            Dim TempSeriesIndex = ProfilePlots.Count - 1
                            If OutputParameterY2 > 0 Then TempSeriesIndex += TempSeriesIndex
                            TempSeriesIndex *= ScenarioIndex
                            TempSeriesIndex += NumSeries - 1
                            TempSeries = FRMGraph.GRA_Data.Series(TempSeriesIndex)
                        End If
                        ' The series is hidden while its points are replaced, then restored to the
                        ' visibility it had.
                        TempPlotVisibility = TempSeries.Visible()
                        TempSeries.Visible() = False
                        TempSeries.Points.Clear()
                        For SegNum = 1 To y.GetUpperBound(1) Step SkipData
                            If x(NumSeries, SegNum) <> -1 Then
                                FRMGraph.GraphSeriesAddPoint(TempSeries, x(NumSeries, SegNum), y(NumSeries, SegNum), True)
                                If Extrapoints Is Nothing Then
                                Else
                                    If Extrapoints.ContainsKey(New Drawing.Point(NumSeries, SegNum)) = True Then
                                        FRMGraph.GraphSeriesAddPoint(TempSeries, x(NumSeries, SegNum), CSng(Extrapoints(New Drawing.Point(NumSeries, SegNum))), True)
                                    End If
                                End If
                            End If
                        Next SegNum
                        TempSeries.Visible() = TempPlotVisibility
                    Catch ex As Exception
                        WriteLog(ex)
                    End Try
                End If
            Next
        End If
        FRMGraph.GRA_Data.ResumeLayout()
        FRMGraph.GRA_Data.EndInit()
        ' Moves the last TempMovedtoY2Index - 1 series to the second axis. Example: 8 series with
        ' the flag first on row 5 gives indices 7 down to 4, that is rows 5 to 8. That count
        ' equals the first-axis row count because both halves are the same size.
        If TempMovedtoY2Index > -1 Then
            FORMGraph.GraphAxisY2AddSwift()
            For i As Integer = FORMGraph.GRA_Data.Series.Count - 1 To FORMGraph.GRA_Data.Series.Count - TempMovedtoY2Index + 1 Step -1
                CType(FORMGraph.GRA_Data.Series(i).View, SwiftPlotSeriesView).AxisY = FORMGraph.GraphAxisY2
            Next
        End If

    End Sub

    ''' <summary>
    ''' Builds one new series per row from 1 and adds them all with one AddRange; ClearGraph removes
    ''' the existing series first. Columns with X = -1 are skipped, and skipdata is the column step,
    ''' which must be at least 1. A series is hidden when no included point has a non-NaN X or Y,
    ''' which includes a series with no points.
    ''' </summary>
    Public Sub LoadChartGR(x As Single(,), y As Single(,), skipdata As Integer, ClearGraph As Boolean)
        Try
            Dim splits As New List(Of Series)
            If ClearGraph Then FRMGraph.GRA_Data.Series.Clear()
            For NumSeries = 1 To x.GetUpperBound(0)
                Dim split As Series = FRMGraph.GraphSeriesSwiftNew()
                Try
                    Dim isReal As Boolean = False
                    For SegNum = 1 To y.GetUpperBound(1) Step skipdata
                        If x(NumSeries, SegNum) <> -1 Then
                            ' Single.Equals treats NaN as equal to NaN, unlike the = operator, so
                            ' this test can detect NaN.
                            If Not x(NumSeries, SegNum).Equals(Single.NaN) Then
                                isReal = True
                            End If
                            If Not y(NumSeries, SegNum).Equals(Single.NaN) Then
                                isReal = True
                            End If
                            FRMGraph.GraphSeriesAddPoint(split, x(NumSeries, SegNum), y(NumSeries, SegNum), True)
                        End If
                    Next SegNum
                    If isReal = False Then
                        split.Visible = False
                    End If

                Catch ex As Exception
                    WriteLog(ex)
                End Try
                ' A series that failed while filling is still added, keeping list positions
                ' aligned with rows.
                splits.Add(split)
            Next NumSeries
            FRMGraph.GRA_Data.Series.AddRange(splits.ToArray)
        Catch ex As Exception
            WriteLog(ex)

        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Works like LoadChartGR but never clears existing series. When MovetoY2 is True, each new
    ''' series is assigned the axis returned by FORMGraph.GraphAxisY2AddSwift, which is called once
    ''' per series.
    ''' </summary>
    Public Sub LoadChartGRY2(x As Single(,), y As Single(,), skipdata As Integer, Optional ByVal MovetoY2 As Boolean = True)
        Try
            Dim splits As New List(Of Series)
            For NumSeries = 1 To x.GetUpperBound(0)
                Dim split As Series = FRMGraph.GraphSeriesSwiftNew()
                Try
                    Dim isReal As Boolean = False
                    For SegNum = 1 To y.GetUpperBound(1) Step skipdata
                        If x(NumSeries, SegNum) <> -1 Then
                            If Not x(NumSeries, SegNum).Equals(Single.NaN) Then
                                isReal = True
                            End If
                            If Not y(NumSeries, SegNum).Equals(Single.NaN) Then
                                isReal = True
                            End If
                            FRMGraph.GraphSeriesAddPoint(split, x(NumSeries, SegNum), y(NumSeries, SegNum), True)
                        End If
                    Next SegNum
                    If isReal = False Then
                        split.Visible = False
                    End If


                Catch ex As Exception
                    WriteLog(ex)
                End Try
                splits.Add(split)
            Next NumSeries
            FRMGraph.GRA_Data.Series.AddRange(splits.ToArray)
            ' Axis assignment happens after AddRange, so the series are already in the chart when
            ' their axis changes.
            If MovetoY2 Then
                For Each spl As Series In splits
                    CType(spl.View, SwiftPlotSeriesView).AxisY = FORMGraph.GraphAxisY2AddSwift()
                Next
            End If

        Catch ex As Exception
            WriteLog(ex)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Finds the largest point count among profile plots. Each pipe contributes NumLengthSegments +
    ''' 1 points, matching the columns PlotProfile fills per pipe. Example: a path with 3- and
    ''' 2-segment pipes needs 7, another with one 10-segment pipe needs 11, so the result is 11.
    ''' Counts come from the pipe objects, and TimeStep is not read.
    ''' </summary>
    Friend Function GetMaxPointsInAnyProfileFlowPath(ByVal TimeStep As Integer) As Integer

        Dim FlowPathIndex As Integer, PipeNum As Integer, FlowPathPtr As FlowPath, NumPts As Integer, PipeIndex As Integer
        Dim MaxPts As Integer

        MaxPts = 0
        For Plot = 1 To NumProfilePlots
            NumPts = 0
            FlowPathIndex = ProfileFlowPathIndexForPlot(Plot)
            ' Only plots mapped to a path index of 0 or more are counted; with no such plot the
            ' result is 0.
            If FlowPathIndex >= 0 Then
                FlowPathPtr = ProfileFlowPaths(FlowPathIndex)
                For PipeNum = 1 To FlowPathPtr.NumPipes
                    PipeIndex = FlowPathPtr.PipeIndex(PipeNum)
                    NumPts = NumPts + PipeObj(PipeIndex).NumLengthSegments + 1
                Next PipeNum
                FlowPathPtr = Nothing

                If NumPts > MaxPts Then MaxPts = NumPts

            End If
        Next Plot

        GetMaxPointsInAnyProfileFlowPath = MaxPts

    End Function

    ''' <summary>
    ''' Gradeline version of GetMaxPointsInAnyProfileFlowPath, using the same NumLengthSegments + 1
    ''' count per pipe over every gradeline plot.
    ''' </summary>
    Friend Function GetMaxPointsInAnyGradelineFlowPath() As Integer

        Dim FlowPathIndex As Integer, PipeNum As Integer, FlowPathPtr As FlowPath, NumPts As Integer, PipeIndex As Integer
        Dim MaxPts As Integer

        MaxPts = 0
        For Plot = 1 To NumGradelinePlots
            NumPts = 0
            FlowPathIndex = GradelineFlowPathIndexForPlot(Plot)
            If FlowPathIndex >= 0 Then
                FlowPathPtr = GradelineFlowPaths(FlowPathIndex)
                For PipeNum = 1 To FlowPathPtr.NumPipes
                    PipeIndex = FlowPathPtr.PipeIndex(PipeNum)
                    NumPts = NumPts + PipeObj(PipeIndex).NumLengthSegments + 1
                Next PipeNum
                FlowPathPtr = Nothing

                If NumPts > MaxPts Then MaxPts = NumPts

            End If
        Next Plot

        GetMaxPointsInAnyGradelineFlowPath = MaxPts

    End Function

    ''' <summary>
    ''' Sets each plotted path's FlowPathLengthFeetOffSet, in feet, so that paths sharing a common
    ''' pipe line up on X; -1 marks a path as unresolved. Each pass resolves a path together with
    ''' all unresolved partners sharing its PipeIndexCommon. When that pipe is the last pipe of both
    ''' paths, the paths are right-aligned on the longest one; any other pairing gets offsets of 0.
    ''' </summary>
    Friend Sub SetupProfileOffsets()

        Dim Plot As Integer, FlowPathIndex As Integer, NewOffset As Single, CycleNeeded As Boolean
        Dim Plot2 As Integer, FlowPathIndex2 As Integer

        For Plot = 1 To NumProfilePlots
            FlowPathIndex = ProfileFlowPathIndexForPlot(Plot)
            If FlowPathIndex >= 0 Then ProfileFlowPaths(FlowPathIndex).FlowPathLengthFeetOffSet = -1
        Next Plot

        ' Repeats while a pass found a partner pair. Resolved paths have offsets of 0 or more and
        ' are not picked again, so a pass with no unresolved pairs ends the loop.
        CycleNeeded = True
        Do While CycleNeeded
            CycleNeeded = False
            For Plot = 1 To NumProfilePlots
                NewOffset = -1
                FlowPathIndex = ProfileFlowPathIndexForPlot(Plot)
                If FlowPathIndex >= 0 Then
                    If ProfileFlowPaths(FlowPathIndex).FlowPathLengthFeetOffSet < 0 Then
                        For Plot2 = 1 To NumProfilePlots
                            FlowPathIndex2 = ProfileFlowPathIndexForPlot(Plot2)
                            If FlowPathIndex2 <> FlowPathIndex And ProfileFlowPaths(FlowPathIndex2).FlowPathLengthFeetOffSet < 0 Then
                                If ProfileFlowPaths(FlowPathIndex).PipeIndexCommon = ProfileFlowPaths(FlowPathIndex2).PipeIndexCommon Then
                                    CycleNeeded = True
                                    If ProfileFlowPaths(FlowPathIndex).PipeIndexCommon = ProfileFlowPaths(FlowPathIndex).PipeIndexFirst And ProfileFlowPaths(FlowPathIndex2).PipeIndexCommon = ProfileFlowPaths(FlowPathIndex2).PipeIndexFirst Then
                                        ' Temp variable only -- preserve FlowPathLengthFeetOffSet
                                    ElseIf ProfileFlowPaths(FlowPathIndex).PipeIndexCommon = ProfileFlowPaths(FlowPathIndex).PipeIndexLast And ProfileFlowPaths(FlowPathIndex2).PipeIndexCommon = ProfileFlowPaths(FlowPathIndex2).PipeIndexLast Then
                                        ' NewOffset becomes the longest length among the path and
                                        ' its partners that end on the common pipe.
                                        If ProfileFlowPaths(FlowPathIndex).PathLengthFeet > NewOffset Then NewOffset = ProfileFlowPaths(FlowPathIndex).PathLengthFeet
                                        If ProfileFlowPaths(FlowPathIndex2).PathLengthFeet > NewOffset Then NewOffset = ProfileFlowPaths(FlowPathIndex2).PathLengthFeet
                                    Else
                                        ' Add other stream cases here and in gradeline in future
                                    End If
                                End If
                            End If
                        Next Plot2
                        ' Example: paths of 300 ft and 500 ft ending on the same pipe give
                        ' NewOffset 500 and offsets 200 and 0, so both end at 500 ft.
                        If NewOffset > 0 Then
                            ProfileFlowPaths(FlowPathIndex).FlowPathLengthFeetOffSet = NewOffset - ProfileFlowPaths(FlowPathIndex).PathLengthFeet
                        Else
                            ProfileFlowPaths(FlowPathIndex).FlowPathLengthFeetOffSet = 0
                        End If
                        ' Partners take their offsets from the same NewOffset, so the whole group
                        ' is resolved in this pass.
                        For Plot2 = 1 To NumProfilePlots
                            FlowPathIndex2 = ProfileFlowPathIndexForPlot(Plot2)
                            If FlowPathIndex2 <> FlowPathIndex And ProfileFlowPaths(FlowPathIndex2).FlowPathLengthFeetOffSet < 0 Then
                                If ProfileFlowPaths(FlowPathIndex).PipeIndexCommon = ProfileFlowPaths(FlowPathIndex2).PipeIndexCommon Then
                                    If NewOffset > 0 Then
                                        ProfileFlowPaths(FlowPathIndex2).FlowPathLengthFeetOffSet = NewOffset - ProfileFlowPaths(FlowPathIndex2).PathLengthFeet
                                    Else
                                        ProfileFlowPaths(FlowPathIndex2).FlowPathLengthFeetOffSet = 0
                                    End If
                                End If
                            End If
                        Next Plot2
                    End If
                End If
            Next
        Loop

        ' Any mapped path still marked -1 gets 0, so PlotProfile never starts a path left of 0.
        For Plot = 1 To NumProfilePlots
            FlowPathIndex = ProfileFlowPathIndexForPlot(Plot)
            If FlowPathIndex >= 0 Then
                If ProfileFlowPaths(FlowPathIndex).FlowPathLengthFeetOffSet < 0 Then ProfileFlowPaths(FlowPathIndex).FlowPathLengthFeetOffSet = 0
            End If
        Next Plot

    End Sub

    ''' <summary>
    ''' Returns OutputParameter at one time step for one pipe segment, before PlotProfile's unit
    ''' conversion. Elevation returns the segment end elevation. Other parameters use the inlet
    ''' value at segment 0 and the outlet value at the last segment; at inner segments, EGL, HGL,
    ''' temperature and pressure interpolate between the two. Steady-state plots outside
    ''' multi-scenario mode read in-memory results through GetPipeOutputVars; everything else reads
    ''' the output file at TimeStep.
    ''' </summary>
    Private Function GetSingleValue(ByRef PlotType As paramValEnum, ByRef PipeTag As Integer, ByRef PipeSeg As Integer, ByRef OutputParameter As GraphProfileEnum, ByRef TimeStep As Integer, ByVal IsMultiScenario As Boolean) As Single
        ' Get a value for a particular time step for a single pipe segment

        Dim PipeIndex As Integer, RangeValues() As Double, TransOutVarsType As Integer, ValueAtSeg As Single, ForceGradientAnyway As Boolean

        ' PipeIndex is looked up from the tag because pipe-object reads need an index, while
        ' output-file reads use the tag.
        PipeIndex = PipeIndexFromTag(PipeTag)
        Select Case OutputParameter
            ' Elevation does not depend on time, so the time step and plot type are ignored here.
            Case GraphProfileEnum.GraphProfileElevation
                If IsMultiScenario Then
                    Dim TransNum As Integer = SolveMod.GetTransFileIndexFromTag(0, TransObjTypeEnum.TransObjTypePipe, PipeTag, 0)
                    ValueAtSeg = TransOutFile.GetPipeInputValue(TransNum, TransientOutputFile.PipeInputDataEnum.pipeinputSegElevs, PipeSeg)
                    Return ValueAtSeg
                Else
                    Return PipeObj(PipeIndex).LengthSegmentEndElevFeet(PipeSeg)
                End If
        End Select

        ' For cases with both the inlet and outlet data such as P1, P2, or elevation drop, set seg flag to do that only once
        Select Case OutputParameter
            ' Parameters other than EGL, HGL, pressure and temperature are forced onto the inlet
            ' branch, so they plot flat along the pipe at the inlet value.
            Case GraphProfileEnum.GraphProfileEGL, GraphProfileEnum.GraphProfileHGL, GraphProfileEnum.GraphProfilePressureStagnation, GraphProfileEnum.GraphProfilePressureStatic, GraphProfileEnum.GraphProfileTemperature, GraphProfileEnum.GraphProfileTemperatureOuterSurf, GraphProfileEnum.GraphProfileTemperatureWall
                ForceGradientAnyway = False
            Case Else
                ForceGradientAnyway = True
        End Select

        ' Output-file index of the pipe, used for time-step reads and, in multi-scenario mode, for
        ' segment data.
        Dim TransientOutputFilePipeTStep As Integer = SolveMod.GetTransFileIndexFromTag(0, TransObjTypeEnum.TransObjTypePipe, PipeTag, 0)
        Dim IndexSegments As Integer
        If IsMultiScenario Then
            IndexSegments = CInt(TransOutFile.GetPipeInputValue(TransientOutputFilePipeTStep, TransientOutputFile.PipeInputDataEnum.pipeinputNumLenSegs, 0))
        Else
            IndexSegments = PipeObj(PipeIndex).NumLengthSegments
        End If
        ' Segment 0 takes the inlet value; the next branch takes the outlet value at the last
        ' segment.
        If PipeSeg = 0 Or ForceGradientAnyway Then

            TransOutVarsType = PipeProfileParameters(OutputParameter).InletPipeOutputType

            If PlotType = paramValEnum.paramValSteadyState And Not IsMultiScenario Then

                ' RangeValues is sized so that element PipeIndex exists; after the call, only that
                ' element is read.
                ReDim RangeValues(PipeIndex)
                Dim TransOutUnits As String = ""
                Dim IsFirstSeg As Boolean = False
                Dim IsLastSeg As Boolean = False
                GetPipeOutputVars(RangeValues, TransOutVarsType, TransOutUnits, PipeIndex, IsFirstSeg, IsLastSeg, TimeStep, False)
                GetSingleValue = CSng(RangeValues(PipeIndex))

            Else

                GetSingleValue = TransOutFile.GetSingleValue(TransObjTypeEnum.TransObjTypePipe, TransientOutputFilePipeTStep, TransOutVarsType, 0.0F, TimeStep, "None", True, 0)

            End If

        ElseIf PipeSeg = IndexSegments Then

            ' Outlet value for the last segment; the steady-state read mirrors the inlet branch.
            TransOutVarsType = PipeProfileParameters(OutputParameter).OutletPipeOutputType

            If PlotType = paramValEnum.paramValSteadyState And Not IsMultiScenario Then

                ReDim RangeValues(PipeIndex)
                Dim TransOutUnits As String = ""
                Dim IsFirstSeg As Boolean = False
                Dim IsLastSeg As Boolean = False
                GetPipeOutputVars(RangeValues, TransOutVarsType, TransOutUnits, PipeIndex, IsLastSeg, IsFirstSeg, TimeStep, False)
                GetSingleValue = CSng(RangeValues(PipeIndex))

            Else

                GetSingleValue = TransOutFile.GetSingleValue(TransObjTypeEnum.TransObjTypePipe, TransientOutputFilePipeTStep, TransOutVarsType, 0.0F, TimeStep, "None", True, 0)

            End If

        Else
            ' Only the parameters excluded from ForceGradientAnyway reach this branch, so these
            ' two cases cover every inner-segment request.
            Select Case OutputParameter
                ' EGL, HGL and temperature at inner segments interpolate between the inlet and
                ' outlet values at the segment's cumulative length, with 0 and the pipe's total
                ' length as the end positions.
                Case GraphProfileEnum.GraphProfileEGL, GraphProfileEnum.GraphProfileHGL, GraphProfileEnum.GraphProfileTemperature, GraphProfileEnum.GraphProfileTemperatureWall, GraphProfileEnum.GraphProfileTemperatureOuterSurf
                    Dim InletPipeOutputVarValue As Single
                    Dim OutletPipeOutputVarValue As Single

                    ' Need to get the input values through found interpolation at fixed point(s)
                    If PlotType = paramValEnum.paramValSteadyState And Not IsMultiScenario Then
                        Dim TransOutUnits As String = ""
                        Dim IsFirstSeg As Boolean = False
                        Dim IsLastSeg As Boolean = False

                        ' Inlet
                        TransOutVarsType = PipeProfileParameters(OutputParameter).InletPipeOutputType
                        ReDim RangeValues(PipeIndex)
                        GetPipeOutputVars(RangeValues, TransOutVarsType, TransOutUnits, PipeIndex, IsFirstSeg, IsLastSeg, TimeStep, False)
                        InletPipeOutputVarValue = CSng(RangeValues(PipeIndex))

                        ' Outlet
                        TransOutVarsType = PipeProfileParameters(OutputParameter).OutletPipeOutputType
                        ReDim RangeValues(PipeIndex)
                        TransOutUnits = ""
                        IsLastSeg = False
                        IsFirstSeg = False
                        GetPipeOutputVars(RangeValues, TransOutVarsType, TransOutUnits, PipeIndex, IsLastSeg, IsFirstSeg, TimeStep, False)
                        OutletPipeOutputVarValue = CSng(RangeValues(PipeIndex))

                    Else
                        TransientOutputFilePipeTStep = SolveMod.GetTransFileIndexFromTag(0, TransObjTypeEnum.TransObjTypePipe, PipeTag, 0)
                        ' Inlet
                        TransOutVarsType = PipeProfileParameters(OutputParameter).InletPipeOutputType
                        InletPipeOutputVarValue = TransOutFile.GetSingleValue(TransObjTypeEnum.TransObjTypePipe, TransientOutputFilePipeTStep, TransOutVarsType, 0.0F, TimeStep, "None", True, 0)

                        ' Outlet
                        TransOutVarsType = PipeProfileParameters(OutputParameter).OutletPipeOutputType
                        OutletPipeOutputVarValue = TransOutFile.GetSingleValue(TransObjTypeEnum.TransObjTypePipe, TransientOutputFilePipeTStep, TransOutVarsType, 0.0F, TimeStep, "None", True, 0)

                    End If

                    ' In multi-scenario mode the length and cumulative length come from the output
                    ' file; otherwise they come from the pipe object.
                    If IsMultiScenario Then
                        Dim PipeLength As Single = TransOutFile.GetPipeInputValue(TransientOutputFilePipeTStep, TransientOutputFile.PipeInputDataEnum.pipeinputLenTotFeet, 0)
                        Dim FlowPathLengthCumulativeComplete As Single = TransOutFile.GetPipeCumLengthToSeg(TransientOutputFilePipeTStep, PipeSeg)
                        GetSingleValue = Interpolate_Y(FlowPathLengthCumulativeComplete, 0, PipeLength, InletPipeOutputVarValue, OutletPipeOutputVarValue)
                    Else
                        Dim PipeObjIndex As Pipe_Cls = PipeObj(PipeIndex)
                        GetSingleValue = Interpolate_Y(PipeObjIndex.LengthCumulative(PipeSeg), 0, PipeObjIndex.LengthTotalFeet, InletPipeOutputVarValue, OutletPipeOutputVarValue)
                        PipeObjIndex = Nothing
                    End If

                ' Pressure at inner segments uses the same interpolation, plus (straight-line
                ' elevation between the pipe's ends at that length − actual segment end elevation)
                ' × HToP. Example: a straight-line elevation of 110 ft and a segment end at 100 ft
                ' add 10 × HToP.
                Case GraphProfileEnum.GraphProfilePressureStagnation, GraphProfileEnum.GraphProfilePressureStatic

                    Dim InletPipeOutputVarValue As Single
                    Dim OutletPipeOutputVarValue As Single

                    ' Need to get the input values through found interpolation at fixed point(s)
                    If PlotType = paramValEnum.paramValSteadyState And Not IsMultiScenario Then
                        Dim TransOutUnits As String = ""
                        Dim IsFirstSeg As Boolean = False
                        Dim IsLastSeg As Boolean = False

                        ' Inlet
                        TransOutVarsType = PipeProfileParameters(OutputParameter).InletPipeOutputType
                        ReDim RangeValues(PipeIndex)
                        GetPipeOutputVars(RangeValues, TransOutVarsType, TransOutUnits, PipeIndex, IsFirstSeg, IsLastSeg, TimeStep, False)
                        InletPipeOutputVarValue = CSng(RangeValues(PipeIndex))

                        ' Outlet
                        TransOutVarsType = PipeProfileParameters(OutputParameter).OutletPipeOutputType
                        ReDim RangeValues(PipeIndex)
                        TransOutUnits = ""
                        IsLastSeg = False
                        IsFirstSeg = False
                        GetPipeOutputVars(RangeValues, TransOutVarsType, TransOutUnits, PipeIndex, IsLastSeg, IsFirstSeg, TimeStep, False)
                        OutletPipeOutputVarValue = CSng(RangeValues(PipeIndex))

                    Else
                        TransientOutputFilePipeTStep = SolveMod.GetTransFileIndexFromTag(0, TransObjTypeEnum.TransObjTypePipe, PipeTag, 0)

                        ' Inlet
                        TransOutVarsType = PipeProfileParameters(OutputParameter).InletPipeOutputType
                        InletPipeOutputVarValue = TransOutFile.GetSingleValue(TransObjTypeEnum.TransObjTypePipe, TransientOutputFilePipeTStep, TransOutVarsType, 0.0F, TimeStep, "None", True, 0)

                        ' Outlet
                        TransOutVarsType = PipeProfileParameters(OutputParameter).OutletPipeOutputType
                        OutletPipeOutputVarValue = TransOutFile.GetSingleValue(TransObjTypeEnum.TransObjTypePipe, TransientOutputFilePipeTStep, TransOutVarsType, 0.0F, TimeStep, "None", True, 0)

                    End If

                    If IsMultiScenario Then
                        Dim PipeLength As Single = TransOutFile.GetPipeInputValue(TransientOutputFilePipeTStep, TransientOutputFile.PipeInputDataEnum.pipeinputLenTotFeet, 0)
                        Dim FlowPathLengthCumulativeComplete As Single = TransOutFile.GetPipeCumLengthToSeg(TransientOutputFilePipeTStep, PipeSeg)
                        ValueAtSeg = Interpolate_Y(FlowPathLengthCumulativeComplete, 0, PipeLength, InletPipeOutputVarValue, OutletPipeOutputVarValue)
                        ' Add in density delta-Elevation term between current point on path where seg is
                        Dim BeginElev2 As Single = TransOutFile.GetPipeInputValue(TransientOutputFilePipeTStep, TransientOutputFile.PipeInputDataEnum.pipeinputBeginElevFeet, 0)
                        ' In multi-scenario mode the output file's begin and end elevations,
                        ' segment elevation and pipeinputHtoP value stand in for the pipe object's
                        ' fields.
                        Dim EndElev2 As Single = TransOutFile.GetPipeInputValue(TransientOutputFilePipeTStep, TransientOutputFile.PipeInputDataEnum.pipeinputEndElevFeet, 0)
                        Dim ElevAtStagPointB1 As Single = Interpolate_Y(FlowPathLengthCumulativeComplete, 0, PipeLength, BeginElev2, EndElev2)
                        Dim ElevAtSeg As Single = TransOutFile.GetPipeInputValue(TransientOutputFilePipeTStep, TransientOutputFile.PipeInputDataEnum.pipeinputSegElevs, PipeSeg)
                        Dim PipePressAtSeg As Single = TransOutFile.GetPipeInputValue(TransientOutputFilePipeTStep, TransientOutputFile.PipeInputDataEnum.pipeinputHtoP, 0)
                        GetSingleValue = ValueAtSeg + (ElevAtStagPointB1 - ElevAtSeg) * PipePressAtSeg
                    Else
                        ' Add in density delta-Elevation term between current point on path where seg is
                        Dim PipeObjIndex As Pipe_Cls = PipeObj(PipeIndex)
                        ' Single-scenario path: the pipe object's end elevations, segment
                        ' elevation and HToP give the same correction.
                        ValueAtSeg = Interpolate_Y(PipeObjIndex.LengthCumulative(PipeSeg), 0, PipeObjIndex.LengthTotalFeet, InletPipeOutputVarValue, OutletPipeOutputVarValue)
                        Dim ElevAtStagPointB1 As Single = Interpolate_Y(PipeObjIndex.LengthCumulative(PipeSeg), 0, PipeObjIndex.LengthTotalFeet, PipeObjIndex.PipeElevationFeet(1), PipeObjIndex.PipeElevationFeet(2))
                        Dim ElevAtSeg As Single = PipeObjIndex.LengthSegmentEndElevFeet(PipeSeg)
                        GetSingleValue = ValueAtSeg + (ElevAtStagPointB1 - ElevAtSeg) * PipeObjIndex.HToP
                        PipeObjIndex = Nothing
                    End If
            End Select
        End If

    End Function

    ''' <summary>
    ''' Finds the value range of the plotted paths and of the points already in Graph1, then derives
    ''' rounded axis limits. Profile plots (PlotType 0) read output-file extremes of the primary
    ''' parameter for each pipe; gradelines (PlotType 1) read elevations or head extremes according
    ''' to each plot's parameter code. A flat or empty range resets the chart's limits instead.
    ''' </summary>
    Friend Sub SetupMaxMinScale(ByRef Graph1 As DevExpress.XtraCharts.ChartControl, ByRef PlotType As Integer)

        Dim FlowPathIndex As Integer, PipeIndex As Integer, PipeSeg As Integer, Val As Integer, Index As Integer, TempParam As Integer, JctIndex As Integer
        Dim MaxVal As Double = -1.0E+30, MinVal As Double = 1.0E+30, TestVal As Double
        Dim AbsMaxVal As Double
        Dim AbsMinVal As Double
        Dim MaxMinDeltaVal As Double, MinScale As Double, MaxScale As Double, Div As Double, DivR As Double, MaxVar As Double, MinVar As Double, E As Double
        Dim YPipeNum As Integer, YFlowPathNum As Integer, NumSegs As Integer, seg As Integer
        Dim TransReturnTypeIndexPipe As TransObjTypeEnum
        Dim MaxMinFlag As MaxMinEnum, RFirst As Boolean, LastSg As Double, FirstSg As Double, ScaleFirst As Boolean
        Dim TransOutUnits As String
        Dim IsCheck As Boolean, lngOutputUnitsIndex As Integer, strAlert As String, InRange As Boolean
        Dim FlowPathPt As FlowPath

        Select Case PlotType
            Case 0  ' Profile

                For PlotNum = 1 To NumProfilePlots
                    FlowPathIndex = ProfileFlowPathIndexForPlot(PlotNum)
                    If FlowPathIndex >= 0 Then
                        FlowPathPt = ProfileFlowPaths(FlowPathIndex)
                        For YFlowPathNum = 1 To FlowPathPt.NumPipes
                            YPipeNum = FlowPathPt.PipeTag(YFlowPathNum)
                            Index = SolveMod.GetTransFileIndexFromTag(0, TransObjTypeEnum.TransObjTypePipe, YPipeNum, 0)
                            ' EGL, HGL and temperature check both the inlet and the outlet
                            ' extremes of each pipe.
                            Select Case OutputParameter
                                Case GraphProfileEnum.GraphProfileEGL, GraphProfileEnum.GraphProfileHGL, GraphProfileEnum.GraphProfileTemperature, GraphProfileEnum.GraphProfileTemperatureWall, GraphProfileEnum.GraphProfileTemperatureOuterSurf
                                    Val = PipeProfileParameters(OutputParameter).InletPipeOutputType
                                    TestVal = OffSetY + FactorY * TransOutFile.GetMaxMinValue(TransObjTypeEnum.TransObjTypePipe, Index, Val, MaxMinEnum.MaxFlag, True, 0, -1, -1, -1, "None", True)
                                    If TestVal > MaxVal Then MaxVal = TestVal
                                    TestVal = OffSetY + FactorY * TransOutFile.GetMaxMinValue(TransObjTypeEnum.TransObjTypePipe, Index, Val, MaxMinEnum.MinFlag, True, 0, -1, -1, -1, "None", True)
                                    If TestVal < MinVal Then MinVal = TestVal
                                    Val = PipeProfileParameters(OutputParameter).OutletPipeOutputType
                                    TestVal = OffSetY + FactorY * TransOutFile.GetMaxMinValue(TransObjTypeEnum.TransObjTypePipe, Index, Val, MaxMinEnum.MaxFlag, True, 0, -1, -1, -1, "None", True)
                                    If TestVal > MaxVal Then MaxVal = TestVal
                                    TestVal = OffSetY + FactorY * TransOutFile.GetMaxMinValue(TransObjTypeEnum.TransObjTypePipe, Index, Val, MaxMinEnum.MinFlag, True, 0, -1, -1, -1, "None", True)
                                    If TestVal < MinVal Then MinVal = TestVal
                                Case GraphProfileEnum.GraphProfileElevation
                                    ' The elevation range uses the begin elevation and each
                                    ' segment end elevation, 1 to N, from the output file.
                                    TestVal = OffSetY + FactorY * TransOutFile.GetPipeInputValue(Index, TransientOutputFile.PipeInputDataEnum.pipeinputBeginElevFeet, 0)
                                    If TestVal > MaxVal Then MaxVal = TestVal
                                    If TestVal < MinVal Then MinVal = TestVal
                                    NumSegs = CInt(TransOutFile.GetPipeInputValue(Index, TransientOutputFile.PipeInputDataEnum.pipeinputNumLenSegs, 0))
                                    For seg = 1 To NumSegs
                                        TestVal = OffSetY + FactorY * TransOutFile.GetPipeInputValue(Index, TransientOutputFile.PipeInputDataEnum.pipeinputSegElevs, seg)
                                        If TestVal > MaxVal Then MaxVal = TestVal
                                        If TestVal < MinVal Then MinVal = TestVal
                                    Next seg
                                ' These parameters are read at the inlet only, as GetSingleValue
                                ' plots them flat along the pipe.
                                Case GraphProfileEnum.GraphProfileFrictionFactor, GraphProfileEnum.GraphProfileMassFlowrate, GraphProfileEnum.GraphProfileResidenceTime, GraphProfileEnum.GraphProfileReynoldsNumber, GraphProfileEnum.GraphProfileVelocity, GraphProfileEnum.GraphProfileVolumetricFlowrate
                                    Val = PipeProfileParameters(OutputParameter).InletPipeOutputType
                                    TestVal = OffSetY + FactorY * TransOutFile.GetMaxMinValue(TransObjTypeEnum.TransObjTypePipe, Index, Val, MaxMinEnum.MaxFlag, True, 0, -1, -1, -1, "None", True)
                                    If TestVal > MaxVal Then MaxVal = TestVal
                                    TestVal = OffSetY + FactorY * TransOutFile.GetMaxMinValue(TransObjTypeEnum.TransObjTypePipe, Index, Val, MaxMinEnum.MinFlag, True, 0, -1, -1, -1, "None", True)
                                    If TestVal < MinVal Then MinVal = TestVal
                                Case GraphProfileEnum.GraphProfilePressureStagnation, GraphProfileEnum.GraphProfilePressureStatic
                                    ' Pressure uses the fixed output type codes 14 for the maximum
                                    ' and 15 for the minimum instead of the parameter table.
                                    Val = 14
                                    TestVal = OffSetY + FactorY * TransOutFile.GetMaxMinValue(TransObjTypeEnum.TransObjTypePipe, Index, Val, MaxMinEnum.MaxFlag, True, 0, -1, -1, -1, "None", True)
                                    If TestVal > MaxVal Then MaxVal = TestVal
                                    Val = 15
                                    TestVal = OffSetY + FactorY * TransOutFile.GetMaxMinValue(TransObjTypeEnum.TransObjTypePipe, Index, Val, MaxMinEnum.MinFlag, True, 0, -1, -1, -1, "None", True)
                                    If TestVal < MinVal Then MinVal = TestVal
                            End Select
                        Next YFlowPathNum
                        FlowPathPt = Nothing
                    End If
                Next PlotNum

            Case 1  ' Grade Line

                For PlotNum = 1 To NumGradelinePlots
                    FlowPathIndex = GradelineFlowPathIndexForPlot(PlotNum)
                    TempParam = GradelineParameterForPlot(PlotNum)
                    ' Each gradeline plot's code chooses between elevation data (1) and
                    ' inlet/outlet data (0 or 3); other codes add nothing.
                    With GradelineFlowPaths(FlowPathIndex)
                        For YFlowPathNum = 1 To .NumPipes
                            YPipeNum = .PipeTag(YFlowPathNum)
                            Index = SolveMod.GetTransFileIndexFromTag(0, TransObjTypeEnum.TransObjTypePipe, YPipeNum, 0)
                            Select Case TempParam
                                Case 1  ' Elevation
                                    TestVal = OffSetY + FactorY * TransOutFile.GetPipeInputValue(Index, TransientOutputFile.PipeInputDataEnum.pipeinputBeginElevFeet, 0)
                                    If TestVal > MaxVal Then MaxVal = TestVal
                                    If TestVal < MinVal Then MinVal = TestVal
                                    NumSegs = CInt(TransOutFile.GetPipeInputValue(Index, TransientOutputFile.PipeInputDataEnum.pipeinputNumLenSegs, 0))
                                    For seg = 1 To NumSegs
                                        TestVal = OffSetY + FactorY * TransOutFile.GetPipeInputValue(Index, TransientOutputFile.PipeInputDataEnum.pipeinputSegElevs, seg)
                                        If TestVal > MaxVal Then MaxVal = TestVal
                                        If TestVal < MinVal Then MinVal = TestVal
                                    Next seg
                                Case 0, 3  ' Hydraulic or Piezometric
                                    Val = PipeProfileParameters(OutputParameter).InletPipeOutputType
                                    TestVal = OffSetY + FactorY * TransOutFile.GetMaxMinValue(TransObjTypeEnum.TransObjTypePipe, Index, Val, MaxMinEnum.MaxFlag, True, 0, -1, -1, -1, "None", True)
                                    If TestVal > MaxVal Then MaxVal = TestVal
                                    TestVal = OffSetY + FactorY * TransOutFile.GetMaxMinValue(TransObjTypeEnum.TransObjTypePipe, Index, Val, MaxMinEnum.MinFlag, True, 0, -1, -1, -1, "None", True)
                                    If TestVal < MinVal Then MinVal = TestVal
                                    Val = PipeProfileParameters(OutputParameter).OutletPipeOutputType
                                    TestVal = OffSetY + FactorY * TransOutFile.GetMaxMinValue(TransObjTypeEnum.TransObjTypePipe, Index, Val, MaxMinEnum.MaxFlag, True, 0, -1, -1, -1, "None", True)
                                    If TestVal > MaxVal Then MaxVal = TestVal
                                    TestVal = OffSetY + FactorY * TransOutFile.GetMaxMinValue(TransObjTypeEnum.TransObjTypePipe, Index, Val, MaxMinEnum.MinFlag, True, 0, -1, -1, -1, "None", True)
                                    If TestVal < MinVal Then MinVal = TestVal
                            End Select
                        Next YFlowPathNum
                    End With
                Next PlotNum
        End Select
        ' Points already on the chart widen the range. Values(0) is each point's Y value; infinite
        ' and NaN values are skipped.
        For i As Integer = 0 To Graph1.Series.Count - 1
            For z As Integer = 0 To Graph1.Series(i).Points.Count - 1
                TestVal = Graph1.Series(i).Points(z).Values(0)
                If Double.IsInfinity(TestVal) = False And Double.IsNaN(TestVal) = False Then
                    If TestVal > MaxVal Then MaxVal = TestVal
                    If TestVal < MinVal Then MinVal = TestVal
                End If
            Next
        Next

        ' If nothing was found, MaxVal is still −1e30 and MinVal 1e30, so this test also covers an
        ' empty graph as well as a zero-width range.
        If MaxVal <= MinVal Then
            FRMGraph.GraphSetMinMaxReset(Graph1)
        Else
            MaxMinDeltaVal = MaxVal - MinVal

            If Math.Abs(MaxVal) > Math.Abs(MinVal) Then
                E = Math.Abs(E / MaxVal)
            Else
                E = Math.Abs(E / MinVal)
            End If

            LastSg = 4

            ' For a range at or above 0 that is wider than its minimum, the axis starts at 0 and
            ' the maximum is rounded up. AbsMaxVal is 10 to the floor of log10|MaxVal|, signed.
            ' Example: MinVal 20 and MaxVal 347 give AbsMaxVal 100 and DivR 3.47, so MaxScale is
            ' 400 and LastSg 8.
            If MaxMinDeltaVal > MinVal And MinVal >= 0 Then
                MinScale = 0
                AbsMaxVal = Math.Pow(10, Int(Math.Log(Math.Abs(MaxVal)) / Math.Log(10))) * Math.Sign(MaxVal)
                DivR = Math.Abs(MaxVal / AbsMaxVal)
                If DivR < 1.2 Then
                    MaxScale = 1.2 * AbsMaxVal
                    LastSg = 6
                ElseIf DivR < 1.5 Then
                    MaxScale = 1.5 * AbsMaxVal
                    LastSg = 3
                ElseIf DivR < 2 Then
                    MaxScale = 2 * AbsMaxVal
                    LastSg = 4
                ElseIf DivR < 3 Then
                    MaxScale = 3 * AbsMaxVal
                    LastSg = 6
                ElseIf DivR < 4 Then
                    MaxScale = 4 * AbsMaxVal
                    LastSg = 8
                ElseIf DivR < 5 Then
                    MaxScale = 5 * AbsMaxVal
                    LastSg = 5
                ElseIf DivR < 6 Then
                    MaxScale = 6 * AbsMaxVal
                    LastSg = 6
                ElseIf DivR < 8 Then
                    MaxScale = 8 * AbsMaxVal
                    LastSg = 4
                Else
                    MaxScale = 10 * AbsMaxVal
                    LastSg = 4
                End If
            ElseIf MaxMinDeltaVal > Math.Abs(MaxVal) And MaxVal <= 0 Then
                ' Mirror case for ranges ending at or below 0: MaxScale is 0 and MinScale is
                ' rounded away from zero. Example: MinVal −347 and MaxVal −5 give AbsMinVal −100
                ' and DivR 3.47, so MinScale is −400.
                MaxScale = 0
                AbsMinVal = Math.Pow(10, Int(Math.Log(Math.Abs(MinVal)) / Math.Log(10))) * Math.Sign(MinVal)
                DivR = Math.Abs(MinVal / AbsMinVal)
                If DivR < 1.2 Then
                    MinScale = 1.2 * AbsMinVal
                    LastSg = 6
                ElseIf DivR < 1.5 Then
                    MinScale = 1.5 * AbsMinVal
                    LastSg = 3
                ElseIf DivR < 2 Then
                    MinScale = 2 * AbsMinVal
                    LastSg = 4
                ElseIf DivR < 3 Then
                    MinScale = 3 * AbsMinVal
                    LastSg = 6
                ElseIf DivR < 4 Then
                    MinScale = 4 * AbsMinVal
                    LastSg = 8
                ElseIf DivR < 5 Then
                    MinScale = 5 * AbsMinVal
                    LastSg = 5
                ElseIf DivR < 6 Then
                    MinScale = 6 * AbsMinVal
                    LastSg = 6
                ElseIf DivR < 8 Then
                    MinScale = 8 * AbsMinVal
                    LastSg = 4
                Else
                    MinScale = 10 * AbsMinVal
                    LastSg = 4
                End If
            Else
                ' Otherwise both ends are rounded from their own signed decades, and the tables
                ' used depend on whether the two decades match.
                AbsMaxVal = Math.Pow(10, Int(Math.Log(Math.Abs(MaxVal)) / Math.Log(10))) * Math.Sign(MaxVal)
                AbsMinVal = Math.Pow(10, Int(Math.Log(Math.Abs(MinVal)) / Math.Log(10))) * Math.Sign(MinVal)
                ' Same decade: MaxScale rounds up with the usual table of 1.2, 1.5, 2, 3, 4, 5, 6,
                ' 8 and 10.
                If AbsMaxVal = AbsMinVal Then
                    DivR = Math.Abs(MaxVal / AbsMaxVal)
                    If DivR < 1.2 Then
                        MaxScale = 1.2 * AbsMaxVal
                    ElseIf DivR < 1.5 Then
                        MaxScale = 1.5 * AbsMaxVal
                    ElseIf DivR < 2 Then
                        MaxScale = 2 * AbsMaxVal
                    ElseIf DivR < 3 Then
                        MaxScale = 3 * AbsMaxVal
                    ElseIf DivR < 4 Then
                        MaxScale = 4 * AbsMaxVal
                    ElseIf DivR < 5 Then
                        MaxScale = 5 * AbsMaxVal
                    ElseIf DivR < 6 Then
                        MaxScale = 6 * AbsMaxVal
                    ElseIf DivR < 8 Then
                        MaxScale = 8 * AbsMaxVal
                    Else
                        MaxScale = 10 * AbsMaxVal
                    End If

                    ' A positive minimum rounds down one table step (DivR below 1.2 gives 1×), and
                    ' LastSg comes from the span as a multiple of AbsMaxVal. Example: MinVal 320
                    ' and MaxVal 347 give MaxScale 400 and MinScale 300; the span of 100 is 1 ×
                    ' 100, so LastSg is 4.
                    If MinVal > 0 Then

                        DivR = Math.Abs(MinVal / AbsMinVal)
                        If DivR < 1.2 Then
                            MinScale = 1 * AbsMinVal
                        ElseIf DivR < 1.5 Then
                            MinScale = 1.2 * AbsMinVal
                        ElseIf DivR < 2 Then
                            MinScale = 1.5 * AbsMinVal
                        ElseIf DivR < 3 Then
                            MinScale = 2 * AbsMinVal
                        ElseIf DivR < 4 Then
                            MinScale = 3 * AbsMinVal
                        ElseIf DivR < 5 Then
                            MinScale = 4 * AbsMinVal
                        ElseIf DivR < 6 Then
                            MinScale = 5 * AbsMinVal
                        ElseIf DivR < 8 Then
                            MinScale = 6 * AbsMinVal
                        Else
                            MinScale = 8 * AbsMinVal
                        End If

                        If CommonNumbers.NearRealNumbers(MaxScale - MinScale, 0.2 * AbsMaxVal, 0.99999) Then
                            LastSg = 4
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale - MinScale, 0.3 * AbsMaxVal, 0.99999) Then
                            LastSg = 6
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale - MinScale, 0.5 * AbsMaxVal, 0.99999) Then
                            LastSg = 5
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale - MinScale, 0.8 * AbsMaxVal, 0.99999) Then
                            LastSg = 4
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale - MinScale, 1 * AbsMaxVal, 0.99999) Then
                            LastSg = 4
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale - MinScale, 1.5 * AbsMaxVal, 0.99999) Then
                            LastSg = 3
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale - MinScale, 1.8 * AbsMaxVal, 0.99999) Then
                            LastSg = 9
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale - MinScale, 2 * AbsMaxVal, 0.99999) Then
                            LastSg = 4
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale - MinScale, 2.5 * AbsMaxVal, 0.99999) Then
                            LastSg = 5
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale - MinScale, 3 * AbsMaxVal, 0.99999) Then
                            LastSg = 6
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale - MinScale, 4 * AbsMaxVal, 0.99999) Then
                            LastSg = 4
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale - MinScale, 5 * AbsMaxVal, 0.99999) Then
                            LastSg = 5
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale - MinScale, 6 * AbsMaxVal, 0.99999) Then
                            LastSg = 6
                        Else
                            LastSg = 4
                        End If

                    ElseIf Math.Abs(MinVal) < MaxVal And MaxVal > 0 Then

                        ' MinScale is rounded away from zero, and LastSg comes from MaxScale as a
                        ' multiple of AbsMaxVal.
                        DivR = Math.Abs(MinVal / AbsMinVal)
                        If DivR < 1.2 Then
                            MinScale = 1.2 * AbsMinVal
                        ElseIf DivR < 1.5 Then
                            MinScale = 1.5 * AbsMinVal
                        ElseIf DivR < 2 Then
                            MinScale = 2 * AbsMinVal
                        ElseIf DivR < 3 Then
                            MinScale = 3 * AbsMinVal
                        ElseIf DivR < 4 Then
                            MinScale = 4 * AbsMinVal
                        ElseIf DivR < 5 Then
                            MinScale = 5 * AbsMinVal
                        ElseIf DivR < 6 Then
                            MinScale = 6 * AbsMinVal
                        ElseIf DivR < 8 Then
                            MinScale = 8 * AbsMinVal
                        Else
                            MinScale = 10 * AbsMinVal
                        End If

                        If CommonNumbers.NearRealNumbers(MaxScale, AbsMaxVal, 0.99999) Then
                            LastSg = 4
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale, 1.2 * AbsMaxVal, 0.99999) Then
                            LastSg = 12
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale, 1.5 * AbsMaxVal, 0.99999) Then
                            LastSg = 6
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale, 2 * AbsMaxVal, 0.99999) Then
                            LastSg = 4
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale, 3 * AbsMaxVal, 0.99999) Then
                            LastSg = 6
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale, 4 * AbsMaxVal, 0.99999) Then
                            LastSg = 8
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale, 5 * AbsMaxVal, 0.99999) Then
                            LastSg = 10
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale, 6 * AbsMaxVal, 0.99999) Then
                            LastSg = 6
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale, 8 * AbsMaxVal, 0.99999) Then
                            LastSg = 8
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale, 10 * AbsMaxVal, 0.99999) Then
                            LastSg = 10
                        Else
                            LastSg = 4
                        End If

                    ElseIf Math.Abs(MinVal) > Math.Abs(MaxVal) And MaxVal > 0 Then

                        ' When the negative side is larger, MaxScale mirrors MinScale so the axis
                        ' is symmetric about 0.
                        DivR = Math.Abs(MinVal / AbsMinVal)
                        If DivR < 1.2 Then
                            MinScale = 1.2 * AbsMinVal
                        ElseIf DivR < 1.5 Then
                            MinScale = 1.5 * AbsMinVal
                        ElseIf DivR < 2 Then
                            MinScale = 2 * AbsMinVal
                        ElseIf DivR < 3 Then
                            MinScale = 3 * AbsMinVal
                        ElseIf DivR < 4 Then
                            MinScale = 4 * AbsMinVal
                        ElseIf DivR < 5 Then
                            MinScale = 5 * AbsMinVal
                        ElseIf DivR < 6 Then
                            MinScale = 6 * AbsMinVal
                        ElseIf DivR < 8 Then
                            MinScale = 8 * AbsMinVal
                        Else
                            MinScale = 10 * AbsMinVal
                        End If
                        MaxScale = -MinScale

                        If CommonNumbers.NearRealNumbers(MaxScale, AbsMaxVal, 0.99999) Then
                            LastSg = 4
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale, 1.2 * AbsMaxVal, 0.99999) Then
                            LastSg = 12
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale, 1.5 * AbsMaxVal, 0.99999) Then
                            LastSg = 6
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale, 2 * AbsMaxVal, 0.99999) Then
                            LastSg = 4
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale, 3 * AbsMaxVal, 0.99999) Then
                            LastSg = 6
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale, 4 * AbsMaxVal, 0.99999) Then
                            LastSg = 8
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale, 5 * AbsMaxVal, 0.99999) Then
                            LastSg = 10
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale, 6 * AbsMaxVal, 0.99999) Then
                            LastSg = 6
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale, 8 * AbsMaxVal, 0.99999) Then
                            LastSg = 8
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale, 10 * AbsMaxVal, 0.99999) Then
                            LastSg = 10
                        Else
                            LastSg = 4
                        End If

                    Else
                        ' Remaining same-decade case: MinScale is rounded with the upward table,
                        ' MaxScale with the shifted one, and LastSg comes from MinScale −
                        ' MaxScale.
                        DivR = Math.Abs(MinVal / AbsMinVal)
                        If DivR < 1.2 Then
                            MinScale = 1.2 * AbsMinVal
                        ElseIf DivR < 1.5 Then
                            MinScale = 1.5 * AbsMinVal
                        ElseIf DivR < 2 Then
                            MinScale = 2 * AbsMinVal
                        ElseIf DivR < 3 Then
                            MinScale = 3 * AbsMinVal
                        ElseIf DivR < 4 Then
                            MinScale = 4 * AbsMinVal
                        ElseIf DivR < 5 Then
                            MinScale = 5 * AbsMinVal
                        ElseIf DivR < 6 Then
                            MinScale = 6 * AbsMinVal
                        ElseIf DivR < 8 Then
                            MinScale = 8 * AbsMinVal
                        Else
                            MinScale = 10 * AbsMinVal
                        End If

                        DivR = Math.Abs(MaxVal / AbsMaxVal)
                        If DivR < 1.2 Then
                            MaxScale = 1 * AbsMaxVal
                        ElseIf DivR < 1.5 Then
                            MaxScale = 1.2 * AbsMaxVal
                        ElseIf DivR < 2 Then
                            MaxScale = 1.5 * AbsMaxVal
                        ElseIf DivR < 3 Then
                            MaxScale = 2 * AbsMaxVal
                        ElseIf DivR < 4 Then
                            MaxScale = 3 * AbsMaxVal
                        ElseIf DivR < 5 Then
                            MaxScale = 4 * AbsMaxVal
                        ElseIf DivR < 6 Then
                            MaxScale = 5 * AbsMaxVal
                        ElseIf DivR < 8 Then
                            MaxScale = 6 * AbsMaxVal
                        Else
                            MaxScale = 8 * AbsMaxVal
                        End If

                        If CommonNumbers.NearRealNumbers(MinScale - MaxScale, 0.2 * AbsMaxVal, 0.99999) Then
                            LastSg = 4
                        ElseIf CommonNumbers.NearRealNumbers(MinScale - MaxScale, 0.3 * AbsMaxVal, 0.99999) Then
                            LastSg = 6
                        ElseIf CommonNumbers.NearRealNumbers(MinScale - MaxScale, 0.5 * AbsMaxVal, 0.99999) Then
                            LastSg = 5
                        ElseIf CommonNumbers.NearRealNumbers(MinScale - MaxScale, 0.8 * AbsMaxVal, 0.99999) Then
                            LastSg = 4
                        ElseIf CommonNumbers.NearRealNumbers(MinScale - MaxScale, 1 * AbsMaxVal, 0.99999) Then
                            LastSg = 4
                        ElseIf CommonNumbers.NearRealNumbers(MinScale - MaxScale, 1.5 * AbsMaxVal, 0.99999) Then
                            LastSg = 3
                        ElseIf CommonNumbers.NearRealNumbers(MinScale - MaxScale, 1.8 * AbsMaxVal, 0.99999) Then
                            LastSg = 9
                        ElseIf CommonNumbers.NearRealNumbers(MinScale - MaxScale, 2 * AbsMaxVal, 0.99999) Then
                            LastSg = 4
                        ElseIf CommonNumbers.NearRealNumbers(MinScale - MaxScale, 2.5 * AbsMaxVal, 0.99999) Then
                            LastSg = 5
                        ElseIf CommonNumbers.NearRealNumbers(MinScale - MaxScale, 3 * AbsMaxVal, 0.99999) Then
                            LastSg = 6
                        ElseIf CommonNumbers.NearRealNumbers(MinScale - MaxScale, 4 * AbsMaxVal, 0.99999) Then
                            LastSg = 4
                        ElseIf CommonNumbers.NearRealNumbers(MinScale - MaxScale, 5 * AbsMaxVal, 0.99999) Then
                            LastSg = 5
                        ElseIf CommonNumbers.NearRealNumbers(MinScale - MaxScale, 6 * AbsMaxVal, 0.99999) Then
                            LastSg = 6
                        Else
                            LastSg = 4
                        End If
                    End If

                Else

                    ' Different decades: MaxScale rounds up from its own decade before the minimum
                    ' is handled.
                    DivR = Math.Abs(MaxVal / AbsMaxVal)
                    If DivR < 1.2 Then
                        MaxScale = 1.2 * AbsMaxVal
                    ElseIf DivR < 1.5 Then
                        MaxScale = 1.5 * AbsMaxVal
                    ElseIf DivR < 2 Then
                        MaxScale = 2 * AbsMaxVal
                    ElseIf DivR < 3 Then
                        MaxScale = 3 * AbsMaxVal
                    ElseIf DivR < 4 Then
                        MaxScale = 4 * AbsMaxVal
                    ElseIf DivR < 5 Then
                        MaxScale = 5 * AbsMaxVal
                    ElseIf DivR < 6 Then
                        MaxScale = 6 * AbsMaxVal
                    ElseIf DivR < 8 Then
                        MaxScale = 8 * AbsMaxVal
                    Else
                        MaxScale = 10 * AbsMaxVal
                    End If

                    ' Example: MinVal 90 and MaxVal 150 give AbsMaxVal 100 and AbsMinVal 10, so
                    ' MaxScale is 200 and MinScale 80 (DivR 9). The span of 120 is 12 × AbsMinVal,
                    ' so LastSg is 6.
                    If MinVal > 0 Then

                        DivR = Math.Abs(MinVal / AbsMinVal)
                        If DivR < 1.2 Then
                            MinScale = 1 * AbsMinVal
                        ElseIf DivR < 1.5 Then
                            MinScale = 1.2 * AbsMinVal
                        ElseIf DivR < 2 Then
                            MinScale = 1.5 * AbsMinVal
                        ElseIf DivR < 3 Then
                            MinScale = 2 * AbsMinVal
                        ElseIf DivR < 4 Then
                            MinScale = 3 * AbsMinVal
                        ElseIf DivR < 5 Then
                            MinScale = 4 * AbsMinVal
                        ElseIf DivR < 6 Then
                            MinScale = 5 * AbsMinVal
                        ElseIf DivR < 8 Then
                            MinScale = 6 * AbsMinVal
                        Else
                            MinScale = 8 * AbsMinVal
                        End If

                        If CommonNumbers.NearRealNumbers(MaxScale - MinScale, 2 * AbsMinVal, 0.99999) Then
                            LastSg = 4
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale - MinScale, 4 * AbsMinVal, 0.99999) Then
                            LastSg = 4
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale - MinScale, 5 * AbsMinVal, 0.99999) Then
                            LastSg = 5
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale - MinScale, 6 * AbsMinVal, 0.99999) Then
                            LastSg = 6
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale - MinScale, 7 * AbsMinVal, 0.99999) Then
                            LastSg = 7
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale - MinScale, 9 * AbsMinVal, 0.99999) Then
                            LastSg = 9
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale - MinScale, 12 * AbsMinVal, 0.99999) Then
                            LastSg = 6
                        Else
                            LastSg = 4
                        End If

                    ElseIf Math.Abs(MinVal) < MaxVal And MaxVal > 0 Then

                        ' Example: MinVal −30 and MaxVal 347 give MaxScale 400 and AbsMinVal −10;
                        ' DivR 3 gives MinScale −40. MaxScale is 4 × AbsMaxVal, so LastSg is 4.
                        DivR = Math.Abs(MinVal / AbsMinVal)
                        If DivR < 1.2 Then
                            MinScale = 1.2 * AbsMinVal
                        ElseIf DivR < 1.5 Then
                            MinScale = 1.5 * AbsMinVal
                        ElseIf DivR < 2 Then
                            MinScale = 2 * AbsMinVal
                        ElseIf DivR < 3 Then
                            MinScale = 3 * AbsMinVal
                        ElseIf DivR < 4 Then
                            MinScale = 4 * AbsMinVal
                        ElseIf DivR < 5 Then
                            MinScale = 5 * AbsMinVal
                        ElseIf DivR < 6 Then
                            MinScale = 6 * AbsMinVal
                        ElseIf DivR < 8 Then
                            MinScale = 8 * AbsMinVal
                        Else
                            MinScale = 10 * AbsMinVal
                        End If

                        If CommonNumbers.NearRealNumbers(MaxScale, AbsMaxVal, 0.99999) Then
                            LastSg = 2
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale, 1.2 * AbsMaxVal, 0.99999) Then
                            LastSg = 6
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale, 1.5 * AbsMaxVal, 0.99999) Then
                            LastSg = 3
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale, 2 * AbsMaxVal, 0.99999) Then
                            LastSg = 2
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale, 3 * AbsMaxVal, 0.99999) Then
                            LastSg = 3
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale, 4 * AbsMaxVal, 0.99999) Then
                            LastSg = 4
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale, 5 * AbsMaxVal, 0.99999) Then
                            LastSg = 5
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale, 6 * AbsMaxVal, 0.99999) Then
                            LastSg = 3
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale, 8 * AbsMaxVal, 0.99999) Then
                            LastSg = 4
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale, 10 * AbsMaxVal, 0.99999) Then
                            LastSg = 5
                        Else
                            LastSg = 2
                        End If

                    ElseIf Math.Abs(MinVal) > Math.Abs(MaxVal) And MaxVal > 0 Then

                        ' Example: MinVal −347 and MaxVal 30 give AbsMinVal −100, so MinScale is
                        ' −400 and MaxScale 400. 400 is 40 × AbsMaxVal (10), which matches no
                        ' listed multiple, so LastSg is 2.
                        WriteLog()
                        DivR = Math.Abs(MinVal / AbsMinVal)
                        If DivR < 1.2 Then
                            MinScale = 1.2 * AbsMinVal
                        ElseIf DivR < 1.5 Then
                            MinScale = 1.5 * AbsMinVal
                        ElseIf DivR < 2 Then
                            MinScale = 2 * AbsMinVal
                        ElseIf DivR < 3 Then
                            MinScale = 3 * AbsMinVal
                        ElseIf DivR < 4 Then
                            MinScale = 4 * AbsMinVal
                        ElseIf DivR < 5 Then
                            MinScale = 5 * AbsMinVal
                        ElseIf DivR < 6 Then
                            MinScale = 6 * AbsMinVal
                        ElseIf DivR < 8 Then
                            MinScale = 8 * AbsMinVal
                        Else
                            MinScale = 10 * AbsMinVal
                        End If
                        MaxScale = -MinScale

                        If CommonNumbers.NearRealNumbers(MaxScale, AbsMaxVal, 0.99999) Then
                            LastSg = 2
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale, 1.2 * AbsMaxVal, 0.99999) Then
                            LastSg = 6
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale, 1.5 * AbsMaxVal, 0.99999) Then
                            LastSg = 3
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale, 2 * AbsMaxVal, 0.99999) Then
                            LastSg = 2
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale, 3 * AbsMaxVal, 0.99999) Then
                            LastSg = 3
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale, 4 * AbsMaxVal, 0.99999) Then
                            LastSg = 4
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale, 5 * AbsMaxVal, 0.99999) Then
                            LastSg = 5
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale, 6 * AbsMaxVal, 0.99999) Then
                            LastSg = 3
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale, 8 * AbsMaxVal, 0.99999) Then
                            LastSg = 4
                        ElseIf CommonNumbers.NearRealNumbers(MaxScale, 10 * AbsMaxVal, 0.99999) Then
                            LastSg = 5
                        Else
                            LastSg = 2
                        End If

                    Else
                        ' Remaining mixed-decade case: MinScale uses the upward table, MaxScale
                        ' the shifted one, and LastSg comes from MinScale − MaxScale in multiples
                        ' of AbsMaxVal.
                        DivR = Math.Abs(MinVal / AbsMinVal)
                        If DivR < 1.2 Then
                            MinScale = 1.2 * AbsMinVal
                        ElseIf DivR < 1.5 Then
                            MinScale = 1.5 * AbsMinVal
                        ElseIf DivR < 2 Then
                            MinScale = 2 * AbsMinVal
                        ElseIf DivR < 3 Then
                            MinScale = 3 * AbsMinVal
                        ElseIf DivR < 4 Then
                            MinScale = 4 * AbsMinVal
                        ElseIf DivR < 5 Then
                            MinScale = 5 * AbsMinVal
                        ElseIf DivR < 6 Then
                            MinScale = 6 * AbsMinVal
                        ElseIf DivR < 8 Then
                            MinScale = 8 * AbsMinVal
                        Else
                            MinScale = 10 * AbsMinVal
                        End If

                        DivR = Math.Abs(MaxVal / AbsMaxVal)
                        If DivR < 1.2 Then
                            MaxScale = 1 * AbsMaxVal
                        ElseIf DivR < 1.5 Then
                            MaxScale = 1.2 * AbsMaxVal
                        ElseIf DivR < 2 Then
                            MaxScale = 1.5 * AbsMaxVal
                        ElseIf DivR < 3 Then
                            MaxScale = 2 * AbsMaxVal
                        ElseIf DivR < 4 Then
                            MaxScale = 3 * AbsMaxVal
                        ElseIf DivR < 5 Then
                            MaxScale = 4 * AbsMaxVal
                        ElseIf DivR < 6 Then
                            MaxScale = 5 * AbsMaxVal
                        ElseIf DivR < 8 Then
                            MaxScale = 6 * AbsMaxVal
                        Else
                            MaxScale = 8 * AbsMaxVal
                        End If

                        If CommonNumbers.NearRealNumbers(MinScale - MaxScale, 2 * AbsMaxVal, 0.99999) Then
                            LastSg = 4
                        ElseIf CommonNumbers.NearRealNumbers(MinScale - MaxScale, 4 * AbsMaxVal, 0.99999) Then
                            LastSg = 4
                        ElseIf CommonNumbers.NearRealNumbers(MinScale - MaxScale, 5 * AbsMaxVal, 0.99999) Then
                            LastSg = 5
                        ElseIf CommonNumbers.NearRealNumbers(MinScale - MaxScale, 6 * AbsMaxVal, 0.99999) Then
                            LastSg = 6
                        ElseIf CommonNumbers.NearRealNumbers(MinScale - MaxScale, 7 * AbsMaxVal, 0.99999) Then
                            LastSg = 7
                        ElseIf CommonNumbers.NearRealNumbers(MinScale - MaxScale, 9 * AbsMaxVal, 0.99999) Then
                            LastSg = 9
                        ElseIf CommonNumbers.NearRealNumbers(MinScale - MaxScale, 12 * AbsMaxVal, 0.99999) Then
                            LastSg = 6
                        Else
                            LastSg = 4
                        End If

                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Sets YMin/YMax, and Y2Min/Y2Max when a second parameter exists, from whole-run extremes in
    ''' the output file, converted with each axis's factor and offset. For profiles, every plotted
    ''' path is scanned once per axis with that axis's parameter. For gradelines, each plot's code
    ''' chooses elevation or head data, and the primary conversion is used. Points already on the
    ''' chart are not considered.
    ''' </summary>
    Friend Sub SetupMaxMinVals(ByRef PlotType As Integer)

        Dim ProfilePipeNum As Integer, YFlowPathNum As Integer, YPipeNum As Integer, AxisNum As Integer, Paramy As Integer, PipeIndex As Integer, AxisStart As Integer, AxisEnd As Integer
        Dim TempValue As Double, TempMax As Double = -1.0E+30, TempMin As Double = 1.0E+30, MyY2Sure As Boolean, Myparam As Integer, TempFactorY As Single, TempOffSetY As Single
        Dim JctIndex As Integer, FlowPathIndex As Integer
        Dim SegNum As Integer, NumSegs As Integer

        YMin = 0
        YMax = 0
        Y2Min = 0
        Y2Max = 0

        ' Loops over one axis, or two when OutputParameterY2 is not -1.
        Dim LastAxis As Integer = 1
        If Not OutputParameterY2 = -1 Then
            LastAxis = 2
        End If
        ' TempMax and TempMin restart at the Double limits for each axis, so an axis whose plots
        ' yield no data reports those limits.
        For AxisNum = 1 To LastAxis
            TempMax = Double.MinValue
            TempMin = Double.MaxValue
            Select Case PlotType
                Case 0    ' Profile
                    If AxisNum = 1 Then
                        AxisStart = 1
                        If LastAxis = 1 Then
                            AxisEnd = NumProfilePlots
                        Else
                            AxisEnd = NumProfilePlots
                        End If
                        Myparam = OutputParameter
                        TempFactorY = FactorY
                        TempOffSetY = OffSetY
                    Else
                        ' Axis 2 reads the same plots as axis 1.
                        AxisStart = 1
                        AxisEnd = NumProfilePlots
                        Myparam = OutputParameterY2
                        TempFactorY = mvarFactorYY2
                        TempOffSetY = mvarOffSetYY2

                    End If
                    ' Extremes accumulate across plots, and the axis properties are overwritten
                    ' after each plot, so after the last plot they cover all plots.
                    For ProfilePipeNum = AxisStart To AxisEnd
                        FlowPathIndex = ProfileFlowPathIndexForPlot(ProfilePipeNum)
                        MyY2Sure = False
                        If AxisNum = 1 Then
                            If Units_Mod.IsUnitsInFamily(6, YUnits) Then
                                If Not IsPressAbsolute(YUnits) Then MyY2Sure = True
                            End If
                        Else
                            If Units_Mod.IsUnitsInFamily(6, YUnitsY2) Then
                                If Not IsPressAbsolute(YUnitsY2) Then MyY2Sure = True
                            End If
                        End If
                        If FlowPathIndex >= 0 Then
                            With ProfileFlowPaths(FlowPathIndex)
                                For YFlowPathNum = 1 To .NumPipes
                                    YPipeNum = .PipeTag(YFlowPathNum)
                                    ' PipeIndex here holds the pipe's output-file index found from
                                    ' its tag, which every read below takes.
                                    PipeIndex = SolveMod.GetTransFileIndexFromTag(0, TransObjTypeEnum.TransObjTypePipe, YPipeNum, 0)
                                    Select Case Myparam
                                        Case GraphProfileEnum.GraphProfileEGL, GraphProfileEnum.GraphProfileHGL, GraphProfileEnum.GraphProfileTemperature,
                                             GraphProfileEnum.GraphProfileTemperatureOuterSurf, GraphProfileEnum.GraphProfileTemperatureWall

                                            Paramy = PipeProfileParameters(Myparam).InletPipeOutputType
                                            ' EGL, HGL and temperature take both inlet and outlet
                                            ' extremes, as SetupMaxMinScale does.
                                            TempValue = TempOffSetY + TempFactorY *
                                                TransOutFile.GetMaxMinValue(TransObjTypeEnum.TransObjTypePipe, PipeIndex, Paramy, MaxMinEnum.MaxFlag, True, 0, -1, -1, -1, "None", True)
                                            If TempValue > TempMax Then TempMax = TempValue
                                            TempValue = TempOffSetY + TempFactorY *
                                                TransOutFile.GetMaxMinValue(TransObjTypeEnum.TransObjTypePipe, PipeIndex, Paramy, MaxMinEnum.MinFlag, True, 0, -1, -1, -1, "None", True)
                                            If TempValue < TempMin Then TempMin = TempValue

                                            Paramy = PipeProfileParameters(Myparam).OutletPipeOutputType
                                            TempValue = TempOffSetY + TempFactorY * TransOutFile.GetMaxMinValue(TransObjTypeEnum.TransObjTypePipe, PipeIndex, Paramy, MaxMinEnum.MaxFlag, True, 0, -1, -1, -1, "None", True)
                                            If TempValue > TempMax Then TempMax = TempValue
                                            TempValue = TempOffSetY + TempFactorY *
                                                TransOutFile.GetMaxMinValue(TransObjTypeEnum.TransObjTypePipe, PipeIndex, Paramy, MaxMinEnum.MinFlag, True, 0, -1, -1, -1, "None", True)
                                            If TempValue < TempMin Then TempMin = TempValue

                                        Case GraphProfileEnum.GraphProfileElevation
                                            TempValue = TempOffSetY + TempFactorY * TransOutFile.GetPipeInputValue(PipeIndex, TransientOutputFile.PipeInputDataEnum.pipeinputBeginElevFeet, 0)
                                            If TempValue > TempMax Then TempMax = TempValue
                                            If TempValue < TempMin Then TempMin = TempValue
                                            NumSegs =
                                                CInt(TransOutFile.GetPipeInputValue(PipeIndex, TransientOutputFile.PipeInputDataEnum.pipeinputNumLenSegs, 0))
                                            For SegNum = 1 To NumSegs
                                                TempValue = TempOffSetY + TempFactorY * TransOutFile.GetPipeInputValue(PipeIndex, TransientOutputFile.PipeInputDataEnum.pipeinputSegElevs, SegNum)
                                                If TempValue > TempMax Then TempMax = TempValue
                                                If TempValue < TempMin Then TempMin = TempValue
                                            Next SegNum

                                        Case GraphProfileEnum.GraphProfileFrictionFactor, GraphProfileEnum.GraphProfileMassFlowrate, GraphProfileEnum.GraphProfileResidenceTime,
                                             GraphProfileEnum.GraphProfileReynoldsNumber, GraphProfileEnum.GraphProfileVelocity, GraphProfileEnum.GraphProfileVolumetricFlowrate

                                            Paramy = PipeProfileParameters(Myparam).InletPipeOutputType
                                            TempValue = TempOffSetY + TempFactorY * TransOutFile.GetMaxMinValue(TransObjTypeEnum.TransObjTypePipe, PipeIndex, Paramy, MaxMinEnum.MaxFlag, True, 0, -1, -1, -1, "None", True)
                                            If TempValue > TempMax Then TempMax = TempValue
                                            TempValue = TempOffSetY + TempFactorY * TransOutFile.GetMaxMinValue(TransObjTypeEnum.TransObjTypePipe, PipeIndex, Paramy, MaxMinEnum.MinFlag, True, 0, -1, -1, -1, "None", True)
                                            If TempValue < TempMin Then TempMin = TempValue

                                        Case GraphProfileEnum.GraphProfilePressureStagnation, GraphProfileEnum.GraphProfilePressureStatic

                                            ' Same fixed codes 14 and 15 as in SetupMaxMinScale:
                                            ' the maximum from one, the minimum from the other.
                                            Paramy = 14
                                            TempValue = TempOffSetY + TempFactorY * TransOutFile.GetMaxMinValue(TransObjTypeEnum.TransObjTypePipe, PipeIndex, Paramy, MaxMinEnum.MaxFlag, True, 0, -1, -1, -1, "None", True)
                                            If TempValue > TempMax Then TempMax = TempValue
                                            Paramy = 15
                                            TempValue = TempOffSetY + TempFactorY * TransOutFile.GetMaxMinValue(TransObjTypeEnum.TransObjTypePipe, PipeIndex, Paramy, MaxMinEnum.MinFlag, True, 0, -1, -1, -1, "None", True)
                                            If TempValue < TempMin Then TempMin = TempValue

                                        Case Else
                                    End Select
                                Next YFlowPathNum
                            End With
                        End If

                        If AxisNum = 1 Then
                            YMax = TempMax
                            YMin = TempMin
                        Else
                            Y2Max = TempMax
                            Y2Min = TempMin
                        End If
                    Next ProfilePipeNum
                ' Gradeline extremes always go to YMin and YMax with the primary factor and
                ' offset, after all gradeline plots are scanned.
                Case 1   '   Grade Line
                    For ProfilePipeNum = 1 To NumGradelinePlots
                        FlowPathIndex = GradelineFlowPathIndexForPlot(ProfilePipeNum)
                        Myparam = GradelineParameterForPlot(ProfilePipeNum)
                        With GradelineFlowPaths(FlowPathIndex)
                            For YFlowPathNum = 1 To .NumPipes
                                YPipeNum = .PipeTag(YFlowPathNum)
                                PipeIndex = SolveMod.GetTransFileIndexFromTag(0, TransObjTypeEnum.TransObjTypePipe, YPipeNum, 0)
                                Select Case Myparam
                                    Case 1  ' Elevation
                                        TempValue = OffSetY + FactorY * TransOutFile.GetPipeInputValue(PipeIndex, TransientOutputFile.PipeInputDataEnum.pipeinputBeginElevFeet, 0)
                                        If TempValue > TempMax Then TempMax = TempValue
                                        If TempValue < TempMin Then TempMin = TempValue
                                        NumSegs = CInt(TransOutFile.GetPipeInputValue(PipeIndex, TransientOutputFile.PipeInputDataEnum.pipeinputNumLenSegs, 0))
                                        For SegNum = 1 To NumSegs
                                            TempValue = OffSetY + FactorY * TransOutFile.GetPipeInputValue(PipeIndex, TransientOutputFile.PipeInputDataEnum.pipeinputSegElevs, SegNum)
                                            If TempValue > TempMax Then TempMax = TempValue
                                            If TempValue < TempMin Then TempMin = TempValue
                                        Next SegNum
                                    Case 0, 3  ' Hydraulic or Piezometric
                                        Paramy = PipeProfileParameters(Myparam).InletPipeOutputType
                                        TempValue = OffSetY + FactorY * TransOutFile.GetMaxMinValue(TransObjTypeEnum.TransObjTypePipe, PipeIndex, Paramy, MaxMinEnum.MaxFlag, True, 0, -1, -1, -1, "None", True)
                                        If TempValue > TempMax Then TempMax = TempValue
                                        TempValue = OffSetY + FactorY * TransOutFile.GetMaxMinValue(TransObjTypeEnum.TransObjTypePipe, PipeIndex, Paramy, MaxMinEnum.MinFlag, True, 0, -1, -1, -1, "None", True)
                                        If TempValue < TempMin Then TempMin = TempValue
                                        Paramy = PipeProfileParameters(Myparam).OutletPipeOutputType
                                        TempValue = OffSetY + FactorY * TransOutFile.GetMaxMinValue(TransObjTypeEnum.TransObjTypePipe, PipeIndex, Paramy, MaxMinEnum.MaxFlag, True, 0, -1, -1, -1, "None", True)
                                        If TempValue > TempMax Then TempMax = TempValue
                                        TempValue = OffSetY + FactorY * TransOutFile.GetMaxMinValue(TransObjTypeEnum.TransObjTypePipe, PipeIndex, Paramy, MaxMinEnum.MinFlag, True, 0, -1, -1, -1, "None", True)
                                        If TempValue < TempMin Then TempMin = TempValue
                                    Case Else
                                End Select
                            Next YFlowPathNum
                        End With
                    Next
                    YMax = TempMax
                    YMin = TempMin
            End Select

        Next
    End Sub

    ''' <summary>
    ''' Returns the whole-run maximum or minimum (per MaxMin) of OutputParameter at one segment,
    ''' before unit conversion. End segments and forced parameters take the file's own extreme of
    ''' the inlet or outlet value. Inner segments build an interpolated history per time step and
    ''' take its extreme; the two ends can peak at different times, so interpolating their separate
    ''' extremes would not give the segment's extreme.
    ''' </summary>
    Private Function GetMaxMinValue(ByRef PipeIndex As Integer, ByRef PipeSeg As Integer, ByRef OutputParameter As GraphProfileEnum, Optional ByRef MaxMin As MaxMinEnum = MaxMinEnum.MinFlag) As Single
        ' Get max or min value for entire run for a single pipe segment

        Dim iTSArray(ComponentData.TransientControl.TotalTimeSteps + 1) As Single
        ' The arrays hold TotalTimeSteps + 2 entries; histories are used from index 1 to
        ' NumTimeSteps, as left by GetRangeValues.
        Dim singleTSArray(ComponentData.TransientControl.TotalTimeSteps + 1) As Single
        Dim singleTSArrayGradients(ComponentData.TransientControl.TotalTimeSteps + 1) As Single
        Dim TransOutVarsType As Integer, NumTimeSteps As Integer, TimeStep As Integer
        Dim fsec As Single
        Dim lsec As Single
        Dim derivedModel As Single
        Dim ForceGradientAnyway As Boolean

        ' Elevation does not change over time, so its value is both the maximum and the minimum.
        Select Case OutputParameter
            Case GraphProfileEnum.GraphProfileElevation
                Return PipeObj(PipeIndex).LengthSegmentEndElevFeet(PipeSeg)
        End Select

        ' For cases with both the inlet and outlet data such as P1, P2, or elevation drop, set seg flag to do that only once
        Select Case OutputParameter
            Case GraphProfileEnum.GraphProfileEGL, GraphProfileEnum.GraphProfileHGL, GraphProfileEnum.GraphProfilePressureStagnation, GraphProfileEnum.GraphProfilePressureStatic, GraphProfileEnum.GraphProfileTemperature, GraphProfileEnum.GraphProfileTemperatureOuterSurf, GraphProfileEnum.GraphProfileTemperatureWall
                ForceGradientAnyway = False
            Case Else
                ForceGradientAnyway = True
        End Select

        ' Output-file index found from the pipe object's number. Segment geometry below always
        ' comes from the pipe object.
        Dim TransientOutputFilePipeTStep As Integer = SolveMod.GetTransFileIndexFromTag(0, TransObjTypeEnum.TransObjTypePipe, PipeObj(PipeIndex).Number, 0)
        If PipeSeg = 0 Or ForceGradientAnyway Then

            TransOutVarsType = PipeProfileParameters(OutputParameter).InletPipeOutputType
            GetMaxMinValue = TransOutFile.GetMaxMinValue(TransObjTypeEnum.TransObjTypePipe, TransientOutputFilePipeTStep, TransOutVarsType, MaxMin, True, 0, -1, -1, -1, "None", True)

        ElseIf PipeSeg = PipeObj(PipeIndex).NumLengthSegments Then

            TransOutVarsType = PipeProfileParameters(OutputParameter).OutletPipeOutputType
            GetMaxMinValue = TransOutFile.GetMaxMinValue(TransObjTypeEnum.TransObjTypePipe, TransientOutputFilePipeTStep, TransOutVarsType, MaxMin, True, 0, -1, -1, -1, "None", True)

        Else
            Select Case OutputParameter
                ' Inlet and outlet histories are read over all time steps, then interpolated per
                ' step at the segment's cumulative length.
                Case GraphProfileEnum.GraphProfileEGL, GraphProfileEnum.GraphProfileHGL, GraphProfileEnum.GraphProfileTemperature, GraphProfileEnum.GraphProfileTemperatureWall, GraphProfileEnum.GraphProfileTemperatureOuterSurf

                    TransOutVarsType = PipeProfileParameters(OutputParameter).InletPipeOutputType
                    TransOutFile.GetRangeValues(TransObjTypeEnum.TransObjTypePipe, TransientOutputFilePipeTStep, TransOutVarsType, NumTimeSteps, iTSArray, 0.0F, -1.0F, 0, ComponentData.TransientControl.TotalTimeSteps, "None", True, False, Nothing)
                    TransOutVarsType = PipeProfileParameters(OutputParameter).OutletPipeOutputType
                    TransOutFile.GetRangeValues(TransObjTypeEnum.TransObjTypePipe, TransientOutputFilePipeTStep, TransOutVarsType, NumTimeSteps, singleTSArray, 0.0F, -1.0F, 0, ComponentData.TransientControl.TotalTimeSteps, "None", True, False, Nothing)
                    With PipeObj(PipeIndex)
                        For TimeStep = 1 To NumTimeSteps
                            singleTSArrayGradients(TimeStep) = Interpolate_Y(.LengthCumulative(PipeSeg), 0, .LengthTotalFeet, iTSArray(TimeStep), singleTSArray(TimeStep))
                        Next
                    End With
                    ' MaxMinSet picks the requested extreme of the interpolated history.
                    GetMaxMinValue = MaxMinSet(singleTSArrayGradients, MaxMin)
                Case GraphProfileEnum.GraphProfilePressureStagnation, GraphProfileEnum.GraphProfilePressureStatic
                    ' Handle different cases of input item & determine before / within pipe effects
                    TransOutVarsType = PipeProfileParameters(OutputParameter).InletPipeOutputType
                    TransOutFile.GetRangeValues(TransObjTypeEnum.TransObjTypePipe, TransientOutputFilePipeTStep, TransOutVarsType, NumTimeSteps, iTSArray, 0.0F, -1.0F, 0, ComponentData.TransientControl.TotalTimeSteps, "None", True, False, Nothing)
                    TransOutVarsType = PipeProfileParameters(OutputParameter).OutletPipeOutputType
                    TransOutFile.GetRangeValues(TransObjTypeEnum.TransObjTypePipe, TransientOutputFilePipeTStep, TransOutVarsType, NumTimeSteps, singleTSArray, 0.0F, -1.0F, 0, ComponentData.TransientControl.TotalTimeSteps, "None", True, False, Nothing)
                    With PipeObj(PipeIndex)
                        ' fsec is the straight-line elevation between the pipe's end elevations at
                        ' this segment, and lsec is the actual segment end elevation. (fsec −
                        ' lsec) × HToP is added to every step, as in GetSingleValue.
                        fsec = Interpolate_Y(.LengthCumulative(PipeSeg), 0, .LengthTotalFeet, .PipeElevationFeet(1), .PipeElevationFeet(2))
                        lsec = .LengthSegmentEndElevFeet(PipeSeg)
                        For TimeStep = 1 To NumTimeSteps
                            singleTSArrayGradients(TimeStep) = Interpolate_Y(.LengthCumulative(PipeSeg), 0, .LengthTotalFeet, iTSArray(TimeStep), singleTSArray(TimeStep))
                            singleTSArrayGradients(TimeStep) = singleTSArrayGradients(TimeStep) + (fsec - lsec) * .HToP
                        Next
                        GetMaxMinValue = MaxMinSet(singleTSArrayGradients, MaxMin)
                    End With
            End Select
        End If

    End Function

    ''' <summary>
    ''' Gradeline version of SetupProfileOffsets with the same rules. Paths whose common pipe is
    ''' last in both are right-aligned on the longest one, other pairings get 0, and every mapped
    ''' path ends with an offset of 0 or more.
    ''' </summary>
    Friend Sub SetupGradelineOffsets()

        Dim Plot As Integer, FlowPathIndex As Integer, NewOffset As Single, CycleNeeded As Boolean
        Dim Plot2 As Integer, FlowPathIndex2 As Integer

        ' −1 marks each plotted gradeline path as unresolved before the passes start.
        For Plot = 1 To NumGradelinePlots
            FlowPathIndex = GradelineFlowPathIndexForPlot(Plot)
            If FlowPathIndex >= 0 Then GradelineFlowPaths(FlowPathIndex).FlowPathLengthFeetOffSet = -1
        Next Plot

        ' Passes repeat until one finds no unresolved pair sharing a common pipe.
        CycleNeeded = True
        Do While CycleNeeded
            CycleNeeded = False
            For Plot = 1 To NumGradelinePlots
                NewOffset = -1
                FlowPathIndex = GradelineFlowPathIndexForPlot(Plot)
                If FlowPathIndex >= 0 Then
                    If GradelineFlowPaths(FlowPathIndex).FlowPathLengthFeetOffSet < 0 Then
                        For Plot2 = 1 To NumGradelinePlots
                            FlowPathIndex2 = GradelineFlowPathIndexForPlot(Plot2)
                            If FlowPathIndex2 <> FlowPathIndex And GradelineFlowPaths(FlowPathIndex2).FlowPathLengthFeetOffSet < 0 Then
                                If GradelineFlowPaths(FlowPathIndex).PipeIndexCommon = GradelineFlowPaths(FlowPathIndex2).PipeIndexCommon Then
                                    CycleNeeded = True
                                    If GradelineFlowPaths(FlowPathIndex).PipeIndexCommon = GradelineFlowPaths(FlowPathIndex).PipeIndexFirst And GradelineFlowPaths(FlowPathIndex2).PipeIndexCommon = GradelineFlowPaths(FlowPathIndex2).PipeIndexFirst Then
                                        ' Temp variable only -- preserve FlowPathLengthFeetOffSet
                                    ElseIf GradelineFlowPaths(FlowPathIndex).PipeIndexCommon = GradelineFlowPaths(FlowPathIndex).PipeIndexLast And GradelineFlowPaths(FlowPathIndex2).PipeIndexCommon = GradelineFlowPaths(FlowPathIndex2).PipeIndexLast Then
                                        If GradelineFlowPaths(FlowPathIndex).PathLengthFeet > NewOffset Then NewOffset = GradelineFlowPaths(FlowPathIndex).PathLengthFeet
                                        If GradelineFlowPaths(FlowPathIndex2).PathLengthFeet > NewOffset Then NewOffset = GradelineFlowPaths(FlowPathIndex2).PathLengthFeet
                                    Else
                                        ' Add other stream cases here and in gradeline in future
                                    End If
                                End If
                            End If
                        Next Plot2
                        ' Example: gradeline paths of 120 ft and 200 ft ending on the same pipe
                        ' get offsets of 80 and 0.
                        If NewOffset > 0 Then
                            GradelineFlowPaths(FlowPathIndex).FlowPathLengthFeetOffSet = NewOffset - GradelineFlowPaths(FlowPathIndex).PathLengthFeet
                        Else
                            GradelineFlowPaths(FlowPathIndex).FlowPathLengthFeetOffSet = 0
                        End If
                        For Plot2 = 1 To NumGradelinePlots
                            FlowPathIndex2 = GradelineFlowPathIndexForPlot(Plot2)
                            If FlowPathIndex2 <> FlowPathIndex And GradelineFlowPaths(FlowPathIndex2).FlowPathLengthFeetOffSet < 0 Then
                                If GradelineFlowPaths(FlowPathIndex).PipeIndexCommon = GradelineFlowPaths(FlowPathIndex2).PipeIndexCommon Then
                                    If NewOffset > 0 Then
                                        GradelineFlowPaths(FlowPathIndex2).FlowPathLengthFeetOffSet = NewOffset - GradelineFlowPaths(FlowPathIndex2).PathLengthFeet
                                    Else
                                        GradelineFlowPaths(FlowPathIndex2).FlowPathLengthFeetOffSet = 0
                                    End If
                                End If
                            End If
                        Next Plot2
                    End If
                End If
            Next
        Loop

        ' Any mapped path still marked −1 gets 0.
        For Plot = 1 To NumGradelinePlots
            FlowPathIndex = GradelineFlowPathIndexForPlot(Plot)
            If FlowPathIndex >= 0 Then
                If GradelineFlowPaths(FlowPathIndex).FlowPathLengthFeetOffSet < 0 Then GradelineFlowPaths(FlowPathIndex).FlowPathLengthFeetOffSet = 0
            End If
        Next Plot

    End Sub
#End Region
End Class
