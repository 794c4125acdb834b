' Computes the plotted value of one pipe parameter at one section along a pipe, for pipe profile
' graphs. The value comes from one of two sources. For the current scenario it uses the live model
' (PipeObj geometry and SolveMod outputs); otherwise it uses the transient output file
' (TransOutFile geometry and stored results). PipeProfileParameters maps each parameter to the
' output types used at the pipe inlet and outlet. Interior sections are either given the inlet
' value or interpolated between the two ends. Every result passes a threshold filter and is then
' scaled by Offset + Factor before it is returned as a tuple.
Imports System.Threading.Thread
Imports DevExpress.Spreadsheet

Partial Module AFTGraphFunctions

#Region "Profile Methods"

    ''' <summary>
    ''' Returns (scaled value, scaled minimum). FilePipeIndex addresses the pipe in TransOutFile,
    ''' while PipeIndex addresses PipeObj and the SolveMod output arrays. PipeSection runs from 0
    ''' (inlet) to NumPipeSections (outlet). TimeStep only matters for the animate and steady-state
    ''' value types.
    ''' </summary>
    Private Function GetProfileParamValuePair(ValueType As paramValEnum, ParamID As transFilePipeEnum, Offset As Single, Factor As Single,
                                              FilePipeIndex As Integer, PipeIndex As Integer, PipeTag As Integer, PipeSection As Integer, NumPipeSections As Integer, isCurrentScenario As Boolean, Optional TimeStep As Integer = -1) As Tuple(Of Single, Single)

        Dim Value As Single
        Dim CommonTime As Integer

        ' This is the second item of the returned tuple. It stays NaN unless assigned, and the
        ' scaling step at the end leaves it alone while it is NaN.
        Dim ValueMin As Single = Single.NaN
        Dim ConvertValue As Boolean = True, BaseValue As Boolean = True

        Select Case ParamID
            ' Stagnation pressure returns at once with the scaled end elevation of this section.
            ' It takes that elevation from the output file for other scenarios, or from PipeObj
            ' for the current one. This path skips the threshold filter below.
            Case transFilePipeEnum.transFilePipePressureStag
                If Not isCurrentScenario Then
                    Value = TransOutFile.GetPipeInputValue(FilePipeIndex, TransientOutputFile.PipeInputDataEnum.pipeinputSegElevs, PipeSection)
                Else
                    Value = PipeObj(PipeIndex).LengthSegmentEndElevFeet(PipeSection)
                End If
                Return New Tuple(Of Single, Single)(Offset + Factor * Value, Single.NaN)

            ' Only these parameters vary along the pipe. For every other parameter BaseValue stays
            ' True, and every section but the outlet plots the inlet value.
            Case transFilePipeEnum.transFilePipeVolFlow, transFilePipeEnum.transFilePipeEGL, transFilePipeEnum.transFilePipeMassFlow, transFilePipeEnum.transFilePipeMassFlowUp, transFilePipeEnum.transFilePipeVelocityUp, transFilePipeEnum.transFilePipeVelocityDown, transFilePipeEnum.transFilePipeVolFlowUp
                BaseValue = False
        End Select


        Select Case ValueType
            Case paramValEnum.paramValAnimateOutfile, paramValEnum.paramValSteadyState
                ' The -1 sentinel means the first step (0) for these value types only. The max/min
                ' branch never reads TimeStep.
                If TimeStep = -1 Then
                    TimeStep = 0
                End If

                ' Section 0 is the inlet. Parameters that do not vary along the pipe read the inlet
                ' output type at every section but the last, which reads the outlet type.
                If PipeSection = 0 Or (BaseValue And PipeSection <> NumPipeSections) Then

                    ' The end parameters and the non-varying parameters use the inlet output type
                    ' here. For example, with NumPipeSections 5 and BaseValue True, sections 0 to
                    ' 4 all read the inlet value and only section 5 reads the outlet.
                    CommonTime = PipeProfileParameters(ParamID).InletPipeOutputType

                    If ValueType = paramValEnum.paramValSteadyState And isCurrentScenario Then
                        'this is actually a transient model, so we need to use values from the model
                        Dim dValues(PipeIndex) As Double
                        Dim sName As String = ""
                        Dim bSwCV As Boolean = False ' bswcv toggles the conversion from base to user units
                        Dim bDifferences As Boolean = False 'if true just return delta value
                        ' Both flags are False, so the model value comes back in base units as an
                        ' absolute value rather than a delta.
                        SolveMod.GetPipeOutputVars(dValues, CommonTime, sName, PipeIndex, bSwCV, bDifferences, TimeStep, SolveMod.UseOutputFileOnly)
                        Value = CSng(dValues(PipeIndex))
                    Else
                        Value = TransOutFile.GetSingleValue(TransObjTypeEnum.TransObjTypePipe, FilePipeIndex, CommonTime, 0.0F, TimeStep, "None", True, 0L)
                    End If

                ElseIf PipeSection = NumPipeSections Then

                    ' Only the last section reaches this branch with the outlet output type.
                    ' Section 0 takes the first branch even when NumPipeSections is 0.
                    CommonTime = PipeProfileParameters(ParamID).OutletPipeOutputType

                    If ValueType = paramValEnum.paramValSteadyState And isCurrentScenario Then
                        'this is actually a transient model, so we need to use values from the model
                        Dim dValues(PipeIndex) As Double
                        Dim sName As String = ""
                        Dim bSwCV As Boolean = False ' bswcv toggles the conversion from base to user units
                        Dim bDifferences As Boolean = False 'if true just return delta value
                        SolveMod.GetPipeOutputVars(dValues, CommonTime, sName, PipeIndex, bSwCV, bDifferences, TimeStep, SolveMod.UseOutputFileOnly)
                        Value = CSng(dValues(PipeIndex))
                    Else
                        Value = TransOutFile.GetSingleValue(TransObjTypeEnum.TransObjTypePipe, FilePipeIndex, CommonTime, 0.0F, TimeStep, "None", True, 0L)
                    End If

                Else

                    ' This is only reached for interior sections of parameters that vary along the
                    ' pipe. Both end values are fetched and then blended by position along the
                    ' pipe.
                    Dim InletPipeOutputType As Integer = PipeProfileParameters(ParamID).InletPipeOutputType
                    Dim OutletPipeOutputType As Integer = PipeProfileParameters(ParamID).OutletPipeOutputType

                    'Interpolate value at pipe profile point distance
                    Dim InletValue, OutletValue As Double

                    'This block of code will use either lengths or elevations to determine the location
                    'for params defined at the pipe end nodes, based on their units
                    Select Case ParamID
                        Case transFilePipeEnum.transFilePipeVolFlow, transFilePipeEnum.transFilePipeEGL, transFilePipeEnum.transFilePipeVolFlowUp, transFilePipeEnum.transFilePipeVelocityUp, transFilePipeEnum.transFilePipeVelocityDown

                            If ValueType = paramValEnum.paramValSteadyState And isCurrentScenario Then
                                Dim BaseValues(PipeIndex) As Double
                                Dim sName As String = ""
                                Dim bSwCV As Boolean = False            ' bswcv toggles the conversion from base to user units
                                Dim bDifferences As Boolean = False   'if true just return delta value
                                SolveMod.GetPipeOutputVars(BaseValues, InletPipeOutputType, sName, PipeIndex, bSwCV, bDifferences, TimeStep, SolveMod.UseOutputFileOnly)
                                InletValue = BaseValues(PipeIndex)
                                ' A fresh array is used for the outlet read, so it starts from new
                                ' contents rather than whatever the inlet call left behind.
                                BaseValues = New Double(PipeIndex) {}
                                sName = ""
                                bSwCV = False ' bswcv toggles the conversion from base to user units
                                bDifferences = False   'if true just return delta value
                                SolveMod.GetPipeOutputVars(BaseValues, OutletPipeOutputType, sName, PipeIndex, bSwCV, bDifferences, TimeStep, SolveMod.UseOutputFileOnly)
                                OutletValue = BaseValues(PipeIndex)
                            Else
                                InletValue = TransOutFile.GetSingleValue(TransObjTypeEnum.TransObjTypePipe, FilePipeIndex, InletPipeOutputType, 0.0F, TimeStep, "None", True, 0L)
                                OutletValue = TransOutFile.GetSingleValue(TransObjTypeEnum.TransObjTypePipe, FilePipeIndex, OutletPipeOutputType, 0.0F, TimeStep, "None", True, 0L)
                            End If

                            ' Geometry must come from the same source as the scenario. The output
                            ' file stores the lengths of past runs, and PipeObj holds the current
                            ' model.
                            If Not isCurrentScenario Then

                                Dim PipeLength As Single = TransOutFile.GetPipeInputValue(FilePipeIndex, TransientOutputFile.PipeInputDataEnum.pipeinputLenTotFeet, 0)
                                Dim PipeCumLength As Single = TransOutFile.GetPipeCumLengthToSeg(FilePipeIndex, PipeSection)
                                ' The section's cumulative length is placed on the range 0 to the
                                ' total pipe length, between the inlet value and the outlet value.
                                Value = Interpolate_Y(PipeCumLength, 0, PipeLength, CSng(InletValue), CSng(OutletValue))

                            Else    'for current scenarios, lets get the location by pipe cumulative length

                                With PipeObj(PipeIndex)
                                    Value = Interpolate_Y(.LengthCumulative(PipeSection), 0.0F, .LengthTotalFeet, CSng(InletValue), CSng(OutletValue))
                                End With

                            End If

                        ' Mass flow types use the same end reads, then add an elevation term for
                        ' the section's height above or below the straight line joining the pipe
                        ' ends.
                        Case transFilePipeEnum.transFilePipeMassFlow, transFilePipeEnum.transFilePipeMassFlowUp

                            If ValueType = paramValEnum.paramValSteadyState And isCurrentScenario Then
                                Dim BaseValues(PipeIndex) As Double
                                Dim sName As String = ""
                                Dim bSwCV As Boolean = False            ' bswcv toggles the conversion from base to user units
                                Dim bDifferences As Boolean = False   'if true just return delta value
                                SolveMod.GetPipeOutputVars(BaseValues, InletPipeOutputType, sName, PipeIndex, bSwCV, bDifferences, TimeStep, SolveMod.UseOutputFileOnly)
                                InletValue = BaseValues(PipeIndex)
                                BaseValues = New Double(PipeIndex) {}
                                sName = ""
                                bSwCV = False ' bswcv toggles the conversion from base to user units
                                bDifferences = False   'if true just return delta value
                                SolveMod.GetPipeOutputVars(BaseValues, OutletPipeOutputType, sName, PipeIndex, bSwCV, bDifferences, TimeStep, SolveMod.UseOutputFileOnly)
                                OutletValue = BaseValues(PipeIndex)
                            Else
                                InletValue = TransOutFile.GetSingleValue(TransObjTypeEnum.TransObjTypePipe, FilePipeIndex, InletPipeOutputType, 0.0F, TimeStep, "None", True, 0L)
                                OutletValue = TransOutFile.GetSingleValue(TransObjTypeEnum.TransObjTypePipe, FilePipeIndex, OutletPipeOutputType, 0.0F, TimeStep, "None", True, 0L)
                            End If

                            'Interpolate at the pipe profile point location and correct for the elevation of the point
                            If Not isCurrentScenario Then

                                Dim PipeLength As Single = TransOutFile.GetPipeInputValue(FilePipeIndex, TransientOutputFile.PipeInputDataEnum.pipeinputLenTotFeet, 0)
                                Dim PipeCumLength As Single = TransOutFile.GetPipeCumLengthToSeg(FilePipeIndex, PipeSection)
                                Dim LinearValue As Single = Interpolate_Y(PipeCumLength, 0, PipeLength, CSng(InletValue), CSng(OutletValue))
                                Dim BeginElev As Single = TransOutFile.GetPipeInputValue(FilePipeIndex, TransientOutputFile.PipeInputDataEnum.pipeinputBeginElevFeet, 0)
                                Dim EndElev As Single = TransOutFile.GetPipeInputValue(FilePipeIndex, TransientOutputFile.PipeInputDataEnum.pipeinputEndElevFeet, 0)
                                ' LineElev is the elevation the point would have on a straight
                                ' pipe. It is interpolated over the same length range as the
                                ' value.
                                Dim LineElev As Single = Interpolate_Y(PipeCumLength, 0, PipeLength, BeginElev, EndElev)
                                Dim PointElev As Single = TransOutFile.GetPipeInputValue(FilePipeIndex, TransientOutputFile.PipeInputDataEnum.pipeinputSegElevs, PipeSection)
                                Dim PipeHToP As Single = TransOutFile.GetPipeInputValue(FilePipeIndex, TransientOutputFile.PipeInputDataEnum.pipeinputHtoP, 0)
                                ' Worked example: LinearValue 20, LineElev 50 ft, PointElev 45 ft
                                ' and HToP 0.433 give 20 + 5 × 0.433 = 22.165. A point below the
                                ' straight line raises the value, and a point above it lowers the
                                ' value.
                                Value = LinearValue + (LineElev - PointElev) * PipeHToP

                            Else    'for current scenarios, lets get the location by pipe cumulative length

                                With PipeObj(PipeIndex)
                                    Dim LinearValue = Interpolate_Y(.LengthCumulative(PipeSection), 0.0F, .LengthTotalFeet, CSng(InletValue), CSng(OutletValue))
                                    ' PipeElevationFeet(1) and (2) serve as the begin and end
                                    ' elevations of the straight line, matching the begin/end
                                    ' elevation fields read from the file above.
                                    Dim LineElev As Single = Interpolate_Y(.LengthCumulative(PipeSection), 0.0F, .LengthTotalFeet, .PipeElevationFeet(1), .PipeElevationFeet(2))
                                    Dim PointElev As Single = .LengthSegmentEndElevFeet(PipeSection)
                                    Value = LinearValue + (LineElev - PointElev) * .HToP
                                End With

                            End If

                    End Select

                End If

            Case paramValEnum.paramValMax, paramValEnum.paramValMin

                ' The value type picks the direction of the search passed to the max/min routines
                ' below.
                Dim MaxMin As MaxMinEnum = If(ValueType = paramValEnum.paramValMax, MaxMinEnum.Max, MaxMinEnum.Min)

                'For junction connections, min and max values will only be found at the pipe ends for now.
                If PipeSection = 0 Or (BaseValue And PipeSection <> NumPipeSections) Then

                    CommonTime = PipeProfileParameters(ParamID).InletPipeOutputType
                    ' At the ends, the extreme comes straight from the output file over the whole
                    ' run, whichever scenario is being plotted.
                    Value = TransOutFile.GetMaxMinValue(TransObjTypeEnum.TransObjTypePipe, FilePipeIndex, CommonTime, MaxMin, True, 0.0F, -1.0F, -1, -1, "None", True)

                ElseIf PipeSection = NumPipeSections Then

                    CommonTime = PipeProfileParameters(ParamID).OutletPipeOutputType
                    Value = TransOutFile.GetMaxMinValue(TransObjTypeEnum.TransObjTypePipe, FilePipeIndex, CommonTime, MaxMin, True, 0.0F, -1.0F, -1, -1, "None", True)

                Else
                    ' Tmin is TotalTimeSteps + 1, and it is raised to 1 only when TotalTimeSteps
                    ' is -1. Each array has Tmin+1 slots, indexed 0 to Tmin. For example,
                    ' TotalTimeSteps 100 gives Tmin 101 and 102 slots.
                    Dim Tmin As Integer = CInt(ComponentData.TransientControl.TotalTimeSteps + 1)
                    If Tmin = 0 Then Tmin += 1
                    Dim InletValue(Tmin) As Single
                    Dim OutletValue(Tmin) As Single
                    Dim PipeProfileValue(Tmin) As Single

                    Select Case ParamID
                        Case transFilePipeEnum.transFilePipeVolFlow, transFilePipeEnum.transFilePipeEGL, transFilePipeEnum.transFilePipeVolFlowUp, transFilePipeEnum.transFilePipeVelocityUp, transFilePipeEnum.transFilePipeVelocityDown


                            ' This reads the inlet history for steps 0 through TotalTimeSteps into
                            ' InletValue. CommonTime is passed in here, and the loop below runs up
                            ' to whatever value CommonTime holds after these reads.
                            TransOutFile.GetRangeValues(TransObjTypeEnum.TransObjTypePipe, FilePipeIndex, PipeProfileParameters(ParamID).InletPipeOutputType, CommonTime, InletValue, 0.0F, -1.0F, 0, ComponentData.TransientControl.TotalTimeSteps, "None", True, False, Nothing)


                            TransOutFile.GetRangeValues(TransObjTypeEnum.TransObjTypePipe, FilePipeIndex, PipeProfileParameters(ParamID).OutletPipeOutputType, CommonTime, OutletValue, 0.0F, -1.0F, 0, ComponentData.TransientControl.TotalTimeSteps, "None", True, False, Nothing)

                            'For Hydraulic profiles, compute values for every time step
                            With PipeObj(PipeIndex)
                                For CurrTimeStep As Integer = 1 To CommonTime
                                    PipeProfileValue(CurrTimeStep) = Interpolate_Y(.LengthCumulative(PipeSection), 0.0F, .LengthTotalFeet, InletValue(CurrTimeStep), OutletValue(CurrTimeStep))
                                Next
                            End With

                            ' The profile value is built per step first and the extreme taken
                            ' afterwards. So the result is the extreme of the interpolated series,
                            ' not an interpolation of the end extremes.
                            Value = MaxMinSet(PipeProfileValue, MaxMin)

                        Case transFilePipeEnum.transFilePipeMassFlow, transFilePipeEnum.transFilePipeMassFlowUp

                            TransOutFile.GetRangeValues(TransObjTypeEnum.TransObjTypePipe, FilePipeIndex, PipeProfileParameters(ParamID).InletPipeOutputType, CommonTime, InletValue, 0.0F, -1.0F, 0, ComponentData.TransientControl.TotalTimeSteps, "None", True, False, Nothing)


                            TransOutFile.GetRangeValues(TransObjTypeEnum.TransObjTypePipe, FilePipeIndex, PipeProfileParameters(ParamID).OutletPipeOutputType, CommonTime, OutletValue, 0.0F, -1.0F, 0, ComponentData.TransientControl.TotalTimeSteps, "None", True, False, Nothing)

                            'Interpolate at the pipe profile point location using either lengths or elevations
                            With PipeObj(PipeIndex)
                                ' Geometry does not change with time, so the straight-line
                                ' elevation and the point elevation are computed once, outside the
                                ' step loop.
                                Dim BeginElev As Single = Interpolate_Y(.LengthCumulative(PipeSection), 0.0F, .LengthTotalFeet, .PipeElevationFeet(1), .PipeElevationFeet(2))
                                Dim ptElev As Single = .LengthSegmentEndElevFeet(PipeSection)
                                For CurrTimeStep As Integer = 1 To CommonTime
                                    PipeProfileValue(CurrTimeStep) = Interpolate_Y(.LengthCumulative(PipeSection), 0.0F, .LengthTotalFeet, InletValue(CurrTimeStep), OutletValue(CurrTimeStep))
                                    ' The elevation correction is the same at every step. It
                                    ' shifts the whole series by a constant before the extreme is
                                    ' taken.
                                    PipeProfileValue(CurrTimeStep) = PipeProfileValue(CurrTimeStep) + (BeginElev - ptElev) * .HToP
                                Next
                                Value = MaxMinSet(PipeProfileValue, MaxMin)
                            End With

                    End Select

                End If

        End Select

        'offset return values by previous profiles
        If Not (Value > GetSpecialOutputFlags(0, True)) Then
            ' Any value not strictly greater than the threshold from GetSpecialOutputFlags(0,
            ' True) becomes NaN. A NaN fails the comparison too, so it stays NaN.
            Value = Single.NaN
        End If

        If ConvertValue Then
            ' Worked example: Offset 100, Factor 2 and Value 15 return 130. A NaN stays NaN
            ' through the scaling.
            Value = Offset + Factor * Value
            If Not Single.IsNaN(ValueMin) Then ValueMin = Offset + Factor * ValueMin
        End If

        'return min and max profile values
        Return New Tuple(Of Single, Single)(Value, ValueMin)

    End Function

