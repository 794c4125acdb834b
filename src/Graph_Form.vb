''' <summary>
''' The graph results window (FORMGraph). The user picks a graph (profile along a flow path, pump
''' vs system curve; after a transient run, pipe, tank and junction histories), its data (the
''' pipes of the path in path order, the pump, the parameter and units) and presses Generate: the
''' graph data is built from the results file by BuildAFTGraphDataFromInstruction and drawn into
''' GraphUC by its Plot. The graph code sets RunningSolverForSystemCurve while it runs the solver
''' for a system curve, so the solver leaves the fluid properties as they are.
''' </summary>
Friend Class Graph_Form
    Inherits System.Windows.Forms.Form

    ''' <summary>True while the solver runs for a pump/system curve.</summary>
    Friend RunningSolverForSystemCurve As Boolean
    ''' <summary>The scenarios whose results can be graphed (set up by FORMGraphData.SetupScenarios).</summary>
    Friend ScenarioIDXsExisting As New List(Of Integer)
    ''' <summary>Messages of the last graph build that the user is shown.</summary>
    Friend ErrorMessages As New List(Of String)
    ''' <summary>Pump station points of the pump graphs.</summary>
    Friend MSPRecords As New List(Of Graph_UC.SeriesAndPointIndex)
    ''' <summary>The legacy profile graph data.</summary>
    Friend GraphGrTransObj As New GraphTransient
    ''' <summary>The graph data of the last Generate.</summary>
    Friend LastGraphData As List(Of AFTGraphFunctions.AFTGraphData)

    Friend ReadOnly GraphUC As New Graph_UC
    Friend ReadOnly CMB_GraphType As New ComboBox
    Friend ReadOnly CMB_Parameter As New ComboBox
    Friend ReadOnly TXT_Units As New TextBox
    Friend ReadOnly LST_Objects As New CheckedListBox
    Friend ReadOnly LBL_Objects As New Label
    Friend WithEvents BTN_Generate As New Button

    ''' <summary>The graph kinds, in CMB_GraphType order; the transient ones (from the third) are offered after a transient run (ListGraphTypes).</summary>
    Private ReadOnly GraphTypes() As GraphTypeEnum = {GraphTypeEnum.Profile, GraphTypeEnum.PumpVsSystemCurve, GraphTypeEnum.TransientPipe, GraphTypeEnum.TransientXTS, GraphTypeEnum.TransientXTS}
    Private ReadOnly GraphTypeNames() As String = {"Profile along a flow path", "Pump vs system curve", "Transient pipe history", "Transient tank history", "Transient junction history"}
    ''' <summary>The output parameter ids of the transient graphs' parameters, in CMB_Parameter order.</summary>
    Private ReadOnly ParamIDs As New List(Of Integer)
    ''' <summary>Object indexes listed in LST_Objects (pipes or pumps).</summary>
    Private ReadOnly ListedIndexes As New List(Of Integer)

    Friend Sub New()
        Text = "Graph Results"
        ClientSize = New Size(1000, 640)
        Dim Side As New Panel With {.Dock = DockStyle.Left, .Width = 230}
        Dim Y As Integer = 8
        Dim AddLabel = Sub(T As String)
                           Side.Controls.Add(New Label With {.Text = T, .Left = 8, .Top = Y, .Width = 214, .Height = 16})
                           Y += 18
                       End Sub
        AddLabel("Graph")
        CMB_GraphType.DropDownStyle = ComboBoxStyle.DropDownList
        ListGraphTypes()
        CMB_GraphType.SetBounds(8, Y, 214, 22) : Y += 30
        AddLabel("Parameter")
        CMB_Parameter.DropDownStyle = ComboBoxStyle.DropDownList
        CMB_Parameter.SetBounds(8, Y, 214, 22) : Y += 30
        AddLabel("Units")
        TXT_Units.SetBounds(8, Y, 214, 22) : Y += 30
        LBL_Objects.SetBounds(8, Y, 214, 16) : Y += 18
        LST_Objects.CheckOnClick = True
        LST_Objects.SetBounds(8, Y, 214, 380) : Y += 388
        BTN_Generate.Text = "&Generate"
        BTN_Generate.SetBounds(8, Y, 100, 27)
        Side.Controls.AddRange(New Control() {CMB_GraphType, CMB_Parameter, TXT_Units, LBL_Objects, LST_Objects, BTN_Generate})
        GraphUC.Dock = DockStyle.Fill
        Controls.Add(GraphUC)
        Controls.Add(Side)
        AddHandler CMB_GraphType.SelectedIndexChanged, Sub() FillChoices()
        AddHandler CMB_Parameter.SelectedIndexChanged, Sub()
                                                           ' A transient parameter is shown in its unit family's base unit; the profile's pressures in psia,
                                                           ' the pump graph's pressure in psid, and heads, gradelines and elevation in feet.
                                                           Dim Param As OutputParameter = TransientParam(CMB_Parameter.SelectedIndex)
                                                           If Param IsNot Nothing Then
                                                               TXT_Units.Text = If(Param.UnitType >= 0, UnitFamily(Param.UnitType).BaseUnit, "")
                                                           ElseIf GraphType = GraphTypeEnum.Profile Then
                                                               TXT_Units.Text = If(CMB_Parameter.SelectedIndex < 2, "psia", "feet")
                                                           ElseIf GraphType = GraphTypeEnum.PumpVsSystemCurve Then
                                                               TXT_Units.Text = If(CMB_Parameter.SelectedIndex = 1, "psid", "feet")
                                                           End If
                                                       End Sub
        AddHandler LST_Objects.ItemCheck, Sub(s, a)
                                              Dim Idx As Integer = ListedIndexes(a.Index)
                                              If a.NewValue = CheckState.Checked Then
                                                  If Not Checked.Contains(Idx) Then Checked.Add(Idx)
                                              Else
                                                  Checked.Remove(Idx)
                                              End If
                                          End Sub
        AddHandler VisibleChanged, Sub()
                                       If Visible AndAlso CMB_GraphType.SelectedIndex < 0 Then CMB_GraphType.SelectedIndex = 0
                                   End Sub
    End Sub

    Friend ReadOnly Property GRA_Data As DevExpress.XtraCharts.ChartControl
        Get
            Return GraphUC.GRA_Data
        End Get
    End Property

    Friend ReadOnly Property GraphAxisY2 As DevExpress.XtraCharts.SwiftPlotDiagramSecondaryAxisY
        Get
            Return GraphUC.GraphAxisY2
        End Get
    End Property

    Friend Function GraphAxisY2AddSwift() As DevExpress.XtraCharts.SwiftPlotDiagramSecondaryAxisY
        Return GraphUC.GraphAxisY2AddSwift()
    End Function

    Friend Function GraphSeriesSwiftNew() As DevExpress.XtraCharts.Series
        Return GraphUC.GraphSeriesSwiftNew()
    End Function

    Friend Sub GraphSeriesAddPoint(ByVal Ser As DevExpress.XtraCharts.Series, ByVal X As Single, ByVal Y As Single, ByVal SkipFlags As Boolean)
        GraphUC.GraphSeriesAddPoint(Ser, X, Y, SkipFlags)
    End Sub

    ''' <summary>The chosen graph kind.</summary>
    Friend Property GraphType As GraphTypeEnum
        Get
            Return GraphTypes(Math.Max(0, CMB_GraphType.SelectedIndex))
        End Get
        Set(ByVal Value As GraphTypeEnum)
            ListGraphTypes()
            CMB_GraphType.SelectedIndex = Array.IndexOf(GraphTypes, Value)
        End Set
    End Property

    ''' <summary>The object type of a transient tank or junction history.</summary>
    Private ReadOnly Property XTSObjType As ComponentData.objtypesEnum
        Get
            Return If(CMB_GraphType.SelectedIndex = 3, ComponentData.objtypesEnum.objtypeTankTransient, ComponentData.objtypesEnum.objtypeJctTransient)
        End Get
    End Property

    ''' <summary>Offers the graph kinds: the transient histories only with the transient module on and a transient analysis.</summary>
    Friend Sub ListGraphTypes()
        Dim Count As Integer = If(XTSEnabled AndAlso FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS, GraphTypes.Length, 2)
        If CMB_GraphType.Items.Count = Count Then Exit Sub
        CMB_GraphType.Items.Clear()
        CMB_GraphType.Items.AddRange(GraphTypeNames.Take(Count).ToArray())
        CMB_GraphType.SelectedIndex = 0
    End Sub

    ''' <summary>The results table entry of transient parameter Index in CMB_Parameter; Nothing for other graphs.</summary>
    Private Function TransientParam(ByVal Index As Integer) As OutputParameter
        If Index < 0 OrElse Index >= ParamIDs.Count Then Return Nothing
        Select Case GraphType
            Case GraphTypeEnum.TransientPipe
                Return PipeTransOutputParams(ParamIDs(Index))
            Case GraphTypeEnum.TransientXTS
                Return If(XTSObjType = ComponentData.objtypesEnum.objtypeTankTransient, TankTransSumOutputParams(ParamIDs(Index)), JctTransOutputParams(ParamIDs(Index)))
        End Select
        Return Nothing
    End Function

    ''' <summary>Lists the parameters and objects of the chosen graph kind.</summary>
    Friend Sub FillChoices()
        CMB_Parameter.Items.Clear()
        LST_Objects.Items.Clear()
        ListedIndexes.Clear()
        ParamIDs.Clear()
        Checked.Clear()
        Select Case GraphType
            Case GraphTypeEnum.Profile
                CMB_Parameter.Items.AddRange(New Object() {"Pressure Stagnation", "Pressure Static", "HGL", "EGL", "Elevation"})
                LBL_Objects.Text = "Pipes of the path (in path order)"
                For P As Integer = 1 To MaxPipeIndex
                    LST_Objects.Items.Add(PipeObj(P).NumberAndName(True, 1, False))
                    ListedIndexes.Add(P)
                Next
            Case GraphTypeEnum.PumpVsSystemCurve
                CMB_Parameter.Items.AddRange(New Object() {"Head (HGL)", "Pressure"})
                LBL_Objects.Text = "Pump"
                For J As Integer = 1 To MaxJctIndex
                    If JctObj(J).JctType = jcttypePump Then
                        LST_Objects.Items.Add(JctObj(J).NumberAndName(True, 1, False))
                        ListedIndexes.Add(J)
                    End If
                Next
            Case GraphTypeEnum.TransientPipe
                ' By the inlet's output id; the outlet station reads the outlet's.
                ParamIDs.AddRange({openOutputParameters.PipePStagIn, openOutputParameters.PipePStaticIn, openOutputParameters.PipeVolFlow, openOutputParameters.PipeMassFlow})
                CMB_Parameter.Items.AddRange(New Object() {"Pressure Stagnation", "Pressure Static", "Volumetric Flow Rate", "Mass Flow Rate"})
                LBL_Objects.Text = "Pipes (inlet and outlet)"
                For P As Integer = 1 To MaxPipeIndex
                    LST_Objects.Items.Add(PipeObj(P).NumberAndName(True, 1, False))
                    ListedIndexes.Add(P)
                Next
            Case GraphTypeEnum.TransientXTS
                Dim Tanks As Boolean = XTSObjType = ComponentData.objtypesEnum.objtypeTankTransient
                Dim Table() As OutputParameter = If(Tanks, TankTransSumOutputParams, JctTransOutputParams)
                For Id As Integer = 1 To Table.Length - 1
                    If Table(Id).TextOnlyOutput OrElse Table(Id).OutputCtrlName = "" Then Continue For
                    ParamIDs.Add(Id)
                    CMB_Parameter.Items.Add(Table(Id).OutputCtrlName)
                Next
                LBL_Objects.Text = If(Tanks, "Tanks", "Junctions")
                For J As Integer = 1 To MaxJctIndex
                    If Tanks AndAlso JctObj(J).JctType <> jcttypeTank Then Continue For
                    LST_Objects.Items.Add(JctObj(J).NumberAndName(True, 1, False))
                    ListedIndexes.Add(J)
                Next
        End Select
        If CMB_Parameter.Items.Count > 0 Then CMB_Parameter.SelectedIndex = 0
    End Sub

    ''' <summary>Checks the listed objects with these indexes (pipes or pumps), in the order given.</summary>
    Friend Sub SelectObjects(ByVal ParamArray Indexes() As Integer)
        Checked.Clear()
        For i As Integer = 0 To LST_Objects.Items.Count - 1
            LST_Objects.SetItemChecked(i, False)
        Next
        For Each Idx In Indexes
            Dim Row As Integer = ListedIndexes.IndexOf(Idx)
            If Row >= 0 Then LST_Objects.SetItemChecked(Row, True)
        Next
    End Sub

    ''' <summary>The checked objects in the order they were checked.</summary>
    Private ReadOnly Checked As New List(Of Integer)

    ''' <summary>The instruction for the chosen graph and data.</summary>
    Friend Function BuildInstruction() As AFTGraphFunctions.AFTGraphInstruction
        Dim Units As String = TXT_Units.Text.Trim
        Select Case GraphType
            Case GraphTypeEnum.Profile
                Dim Ids() As GraphProfileEnum = {GraphProfileEnum.GraphProfilePressureStagnation, GraphProfileEnum.GraphProfilePressureStatic, GraphProfileEnum.GraphProfileHGL, GraphProfileEnum.GraphProfileEGL, GraphProfileEnum.GraphProfileElevation}
                Dim Instr As New AFTGraphFunctions.AFTGraphInstruction_Standard With {.GraphType = GraphTypeEnum.Profile}
                Dim Path As New AFTGraphFunctions.AFTGraphInstruction_Standard.FlowPathSimple
                Dim AtJct As Integer = 0
                For Each P In Checked
                    With PipeObj(P)
                        If Path.JctIndices.Count = 0 Then
                            ' The path starts at the end of the first pipe that the second pipe does not touch.
                            AtJct = .UpstreamJctIndex
                            If Checked.Count > 1 Then
                                Dim P2 = PipeObj(Checked(1))
                                If .UpstreamJctIndex = P2.UpstreamJctIndex Or .UpstreamJctIndex = P2.DownstreamJctIndex Then AtJct = .DownstreamJctIndex
                            End If
                            Path.JctIndices.Add(AtJct)
                        End If
                        Path.PipeIndices.Add(P)
                        AtJct = If(.UpstreamJctIndex = AtJct, .DownstreamJctIndex, .UpstreamJctIndex)
                        Path.JctIndices.Add(AtJct)
                    End With
                Next
                Instr.ProfilePlotFlowPathByGroupName.Add("Path", Path)
                Dim Id As Integer = Ids(Math.Max(0, CMB_Parameter.SelectedIndex))
                Dim Param As New AFTGraphFunctions.AFTGraphParameterInfo With {.ParameterName = CStr(CMB_Parameter.SelectedItem), .ParameterID = Id,
                    .XUnits = "feet", .YUnits = If(Id >= 5, Units, If(Units = "", "feet", Units)), .ShowMax = True, .ShowMin = False, .ShowSteadyState = False}
                Instr.Parameters.Add(Param)
                Return Instr
            Case GraphTypeEnum.PumpVsSystemCurve
                Dim Instr As New AFTGraphFunctions.AFTGraphInstruction_PumpvSystem With {.GraphType = GraphTypeEnum.PumpVsSystemCurve}
                Dim PumpIdx As Integer = If(Checked.Count > 0, Checked(0), If(ListedIndexes.Count > 0, ListedIndexes(0), 0))
                If PumpIdx = 0 Then Return Nothing
                Dim Tag As Integer = JctObj(PumpIdx).Number
                Instr.PumpSysCurveType = AFTGraphFunctions.AFTGraphInstruction_PumpvSystem.PumpSystemCurveTypeEnum.SinglePump
                Instr.PumpCurveSetByTag.Add(Tag, New AFTGraphFunctions.AFTGraphInstruction_PumpvSystem.PumpSystemCurveSeriesSet)
                Instr.PumpData = {New GraphData_Form.JctInfo With {.Number = Tag, .FlowEndOfCurve = EndOfCurveFlow(JctObj(PumpIdx).JPump.PumpConfig(JctObj(PumpIdx).JPump.CurrentConfig))}}
                Instr.FlowType = FlowTypeEnum.TYPE_VOLFLOW
                Instr.FlowUnits = JctObj(PumpIdx).JPump.FlowUnits
                Instr.PressureType = If(CMB_Parameter.SelectedIndex = 1, PressureTypeEnum.TYPE_PRESSURE, PressureTypeEnum.TYPE_HGL)
                Instr.PressureUnits = If(Units = "", If(CMB_Parameter.SelectedIndex = 1, "psid", "feet"), Units)
                Instr.FlowRange = New Tuple(Of Boolean, Single, Single)(True, 0, Instr.PumpData(0).FlowEndOfCurve)
                Instr.NumberOfPointsPerCurve = 21
                Return Instr
            Case Else
                Dim Instr As New AFTGraphFunctions.AFTGraphInstruction_Standard With {.GraphType = GraphType, .TransientXTSObjType = XTSObjType}
                If GraphType = GraphTypeEnum.TransientXTS Then
                    Instr.JctIndices.AddRange(Checked)
                Else
                    For Each P In Checked
                        Instr.PipeStationsByIndex.Add(P, New List(Of Integer) From {0, -1})
                    Next
                End If
                Dim Param As New AFTGraphFunctions.AFTGraphParameterInfo With {.ParameterName = CStr(CMB_Parameter.SelectedItem), .ParameterID = ParamIDs(Math.Max(0, CMB_Parameter.SelectedIndex)),
                    .XUnits = "seconds", .YUnits = Units}
                Instr.Parameters.Add(Param)
                Return Instr
        End Select
    End Function

    ''' <summary>The flow (pump flow units) where a pump curve ends: its runout flow, else its graph limit, else where its head falls to 0.</summary>
    Friend Shared Function EndOfCurveFlow(ByVal Config As PumpConfig) As Single
        If Config.RunoutFlow > 0 Then Return Config.RunoutFlow
        If Config.MaxGraphX > 0 Then Return Config.MaxGraphX
        Dim Q As Double = 1
        While Q < 10000000.0 AndAlso Config.HeadAt(Q) > 0
            Q *= 1.05
        End While
        Return CSng(Q)
    End Function

    ''' <summary>Builds the chosen graph from the results and draws it.</summary>
    Friend Sub Generate()
        ErrorMessages.Clear()
        Dim Instr = BuildInstruction()
        If Instr Is Nothing Then Exit Sub
        ' The graph code sets up the results' scenarios for the transient pipe and junction graphs, not for these.
        If Instr.GraphType = GraphTypeEnum.TransientXTS Then FORMGraphData.SetupScenarios(False, True)
        LastGraphData = AFTGraphFunctions.BuildAFTGraphDataFromInstruction(Instr)
        If LastGraphData.Count = 0 Then
            ShowMessage("No graph could be built from the results for this choice.")
            Exit Sub
        End If
        GraphUC.JunctionLabels.Clear()      ' a profile's Plot sets its path's; other graphs have none
        LastGraphData(0).Plot(GraphUC)
        GraphUC.DrawLabels()
        If ErrorMessages.Count > 0 Then ShowMessage(String.Join(vbCrLf, ErrorMessages))
    End Sub

    ''' <summary>Empties the chart when the results are gone: no series, titles, path labels or legend.</summary>
    Friend Sub ClearGraph()
        LastGraphData = Nothing
        GRA_Data.Series.Clear()
        GraphUC.RemoveSeriesNotShownLabel()
        GraphUC.JunctionLabels.Clear()
        GraphUC.GraphHeader.Text = ""
        GraphUC.GraphAxisX.Title.Text = "" : GraphUC.GraphAxisY.Title.Text = "" : GraphAxisY2.Title.Text = ""
    End Sub

    Private Sub BTN_Generate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BTN_Generate.Click
        Cursor = Cursors.WaitCursor
        Try
            Generate()
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub
End Class
