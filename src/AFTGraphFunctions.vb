Option Strict Off
Option Explicit On

Imports DevExpress.XtraPrinting
Imports Northwoods.Go

Partial Module AFTGraphFunctions
    'Module level variable
    Dim PumpTypeText As String = If(GetAppNumber("") = 1 Or GetAppNumber("") = 9, "Pump", "Compressor/Fan")
    ''' <summary>
    ''' Cleared for each parent parameter and filled across all its scenarios, objects and linked
    ''' parameters, so each alert name appears once in the legend. The key leaves out the flow path
    ''' group, so an alert already drawn for one flow path is skipped for the next one.
    ''' </summary>
    Private DesignAlertNamePlotted As New List(Of String)
    Private JunctionLabels As Hashtable

#Region "Build Graph Data (starting point for getting data series)"
    ''' <summary>
    ''' The main function for taking a Graph Instruction and building the corresponding static Graph Data
    ''' Called whenever the graph needs to update
    ''' </summary>
    ''' <param name="Instruction"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function BuildAFTGraphDataFromInstruction(ByVal Instruction As AFTGraphInstruction) As List(Of AFTGraphData)
        BuildAFTGraphDataFromInstruction = New List(Of AFTGraphData)

        'Set up the Scenarios for the transient case (both Pipe and Jct)
        'Doesn't need to be done for System Curves (Pump or Slurry)
        Select Case Instruction.GraphType
            ' Pump and slurry system curves, and any unlisted graph type, skip scenario setup.
            Case GraphTypeEnum.TransientPipe, GraphTypeEnum.TransientJct
                FORMGraphData.SetupScenarios(False, True)

            Case GraphTypeEnum.Forces
                FORMGraphData.SetupScenarios(False, False)

            Case GraphTypeEnum.Profile
                FORMGraphData.SetupScenarios(False, False)

        End Select

        'This will always be based on a single instruction as well (no linked parameter)
        'Timestep range - currently only one range allowed and is ignored, clipped to max range of data
        'Along any single Y axis, can have both transient pipe and transient junction parameters.
        'Example: can't have a profile forces along Parameter A on the left axis, Parameter B at junction on the left axis
        'But can have one "Axis" for a transient pipe Parameter, showing all individual pipes, or showing a single min/max
        'Color Scroll mode and COLOR groupings
        'Node data - Only graphed if Base Graph or flowpath (NOT xts or profile)

        Dim GraphTitles As Tuple(Of String, String, String, String)
        GraphTitles = GetGraphMainTitleAndAxesTitles(Instruction)

        If Instruction.GraphType <> GraphTypeEnum.PumpVsSystemCurve And Instruction.GraphType <> GraphTypeEnum.SlurrySystemCurve Then
                Dim MyGraphInstruction As AFTGraphInstruction_Standard = Instruction

                'Ensure All Scenarios present in the Instruction are also present in the Graph Manager
                'This assumes that the Graph seriously can only plot from one set of up to 8 scenarios (not a mix)
                If Not MyGraphInstruction.TimeStepRangeByScenario.ContainsKey(ScenarioMgr.CurrentNumber) Then
                    ' This writes the current scenario into the caller's instruction, so the
                    ' change persists after this call. It also counts toward the "more than one
                    ' scenario" test that adds scenario text to series names.
                    MyGraphInstruction.TimeStepRangeByScenario.Add(ScenarioMgr.CurrentNumber, FORMGraphData.GetTimeStepRangeForScenario(ScenarioMgr.CurrentNumber, "seconds", True))
                End If

                ' Builds one graph data object per parent parameter; its linked parameters are
                ' merged into it.
                For Each Param As AFTGraphFunctions.AFTGraphParameterInfo In MyGraphInstruction.Parameters
                    'List of DA Name/tags plotted. We don't want to plot the same DA more than once in the legend
                    DesignAlertNamePlotted.Clear()

                    Dim GraphData As AFTGraphData
                    ' Any animation mode other than None produces animated graph data.
                    If MyGraphInstruction.AnimateMode = AFTGraphInstruction_Standard.AnimationMode.None Then
                        GraphData = New AFTGraphData
                    Else
                        GraphData = New AFTAnimatedGraphData
                    End If
                    ' The Try is per parameter, so one failing parameter is logged and left out
                    ' while the rest are still returned. The result list can therefore be shorter
                    ' than Parameters.
                    Try
                        'No linked parameter, but do a loop for each scenario
                        For Each ScenID As Integer In MyGraphInstruction.TimeStepRangeByScenario.Keys
                            'Check if scenario exists (not self-clean)
                            If Not FORMGraph.ScenarioIDXsExisting.Contains(ScenID) Then
                                ' Scenarios that no longer exist are skipped but stay in the
                                ' instruction.
                                Continue For
                            End If


                            'This is where the XData gets put into the GraphData object
                            'If more than one timestep, loop thru and create a "Single-timestep" static dataset (XData and YData), and save the info required to convert from static to animation (my instruction object)

                            SolveMod.CloseMSOutputFiles()

                            'Open the Output file for the scenario(s) the user wants to plot.
                            'Only open the Transient files (do not open the Compositor file)
                            TransOutFile.OpenFile(False, ScenID, False, False)
                            Try

                            'Add all Parameter (and Design Alert) series to the Graph Data (note, no linked parameter in this case)
                            GraphData.Series.AddRange(GetAllStandardGraphSeriesForScenario(Instruction, Param, ScenID, YAxisNum:=1, AddScenarioText:=MyGraphInstruction.TimeStepRangeByScenario.Keys.Count > 1))

                            ' Each linked parameter goes on axis 1 when CombineAxes allows it,
                            ' otherwise on axis 2.
                            For Each LinkParam As AFTGraphFunctions.AFTGraphParameterInfo In Param.LinkedParameters
                                'Figure out what the Y Axis is for this series (dervied on its units?)
                                Dim YAxisNum As Integer = If(CombineAxes(Instruction, Param.ParameterID, LinkParam.ParameterID), 1, 2)

                                'Add all linked Parameter (and Design Alert) series to the Graph Data
                                GraphData.Series.AddRange(GetAllStandardGraphSeriesForScenario(Instruction, LinkParam, ScenID, YAxisNum, AddScenarioText:=MyGraphInstruction.TimeStepRangeByScenario.Keys.Count > 1))
                            Next

                            Finally
                            ' Closed before the next scenario's file is opened, so only one
                            ' scenario's transient file is open at a time.
                            TransOutFile.CloseFile(False)
                            End Try

                        Next 'Scenario ID

                        'Add the Design Alerts - ONLY for the FIRST scenario in the list (not implemented for animated graphs yet)
                        If Param.ShowDesignAlerts AndAlso GraphData.Series.Count > 0 Then
                            ' Alert lines take their X values from the first series built, which
                            ' comes from the first scenario that produced series; the Count check
                            ' guards the empty case. Linked-parameter alerts always go on axis 2
                            ' here.
                            If Instruction.GraphType = GraphTypeEnum.Profile Then
                                'Loop thru the flowpath name
                                For Each FlowPathName As String In MyGraphInstruction.ProfilePlotFlowPathByGroupName.Keys
                                    'Add in the Design Alerts for the "Master" parameter, for each flowpath
                                    GraphData.Series.AddRange(BuildAllDesignAlertSeriesForParam(Instruction, Param, GraphData.Series(0).XData, YAxisNum:=1, GroupName:=FlowPathName))

                                    'Add in the Design Alerts for the "Linked" Parameters, for each flowpath
                                    'But only for a few linked parameters
                                    For Each LinkParam As AFTGraphFunctions.AFTGraphParameterInfo In Param.LinkedParameters
                                        GraphData.Series.AddRange(BuildAllDesignAlertSeriesForParam(Instruction, LinkParam, GraphData.Series(0).XData, YAxisNum:=2, GroupName:=FlowPathName))
                                    Next
                                Next

                            Else
                                GraphData.Series.AddRange(BuildAllDesignAlertSeriesForParam(Instruction, Param, GraphData.Series(0).XData, YAxisNum:=1, GroupName:=""))

                                For Each LinkParam As AFTGraphFunctions.AFTGraphParameterInfo In Param.LinkedParameters
                                    GraphData.Series.AddRange(BuildAllDesignAlertSeriesForParam(Instruction, LinkParam, GraphData.Series(0).XData, YAxisNum:=2, GroupName:=""))
                                Next
                            End If

                        End If

                        'Copy over Graph Instruction data to Graph Data
                        GraphData.GraphInstruction = Instruction
                        GraphData.FormatIndex = Param.FormatIndex
                        ' The same Hashtable instance is handed to every graph data object.
                        GraphData.JunctionLabelInfo = JunctionLabels

                        'Get the data for the "Start" graph (ONLY the static graphs)

                        If TypeOf GraphData Is AFTAnimatedGraphData Then
                            Dim AGraphData As AFTAnimatedGraphData = DirectCast(GraphData, AFTAnimatedGraphData)
                            ' StaticSeries receives every series built so far, including the
                            ' design alert lines.
                            AGraphData.StaticSeries.AddRange(AGraphData.Series)
                            AGraphData.ParameterInfo = Param

                            'Calculate the profile data for each scenario (if a profile)
                            For Each ScenID As Integer In MyGraphInstruction.TimeStepRangeByScenario.Keys
                                'Check if scenario exists (not self-clean)
                                If Not FORMGraph.ScenarioIDXsExisting.Contains(ScenID) Then
                                    Continue For
                                End If

                                'Create the profile series at time step 0 (at static graph)
                                If Not AGraphData.SeriesByTimestep.ContainsKey(0) Then AGraphData.SeriesByTimestep.Add(0, New List(Of AFTSeries))
                                ' The timestep 0 list is created once and shared, so each scenario
                                ' appends its profile series to the same list.
                                AGraphData.SeriesByTimestep(0).AddRange(BuildProfileSeriesForScenarioAtTimeStep(GraphData, ScenID, 0, True))
                            Next
                        End If

                        'Add main titles to the Graph Data
                        GraphData.Title = GraphTitles.Item1
                        GraphData.XTitle = GraphTitles.Item2

                        'Get all the Y-Axis titles (for each Y axis code)
                        GraphData.YTitles.Add(Param.ParameterName + If(UnitsExist(Param.YUnits), " " + AddParen(GetCustomDisplayUnit(Param.YUnitFamily, Param.YUnits), False), ""))
                        'Do a loop, instead of using AddRange for now, so that we can mess with the Y axis titles
                        For Each LinkParam As AFTGraphFunctions.AFTGraphParameterInfo In Param.LinkedParameters
                            Dim YAxisNum As Integer = If(CombineAxes(Instruction, Param.ParameterID, LinkParam.ParameterID), 1, 2)
                            If YAxisNum = 2 Then
                                GraphData.YTitles.Add(LinkParam.ParameterName + If(UnitsExist(LinkParam.YUnits), " " + AddParen(GetCustomDisplayUnit(LinkParam.YUnitFamily, LinkParam.YUnits), False), ""))
                            Else
                                ' Each combined link rewrites the whole first title, using the
                                ' parent's units. With parent A and combined links B then C, the
                                ' first title ends as "A/C (units)".
                                GraphData.YTitles(0) = Param.ParameterName + "/" + LinkParam.ParameterName + If(UnitsExist(Param.YUnits), " " + AddParen(GetCustomDisplayUnit(Param.YUnitFamily, Param.YUnits), False), "")
                            End If
                        Next
                        BuildAFTGraphDataFromInstruction.Add(GraphData)

                    Catch ex As Exception
                        WriteLog(ex)
                    End Try
                Next

        Else
                ' Reset after the Try/Catch, so it is cleared even when building the curves
                ' throws.
                GlobalDeclarations.FORMGraph.RunningSolverForSystemCurve = True

                Dim SystemCurveGraphData As New AFTGraphData
                ' Under Option Strict Off this narrowing is implicit and is checked at run time.
                ' An instruction of any other class throws InvalidCastException here, and likewise
                ' the standard instruction cast below.
                Dim MyGraphInstruction As AFTGraphInstruction_PumpvSystem = Instruction

                Try

                    If Instruction.GraphType <> GraphTypeEnum.SlurrySystemCurve Then
                        'PUMP System Curve


                        'Three "cases"
                        'Case 1: Pump v System - Single curveset selected (or a single pump, or really a single curveset tag?)
                        'Case 2: Pump v System - Multi curvesets selected (tag or pump)
                        'Case 3: Pump v System - Interstage Bleed - multiple curvesests
                        '          Interstage Bleed is a special case. 

                        Dim PumpCurveSeries As AFTGraphInstruction_PumpvSystem.PumpSystemCurveSeriesSet = MyGraphInstruction.GetCompositeCurveSetAndDetach()

                        If MyGraphInstruction.PumpSysCurveType <> AFTGraphInstruction_PumpvSystem.PumpSystemCurveTypeEnum.InterstageBleed Then

                            ' A count of 0 also takes the multi-curveset branch.
                            If MyGraphInstruction.PumpCurveSetByTag.Count = 1 Then
                                'Case 1: Single Curveset
                                Dim CurveSetTag As Integer = MyGraphInstruction.GetFirstCurveSetPumpTag()

                                'Build the single system curve series
                                SystemCurveGraphData.Series.AddRange(BuildPvSSeries_SinglePump_SystemCurve(Instruction, CurveSetTag))

                                'Build the single pump curve series (Q, Power, Pressure)
                                'Have Scroll bar in the middle, and specific points, and efficiency points
                                SystemCurveGraphData.Series.AddRange(BuildPvSSeries_SinglePump_PumpCurve(Instruction, CurveSetTag))

                                'Build the single pump curve efficiency series (if the efficiency table exists)
                                If MyGraphInstruction.ShowEfficiencyCurves Then SystemCurveGraphData.Series.AddRange(BuildPvSSeries_SinglePump_PumpEfficiencyCurve(MyGraphInstruction, CurveSetTag))

                            Else
                                'Case 2: Multi Curveset

                                'For a multi-pump graph, show the composite pump curve(s) if: 1) Corrected (or "curve"), or CatOrCurve, IF the whole pump flag is set
                                Dim ShowCompositeCurve As Boolean = PumpCurveSeries IsNot Nothing AndAlso PumpCurveSeries.ShowCorrected
                                ' With no composite curve set, both composite flags stay False.
                                Dim ShowCompositeCatalog As Boolean = PumpCurveSeries IsNot Nothing AndAlso (PumpCurveSeries.ShowCatalog Or PumpCurveSeries.ShowCurve)
                                'For a multi-pump graph, show the individual pump curve(s) if: 1) Corrected (or "curve"), or CatOrCurve, IF the whole pump flag is NOT set

                                'Build the system curve Multi series
                                SystemCurveGraphData.Series.AddRange(BuildPvSSeries_MultiPump_SystemCurve(Instruction, ShowCompositeCurve))

                                'Build the composite pump curve series
                                SystemCurveGraphData.Series.AddRange(BuildPvSSeries_MultiPump_CompositePumpCurve(Instruction, ShowCompositeCatalog, ShowCompositeCurve))


                                'For a multi-pump graph, show the individual pump curves (Q, Power, Pressure) - IF no composite pump curve (whole pump, if selected). IF NO whole pump selected, show anything
                                'Check the CompositePumpCurve class instead to see if anything should be shown
                                'Build the multi pump curve series
                                ShowCompositeCurve = False
                                ' From here the two flags describe the individual pumps (corrected
                                ' and catalog) rather than the composite curve.
                                ShowCompositeCatalog = False
                                If MyGraphInstruction.AreAnyIndividualPumpsShown(True) Then
                                    'True = Corrected
                                    ShowCompositeCurve = True
                                End If
                                If MyGraphInstruction.AreAnyIndividualPumpsShown(False) Then
                                    'False = Catalog
                                    ShowCompositeCatalog = True
                                End If
                                If ShowCompositeCatalog Or ShowCompositeCurve Then
                                    SystemCurveGraphData.Series.AddRange(BuildPvSSeries_MultiPump_PumpCurve(Instruction, ShowCompositeCurve, ShowCompositeCatalog, Graph.AORPORProcessor.PumpSpeedEnum.None))
                                End If

                                ' The full-speed and minimum-speed series are built with the same
                                ' flags, even when both flags are False.
                                If MyGraphInstruction.AreAnyFullSpeedPumpsShown() Then
                                    SystemCurveGraphData.Series.AddRange(BuildPvSSeries_MultiPump_PumpCurve(Instruction, ShowCompositeCurve, ShowCompositeCatalog, Graph.AORPORProcessor.PumpSpeedEnum.FullSpeed))
                                End If
                                If MyGraphInstruction.AreAnyMinSpeedPumpsShown() Then
                                    SystemCurveGraphData.Series.AddRange(BuildPvSSeries_MultiPump_PumpCurve(Instruction, ShowCompositeCurve, ShowCompositeCatalog, Graph.AORPORProcessor.PumpSpeedEnum.MinSpeed))
                                End If
                                If MyGraphInstruction.ShowEfficiencyCurves Then SystemCurveGraphData.Series.AddRange(BuildPvSSeries_MultiPump_EfficiencyCurve(MyGraphInstruction))

                            End If

                        Else
                            'Case 3: Pump v System - Interstage Bleed - multiple curvesests
                            SystemCurveGraphData.Series.AddRange(BuildPvSSeries_Interstage_AllCurves(MyGraphInstruction))
                        End If

                    Else 'Slurry Case
                        ' Without settling slurry access, the graph data is still returned with
                        ' its titles but has no series.
                        If SSLEnabled And FORMMDI.SlurryModulesAccess = slurrymodulesAccessEnum.slurrymodulesSettling Then
                            SystemCurveGraphData.Series.AddRange(BuildPvSSeries_Slurry_AllCurves(MyGraphInstruction))
                        End If
                    End If

                    SystemCurveGraphData.GraphInstruction = MyGraphInstruction

                    SystemCurveGraphData.Title = GraphTitles.Item1
                    SystemCurveGraphData.XTitle = GraphTitles.Item2
                    SystemCurveGraphData.YTitles.Add(GraphTitles.Item3)

                    ' A second Y title is added only when efficiency curves are shown.
                    If MyGraphInstruction.ShowEfficiencyCurves Then SystemCurveGraphData.YTitles.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, "Efficiency " + AddParen(GetCustomDisplayUnit("Percent"), False), "", "", "", "", "", ""))

                    BuildAFTGraphDataFromInstruction.Add(SystemCurveGraphData)

                Catch ex As Exception
                    WriteLog(ex)
                End Try

                GlobalDeclarations.FORMGraph.RunningSolverForSystemCurve = False


        End If

    End Function