#End Region

    ''' <summary>
    ''' The defaults use the same sentinels as the profile reads above: -1 for the time step and
    ''' "None" for units. Every argument is passed ByRef.
    ''' </summary>
    Function GetSinglePipeValue(ByRef Param As transFilePipeEnum, ByRef Pipetag As Integer, ByRef PipeSection As Long,
                                Optional ByRef Time As Single = 0, Optional ByRef localTimeStep As Long = -1, Optional ByRef Units As String = "None", Optional ByRef ReturnInBaseUnits As Boolean = False) As Single
    End Function

    Function GetMaxMinSummaryValue(ByRef Param As transFilePipeEnum,
                                   ByRef PipeTag As Integer, ByRef PipeSection As Long, ByRef MaxMin As MaxMinEnum,
                                   Optional ByRef Units As String = "None", Optional ByRef ReturnInBaseUnits As Boolean = False) As Single


    End Function

    ''' <summary>
    ''' ScenarioIndex, YAxisNum and AddScenarioText are passed by value, unlike the ByRef arguments
    ''' of the two functions above. The result is a list of series for the one scenario given.
    ''' </summary>
    Function BuildAllForceSeriesForScenario(Instruction As AFTGraphInstruction_Standard, ParamInfo As AFTGraphParameterInfo, ScenarioIndex As Integer, YAxisNum As Integer, AddScenarioText As Boolean) As List(Of AFTSeries)

    End Function

End Module
