Imports System.Windows.Forms.DataVisualization.Charting
Imports DevExpress.XtraCharts

Partial Module AFTGraphFunctions


#Region "Profile"

    Public Function BuildAllProfileSeriesForScenario(ByVal Instruction As AFTGraphInstruction_Standard, ByVal ParamInfo As AFTGraphParameterInfo, ByVal ScenarioIndex As Integer,
      ByVal YAxisNum As Integer, ByVal AddScenarioText As Boolean, ByVal GroupName As String, Optional ByVal TimeStep As Integer = -1) As List(Of AFTSeries)
        'BUILDPROFILESERIES Read raw transient or steady state profile data for requested TransNet parameter between begin and end profile points
        Dim I, J, L, K As Integer
        Dim LenConFactor As Single
        Dim ValueConFactor, ValueOffset, X As Single
        Dim ScenarioText, GroupText As String
        Dim Seriesindex As Integer
        Dim PrevEndDist As Single
        Dim NumPipeSegs As Integer
        Dim PipeObjIndex As Integer
        Dim PipeNumber As Integer
        Dim JctLabelX As Single
        Dim Series As List(Of AFTSeries)

        Series = New List(Of AFTSeries)

        ValueOffset = 0.0
        ValueConFactor = 1.0
        ' Pipe lengths are held in feet and are scaled here to the X axis units.
        LenConFactor = Convert_From_Feet(ParamInfo.XUnits)

        Dim ParamUnits As String = ParamInfo.YUnits
        GetProfileParameterConversionFactorAndOffset(ParamInfo.ParameterID, ValueConFactor, ValueOffset, ParamUnits)

        Dim ParamVals As New Dictionary(Of paramValEnum, ProfileSeriesRawData) 'Value index >> Series data

        If (TimeStep < 0) Then
            'Steady or profile from output TRANSIENT file

            'which steady state values to show
            ParamVals.Add(paramValEnum.paramValMax, New ProfileSeriesRawData)
            ParamVals.Add(paramValEnum.paramValMin, New ProfileSeriesRawData)
            ' This key set must match the condition that builds the steady-state series further
            ' down, or the lookup there fails for a missing key.
            If (ParamInfo.ShowSteadyState OrElse
                 ((GetAppNumber() = ApplicationNumber.AFT_Arrow Or GetAppNumber() = ApplicationNumber.acslX) And FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady)) Then
                ParamVals.Add(paramValEnum.paramValSteadyState, New ProfileSeriesRawData)
            End If
        Else
            'transient animation from output TRANSIENT file
            ParamVals.Add(If(Instruction.AnimateMode = AFTGraphInstruction_Standard.AnimationMode.Output,
                paramValEnum.paramValAnimateOutfile, paramValEnum.paramValAnimateSolver), New ProfileSeriesRawData)
        End If

        ' Junction labels are rebuilt only for the current scenario outside animation, so other
        ' scenarios and time steps reuse the positions already stored.
        If TimeStep < 0 And ScenarioIndex = ComponentData.ScenarioMgr.CurrentNumber Then
            JunctionLabels = New Hashtable()
        End If
        I = 0 'points added to series
        ' K walks JctIndices alongside the pipes: JctIndices(K) is the current pipe's start
        ' junction and JctIndices(K + 1) its end, so the path needs one more junction than pipes.
        K = 0 'flow path group file index
        JctLabelX = 0

        ' For acslX, and for FATHOM19 in a steady analysis, no points are gathered, and the series
        ' below are built empty.
        If ((GetAppNumber() <> ApplicationNumber.acslX) And (Not (GetAppNumber() = ApplicationNumber.FATHOM19 And FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady))) Then
            For Each J In Instruction.ProfilePlotFlowPathByGroupName(GroupName).PipeIndices

                PipeNumber = GlobalDeclarations.PipeObj(J).Number

                PipeObjIndex = GlobalDeclarations.TransOutFile.GetObjIndexFromTag(TransObjTypeEnum.TransObjTypePipe, PipeNumber, 0)
                ' If a pipe is not found in the output file, an empty list is returned, even when
                ' earlier pipes already produced points.
                If PipeObjIndex = 0 Then
                    Return Series
                End If
                ' Despite its name, this holds the current pipe's total length converted to X
                ' units.
                PrevEndDist = LenConFactor * GlobalDeclarations.TransOutFile.GetPipeInputValue(PipeObjIndex, TransientOutputFile.PipeInputDataEnum.pipeinputLenTotFeet, 0)


                'Does the number of data points at pipe boundary always equal number of pipe segments?
                'don't think so ? R1329
                If GetAppNumber() = ApplicationNumber.AFT_Arrow OrElse
                 (GetAppNumber() = ApplicationNumber.AFT_Fathom And GlobalDeclarations.PipeObj(J).NumLengthSegments > 1 And FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady) Then
                    ' AddScenarioText acts as the multi-scenario switch. With it, lengths and
                    ' segment counts come from the transient output file rather than the current
                    ' model's pipe objects.
                    If AddScenarioText Then
                        NumPipeSegs = GlobalDeclarations.TransOutFile.GetPipeInputValue(PipeObjIndex, TransientOutputFile.PipeInputDataEnum.pipeinputNumLenSegs, 0)
                    Else
                        NumPipeSegs = GlobalDeclarations.PipeObj(J).NumLengthSegments
                    End If
                Else
                    ' Without length segments, a steady run plots only the two pipe ends. A
                    ' transient run uses the computing sections stored in the output file.
                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                        NumPipeSegs = 1
                    Else
                        NumPipeSegs = GlobalDeclarations.TransOutFile.PipeNumComputeSec(PipeObjIndex)
                    End If
                End If

                'Figure direction of flow, forward or backward R1329
                Seriesindex = FindPipeEndpoint(J, Instruction.ProfilePlotFlowPathByGroupName(GroupName).JctIndices(K)) '1=From; 0=To


                ' Even spacing in X units, e.g. a 100 ft pipe with XUnits in meters gives 30.48,
                ' and over 4 segments a step of 7.62.
                Dim StepDist As Single = PrevEndDist / NumPipeSegs
                ' L runs from 0 to NumPipeSegs inclusive, giving NumPipeSegs + 1 points so that
                ' both pipe ends are plotted.
                For L = 0 To CInt(NumPipeSegs)
                    'For each pipe reach Get DISTANCE and then Get VALUE for that point(source)

                    If GetAppNumber() = ApplicationNumber.acslX Then
                        StepDist = GlobalDeclarations.TransOutFile.GetAxPointSingleValue(PipeInternalParameters.PIPE_INTERNAL_X, PipeObjIndex, L, 0, TimeStep, ParamInfo.XUnits, False)
                    End If

                    'If flow from, L = 1 for first segment, else L = NumPipeSegs
                    Dim PipeSeg As Integer
                    ' When the path runs against the pipe's From to To direction, segments are
                    ' read in reverse so that values follow the path order.
                    If Seriesindex = 1 Then
                        PipeSeg = L
                    Else
                        PipeSeg = NumPipeSegs - L
                    End If

                    ' The last point of each pipe advances JctLabelX by the pipe length, so the
                    ' next pipe starts at this X and the pipes are laid end to end along the axis.
                    If L = NumPipeSegs Then
                        JctLabelX += PrevEndDist
                        X = JctLabelX
                    Else
                        If GetAppNumber() = ApplicationNumber.acslX Then
                            X = StepDist + JctLabelX
                        Else
                            'Compute normal distance between computation segments 
                            If GlobalDeclarations.PipeObj(J).NumLengthSegments > 1 AndAlso FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                                'if flow from then L = 1 to first segment and L = Num_Pipe_segs to last segment
                                If Seriesindex = 1 Then
                                    If AddScenarioText Then
                                        X = JctLabelX + (GlobalDeclarations.TransOutFile.GetPipeCumLengthToSeg(PipeObjIndex, PipeSeg) * LenConFactor)
                                    Else
                                        X = JctLabelX + (GlobalDeclarations.PipeObj(J).LengthCumulative(PipeSeg) * LenConFactor)
                                    End If
                                Else
                                    'Compute normal distance; Backwards length = LGB - LT
                                    If AddScenarioText Then
                                        X = JctLabelX + ((GlobalDeclarations.TransOutFile.GetPipeInputValue(PipeObjIndex, TransientOutputFile.PipeInputDataEnum.pipeinputLenTotFeet, 0) -
                                        GlobalDeclarations.TransOutFile.GetPipeCumLengthToSeg(PipeObjIndex, PipeSeg)) * LenConFactor)
                                    Else

                                        ' For a reversed pipe, the distance from the path-side end
                                        ' is the total length minus the cumulative length to the
                                        ' segment.
                                        X = JctLabelX + ((GlobalDeclarations.PipeObj(J).LengthTotalFeet - GlobalDeclarations.PipeObj(J).LengthCumulative(PipeSeg)) * LenConFactor)
                                    End If
                                End If
                            Else
                                X = JctLabelX + (L * StepDist)
                            End If
                        End If
                    End If

                    'For each type steady/unsteady/animate    'change R1329
                    For Each pv As paramValEnum In ParamVals.Keys
                        Dim t As Tuple(Of Single, Single)
                        t = GetProfileParamValuePair(pv, ParamInfo.ParameterID, ValueOffset, ValueConFactor, PipeObjIndex, _
                          J, PipeNumber, PipeSeg, NumPipeSegs, Not AddScenarioText, TimeStep)

                        Dim dimQues As Boolean = False
                        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Or FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                            ' Which parameter IDs need gauge conversion depends on the analysis
                            ' type.
                            If ParamInfo.ParameterID = 5 Or ParamInfo.ParameterID = 6 Then dimQues = True
                        Else
                            If ParamInfo.ParameterID = 1 Or ParamInfo.ParameterID = 2 Then dimQues = True
                        End If
                        If dimQues Then
                            If Not IsPressAbsolute(ParamInfo.YUnits) Then

                                Dim pAmb As Single

                                If (ComponentData.SystemData.AmbientPressureVariation =
                                  AmbientPressureVariationEnum.ConstantPressure) Then
                                    If AddScenarioText Then
                                        pAmb = GlobalDeclarations.TransOutFile.GetPAmbientTransValue(0)
                                    Else
                                        pAmb = ComponentData.SystemData.PAmbientPSIA
                                    End If
                                Else
                                    'we need the elevation to compute the ambient pressure
                                    Dim ptr As Integer
                                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Or FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                                        ptr = 1
                                    Else
                                        ptr = 15
                                    End If
                                    ' The value is fetched with offset 0 and factor 1, so the raw,
                                    ' unconverted value is used for the ambient pressure lookup.
                                    Dim x1 As Single = GetProfileParamValuePair(pv, ptr, 0, 1, PipeObjIndex, _
                                        J, PipeNumber, PipeSeg, NumPipeSegs, Not AddScenarioText, TimeStep).Item1

                                    If AddScenarioText Then
                                        pAmb = GlobalDeclarations.TransOutFile.GetPAmbientTransValue(x1)
                                    Else
                                        pAmb = SolveMod.GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, x1, 0)
                                    End If
                                End If

                                ' Values are treated as psia and shifted by the ambient pressure
                                ' to reach gauge units.
                                t = Tuple.Create(CSng(ConvertPressure(t.Item1, "psia", ParamInfo.YUnits, pAmb)), Single.NaN)
                            End If
                        End If

                        ParamVals(pv).XData.Add(X)
                        ParamVals(pv).YData.Add(t.Item1)
                        ' A second value at the same X gives a vertical step in the series. After
                        ' a gauge conversion Item2 is NaN, so only one point is added.
                        If Not Single.IsNaN(t.Item2) Then
                            ParamVals(pv).XData.Add(X)
                            ParamVals(pv).YData.Add(t.Item2)
                        End If
                    Next
                    I = I + 1

                Next L

                If TimeStep < 0 And ScenarioIndex = ComponentData.ScenarioMgr.CurrentNumber Then

                    Dim jctLabelData1 As JunctionLabelData
                    ' The path's first junction is stored once, at X 0 with point index 0, while
                    ' the table is still empty.
                    If JunctionLabels.Count = 0 Then
                        jctLabelData1 = New JunctionLabelData(Instruction.ProfilePlotFlowPathByGroupName(GroupName).JctIndices(K), 0, 0, 0)
                        If Not JunctionLabels.ContainsKey(jctLabelData1.JctIndex) Then

                            JunctionLabels.Add(jctLabelData1.JctIndex, jctLabelData1)

                        End If
                    End If
                    jctLabelData1 = New JunctionLabelData(Instruction.ProfilePlotFlowPathByGroupName(GroupName).JctIndices(K + 1), JctLabelX, I, 0)
                    ' A junction that is already present keeps its first position, so a path
                    ' revisiting a junction does not move its label.
                    If Not JunctionLabels.ContainsKey(jctLabelData1.JctIndex) Then

                        JunctionLabels.Add(jctLabelData1.JctIndex, jctLabelData1)
                    End If
                End If


                K = K + 1
            Next J  '------------pipes
        Else

        End If

        ScenarioText = ""
        ' The series name is built from parts, e.g. scenario "Base", parameter "Pressure" and
        ' group "Path1" give "Base - Max Pressure - Path1".
        If AddScenarioText Then ScenarioText = ComponentData.ScenarioMgr.Scenario(ScenarioIndex).Name + " - "
        GroupText = ""
        If GroupName <> "" Then GroupText = " - " + GroupName

        If TimeStep < 0 Then

            ' Max and Min series are always added, even when hidden, so that the series order
            ' stays Max, Min and then optional steady state.
            Dim s1 As New AFTSeries(ScenarioText + "Max " + ParamInfo.ParameterName + GroupText, ParamVals(paramValEnum.paramValMax).XData, ParamVals(paramValEnum.paramValMax).YData, ParamInfo, GraphTypeEnum.Profile, YAxisNum)
            If Not ParamInfo.ShowMax Then
                s1.PlotSeries = False
            End If
            Series.Add(s1)

            Dim s2 As New AFTSeries(ScenarioText + "Min " + ParamInfo.ParameterName + GroupText, ParamVals(paramValEnum.paramValMin).XData, ParamVals(paramValEnum.paramValMin).YData, ParamInfo, GraphTypeEnum.Profile, YAxisNum)
            If Not ParamInfo.ShowMin Then
                s2.PlotSeries = False
            End If
            Series.Add(s2)

            ' Keep this in step with the keys added at the top; reading paramValSteadyState when
            ' it was never added throws.
            Dim SteadyWithoutLabel As Boolean = (GetAppNumber() = ApplicationNumber.AFT_Arrow Or GetAppNumber() = ApplicationNumber.acslX) And FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady
            If ParamInfo.ShowSteadyState _
              OrElse SteadyWithoutLabel Then
                ' For Arrow or acslX steady runs, the "Steady-State" prefix is left off the name.
                Dim s3 As New AFTSeries(ScenarioText + If(SteadyWithoutLabel, "", LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, "Steady-State", "", "", "", "", "", "") + " ") + ParamInfo.ParameterName + GroupText,
                    ParamVals(paramValEnum.paramValSteadyState).XData, ParamVals(paramValEnum.paramValSteadyState).YData, ParamInfo, GraphTypeEnum.Profile, YAxisNum)
                Series.Add(s3)
            End If
        Else
            'Get axis points for one time step as Y variable along pipes in x direction
            If Instruction.AnimateMode = AFTGraphInstruction_Standard.AnimationMode.Output Then
                Dim s3 As New AFTSeries(ScenarioText + ParamInfo.ParameterName + GroupText, ParamVals(paramValEnum.paramValAnimateOutfile).XData, ParamVals(paramValEnum.paramValAnimateOutfile).YData, ParamInfo, GraphTypeEnum.Profile, YAxisNum)
                Series.Add(s3)
            ElseIf Instruction.AnimateMode = AFTGraphInstruction_Standard.AnimationMode.Solver Then
                Dim s3 As New AFTSeries(ScenarioText + ParamInfo.ParameterName + GroupText, ParamVals(paramValEnum.paramValAnimateSolver).XData, ParamVals(paramValEnum.paramValAnimateSolver).YData, ParamInfo, GraphTypeEnum.Profile, YAxisNum)
                Series.Add(s3)
            End If
        End If
        Return Series
    End Function


    ''' <summary>
    ''' Convert a profile graph pressure to guage or absolute value based on setting of output pressure units (Abs or Gauge)
    ''' </summary>
    ''' <param name="PressureUnits"></param>
    ''' <param name="ValueIn"></param>
    ''' <param name="isMultiScenario">Multiscenario loads its pambient(ft) from dictionaries as soon as transient data file is opened,
    ''' so we can use a transmgr function to compute pambient when we know the elevation.  
    ''' However for single scenarios for performance reasons, we can't load pambient from the transoutmgr until we need it, so we have to load it
    ''' from the global syst data collection of all pambient(ft)'s</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Outstanding questions:
    ''' 1) for last stmnt: SolveMod.GetPAmbientAt, should entries 3 - 5 (params) really be zeros?  Should they be using actual values?  
    '''    It looks like entries are always zeros if the function is called from a single scenario, or it is called from a multiscenario
    '''    in a ss analysis. Yet the entries seem to be really used in the opposite use case.
    '''    Also PAmbientPSIA was always set to zero when in FITPL (see comments in next paragraph). So that explains the PAmbientPSIA = 0 entry.
    ''' 2) 14 years ago - changes were made to eliminate Entry 3, the use case where scenario is multiscenario and an analysis -- where in a steadystate (not tx)
    '''    analysis scenario pressures are displayed on the y axis. Two fixes were made: 
    '''        1) In FITPL where SystemData.PAmbientPSIA was set to 0 and 
    '''        2) (KDiff between 1.37e and 1.37f) where the Fathaom SolveMod.GetPAmbientAt function was changed so that for a Transient analysis elevations
    '''    were not needeed (thus making the ambient pressure constant), i.e. GetPAmbientAt line was changed to:
    '''    (PressureAmbientLocationEnum.UseElevation, 0, 0, 0, 0).
    ''' </remarks>
    Private Function ArrowProfilePressureConversion(PressureUnits As String, ValueIn As Single, isMultiScenario As Boolean) As Single
        ' Absolute units need no ambient term, so the input is returned unchanged.
        If Not IsPressAbsolute(PressureUnits) Then

            Dim pAmb As Single

            If (ComponentData.SystemData.AmbientPressureVariation =
              AmbientPressureVariationEnum.ConstantPressure) Then
                If isMultiScenario Then
                    pAmb = GlobalDeclarations.TransOutFile.GetPAmbientTransValue(0)
                Else
                    pAmb = ComponentData.SystemData.PAmbientPSIA
                End If

            Else

                'use the elevation
                If isMultiScenario Then
                    pAmb = GlobalDeclarations.TransOutFile.GetPAmbientTransValue(0)
                Else
                    pAmb = SolveMod.GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, 0, 0)
                End If
            End If

            Return ConvertPressure(ValueIn, "psia", PressureUnits, pAmb)
        Else
            Return ValueIn
        End If
    End Function

#End Region

End Module
