' Runs checks after a solve that scan junction and pipe data and post warning messages through
' MessageManager. Each routine walks JctObj or PipeObj by index from 1 and builds a list of
' display strings whose order matches the message type it is passed to. The two routines that read
' computed results take them once for a steady run, or across the saved time steps of a transient
' run, chosen by FORMMDI.AnalysisType. The routines keep no state of their own, and the ones that
' read results need solved output to be available when they are called.
Option Strict Off
Option Explicit On


Imports Northwoods.Go
Imports System.Windows.Forms
Imports System.Collections.Generic

Imports NSMsg
Imports CodeBase.ToolBox

Partial Module SolveMod

    ''' <summary>
    ''' Warns when flow at a pipe connected to a type 2 junction goes the flagged direction while
    ''' the pipe end is not submerged. In steady runs that means the JTank pipe depth is negative;
    ''' in transient runs it means the pipe connection elevation is above the computed head at some
    ''' reported time step. One message is posted per offending pipe, so a junction with several
    ''' such pipes gets several messages.
    ''' </summary>
    Private Sub ChkNegDepthInFlow()
        'if this is a transition model and pipe is full, don't check
        Dim JctIndex As Integer
        Dim MaxIndx As Integer
        Dim JTankIndex As Integer
        Dim PipeIndex As Integer
        Dim PipeNum As Integer
        Dim Pipenumber As Integer
        Dim lastPipeIndex As Integer
        Dim PipeCount As Integer
        Dim GotNegFlow As Boolean
        Dim JctObjRow As Integer
        Dim PtrIndex As Integer
        Dim AnyFlowIn As Boolean
        ' Passed to GetTankSumOutputVars to choose which junction's head is read; only element 1
        ' is assigned, set to the current junction row before its pipe loop.
        Dim SumInPtrs(1) As Integer ' index 0 holds size of array
        Dim TimeText As String
        Dim TimeStep As Integer
        Dim withUnits As Boolean


        AnyFlowIn = False
        ' Junctions are visited through JctIndexFromRow, so JctObjRow is the object row and not
        ' the loop counter; only type 2 junctions marked ShowInOutput are checked.
        For JctIndex = 1 To MaxJctIndex
            JctObjRow = JctIndexFromRow(JctIndex)
            If JctObj(JctObjRow).JctType <> 2 Then Continue For
            With JctObj(JctObjRow)
                If .ShowInOutput Then
                    SumInPtrs(1) = JctObjRow
                    For PipeCount = 1 To JctObj(JctObjRow).NumberOfPipes
                        ' GotNegFlow means no problem while True and is set False when the
                        ' condition is found; it is reset for each connected pipe.
                        GotNegFlow = True
                        PipeIndex = JctObj(JctObjRow).PipeIndex(PipeCount)
                        Select Case FORMMDI.AnalysisType
                            Case analysisTypeEnum.analysisTypeSteady '''''''''''''''''''''''''''''''''''''''
                                If JctObj(JctObjRow).JTank.PipeDepth(PipeCount) < 0 Then
                                    ' Multiplying by the sign of the signed pipe index ties the
                                    ' flow direction to how this pipe connects at the junction,
                                    ' e.g. flow 3.5 on a pipe listed as -12 gives -3.5 and is
                                    ' flagged, while the same flow listed as +12 is not.
                                    If PipeObj(PipeIndex).OutputFlowPipe * Math.Sign(JctObj(JctObjRow).PipeIndexSigned(PipeCount)) < 0.0# Then
                                        GotNegFlow = False
                                    End If
                                End If
                            Case analysisTypeEnum.analysisTypeTransientXTS '''''''''''''''''''''''''''''
                                ' need to get both tank level-pipe elev diff and pipe flow from output vars
                                'get Pipe outflow from Output files
                                Dim PipeOutFlow As Double
                                Dim OutputFileType As objtypesEnum
                                OutputFileType = objtypesEnum.objtypePipe
                                ' Output row for the pipe, looked up once per pipe and used only
                                ' by the special-condition query further down.
                                Dim PipeRow As Integer = GetMSOutputRowFromObjIndex(OutputFileType, PipeIndex)
                                Dim MySpecCond As Integer
                                ' Steps through saved time steps at the output frequency, e.g.
                                ' 1000 total steps with frequency 50 reads steps 0, 50, ..., 1000;
                                ' the loop exits at the first step that triggers, so TimeText
                                ' holds that step's time.
                                For TimeStep = 0 To TransientControl.TotalTimeSteps Step TransientControl.Frequency
                                    Dim SumOutArray(1) As Double
                                    Dim VarType As Integer
                                    Dim VarSubType As Integer
                                    Dim VarName As String
                                    Dim SumTypeIn As Integer
                                    Dim SkipSteadyFlows As Boolean
                                    VarType = 1
                                    VarSubType = 4 'Head
                                    VarName = ""
                                    SumTypeIn = 1
                                    SkipSteadyFlows = False
                                    ' Reads the head (subtype 4) for the junction named in
                                    ' SumInPtrs at this time step into SumOutArray(1), which is
                                    ' then compared with the pipe connection elevation.
                                    Call GetTankSumOutputVars(VarType, SumInPtrs, SumOutArray, VarSubType, VarName, SumTypeIn, SkipSteadyFlows, TimeStep, False)

                                    Dim PipeOutput() As Double
                                    ' ReDim without Preserve clears the array, so a value left
                                    ' from an earlier step or pipe cannot be read back if the call
                                    ' writes nothing.
                                    ReDim PipeOutput(PipeIndex)  ' need to redim to delete old values
                                    VarSubType = 4 'FLow
                                    VarName = ""
                                    SkipSteadyFlows = False
                                    Dim NoSumOption As Boolean = False
                                    ' Fills PipeOutput(PipeIndex) with this pipe's flow at the
                                    ' current time step.
                                    Call GetPipeOutputVars(PipeOutput, VarSubType, VarName, PipeIndex, SkipSteadyFlows, NoSumOption, TimeStep, False)
                                    PipeOutFlow = PipeOutput(PipeIndex)

                                    If .JTank.PipeElevFt(PipeCount, -1, False) > SumOutArray(1) Then
                                        ' elevation at pipe tank connection > water surface elev
                                        ' check flow and special condition  
                                        If PipeOutFlow * Math.Sign(.PipeIndexSigned(PipeCount)) < 0.0# Then
                                            GotNegFlow = False
                                            TimeText = FORMOutput.CurrentTimeText(TimeStep, False)
                                            Exit For
                                        ElseIf PipeOutFlow = 0.0# Then
                                            OutputFileType = objtypesEnum.objtypePipe
                                            MySpecCond = GetSpecCondAndStatus(OutputFileType, PipeRow, 145, TimeStep)
                                            If MySpecCond = 1 And PipeObj(PipeIndex).SpecialCondition = 0 Then
                                                GotNegFlow = False
                                                TimeText = FORMOutput.CurrentTimeText(TimeStep, False)
                                                Exit For
                                            End If
                                        End If

                                    End If
                                Next TimeStep
                        End Select
                        ' Message text is the junction number and name, then for transient runs
                        ' the triggering time in parentheses; the time unit suffix is added only
                        ' when OutputData.TimeFormatIndex is 0. AddedTimeInfo tells the message
                        ' manager that a time was attached.
                        If GotNegFlow = False Then
                            Dim AddedTimeInfo As Boolean = False
                            Dim MsgText As New List(Of String)
                            MsgText.Add(JctObj(JctObjRow).NumberAndName(False, 1, True))

                            If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                                AddedTimeInfo = True
                                If OutputData.TimeFormatIndex = 0 Then
                                    MsgText.Add(AddParen(TimeText & " " & GetCustomDisplayUnit(UnitsEnum.unitsUnitless, OutputData.TimeFormat), False))
                                Else
                                    MsgText.Add(AddParen(TimeText, False))
                                End If
                            End If
                            MessageManager.addMessage(MessageMgr.messageTypeEnum.FlowIntoSystemAtTank, MsgText, JctObj(JctObjRow).Number, AddedTimeInfo)
                        End If
                    Next PipeCount
                End If
            End With
        Next JctIndex


    End Sub

    ''' <summary>
    ''' Runs two geometry checks that need no results: a pipe whose end-to-end elevation change
    ''' exceeds its total length, and, for pipes split into length segments, any segment whose rise
    ''' exceeds that segment's length. Both allow 0.1 percent for roundoff, e.g. a 200 ft pipe is
    ''' flagged only when its ends differ by more than 200.2 ft.
    ''' </summary>
    Private Sub ChkPipeLen()
        Dim Pipeindex As Integer
        Dim SegIndex As Integer

        Dim elevdiff As Single
        Dim seglength As Single
        For Pipeindex = 1 To MaxPipeIndex
            With PipeObj(Pipeindex)
                'check if the difference in elevation is greater than pipe length, which might be caused by a tough conversion.
                elevdiff = Math.Abs(.PipeElevationFeet(1) - .PipeElevationFeet(2))
                If elevdiff > 1.001 * .LengthTotalFeet Then 'add small factor to account for roundoff
                    Dim MsgText As New List(Of String)
                    MsgText.Add(PipeObj(Pipeindex).NumberAndName(False, 1, True))
                    ' The message lists the pipe, then the upstream junction, then the downstream
                    ' junction, in that order.
                    MsgText.Add(JctObj(PipeObj(Pipeindex).UpstreamJctIndex).NumberAndName(False, 1, False))
                    MsgText.Add(JctObj(PipeObj(Pipeindex).DownstreamJctIndex).NumberAndName(False, 1, False))
                    MessageManager.addMessage(MessageMgr.messageTypeEnum.PipeShortElevChange, MsgText, PipeObj(Pipeindex).Number, False)
                End If
            End With
        Next Pipeindex
        For Pipeindex = 1 To MaxPipeIndex
            With PipeObj(Pipeindex)
                ' Single-segment pipes are skipped here because the whole-pipe test above already
                ' covers them.
                If .NumLengthSegments > 1 Then
                    For SegIndex = 1 To .NumLengthSegments
                        If SegIndex = 1 Then
                            ' Segment rise comes from consecutive segment end elevations, with the
                            ' first segment measured from the pipe's begin elevation; Math.Abs
                            ' below makes falling segments count the same as rising ones.
                            seglength = .LengthSegmentEndElevFeet(SegIndex) - .BeginElevFeet
                        Else
                            seglength = .LengthSegmentEndElevFeet(SegIndex) - .LengthSegmentEndElevFeet(SegIndex - 1)
                        End If
                        If Math.Abs(seglength) > 1.001 * .LengthSegmentLengthFeet(SegIndex) Then 'add small factor to account for roundoff
                            Dim MsgText As New List(Of String)
                            MsgText.Add(PipeObj(Pipeindex).NumberAndName(False, 1, True))
                            ' The segment is named in the message by its 1-based index.
                            MsgText.Add(ToSTR(SegIndex))
                            MessageManager.addMessage(MessageMgr.messageTypeEnum.PipeSegShortElevChange, MsgText, PipeObj(Pipeindex).Number, False)
                        End If

                    Next
                End If
            End With
        Next Pipeindex
    End Sub

    ''' <summary>
    ''' For each pipe whose fluid has vapor data, compares the computed inlet (output variable 8)
    ''' and outlet (9) static pressures with vp(1) and vp(2), and the intermediate-elevation
    ''' pressure (15) with the smaller of the two. Comparisons are made in feet, and values are
    ''' converted only for display.
    ''' </summary>
    Private Sub ChkPipePress()
        'Checks if the computed pipe pressures are lower than vapor pressure
        'Code copied from UpdateVars.AddPipeSpecialFlags - should all be kept the same

        Dim PipeIndex As Integer
        Dim AllTimeOutput(,) As Double ' only use for time previews, this is 3 index
        Dim ValueFeet As Single
        Dim ValuePSI As Single
        Dim PipeInHasSpecCond As Boolean
        Dim MaxMinValue As Double
        Dim MaxMinDimInstance As String
        Dim MaxMinTimeText As String
        Dim PipeArray() As Double
        Dim PipeVaporPipe As Boolean = True
        Dim PresentElev As Single
        ' When VariableProperties is 2 or less and fluid 1 has no vapor data, the whole check
        ' returns before any pipe is read.
        If ComponentData.SystemData.VariableProperties <= 2 Then
            If VaporDataExists(1) = False Then Exit Sub
        End If
        ' Sized once so GetPipeOutputVars can write at any pipe index; each steady read fills only
        ' entry PipeIndex.
        ReDim PipeArray(MaxPipeIndex)

        For PipeIndex = 1 To MaxPipeIndex
            If VaporDataExists(PipeObj(PipeIndex).FluidIndex) = True Then
                Select Case FORMMDI.AnalysisType
                    Case analysisTypeEnum.analysisTypeSteady
                        Call GetPipeOutputVars(PipeArray, 8, "", PipeIndex, False, False, -1, False)
                        ValueFeet = PipeArray(PipeIndex)
                    Case analysisTypeEnum.analysisTypeTransientXTS
                        ' For transient runs the full time history of the variable is loaded, and
                        ' GetMaxMin2D reduces it to one value plus the time text that goes into
                        ' the message.
                        ReDim AllTimeOutput(1, TransientControl.TotalTimeSteps)
                        Call GetPipeOutputVarsTimeRange(AllTimeOutput, 8, "", PipeIndex, False, False, -1, -1)
                        Call GetMaxMin2D(AllTimeOutput, objtypesEnum.objtypePipe, PipeIndex, 0.0#, MaxMinValue, "", MaxMinTimeText, -1, -1)
                        ValueFeet = MaxMinValue
                End Select
                ' Set when the inlet or outlet check fires; it suppresses the intermediate check,
                ' so one pipe gets at most two of the three messages.
                PipeInHasSpecCond = False
                PresentElev = PipeObj(PipeIndex).vp(1)
                ' A value is reported only when it is below the vapor-pressure value and also
                ' above GetSpecialOutputFlags(0, True), so results at or under that threshold
                ' never produce a message.
                If (ValueFeet < PresentElev) And (ValueFeet > GetSpecialOutputFlags(0, True)) Then
                    'below vapor pressure
                    PipeInHasSpecCond = True
                    ' Converts from feet to the preferred pressure unit, PreferredUnits(6), for
                    ' the message text.
                    ValuePSI = ConvertPressure(ValueFeet, "", ParameterData.PreferredUnits(6), -1.0#)
                    Dim TransInfo As Boolean = False
                    Dim MsgText As New List(Of String)

                    MsgText.Add(PipeObj(PipeIndex).NumberAndName(False, 1, True))
                    MsgText.Add(FormattedNumber(ValuePSI, Math.Abs(ValuePSI), Math.Abs(ValuePSI), OutputData.Digits) & " " & GetCustomDisplayUnit(UnitsEnum.unitsPressure, ParameterData.PreferredUnits(6)))

                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                        TransInfo = True
                        MsgText.Add(AddParen(MaxMinTimeText & " " & GetCustomDisplayUnit(UnitsEnum.unitsUnitless, OutputData.TimeFormat), False))

                    End If
                    MessageManager.addMessage(MessageMgr.messageTypeEnum.PipeInletStaticPressureLowerVapor, MsgText, PipeObj(PipeIndex).Number, TransInfo)
                End If
                Select Case FORMMDI.AnalysisType
                    Case analysisTypeEnum.analysisTypeSteady
                        Call GetPipeOutputVars(PipeArray, 9, "", PipeIndex, False, False, -1, False)
                        ValueFeet = PipeArray(PipeIndex)
                    Case analysisTypeEnum.analysisTypeTransientXTS
                        ' Reallocated before each time-range read so the outlet history starts
                        ' empty instead of holding the inlet values.
                        ReDim AllTimeOutput(1, TransientControl.TotalTimeSteps)
                        Call GetPipeOutputVarsTimeRange(AllTimeOutput, 9, "", PipeIndex, False, False, -1, -1)
                        Call GetMaxMin2D(AllTimeOutput, objtypesEnum.objtypePipe, PipeIndex, 0.0#, MaxMinValue, "", MaxMinTimeText, -1, -1)
                        ValueFeet = MaxMinValue
                End Select
                PresentElev = PipeObj(PipeIndex).vp(2)
                If (ValueFeet < PresentElev) And (ValueFeet > GetSpecialOutputFlags(0, True)) Then
                    'below vapor pressure
                    PipeInHasSpecCond = True
                    ValuePSI = ConvertPressure(ValueFeet, "", ParameterData.PreferredUnits(6), -1.0#)
                    Dim TransInfo As Boolean = False
                    Dim MsgText As New List(Of String)

                    MsgText.Add(PipeObj(PipeIndex).NumberAndName(False, 1, True))
                    MsgText.Add(FormattedNumber(ValuePSI, Math.Abs(ValuePSI), Math.Abs(ValuePSI), OutputData.Digits) & " " & GetCustomDisplayUnit(UnitsEnum.unitsPressure, ParameterData.PreferredUnits(6)))

                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                        TransInfo = True
                        MsgText.Add(AddParen(MaxMinTimeText & " " & GetCustomDisplayUnit(UnitsEnum.unitsUnitless, OutputData.TimeFormat), False))

                    End If
                    MessageManager.addMessage(MessageMgr.messageTypeEnum.PipeOutletStaticPressureLowerVapor, MsgText, PipeObj(PipeIndex).Number, TransInfo)
                End If
                ' The intermediate pressure exists only for pipes with more than one length
                ' segment, and it is checked only when neither end produced a message.
                If PipeInHasSpecCond = False And PipeObj(PipeIndex).NumLengthSegments > 1 Then
                    Select Case FORMMDI.AnalysisType
                        Case analysisTypeEnum.analysisTypeSteady
                            Call GetPipeOutputVars(PipeArray, 15, "", PipeIndex, False, False, -1, False)
                            ValueFeet = PipeArray(PipeIndex)
                        Case analysisTypeEnum.analysisTypeTransientXTS
                            ReDim AllTimeOutput(1, TransientControl.TotalTimeSteps)
                            Call GetPipeOutputVarsTimeRange(AllTimeOutput, 15, "", PipeIndex, False, False, -1, -1)
                            Call GetMaxMin2D(AllTimeOutput, objtypesEnum.objtypePipe, PipeIndex, 0.0#, MaxMinValue, "", MaxMinTimeText, -1, -1)
                            ValueFeet = MaxMinValue
                    End Select
                    ' The intermediate limit is the lower of the two end values, e.g. end values
                    ' 30 and 32 give a limit of 30.
                    PresentElev = CSng(Minimum(PipeObj(PipeIndex).vp(1), PipeObj(PipeIndex).vp(2)))
                    If (ValueFeet < PresentElev) And (ValueFeet > GetSpecialOutputFlags(0, True)) Then
                        'below vapor pressure
                        Dim TransInfo As Boolean = False
                        Dim MsgText As New List(Of String)
                        ValuePSI = ConvertPressure(ValueFeet, "", ParameterData.PreferredUnits(6), -1.0#)
                        MsgText.Add(PipeObj(PipeIndex).NumberAndName(False, 1, True))
                        MsgText.Add(FormattedNumber(ValuePSI, Math.Abs(ValuePSI), Math.Abs(ValuePSI), OutputData.Digits) & " " & GetCustomDisplayUnit(UnitsEnum.unitsPressure, ParameterData.PreferredUnits(6)))

                        ValuePSI = ConvertPressure(ValueFeet, "", ParameterData.PreferredUnits(6), -1.0#)


                        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                            TransInfo = True
                            MsgText.Add(AddParen(MaxMinTimeText & " " & GetCustomDisplayUnit(UnitsEnum.unitsUnitless, OutputData.TimeFormat), False))

                        End If
                        MessageManager.addMessage(MessageMgr.messageTypeEnum.PipeIntermediateElevStaticPressureLowerVapor, MsgText, PipeObj(PipeIndex).Number, TransInfo)
                    End If

                End If
            End If

        Next PipeIndex
    End Sub
End Module