#End Region

#Region "Add in BUILD Series Routines"

    ''' <summary>
    ''' Dispatches to the series builder for the instruction's graph type for one scenario.
    ''' </summary>
    Function GetAllStandardGraphSeriesForScenario(ByVal Instruction As AFTGraphInstruction_Standard,
                                          ByVal ParamInfo As AFTGraphFunctions.AFTGraphParameterInfo,
                                          ByVal ScenarioIndex As Integer,
                                          ByVal YAxisNum As Integer, ByVal AddScenarioText As Boolean) As List(Of AFTSeries)
        ' Any other graph type, including the pump and slurry system curves, returns Nothing.
        ' List.AddRange throws on Nothing, so the caller's Catch would then log the error and drop
        ' that parameter.
        GetAllStandardGraphSeriesForScenario = Nothing

        Select Case Instruction.GraphType
            Case GraphTypeEnum.TransientPipe
                Return BuildAllTransientPipeSeriesForScenario(Instruction, ParamInfo, ScenarioIndex, YAxisNum, AddScenarioText)

            Case GraphTypeEnum.TransientJct
                Return BuildAllTransientJunctionSeriesForScenario(Instruction, ParamInfo, ScenarioIndex, YAxisNum, AddScenarioText)

            Case GraphTypeEnum.Profile
                Dim TempSeries As New List(Of AFTSeries)
                'check - do we do the same FlowPath on both axis
                'can we also do corrected on one axis, and actual on other axis (pretty much if one is corrected, lets assume all are)
                For Each FlowPathName As String In Instruction.ProfilePlotFlowPathByGroupName.Keys
                    ' Profiles produce one set of series per flow path group, concatenated in the
                    ' order of the keys.
                    TempSeries.AddRange(BuildAllProfileSeriesForScenario(Instruction, ParamInfo, ScenarioIndex, YAxisNum, AddScenarioText, FlowPathName, -1))
                Next
                Return TempSeries

            Case GraphTypeEnum.Forces
                Return BuildAllForceSeriesForScenario(Instruction, ParamInfo, ScenarioIndex, YAxisNum, AddScenarioText)

            Case GraphTypeEnum.TransientXTS
                Return BuildAllTransientXTSSeriesForScenario(Instruction, ParamInfo, ScenarioIndex, YAxisNum, AddScenarioText)

            Case Else
                Exit Function
        End Select

    End Function

    ''' <summary>
    ''' Whether to plot the Parent and Linked Parameters on the same axis or not.
    ''' Assumes graph objects have a Pressure and Flow along different axis (or on the same axis)
    ''' </summary>
    ''' <param name="Instruction"></param>
    ''' <param name="ParentParamID"></param>
    ''' <param name="LinkParamID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CombineAxes(ByVal Instruction As AFTGraphInstruction_Standard,
                                 ByVal ParentParamID As Integer, ByVal LinkParamID As Integer) As Boolean
        'Given an AFT Param ID, return whether the parameter is Flow or Pressure
        'For Profile, something else entirely
        'Probably also means for something else (pipe/junction?)
        Dim SeriesList As New List(Of Integer)

        If Instruction.GraphType = GraphTypeEnum.TransientPipe Then
            ' Both IDs must be in the list to share axis 1. For example, parent 3 with link 4
            ' shares an axis, while parent 3 with link 5 goes to axis 2.
            SeriesList.AddRange({3, 15, 4}) 'Flow1, Flow2, Pressure
            Return SeriesList.Contains(ParentParamID) And SeriesList.Contains(LinkParamID)

        ElseIf Instruction.GraphType = GraphTypeEnum.Profile Then
            ' Any app number or analysis combination not matched below falls through to False,
            ' which means separate axes.
            If GetAppNumber("") = 1 Or (GetAppNumber("") = 9 And FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady) Then
                SeriesList.AddRange({0, 1, 3}) 'Pressure, Velocity, Flow
                Return SeriesList.Contains(ParentParamID) And SeriesList.Contains(LinkParamID)
            ElseIf GetAppNumber("") = 9 And FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH Then
                SeriesList.AddRange({3, 15, 4}) 'Flow1, Flow2, Pressure
                Return SeriesList.Contains(ParentParamID) And SeriesList.Contains(LinkParamID)
            End If

        End If

        Return False
    End Function

