' Shows a modal chart of a custom pump's current configuration. It draws the performance curve, an
' optional NPSH curve, an L-shaped operating-point marker and an optional efficiency curve. The
' caller sets the Friend fields (junction objects, pump index, operating flow and head) and then
' calls ShowForm. ShowForm runs SetupPumpObjects to pull the config, pump and raw data from
' FormJctObj, then UpdateGraph, and only then shows the dialog. UpdateYAxis finds series by
' position: performance is 0, NPSH is 1 when present, and efficiency is always last.
Option Strict Off
Option Explicit On

Imports DevExpress.XtraCharts

Friend Class PumpSuggestGraph_Form
    Inherits Form

    Friend FormJctObj As JunctionCommon
    Friend LocalCustomJctObj As CustomJct
    Friend LocalPumpIndex As Integer
    Private LocalConfig As PumpConfig
    Private LocalPump As Pump
    Private RawDataObj As RawDataSet

    Friend OperatingPressure As Single
    Friend OperatingHead As Single
    Friend OperatingFlow As Single
    Friend OperatingFlowType As Integer
    Friend OperatingDensity As Single
    Friend ParameterSource As Integer

    Private Enum dataTypeEnum
        dataTypePerformance = 1
        dataTypeNPSH = 2
        dataTypeEfficiency = 3
    End Enum

    Private Sub UpdateGraph(Optional ByRef DataType As Integer = 1)

        Dim MaxPoints As Integer
        Dim RunoutFlow As Single
        Dim MaxFlow As Single
        Dim Consts() As Single
        Dim GraphTitle As String
        Dim SubTitle As String
        Dim NameLocation As Integer
        Dim ConstIndex As Integer

        ' When EXE_Mode is set, any runtime error in the drawing is skipped and execution moves on
        ' to the next statement.
        If EXE_Mode Then On Error Resume Next

        ' This count is passed as the sample count to every DrawCurveOnGraph call below.
        MaxPoints = ComponentData.ParameterData.MaxDataPointsInTablesThisModel + 1

        'Initialize the graph
        GRA_Curve.SetDefaultStyle(True, Nothing, Nothing)

        ' Runout flow and the graph's maximum x are converted from the pump's flow units into the
        ' preferred units. This keeps the curve-fit x range and the marker offsets in the same
        ' units as the plotted axis.
        RunoutFlow = LocalConfig.RunoutFlow * GetConversionFactor(4, LocalPump.FlowUnits, ComponentData.ParameterData.PreferredUnits(4))
        MaxFlow = LocalConfig.MaxGraphX * GetConversionFactor(4, LocalPump.FlowUnits, ComponentData.ParameterData.PreferredUnits(4))

        ' Each ReDim without Preserve discards the array before it, so Consts ends sized to
        ' the largest of the three counts and is then reused for the NPSH and efficiency constants.
        ReDim Consts(LocalConfig.NumEffCurveFitConsts - 1)
        ReDim Consts(LocalConfig.NumNPSHCurveFitConsts - 1)
        ReDim Consts(Math.Max(LocalConfig.NumCurveFitConsts, Math.Max(LocalConfig.NumNPSHCurveFitConsts, LocalConfig.NumEffCurveFitConsts)) - 1)

        'Plot the Performance Curve from the curve fit or the raw data
        GRA_Curve.Series.Clear()
        ' Series.Clear just ran, so whichever branch draws here becomes series 0, which the
        ' styling below and UpdateYAxis rely on. A curve fit copies its constants and evaluates
        ' them up to MaxFlow. Raw data plots column 1 of the data set.
        Select Case LocalConfig.CurveFitType
            Case CurveFitXYData
                For ConstIndex = 0 To LocalConfig.NumCurveFitConsts - 1
                    Consts(ConstIndex) = LocalConfig.CurveFitConstant(ConstIndex)
                Next ConstIndex
                DrawCurveOnGraph(GRA_Curve, CurveFitXYData, (LocalConfig.NumCurveFitConsts), Consts, MaxFlow, 0.0, MaxPoints, False, RunoutFlow, "")
            Case CurveFitRawData
                DrawXYDataOnGraph(GRA_Curve, RawDataObj, 1, False, 1.0F, 1.0F, "")
        End Select
        GRA_Curve(0).LineStyle.DashStyle = DashStyle.Solid
        GRA_Curve(0).LineStyle.Thickness = 2
        GRA_Curve(0).Color = Color.Red

        'Plot the NPSH Curve from the curve fit or the raw data
        If LocalConfig.NPSHDataExists Then
            ' The NPSH curve takes index 1 only when it exists. Otherwise the operating-point
            ' series is the second one added.
            Select Case LocalConfig.NPSHCurveFitType
                Case CurveFitXYData
                    For ConstIndex = 0 To LocalConfig.NumNPSHCurveFitConsts - 1
                        Consts(ConstIndex) = LocalConfig.NPSHCurveFitConst(ConstIndex)
                    Next ConstIndex
                    DrawCurveOnGraph(GRA_Curve, CurveFitXYData, (LocalConfig.NumNPSHCurveFitConsts), Consts, MaxFlow, 0.0, MaxPoints, False, RunoutFlow, "")
                Case CurveFitRawData
                    DrawXYDataOnGraph(GRA_Curve, RawDataObj, 2, False, 1.0F, 1.0F, "")
            End Select
            GRA_Curve(1).LineStyle.DashStyle = DashStyle.Solid
            GRA_Curve(1).LineStyle.Thickness = 2
            GRA_Curve(1).Color = Color.Blue
        End If

        'Operating Point
        Dim OpPointSeries As New Series("New", DevExpress.XtraCharts.ViewType.Line)

        Dim XValues() As Single
        Dim YValues() As Single
        ReDim XValues(2)
        ReDim YValues(2)

        ' The marker is a short horizontal stub ending at the operating point plus a vertical stub
        ' dropping from it. For example, with RunoutFlow 1000 and OperatingFlow 500 the stub
        ' starts at x = 470. With no runout flow, 5% of the current x-axis span is used instead.
        ' The axis ranges read here are the ones produced by the curves already drawn, before
        ' FormatGraphVisualsBestFit rescales them.
        If RunoutFlow > 0.0 Then
            XValues(0) = OperatingFlow - 0.03 * RunoutFlow
        Else
            XValues(0) = OperatingFlow - 0.05 * (GRA_Curve.AxisX.WholeRange.MaxValue - GRA_Curve.AxisX.WholeRange.MinValue)
        End If
        YValues(0) = OperatingHead
        XValues(1) = OperatingFlow
        YValues(1) = OperatingHead
        XValues(2) = OperatingFlow
        YValues(2) = OperatingHead - 0.05 * (GRA_Curve.AxisY.WholeRange.MaxValue - GRA_Curve.AxisY.WholeRange.MinValue)
        For PointIndex As Integer = 0 To XValues.Length - 1
            OpPointSeries.Points.Add(New SeriesPoint(XValues(PointIndex), YValues(PointIndex)))
        Next
        ' Series.Add returns the index of the new series, so the styling below does not depend on
        ' whether NPSH was drawn.
        Dim SeriesNumNew As Integer = GRA_Curve.Series.Add(OpPointSeries)
        GRA_Curve(SeriesNumNew).LineStyle.DashStyle = DashStyle.Solid
        GRA_Curve(SeriesNumNew).LineStyle.Thickness = 2
        GRA_Curve(SeriesNumNew).Color = Color.Black
        GRA_Curve(SeriesNumNew).MarkerVisibility = DevExpress.Utils.DefaultBoolean.False

        'Plot the Efficiency Curve from the curve fit or the raw data
        If LocalConfig.EfficiencyDataExists Then
            Select Case LocalConfig.EffCurveFitType
                Case CurveFitXYData
                    For ConstIndex = 0 To LocalConfig.NumEffCurveFitConsts - 1
                        Consts(ConstIndex) = LocalConfig.EffCurveFitConstant(ConstIndex)
                    Next ConstIndex
                    DrawCurveOnGraph(GRA_Curve, CurveFitXYData, (LocalConfig.NumEffCurveFitConsts), Consts, MaxFlow, 0.0, MaxPoints, True, RunoutFlow, "")
                Case CurveFitRawData
                    DrawXYDataOnGraph(GRA_Curve, RawDataObj, 3, True, 1.0F, 1.0F, "")
            End Select
            GRA_Curve(GRA_Curve.Series.Count - 1).LineStyle.DashStyle = DashStyle.Dash
            GRA_Curve(GRA_Curve.Series.Count - 1).LineStyle.Thickness = 2
            GRA_Curve(GRA_Curve.Series.Count - 1).Color = Color.Yellow
        End If

        'Add the title
        NameLocation = LocalPumpIndex
        ' The title and subtitle share two lines only when their combined length is at most 80
        ' characters. For example, a 50-character title with a 40-character subtitle totals 90, so
        ' the subtitle is dropped and only the title is kept, cut to 80 characters if needed.
        GraphTitle = "Custom Pump: " & FormJctObj.CustomName
        SubTitle = "Operating Pump: " & JctObj(NameLocation).NumberAndName(True, 1, False)
        If GraphTitle.Length + SubTitle.Length <= 80 Then
            GraphTitle = GraphTitle & vbLf & SubTitle
        Else
            If GraphTitle.Length > 80 Then GraphTitle = GraphTitle.Substring(0, 80)
        End If
        GRA_Curve.Titles(0).Text = GraphTitle

        'Fix the axes
        UpdateXAxis()
        UpdateYAxis()

        FormatGraphVisualsBestFit(GRA_Curve, True, GRA_Curve.AxisX.WholeRange.MinValue, GRA_Curve.AxisX.WholeRange.MaxValue, GRA_Curve.AxisY.WholeRange.MinValue, GRA_Curve.AxisY.WholeRange.MaxValue, Double.NaN, Double.NaN, 10, False, False)

        ' This hides the legend in every case, overriding the visibility UpdateYAxis just turned
        ' on.
        GRA_Curve.Legend.Visibility = DevExpress.Utils.DefaultBoolean.False
    End Sub

    Private Sub UpdateXAxis()

        With GRA_Curve.AxisX
            .Title.Text = FlowParameterText(LocalPump.FlowType, 0)
            ' The flow unit label is appended in parentheses only when UnitsExist accepts the
            ' pump's flow units.
            If UnitsExist(LocalPump.FlowUnits) Then .Title.Text = .Title.Text & " (" & LocalPump.FlowUnits & ")"
        End With
    End Sub

    Private Sub UpdateYAxis()

        With GRA_Curve
            ' The pressure units are read from FormJctObj.JPump, the same object SetupPumpObjects
            ' assigns to LocalPump.
            .AxisY.Title.Text = PressureParameterText(LocalPump.PressureType, -1, 0, False) & " " & AddParen(FormJctObj.JPump.PressureUnits, False)
            If LocalConfig.NPSHDataExists Then
                .Legend.Visibility = DevExpress.Utils.DefaultBoolean.True
                ' Series 0 and 1 are renamed as the pressure and NPSH curves. This is correct only
                ' because the NPSH curve was drawn as series 1 in UpdateGraph.
                .Series(0).Name = PressureParameterText(LocalPump.PressureType, 0, 1, False)
                .Series(1).Name = PressureParameterText(LocalPump.PressureType, -1, 1, True)
            End If
            If LocalConfig.EfficiencyDataExists Then
                .AxisY2.Title.Text = EfficiencyParameterText(LocalPump.PowerType, 0)
                .AxisY2.Title.Text = .AxisY2.Title.Text & " " & AddParen(LocalPump.PowerUnits, False)
                ' The efficiency series is addressed as the last one, matching the order in which
                ' UpdateGraph adds it.
                .Series(.Series.Count - 1).Name = EfficiencyParameterText(LocalPump.PowerType, 1)
            End If
            .Legend.Visibility = DevExpress.Utils.DefaultBoolean.True
        End With

    End Sub

    Private Sub BTN_Close_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles BTN_Close.Click
        Me.Close()
    End Sub

    Private Sub BTN_Copy_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles BTN_Copy.Click
        ' The chart is copied to the clipboard as a bitmap image, replacing whatever the clipboard
        ' held.
        Clipboard.SetImage(GRA_Curve.GetBitmap)
    End Sub

    Private Sub BTN_CustomGraph_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles BTN_CustomGraph.Click

    End Sub

    Private Sub PumpGraphForm_Load(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles MyBase.Load

        SetFonts(Me)
        Me.Text = "Pump Curve"

    End Sub

    Private Sub PumpGraphForm_KeyDown(ByVal eventSender As Object, ByVal eventArgs As KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As Integer = eventArgs.KeyCode
        Dim Shift As Integer = eventArgs.KeyData \ &H10000
        If EXE_Mode Then On Error Resume Next
        If eventArgs.Modifiers = Keys.Control And eventArgs.KeyCode = Keys.K Then
        End If
    End Sub

    Private Sub BTN_PrintGraph_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles BTN_PrintGraph.Click
        PrintGeneralGraph(GRA_Curve, ExportEnum.none)
    End Sub

    Private Sub SetupPumpObjects()

        'Get the pump config
        LocalConfig = Nothing
        LocalConfig = New PumpConfig
        With FormJctObj.JPump
            ' The config used for plotting is the pump's entry at its CurrentConfig index.
            LocalConfig = .PumpConfig(.CurrentConfig)
        End With

        'Get the pump
        LocalPump = Nothing
        LocalPump = New Pump
        LocalPump = FormJctObj.JPump

        'Get the data set
        If LocalConfig.CurveFitType = CurveFitRawData Or LocalConfig.NPSHCurveFitType = CurveFitRawData Or LocalConfig.EffCurveFitType = CurveFitRawData Then
            RawDataObj = New RawDataSet
            RawDataObj = LocalCustomJctObj(LocalPump.CurrentConfig)
        End If

    End Sub

    Friend Sub ShowForm()

        Dim OldCursor As Cursor
        If EXE_Mode Then On Error Resume Next

        'Changing Cursor to Hourglass
        OldCursor = Cursor.Current
        ' The wait cursor covers setup and drawing only. It is restored before ShowDialog so the
        ' modal dialog opens with the normal cursor.
        Cursor.Current = Cursors.WaitCursor

        'Get ready for the pump curve
        SetupPumpObjects()

        'Draw the pump curve
        UpdateGraph()

        'Restore Cursor
        Cursor.Current = OldCursor

        ShowDialog()

    End Sub

    ''' <summary>
    ''' Scans the first value of each point in series 0, starting from point index 1, and keeps the
    ''' largest one. The result starts at zero, so it stays 0 when the series has fewer than two
    ''' points or only non-positive values.
    ''' </summary>
    Private Function MaxHeadInGraph() As Single
        MaxHeadInGraph = 0.0
        Dim PointNum As Integer
        With GRA_Curve.Series(0)
            For PointNum = 1 To .Points.Count - 1
                If .Points(PointNum).Values(0) > MaxHeadInGraph Then MaxHeadInGraph = .Points(PointNum).Values(0)
            Next
        End With
    End Function

    ''' <summary>
    ''' Axis scale changes on the chart are forwarded to the shared QuickGraphAxisChangedEvent
    ''' handler.
    ''' </summary>
    Private Sub QG_AxisScaleChanged(sender As Object, e As AxisScaleChangedEventArgs) Handles GRA_Curve.AxisScaleChanged
        QuickGraphAxisChangedEvent(sender, e)
    End Sub
End Class
