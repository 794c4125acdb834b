' Builds chart series from transient simulation output. It covers time histories for pipe
' stations, junctions and single transient objects in one scenario, and profile series at one time
' step for animated graphs. Each time-history builder takes the scenario's start and stop time
' from the graph instruction and sizes its arrays from the step range and the file's data
' frequency. It then reads values over that time window from the shared transient output file,
' converts seconds and base units to the graph's display units, and wraps each object's points in
' an AFTSeries. For pipe mass flow, and for every parameter in the single-object builder, samples
' not above the special output flag become NaN. The profile builder opens and closes the shared
' output file around its calls, while the time-history builders read from it without opening it
' themselves.
Imports System.IO
Imports System.Math
Imports DevExpress.XtraEditors
Imports System.Reflection
Imports Microsoft.VisualBasic.FileIO

Partial Module AFTGraphFunctions
    ''' <summary>
    ''' Returns one series per requested station of each pipe in Instruction.PipeStationsByIndex, in
    ''' dictionary order, for the given scenario; YAxisNum is passed to every series and
    ''' AddScenarioText prefixes each name with the scenario name.
    ''' </summary>
    Public Function BuildAllTransientPipeSeriesForScenario(ByVal Instruction As AFTGraphInstruction_Standard,
                                                          ByVal ParamInfo As AFTGraphParameterInfo,
                                                          ByVal ScenarioIndex As Integer,
                                                          ByVal YAxisNum As Integer,
                                                          ByVal AddScenarioText As Boolean) As List(Of AFTSeries)

        Dim Series As New List(Of AFTSeries)
        ' The range pairs a time step (Key) with its time in seconds (Value); the steps size the
        ' arrays, and the seconds bound the file read.
        Dim ScnRange As AFTGraphInstruction_Standard.TimeRangeInfo = Instruction.TimeStepRangeByScenario(ScenarioIndex)
        Dim FirstPlotTimeStep As Integer = ScnRange.StartTimeSecondsByTimeStep.Key
        Dim LastPlotTimeStep As Integer = ScnRange.StopTimeSecondsByTimeStep.Key
        Dim FirstTime As Single = ScnRange.StartTimeSecondsByTimeStep.Value
        Dim LastTime As Single = ScnRange.StopTimeSecondsByTimeStep.Value
        Dim DataFrequency As Integer = ScnRange.FileDataFrequency

        Dim Flag_GraphSetReducedNumberOfPoints As Boolean = False

        'Determine if every timestep needs to be imported (or only every x timesteps)
        Dim StepIncrement As Integer = 1

        Dim NumDataTimeSteps As Integer
        ' Count of stored samples between the two steps, both ends included: e.g. steps 0 to 100
        ' with data written every 10 steps give 100 / 10 + 1 = 11, so each array below gets
        ' indexes 0 to 11.
        NumDataTimeSteps = NearLong((LastPlotTimeStep - FirstPlotTimeStep) / DataFrequency + 1, False)

        Dim TotalDesiredPlotPoints = Instruction.NumPlots() * NumDataTimeSteps
        ' Worked case: 4 plots of 5000 samples against a limit of 8000 gives Int(20000 / 8000) + 1
        ' = 3.
        If TotalDesiredPlotPoints / StepIncrement > GraphMaxTotalPoints Then
            StepIncrement = CInt(Int(TotalDesiredPlotPoints / StepIncrement / GraphMaxTotalPoints) + 1)
        End If
        If StepIncrement < 1 Then StepIncrement = 1
        If StepIncrement > 1 Then Flag_GraphSetReducedNumberOfPoints = True

        Dim ArraySize As Integer

        'Build 1 series for each element
        Dim TimeStep As Integer
        Dim Point As Integer
        Dim Value As Single
        Dim YValOffset, YValMultiplier, XValMultiplier As Single
        Dim YUnits As String
        Dim XTime As Single
        Dim YVal As Single

        YValOffset = 0
        YValMultiplier = 1
        ' Factor from seconds to the graph's X units; each sample time read from the file is in
        ' seconds and is multiplied by it.
        XValMultiplier = Convert_From_seconds(ParamInfo.XUnits)
        YUnits = ParamInfo.YUnits

        ' Scaling starts at identity (multiplier 1, offset 0) before the pipe-specific helper
        ' receives it; every plotted value becomes Offset + Multiplier * raw value.
        GetTransientPipeParameterConversionFactorAndOffset(ParamInfo.ParameterID, YValMultiplier, YValOffset, YUnits)

        For Each PipeIndex As Integer In Instruction.PipeStationsByIndex.Keys
            ' The pipe's user number, not its list index, keys the scenario's output lookup table
            ' and appears in the series name.
            Dim ElementNum As Integer = PipeObj(PipeIndex).Number

            For Each PipeStation As Integer In Instruction.PipeStationsByIndex(PipeIndex)
                Dim SeriesTime As Single
                Dim SeriesValue As Single

                Dim IsOutEnd As Boolean = False

                'Look for out end of pipe flag - will match by pipe number and number of compute segments
                If PipeStation < 0 Then
                    IsOutEnd = True
                    ' The outlet is taken as the station equal to the pipe's number of compute
                    ' sections in the output file, so a 20-section pipe yields a name ending 'Sta.
                    ' 20 (Outlet)'.
                    PipeStation = TransOutFile.PipeNumComputeSec(FORMGraph.GraphGrTransObj.TransOutInfoPipes(ScenarioIndex)(ElementNum))
                End If

                ' Fresh zeroed arrays for each station, indexed 0 to NumDataTimeSteps; the
                ' plotting loop reads only indexes 1 to NumDataTimeSteps.
                Dim ValueArray(NumDataTimeSteps) As Single 'First element stores starting value; last element stores previous value.  Initialize to zero.
                Dim Values(NumDataTimeSteps) As Single 'Initialize to zero.

                'Make sure transient output file stores the data.
                ' The file keeps a pipe's end values: an outlet station reads the parameter's outlet output id.
                Dim FileParamID As Integer = ParamInfo.ParameterID
                ' Finds the profile parameter whose inlet output id is the requested id and reads
                ' its outlet id instead; DefaultIfEmpty keeps the requested id when nothing
                ' matches, and the first match wins if several do.
                If IsOutEnd Then FileParamID = PipeProfileParameters.Where(Function(P) P.InletPipeOutputType = ParamInfo.ParameterID).Select(Function(P) P.OutletPipeOutputType).DefaultIfEmpty(FileParamID).First()
                ' The fifth argument receives parameter values and the last one the matching times
                ' in seconds, over FirstTime to LastTime; ArraySize reports how many samples came
                ' back.
                TransOutFile.GetRangeValues(TransObjTypeEnum.TransObjTypePipe, FORMGraph.GraphGrTransObj.TransOutInfoPipes(ScenarioIndex)(ElementNum), FileParamID, ArraySize, ValueArray, FirstTime, LastTime, -1, -1, "None", True, True, Values)
                ' An oversized result is only logged; the loop below still plots exactly
                ' NumDataTimeSteps points.
                If ArraySize > NumDataTimeSteps Then WriteLog()

                Dim SeriesTimes As New List(Of Single)
                Dim SeriesVals As New List(Of Single)

                'Enforce unit setup
                For Point = 1 To NumDataTimeSteps
                    Dim creator As Boolean = True

                    ' Mass flow samples not above the special output flag are stored as NaN so the
                    ' chart shows a gap; a time is still added so both lists stay the same length.
                    If ParamInfo.ParameterID = PipeParamEnum.massflow Then
                        If ValueArray(Point) > GetSpecialOutputFlags(0, True) Then
                            creator = True
                        Else
                            creator = False
                        End If
                    ElseIf PipeTransOutputParams(ParamInfo.ParameterID).UnitType = ModUnitTypeEnum.ModUnitTypePressAbs Then
                        ' Absolute-pressure parameters are held in psia and are converted to
                        ' gauge-type display units with the pipe's ambient pressure; the result
                        ' then still passes through the multiplier and offset below.
                        If Not (IsPressAbsolute(ParamInfo.YUnits)) Then
                            Dim Pambient As Single = GetPAmbientAt(PressureAmbientLocationEnum.UsePipeIndex, PipeIndex, 1, 0, 0)
                            ValueArray(Point) = ConvertPressure(ValueArray(Point), "psia", ParamInfo.YUnits, Pambient)

                        End If
                    Else
                        creator = True
                    End If

                    If creator Then
                        YVal = YValOffset + YValMultiplier * ValueArray(Point)
                        SeriesTimes.Add(Values(Point) * XValMultiplier)
                        SeriesVals.Add(YVal)
                    Else
                        SeriesTimes.Add(Values(Point) * XValMultiplier)
                        SeriesVals.Add(Single.NaN)
                    End If


                Next

                'Add the series
                Dim SeriesName As String = ""
                ' Name format: an optional 'Scenario - ' prefix, then 'Parameter - P<pipe number>
                ' , Sta. <station>'.
                If AddScenarioText Then SeriesName &= ComponentData.ScenarioMgr.Scenario(ScenarioIndex).Name & " - "
                SeriesName &= ParamInfo.ParameterName & " - P" & ElementNum & " , Sta. " & PipeStation

                If IsOutEnd Then
                    SeriesName &= " (" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Outlet", "", "", "", "", "", "") & ")"
                ElseIf PipeStation = 0 Then
                    SeriesName &= " (" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Inlet", "", "", "", "", "", "") & ")"
                End If

                ' The X list holds converted times and the Y list converted values, one entry per
                ' sample in file order.
                Dim NewSeries As New AFTSeries(SeriesName, SeriesTimes, SeriesVals, ParamInfo, Instruction.GraphType, YAxisNum)
                Series.Add(NewSeries)
            Next
        Next

        Return Series
    End Function
    ''' <summary>
    ''' Returns one series per junction in Instruction.JctIndices for the scenario, built like the
    ''' pipe version but with no outlet handling and no flag filtering, so every sample is plotted.
    ''' </summary>
    Public Function BuildAllTransientJunctionSeriesForScenario(ByVal Instruction As AFTGraphInstruction_Standard,
                                                          ByVal ParamInfo As AFTGraphParameterInfo,
                                                          ByVal ScenarioIndex As Integer,
                                                          ByVal YAxisNum As Integer,
                                                          ByVal AddScenarioText As Boolean) As List(Of AFTSeries)

        Dim Series As New List(Of AFTSeries)
        Dim ScnRange As AFTGraphInstruction_Standard.TimeRangeInfo = Instruction.TimeStepRangeByScenario(ScenarioIndex)
        Dim FirstPlotTimeStep As Integer = ScnRange.StartTimeSecondsByTimeStep.Key
        Dim LastPlotTimeStep As Integer = ScnRange.StopTimeSecondsByTimeStep.Key
        Dim FirstTime As Single = ScnRange.StartTimeSecondsByTimeStep.Value
        Dim LastTime As Single = ScnRange.StopTimeSecondsByTimeStep.Value
        Dim DataFrequency As Integer = ScnRange.FileDataFrequency

        Dim Flag_GraphSetReducedNumberOfPoints As Boolean = False

        'Determine if every timestep needs to be imported (or only every x timesteps)
        Dim StepIncrement As Integer = 1

        Dim NumDataTimeSteps As Integer
        ' Same inclusive sample count as for pipes, e.g. steps 0 to 100 at frequency 10 give 11
        ' samples.
        NumDataTimeSteps = NearLong((LastPlotTimeStep - FirstPlotTimeStep) / DataFrequency + 1, False)

        Dim TotalDesiredPlotPoints = Instruction.NumPlots() * NumDataTimeSteps
        If TotalDesiredPlotPoints / StepIncrement > GraphMaxTotalPoints Then
            StepIncrement = CInt(Int(TotalDesiredPlotPoints / StepIncrement / GraphMaxTotalPoints) + 1)
        End If
        If StepIncrement < 1 Then StepIncrement = 1
        If StepIncrement > 1 Then Flag_GraphSetReducedNumberOfPoints = True

        Dim ArraySize As Integer

        'Build 1 series for each element
        Dim Point As Integer
        Dim YValOffset, YValMultiplier, XValMultiplier As Single
        Dim YUnits As String
        Dim YVal As Single

        YValOffset = 0
        YValMultiplier = 1
        XValMultiplier = Convert_From_seconds(ParamInfo.XUnits)
        YUnits = ParamInfo.YUnits

        ' The junction-specific helper receives identity scaling; the loop applies Offset +
        ' Multiplier * raw value to every point.
        GetTransientJunctionParameterConversionFactorAndOffset(ParamInfo.ParameterID, YValMultiplier, YValOffset, YUnits)

        For Each JctIndex As Integer In Instruction.JctIndices 'For each element..
            Dim JctNum As Integer = JctObj(JctIndex).Number

            Dim SeriesTime As Single
            Dim SeriesValue As Single

            ' The output-file object index is looked up from the junction number and its list
            ' index; the read fills ValueArray with values and Values with times in seconds.
            Dim ValueArray(NumDataTimeSteps) As Single 'First element stores starting value; last element stores previous value.  Initialize to zero.
            Dim Values(NumDataTimeSteps) As Single 'Initialize to zero.

            'Make sure transient output file stores the data.
            TransOutFile.GetRangeValues(TransObjTypeEnum.TransObjTypeJct, TransOutFile.GetObjIndexFromTag(TransObjTypeEnum.TransObjTypeJct, JctNum, JctIndex), ParamInfo.ParameterID, ArraySize, ValueArray, FirstTime, LastTime, -1, -1, "None", True, True, Values)
            If ArraySize > NumDataTimeSteps Then WriteLog()

            Dim SeriesTimes As New List(Of Single)
            Dim SeriesVals As New List(Of Single)

            For Point = 1 To NumDataTimeSteps

                Select Case ParamInfo.ParameterID
                    ' Pressure parameters are held in psia; for gauge-type display units they are
                    ' converted with the ambient pressure at the junction's JctElevation(2) before
                    ' the common scaling.
                    Case JctParamEnum.HstPHI,
                     JctParamEnum.P,
                     JctParamEnum.PDynamic,
                     JctParamEnum.PInitial,
                     JctParamEnum.PStatic,
                     JctParamEnum.JctCVP,
                     JctParamEnum.JctCVpressure,
                     JctParamEnum.JctCVpressureatBeginOfTimeStep,
                     JctParamEnum.JctCVpressureatEndOfTimeStep,
                     JctParamEnum.JctVacuumRelief

                        'If pressure type, convert to absolute before applying offset.
                        If Not (IsPressAbsolute(ParamInfo.YUnits)) Then
                            Dim Pambient As Single = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(JctIndex).JctElevation(2), 0)

                            ValueArray(Point) = ConvertPressure(ValueArray(Point), "psia", ParamInfo.YUnits, Pambient)

                        End If

                    ' Flow and zone parameters, like all unlisted ones, need no extra step and go
                    ' straight to the common scaling below.
                    Case JctParamEnum.Q,
                     JctParamEnum.QFP,
                     JctParamEnum.QNet,
                     JctParamEnum.JctHstMdot,
                     JctParamEnum.JctActiveZoneIndex,
                     JctParamEnum.JctVolMdot,
                     JctParamEnum.OutletFlowInj,
                     JctParamEnum.JctTankMdot
                    Case Else

                End Select
                ' No special-flag check is made here, so flag values are scaled and plotted like
                ' any other sample.
                YVal = YValOffset + YValMultiplier * ValueArray(Point)
                SeriesTimes.Add(Values(Point) * XValMultiplier)
                SeriesVals.Add(YVal)


            Next

            Dim SeriesName As String = ""
            If AddScenarioText Then SeriesName &= ComponentData.ScenarioMgr.Scenario(ScenarioIndex).Name & " - "
            ' Series are named by parameter followed by the junction's number and name.
            SeriesName &= ParamInfo.ParameterName & " - " & JctObj(JctIndex).NumberAndName(True, 1, True)

            Dim NewSeries As New AFTSeries(SeriesName, SeriesTimes, SeriesVals, ParamInfo, Instruction.GraphType, YAxisNum)
            Series.Add(NewSeries)
        Next


        Return Series
    End Function
    ''' <summary>
    ''' Builds time-history series for one transient object type chosen by
    ''' Instruction.TransientXTSObjType (pipe, junction, pump, valve, heat exchanger or tank), one
    ''' per selected object, working out unit scaling from the parameter's unit type instead of a
    ''' helper.
    ''' </summary>
    Public Function BuildAllTransientXTSSeriesForScenario(ByVal Instruction As AFTGraphInstruction_Standard,
                                                      ByVal ParamInfo As AFTGraphParameterInfo,
                                                      ByVal ScenarioIndex As Integer,
                                                      ByVal YAxisNum As Integer,
                                                      ByVal AddScenarioText As Boolean) As List(Of AFTSeries)

        Dim Series As New List(Of AFTSeries)
        Dim ScnRange As AFTGraphInstruction_Standard.TimeRangeInfo = Instruction.TimeStepRangeByScenario(ScenarioIndex)
        Dim FirstPlotTimeStep As Integer = ScnRange.StartTimeSecondsByTimeStep.Key
        Dim LastPlotTimeStep As Integer = ScnRange.StopTimeSecondsByTimeStep.Key
        Dim FirstTime As Single = ScnRange.StartTimeSecondsByTimeStep.Value
        Dim LastTime As Single = ScnRange.StopTimeSecondsByTimeStep.Value
        Dim DataFrequency As Integer = ScnRange.FileDataFrequency

        Dim Flag_GraphSetReducedNumberOfPoints As Boolean = False

        'Determine if every timestep needs to be imported (or only every x timesteps)
        Dim StepIncrement As Integer = 1

        Dim NumDataTimeSteps As Integer
        ' Same inclusive sample count as the other builders; no point-limit check follows here.
        NumDataTimeSteps = NearLong((LastPlotTimeStep - FirstPlotTimeStep) / DataFrequency + 1, False)

        If StepIncrement < 1 Then StepIncrement = 1
        If StepIncrement > 1 Then Flag_GraphSetReducedNumberOfPoints = True

        Dim ArraySize As Integer

        'Build 1 series for each element
        Dim TimeStep As Integer

        Dim ObjType As GlobalDeclarations.TransObjTypeEnum
        Dim ParamObj As OutputParameter
        Dim IsPipe As Boolean = False
        ' Maps the graph object type to the output-file object type and to that type's output
        ' parameter table; only the pipe case switches the object list to pipes.
        Select Case Instruction.TransientXTSObjType

            Case ComponentData.objtypesEnum.objtypePipeTransient
                ObjType = GlobalDeclarations.TransObjTypeEnum.TransObjTypePipe
                ParamObj = PipeTransOutputParams(ParamInfo.ParameterID)
                IsPipe = True

            Case ComponentData.objtypesEnum.objtypeJctTransient
                ObjType = GlobalDeclarations.TransObjTypeEnum.TransObjTypeJct
                ParamObj = JctTransOutputParams(ParamInfo.ParameterID)

            Case ComponentData.objtypesEnum.objtypePumpTransient
                ObjType = GlobalDeclarations.TransObjTypeEnum.TransObjTypePump
                ParamObj = PumpTransSumOutputParams(ParamInfo.ParameterID)

            Case ComponentData.objtypesEnum.objtypeValveTransient
                ObjType = GlobalDeclarations.TransObjTypeEnum.TransObjTypeValve
                ParamObj = ValveTransSumOutputParams(ParamInfo.ParameterID)
            Case ComponentData.objtypesEnum.objtypeHexTransient
                ObjType = GlobalDeclarations.TransObjTypeEnum.TransObjTypeHex
                ParamObj = HexTransSumOutputParams(ParamInfo.ParameterID)
            Case ComponentData.objtypesEnum.objtypeTankTransient
                ObjType = GlobalDeclarations.TransObjTypeEnum.TransObjTypeTank
                ParamObj = ComponentData.TankTransSumOutputParams(ParamInfo.ParameterID)
        End Select

        Dim Point As Integer
        Dim YValOffset, YValMultiplier, XValMultiplier As Single, YUnits As String
        YValOffset = 0
        YValMultiplier = 1
        XValMultiplier = Convert_From_seconds(ParamInfo.XUnits)
        YUnits = ParamInfo.YUnits

        ' Negative unit types: unitless parameters are plotted raw, while ones that do use units
        ' cannot be converted, and the function returns an empty list.
        Select Case ParamObj.UnitType
            Case Is < 0
                If ParamObj.UsesUnits = False Then
                    'the param does not use units so you do not need a conversion (but true conversions cant be done on nonunits params)

                    YValMultiplier = 1
                    YValOffset = 0
                Else
                    'cannnot change these params
                    Return Series
                End If

            ' Unit type 6 is handled as pressure: absolute display units get the psia-to-unit
            ' factor as multiplier, and other pressure units keep multiplier 1 and have the
            ' display units passed to the file read below.
            Case 6

                'convert pressure output
                If IsPressAbsolute(ParamInfo.YUnits) Then
                    YValMultiplier = ConvertPressure(1, "psia", ParamInfo.YUnits, -1)
                Else
                    YValMultiplier = 1
                End If

            Case 7

                ' Unit type 7 takes both multiplier and offset from the temperature helper,
                ' because temperature scales need an offset as well as a factor.
                GetTemperatureConversionConstants(ParamInfo.YUnits, YValMultiplier, YValOffset)

            Case Else

                ' All other types scale linearly from the unit family's base unit to the display
                ' units, with no offset.
                YValMultiplier = GetConversionFactor(ParamObj.UnitType, UnitFamily(ParamObj.UnitType).BaseUnit, ParamInfo.YUnits)
                YValOffset = 0

        End Select

        Dim XTime As Single
        Dim YVal As Single

        ' Pipes iterate the keys of PipeStationsByIndex and ignore the stations; every other type
        ' iterates JctIndices, and its numbers and names are read from JctObj.
        Dim ObjectIndices As System.Collections.IEnumerable
        If Not IsPipe Then
            ObjectIndices = Instruction.JctIndices
        Else
            ObjectIndices = Instruction.PipeStationsByIndex.Keys
        End If

        For Each PipeIndex As Integer In ObjectIndices
            Dim ElementNum As Integer = If(IsPipe, PipeObj(PipeIndex).Number, JctObj(PipeIndex).Number)

            ' The object index is looked up by element number alone, with 0 as the third argument.
            Dim TransObjIndex As Integer = TransOutFile.GetObjIndexFromTag(ObjType, ElementNum, 0)

            Dim SeriesTime As Single
            Dim SeriesValue As Single

            ' In this function the roles are swapped: Values receives parameter values and
            ' ValueArray the times in seconds.
            Dim ValueArray(NumDataTimeSteps) As Single 'First element stores starting value; last element stores previous value.  Initialize to zero.
            Dim Values(NumDataTimeSteps) As Single 'Initialize to zero.

            'Make sure transient output file stores the data.
            If ParamObj.UnitType = 6 AndAlso Not IsPressAbsolute(ParamInfo.YUnits) Then
                ' For gauge-type pressure units, the display units and False go to the reader in
                ' place of 'None' and True; otherwise the request matches the pipe and junction
                ' builders.
                TransOutFile.GetRangeValues(ObjType,
                                                TransObjIndex,
                                                ParamInfo.ParameterID,
                                                ArraySize,
                                                Values,
                                                FirstTime,
                                                LastTime,
                                                -1,
                                                -1,
                                                ParamInfo.YUnits,
                                                False, True,
                                                ValueArray)
            Else
                TransOutFile.GetRangeValues(ObjType,
                                                TransObjIndex,
                                                ParamInfo.ParameterID,
                                                ArraySize,
                                                Values,
                                                FirstTime,
                                                LastTime,
                                                -1,
                                                -1,
                                                "None", True,
                                                True,
                                                ValueArray)

            End If

            If ArraySize > NumDataTimeSteps Then WriteLog()
            Dim SeriesTimes As New List(Of Single)
            Dim SeriesVals As New List(Of Single)

            For Point = 1 To NumDataTimeSteps

                ' Every sample not above the special output flag becomes NaN, whatever the
                ' parameter, so flagged samples show as gaps.
                If Values(Point) > GetSpecialOutputFlags(0, True) Then
                    YVal = YValOffset + YValMultiplier * Values(Point)
                Else
                    YVal = Single.NaN
                End If

                SeriesTimes.Add(ValueArray(Point) * XValMultiplier)
                SeriesVals.Add(YVal)


            Next

            'Add the series
            Dim SeriesName As String = ""
            If AddScenarioText Then SeriesName &= ComponentData.ScenarioMgr.Scenario(ScenarioIndex).Name & " - "
            ' Junction names read 'Parameter - Junction N' and add the name in parentheses only
            ' when GetJctTypeFromName returns 0 for it; pipe names add the name only when it is
            ' not exactly 'Pipe'.
            SeriesName &= ParamInfo.ParameterName & If(Not IsPipe, " - " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Junction", "", "", "", "", "", "") & " " & ElementNum & If(ComponentData.GetJctTypeFromName(JctObj(PipeIndex).Name) = 0, " " & AddParen(JctObj(PipeIndex).Name, False), ""),
                                                                    " - " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Pipe", "", "", "", "", "", "") & " " & ElementNum & If(PipeObj(PipeIndex).Name <> "Pipe", " " & AddParen(PipeObj(PipeIndex).Name, False), ""))

            Dim NewSeries As New AFTSeries(SeriesName, SeriesTimes, SeriesVals, ParamInfo, Instruction.GraphType, YAxisNum)
            Series.Add(NewSeries)
        Next

        Return Series
    End Function

    ''' <summary>
    ''' Builds the profile series shown at one time step of an animated graph for one scenario: the
    ''' graph's own parameter first, then each linked parameter, across all flow path groups.
    ''' </summary>
    Friend Function BuildProfileSeriesForScenarioAtTimeStep(ByVal AFTGraph As AFTAnimatedGraphData, ByVal ScenarioIndex As Integer, ByVal TimeStep As Integer, ByVal OpenFile As Boolean) As List(Of AFTSeries)

        If OpenFile OrElse Not TransOutFile.FileIsOpen Then
            'Close the output file and reopen it for the correct scenario.  Opting to do it this way because
            'closing the output file resets all the transient output simulation variables; putting this code
            'here, we can force a refresh each time the animate button is pressed on a profile plot.  Otherwise,
            'the profile plot button may or may not animate correctly depending on which button was previously
            'selected or perhaps if the simulation has been rerun since it was last animated within the current
            'file.
            CloseMSOutputFiles()
            ' Reopens for ScenarioIndex; if OpenFile is False and the file was only found closed,
            ' it stays open after this call, since only OpenFile triggers the close at the end.
            TransOutFile.OpenFile(False, ScenarioIndex, False, False)
        End If

        Dim Instruction As AFTGraphInstruction_Standard = AFTGraph.GraphInstruction
        Dim ParamInfo As AFTGraphParameterInfo = AFTGraph.ParameterInfo

        ' Ensures an entry exists for this step by adding an empty list; the list returned below
        ' is a separate one built here.
        If Not AFTGraph.SeriesByTimestep.ContainsKey(TimeStep) Then
            AFTGraph.SeriesByTimestep.Add(TimeStep, New List(Of AFTSeries))
        End If

        Dim CurrentGroupSeries As New List(Of AFTSeries)

        For Each FlowPathGroupName In Instruction.ProfilePlotFlowPathByGroupName.Keys
            ' The primary parameter always goes on axis 1; scenario names are added only when the
            ' instruction holds ranges for more than one scenario.
            CurrentGroupSeries.AddRange(BuildAllProfileSeriesForScenario(Instruction, ParamInfo, ScenarioIndex, 1, Instruction.TimeStepRangeByScenario.Keys.Count > 1, FlowPathGroupName, TimeStep))
        Next

        For Each LinkedParam In ParamInfo.LinkedParameters

            For Each FlowPathGroupName In Instruction.ProfilePlotFlowPathByGroupName.Keys
                Dim YAxisNum As Integer
                ' Linked parameters share the primary axis when CombineAxes allows it and
                ' otherwise use the secondary axis; their series follow all primary series in the
                ' returned list.
                If CombineAxes(Instruction, ParamInfo.ParameterID, LinkedParam.ParameterID) Then
                    'Force this parameter onto the primary axis.
                    YAxisNum = 1
                Else
                    'Force this parameter onto the secondary axis.
                    YAxisNum = 2
                End If
                CurrentGroupSeries.AddRange(BuildAllProfileSeriesForScenario(Instruction, LinkedParam, ScenarioIndex, YAxisNum, Instruction.TimeStepRangeByScenario.Keys.Count > 1, FlowPathGroupName, TimeStep))
            Next

        Next
        ' Closes the file only when this call was asked to open it; passing False leaves the file
        ' open between calls.
        If OpenFile Then
            TransOutFile.CloseFile(False)
        End If

        Return CurrentGroupSeries

    End Function


End Module
