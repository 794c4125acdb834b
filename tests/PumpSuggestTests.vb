''' <summary>
''' Tools > Pump Suggestion on the pump line of tests/data (tanks at 100 and 150 ft, a pump with head
''' curve 150 - 5E-05 Q² in feet and gal/min) run behind the demo gate: the library pumps whose curve
''' passes through the pump's operating point (with the library saved and read back with the model), a
''' library pump given to the junction, and the refusal without results.
''' </summary>
Public Class PumpSuggestTests

    Private Shared ReadOnly Data As String = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "data"))
    Private Const PumpIndex As Integer = 2

    Sub New()
        StartBehindTheGate()
        If FORMOutput Is Nothing Then FORMOutput = New Output_Form
        Dim Folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "pump-suggest-tests")
        IO.Directory.CreateDirectory(Folder)
        ProjectPathName = IO.Path.Combine(Folder, "Pump Line.fth")
        IO.File.Copy(IO.Path.Combine(Data, "Pump Line.fth"), ProjectPathName, True)
        Dim ErrorText As String = ""
        Assert.True(OpenNamedBuildFile(False, ErrorText), ErrorText)
        SetUpOutput()
        FORMSolutionProgress = New SolutionProgress_Form
    End Sub

    ''' <summary>Saves the model's pump, with shutoff head Shutoff (ft) and runout flow Runout (gal/min), as library pump Name.</summary>
    Private Shared Sub AddLibraryPump(Name As String, Shutoff As Double, Runout As Double)
        Dim Config As PumpConfig = JctObj(PumpIndex).JPump.PumpConfig(1)
        Dim CustomIndex As Integer
        Config.CurveFitConstant(0) = CSng(Shutoff) : Config.RunoutFlow = CSng(Runout)
        AddCustomCompData(1, PumpIndex, Name, 0, CustomIndex)
        Config.CurveFitConstant(0) = 150 : Config.RunoutFlow = 0
    End Sub

    ''' <summary>Clicks Tools > Pump Suggestion; the texts of the dialogs it shows: for the suggestion list its operating point line and grid names.</summary>
    Private Shared Function OpenFromMenu() As List(Of String)
        Dim Shown As New List(Of String)
        Dim Driver As New Timer With {.Interval = 100}
        AddHandler Driver.Tick, Sub()
                                    For Each Dialog As Form In Application.OpenForms.Cast(Of Form).Where(Function(F) F.Modal).ToList()
                                        Dim List As PumpSuggestForm = TryCast(Dialog, PumpSuggestForm)
                                        If List Is Nothing Then
                                            Shown.Add(Dialog.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(Dialog)?.ToString())
                                            Dialog.Close()
                                            Continue For
                                        End If
                                        Shown.Add(List.LBL_OperatingPoint.Text)
                                        For Row As Integer = 1 To List.NumValidDBPumps
                                            Shown.Add(List.GRD_Pumps.TextMatrix(Row, 1))
                                        Next
                                        List.BTN_Close.PerformClick()
                                    Next
                                End Sub
        Try
            Driver.Start()
            FORMMenus.tb_Tools_PumpSuggestion.PerformClick()
        Finally
            Driver.Dispose()
            NumCustomJcts = 0
            ReDim CustomJctObj(0)
        End Try
        Return Shown
    End Function

    <Fact>
    Public Sub PumpSuggestion_ListsTheLibraryPumpsThroughTheSolvedOperatingPoint()
        Using Dialogs As New DialogWatcher
            RunSolver(runsolverEnum.runsolverNewRun)
            ViewResults(False, True, True, -1)             ' as the progress dialog ends a clean run
            Assert.Empty(Dialogs.Shown)
        End Using
        ' Hand check of the operating point: the flow in pipe 1, and the head rise from pipe 1's outlet to pipe 2's inlet, which the pump's curve gives at that flow.
        Dim Q As Double = PipeObj(1).OutputFlowPipe / PipeObj(1).rho * 448.8312      ' gal/min
        Dim H As Double = (PipeObj(2).OutputPressureStag(1) - PipeObj(1).OutputPressureStag(2)) * 144 / PipeObj(1).rho
        Assert.Equal(150 - 0.00005 * Q * Q, H, 1)
        ' Curves of the same shape: one 3 % above the point, one 8 % above (outside the 5 %), one through it whose curve ends before Q.
        Dim Through As Double = H + 0.00005 * Q * Q
        AddLibraryPump("Close Pump", Through + 0.03 * H, 0)
        AddLibraryPump("High Pump", Through + 0.08 * H, 0)
        AddLibraryPump("Short Pump", Through, 0.9 * Q)
        ' The library and the results are saved with the model and read back on Open.
        ProjectPathName = IO.Path.ChangeExtension(ProjectPathName, ".saved.fth")
        Assert.True(SaveBuildFile(0, 0, True, False, True, ProjectPathName))
        NumCustomJcts = 0
        Dim ErrorText As String = ""
        Using Dialogs As New DialogWatcher
            Assert.True(OpenNamedBuildFile(False, ErrorText), ErrorText)
        End Using
        Assert.Equal(3, NumCustomJcts)
        Assert.Equal({"Operating point: " & FormattedNumber(Q, Q, Q, -1) & " gal/min, " & FormattedNumber(H, H, H, -1) & " feet", "Close Pump"}, OpenFromMenu())
    End Sub

    <Fact>
    Public Sub LibraryPump_GivenToTheJunctionChangesItsCurveAndKeepsItsOtherData()
        ProjectPathName = IO.Path.Combine(IO.Path.GetDirectoryName(ProjectPathName), "Pump Suggestion.fth")
        IO.File.Copy(IO.Path.Combine(Data, "Pump Suggestion.fth"), ProjectPathName, True)
        Dim ErrorText As String = ""
        Assert.True(OpenNamedBuildFile(False, ErrorText), ErrorText)
        Dim Before As String = JctObj(PumpIndex).BuildData()
        UpdateCustomJcts(GetCustomCompIndex("Close Pump"), 1, {0, PumpIndex}, False, True)
        ' The library record leaves out the optimisation flag and cost description: read as a full record, the fields after them slid.
        Assert.Equal(Before.Replace(",3,150,", ",3,152.111,").Replace(",None,,0,0,0", ",None,Close Pump,0,0,0"), JctObj(PumpIndex).BuildData())
    End Sub

    <Fact>
    Public Sub SuggestedPumpGraph_DrawsTheCurveOverItsFlowRangeThroughTheOperatingPoint()
        ProjectPathName = IO.Path.Combine(IO.Path.GetDirectoryName(ProjectPathName), "Pump Suggestion.fth")
        IO.File.Copy(IO.Path.Combine(Data, "Pump Suggestion.fth"), ProjectPathName, True)
        Dim ErrorText As String = ""
        Assert.True(OpenNamedBuildFile(False, ErrorText), ErrorText)
        ' Tools > Pump Suggestion, a double-click on the suggested pump (Close Pump: 152.111 - 5E-05 Q² ft, no runout), its graph read and closed.
        Dim Curve As DevExpress.XtraCharts.Series = Nothing, Tick As DevExpress.XtraCharts.Series = Nothing
        Dim Driver As New Timer With {.Interval = 100}, Reader As New Timer With {.Interval = 100}     ' a timer does not tick again inside its own tick
        AddHandler Driver.Tick, Sub()
                                    Dim List As PumpSuggestForm = Application.OpenForms.OfType(Of PumpSuggestForm).FirstOrDefault()
                                    If List Is Nothing OrElse Not List.Modal Then Exit Sub
                                    Driver.Stop()
                                    List.GRD_Pumps.Row = 1
                                    GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(List.GRD_Pumps, {EventArgs.Empty})
                                    List.Close()
                                End Sub
        AddHandler Reader.Tick, Sub()
                                    Dim Graph As PumpSuggestGraph_Form = Application.OpenForms.OfType(Of PumpSuggestGraph_Form).FirstOrDefault()
                                    If Graph Is Nothing OrElse Not Graph.Modal Then Exit Sub
                                    Curve = Graph.GRA_Curve.Series(0) : Tick = Graph.GRA_Curve.Series(1)
                                    Graph.Close()
                                End Sub
        Try
            Driver.Start() : Reader.Start()
            FORMMenus.tb_Tools_PumpSuggestion.PerformClick()
        Finally
            Driver.Dispose() : Reader.Dispose()
        End Try
        ' From no flow to where the head falls to 0 (past the operating flow), each point on the curve; the tick's corner is the operating point.
        Assert.Equal(51, Curve.Points.Count)
        Assert.Equal(0.0, Curve.Points(0).Argument)
        Assert.InRange(Curve.Points(50).Argument, Math.Sqrt(152.111 / 0.00005), 1.05 * Math.Sqrt(152.111 / 0.00005))
        For Each Point As DevExpress.XtraCharts.SeriesPoint In Curve.Points
            Assert.Equal(152.111 - 0.00005 * Point.Argument ^ 2, Point.Values(0), 2)
        Next
        Assert.Equal(1262, Tick.Points(1).Argument, 0)
        Assert.Equal(70.37, Tick.Points(1).Values(0), 2)
    End Sub

    <Fact>
    Public Sub SuggestedPumpGraph_DrawsAnNPSHCurveWithMoreConstantsThanTheHeadCurve()
        ' The pump's head curve has three constants; an NPSH curve of five: 10 + 1E-12 Q^4 ft.
        Dim Config As PumpConfig = JctObj(PumpIndex).JPump.PumpConfig(JctObj(PumpIndex).JPump.CurrentConfig)
        Config.NPSHUnits = "feet" : Config.NPSHCurveFitConst(0) = 10 : Config.NPSHCurveFitConst(4) = 1.0E-12F : Config.MaxGraphX = 1000
        Using Graph As New PumpSuggestGraph_Form With {.FormJctObj = JctObj(PumpIndex), .LocalPumpIndex = PumpIndex}
            Using Dialogs As New DialogWatcher
                Graph.ShowForm()
            End Using
            Dim NPSH As DevExpress.XtraCharts.Series = Graph.GRA_Curve.Series(1)
            Assert.NotEmpty(NPSH.Points)
            For Each Point As DevExpress.XtraCharts.SeriesPoint In NPSH.Points
                Assert.Equal(10 + 1.0E-12 * Point.Argument ^ 4, Point.Values(0), 3)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub PumpSuggestion_RefusesAModelWithoutResults()
        AddLibraryPump("Close Pump", 150, 0)
        Dim Shown As List(Of String) = OpenFromMenu()
        Assert.Equal("There are no results. Run the model to get the operating point of its pumps.", Assert.Single(Shown))
    End Sub

End Class