#Region "Design Alerts"
    ''' <summary>
    ''' Builds flat design-limit series for every pipe or junction on the graph whose alerts match
    ''' the parameter. Alerts already plotted for the current parent parameter are skipped.
    ''' </summary>
    Function BuildAllDesignAlertSeriesForParam(ByVal Instruction As AFTGraphInstruction_Standard,
                                               ByVal ParamInfo As AFTGraphParameterInfo, ByVal XValues As List(Of Single),
                                               ByVal YAxisNum As Integer, Optional GroupName As String = "") As List(Of AFTSeries)
        BuildAllDesignAlertSeriesForParam = New List(Of AFTSeries)
        Dim YValues As List(Of Single)

        Dim IsJunction As Boolean = (Instruction.GraphType = GraphTypeEnum.TransientJct)
        Dim IsTransientXTS As Boolean = (Instruction.GraphType = GraphTypeEnum.TransientXTS)
        ' For XTS graphs, every object type except a transient pipe is read through the junction
        ' path.
        If IsTransientXTS Then IsJunction = Instruction.TransientXTSObjType <> ComponentData.objtypesEnum.objtypePipeTransient


        'Get any conversion factors
        Dim Offset As Single = 0
        ' The defaults leave the value unchanged if a conversion routine sets nothing.
        Dim Factor As Single = 1

        Dim IsProfile As Boolean = Instruction.GraphType = GraphTypeEnum.Profile
        Dim XUnits As Single
        If IsProfile Then
            XUnits = Convert_From_Feet(ParamInfo.XUnits)
        Else
            XUnits = Convert_From_seconds(ParamInfo.XUnits)
        End If

        Dim YUnits As String = ParamInfo.YUnits 'Needed as pointer
        ' The water hammer analysis type is checked before the graph type, so an XTS graph under
        ' that analysis uses the pipe or junction factors. Any other case uses the profile
        ' factors.
        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH Then
            If IsJunction Then
                GetTransientJunctionParameterConversionFactorAndOffset(ParamInfo.ParameterID, Factor, Offset, YUnits)
            Else
                GetTransientPipeParameterConversionFactorAndOffset(ParamInfo.ParameterID, Factor, Offset, YUnits)
            End If
        ElseIf Instruction.GraphType = GraphTypeEnum.TransientXTS Then
            GetTransientXTSConversionFactorAndOffset(Instruction.TransientXTSObjType, ParamInfo, Factor, Offset, YUnits)
        Else
            'Profile
            GetProfileParameterConversionFactorAndOffset(ParamInfo.ParameterID, Factor, Offset, YUnits)
        End If

        'Loop thru all the pipe/jct indexes
        Dim ObjIndexes As List(Of Integer)
        If IsProfile Then
            If Not IsJunction Then
                ' For profiles, GroupName must name a flow path group in the instruction.
                ObjIndexes = Instruction.ProfilePlotFlowPathByGroupName(GroupName).PipeIndices
            Else
                ObjIndexes = Instruction.ProfilePlotFlowPathByGroupName(GroupName).JctIndices
            End If
        Else
            If Not IsJunction Then
                ' For non-profile graphs, the pipes are the keys of the pipe-station map.
                ObjIndexes = New List(Of Integer)(Instruction.PipeStationsByIndex.Keys)
            Else
                ObjIndexes = Instruction.JctIndices
            End If
        End If
        For Each ObjIdx As Integer In ObjIndexes
            Dim DAList As List(Of Tuple(Of String, MaxMinEnum, Single))
            If IsJunction Then
                ' Junction alerts are filtered by the XTS object type, and pipe alerts by whether
                ' the graph is XTS.
                DAList = JctObj(ObjIdx).GetAllXTSJunctionDesignAlertsMatchingGraphParam(ParamInfo.ParameterID, Instruction.TransientXTSObjType)
            Else
                DAList = PipeObj(ObjIdx).GetAllPipeDesignAlertsMatchingGraphParam(ParamInfo.ParameterID, Instruction.GraphType <> GraphTypeEnum.TransientXTS)
            End If

            If DAList.Count > 0 Then
                YValues = New List(Of Single)
                For Each DaItem As Tuple(Of String, MaxMinEnum, Single) In DAList

                    ' Any flag other than MaxFlag is labelled "(Min)". For example, an alert named
                    ' "P" with MaxFlag shows as "P (Max)".
                    Dim DADisplayText As String = DaItem.Item1 + If(DaItem.Item2 <> MaxMinEnum.MaxFlag, " (Min)", " (Max)")
                    If DesignAlertNamePlotted.Contains(DADisplayText) Then Continue For


                    'Convert the Y Value
                    YValues.Clear()
                    ' Raw alert value to display units. For example, Factor 2, Offset 10 and a raw
                    ' value of 5 give 20.
                    Dim DAValue As Single = Offset + (Factor * DaItem.Item3)

                    ' Alert limits are taken as psia after the factor and offset. When the display
                    ' units are gauge, they are converted using ambient pressure. Under varying
                    ' ambient pressure, the ambient at zero elevation is used for every object,
                    ' not each object's own elevation.
                    If IsDAParamPressure(Instruction, IsJunction, ParamInfo.ParameterID, Instruction.TransientXTSObjType) Then
                        If Not Units_Mod.IsPressAbsolute(ParamInfo.YUnits) Then
                            'conver from psia (using ambient pressure to do this)
                            Dim PAmbientPSIA As Single
                            If ComponentData.SystemData.AmbientPressureVariation = AmbientPressureVariationEnum.ConstantPressure Then
                                PAmbientPSIA = SystemData.PAmbientPSIA
                            Else
                                Dim Elev As Single = 0 'Pam of 0 elevation
                                PAmbientPSIA = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, Elev, 0)
                            End If
                            DAValue = Units_Mod.ConvertPressure(DAValue, "psia", ParamInfo.YUnits, PAmbientPSIA)
                        End If
                    End If

                    ' A flat line with one Y value per X value, so both lists have the same count.
                    ' XValues is passed straight through, not copied here.
                    For Each XDataVal As Single In XValues
                        YValues.Add(DAValue)
                    Next

                    ' Profile alert names get " - " and the flow path group name appended.
                    Dim DASeries As New AFTSeries(DADisplayText + If(GroupName = "", "", " - " + GroupName),
                                                  XValues, YValues, ParamInfo, Instruction.GraphType, YAxisNum)
                    DASeries.IsDesignAlertSeries = True 'Value at each point
                    BuildAllDesignAlertSeriesForParam.Add(DASeries)

                    DesignAlertNamePlotted.Add(DADisplayText)
                Next
            End If
        Next
    End Function

    ''' <summary>
    ''' Tells whether the alert parameter is a pressure, which decides if the gauge conversion
    ''' applies. Unmatched IDs under water hammer analysis return False.
    ''' </summary>
    Private Function IsDAParamPressure(ByVal Instruction As AFTGraphInstruction_Standard,
                                       ByVal isJct As Boolean,
                                       ByVal ParamID As Integer,
                                       ByVal XTSObjType As ComponentData.objtypesEnum) As Boolean

        Dim OutputParam As OutputParameter

        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH Then
            If isJct Then
                'WH Junction - OutputJctTrans.s (global variable)
                Select Case ParamID
                    Case 82, 4, 59, 60, 62, 63, 69, 70, 71, 72
                        'Pressures: Press 82, 4, Jct Loss 59, Register Loss 60, JCV Loss 62, Pilot Press 63 and pilot Loss 69, 70, 71, 72
                        Return True
                End Select
            Else
                'It's a Pipe
                'WH Pipe - OutputTrans.s (global variable)
                Select Case ParamID
                    Case 1, 2
                        'Pressures: Press1, Press2
                        Return True
                End Select
            End If
        ElseIf Instruction.GraphType = GraphTypeEnum.TransientXTS Then
            'xts output depending on the object type 
            Dim objtype As GlobalDeclarations.TransObjTypeEnum
            Dim isPressure As Boolean
            Select Case XTSObjType
                Case ComponentData.objtypesEnum.objtypePipeTransient
                    objtype = GlobalDeclarations.TransObjTypeEnum.TransObjTypePipe
                    OutputParam = ComponentData.PipeTransOutputParams(ParamID)
                Case ComponentData.objtypesEnum.objtypeJctTransient
                    objtype = GlobalDeclarations.TransObjTypeEnum.TransObjTypeJct
                    OutputParam = ComponentData.JctTransOutputParams(ParamID)
                Case ComponentData.objtypesEnum.objtypePumpTransient
                    objtype = GlobalDeclarations.TransObjTypeEnum.TransObjTypePump
                    OutputParam = ComponentData.PumpTransSumOutputParams(ParamID)
                Case ComponentData.objtypesEnum.objtypeValveTransient
                    objtype = GlobalDeclarations.TransObjTypeEnum.TransObjTypeValve
                    OutputParam = ComponentData.ValveTransSumOutputParams(ParamID)
                Case ComponentData.objtypesEnum.objtypeHexTransient
                    objtype = GlobalDeclarations.TransObjTypeEnum.TransObjTypeHex
                    OutputParam = ComponentData.HexTransSumOutputParams(ParamID)
                Case ComponentData.objtypesEnum.objtypeTankTransient
                    objtype = GlobalDeclarations.TransObjTypeEnum.TransObjTypeTank
                    OutputParam = ComponentData.TankTransSumOutputParams(ParamID)
            End Select
            
            ' Only absolute pressure output units count as pressure here. XTSObjType must be one
            ' of the six types above, or OutputParam stays Nothing when it is read.
            If OutputParam.UnitType = ModUnitTypeEnum.ModUnitTypePressAbs Then
                isPressure = True
            End If
            Return isPressure

        Else
            'Profile
            Return ParamID = 5 Or ParamID = 6
        End If

        Return False

    End Function

#End Region


#End Region

End Module
