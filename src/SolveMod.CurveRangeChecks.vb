' Runs two range checks over the network's current values and reports out-of-range cases only as
' warnings added through MessageManager. ChkResistanceCurveFlowRange visits each open junction of
' eight component types whose LossType is 3. It turns the junction's mass flow into the curve's
' flow variable and X units, then compares that value with the X range of the raw-data set named
' by the junction. ChkConvectionCoefficientRanges visits open pipes that use a convective external
' heat-transfer model and compares products of dimensionless numbers, or a
' diameter-to-section-length ratio, with fixed limits. Both read shared module state (JctObj,
' PipeObj, RawDataManager and the output-variable getters), so what they report depends on the
' values those hold when called.
Option Strict Off
Option Explicit On

Imports System.Math

Partial Module SolveMod

    ''' <summary>
    ''' Each junction is handled on its own: pick the branch for its type, look up the raw-data set,
    ''' read the junction's flow in lbm/sec, convert it to the curve's flow variable and the data
    ''' set's X units, then set at most one of two flags. Once the With block ends, the flags decide
    ''' which single message, if any, is added for that junction.
    ''' </summary>
    Private Sub ChkResistanceCurveFlowRange()

        'This subroutine checks the range of the current value of the flow if the
        'flow variable for the component type is a resistance curve and the resistance
        'curve has a load function defined.  If the flow is outside the range of the
        'variable defined by the look-up table then a warning message is generated
        '-----------------------------------------------------------------------------

        Dim JctNo, PipeNo, RawDataIndex As Integer
        ' Held as Single because the data set's X limits are narrowed with CType. The comparisons
        ' against FlowVariable therefore happen in single precision.
        Dim MinDataValue, MaxDataValue As Single
        ' Holds the X units of the data set found for the current junction. It is used both to
        ' choose the conversion factor and as the unit text in the warning.
        Dim XUnits As String
        Dim FlagValue, DiaNoz, FlowVariable As Single
        ' Only the element at the current junction's index is read after each GetJctOutputVars
        ' call. The array's other slots are never used here.
        Dim rgFlowValues() As Double
        Dim tempDouble As Double
        Dim UnitName As String
        ' Set independently per junction. The ElseIf tests below guarantee that at most one of the
        ' two can become True for a given junction.
        Dim LowFlag, HighFlag As Boolean

        ' Junction indices run from 1 to MaxJctIndex inclusive, matching the 1-based JctObj and
        ' the array size set just below.
        For JctNo = 1 To MaxJctIndex

            ' Re-dimensioning on every pass gives a fresh zeroed array of MaxJctIndex + 1
            ' elements, so rgFlowValues(JctNo) is always a valid index.
            ReDim rgFlowValues(MaxJctIndex)
            ' Resetting both flags here keeps a warning raised for one junction from being
            ' reported again for the next one.
            LowFlag = False
            HighFlag = False

            With JctObj(JctNo)
                ' A non-empty JctClosedBy skips the whole type check, so closed junctions never
                ' produce a flow-range warning.
                If .JctClosedBy.Length = 0 Then
                    ' Only the eight types listed below are checked. Any other junction type falls
                    ' through with both flags still False.
                    Select Case .JctType
                        Case JctTypeEnum.VAL_JCT
                            ' The curve check applies only when the component's LossType is 3;
                            ' other loss types are ignored.
                            If .JValve.LossType = 3 Then
                                ' The data set is found by the junction's RawDataFileName. A
                                ' result of 0 or less skips the check, so a missing file produces
                                ' no warning.
                                RawDataIndex = RawDataManager.GetDataSetIndex(JctObj(JctNo).RawDataFileName)
                                If RawDataIndex > 0 Then
                                    ' The curve's X extent defines the valid range. Example:
                                    ' GetMinXValue 2 and GetMaxXValue 10 make 2 to 10 the accepted
                                    ' band.
                                    MinDataValue = CType(RawDataManager.Item(RawDataIndex).GetMinXValue, Single)
                                    MaxDataValue = CType(RawDataManager.Item(RawDataIndex).GetMaxXValue, Single)
                                    XUnits = RawDataManager.Item(RawDataIndex).XUnits
                                    ' The first connected pipe supplies the flow area passed as
                                    ' DiaNoz. Its solver-reduced area is used, not the nominal
                                    ' one.
                                    PipeNo = JctObj(JctNo).PipeIndex(1)
                                    DiaNoz = PipeObj(PipeNo).Area(diaChangeEnum.diaSolverReduced)
                                    ' Fills rgFlowValues with output variable 29 in lbm/sec for
                                    ' this junction. Only element JctNo is then read.
                                    GetJctOutputVars(rgFlowValues, 29, "lbm/sec", JctNo, True, -1, False, 3, True)
                                    ' Taking the magnitude means reverse flow is checked against
                                    ' the curve the same way as forward flow.
                                    tempDouble = Abs(rgFlowValues(JctNo))
                                    ' FindFlowVariable turns the mass flow into the quantity
                                    ' selected by FlowType, using the pipe and area found above.
                                    ' The result is then scaled into XUnits.
                                    FlowVariable = FindFlowVariable(JctNo, PipeNo, .JValve.FlowType, tempDouble, DiaNoz, -1)
                                    ' Each FlowType picks the converter that matches the unit
                                    ' family FindFlowVariable returns. The factor multiplies the
                                    ' value in place. Example: a factor of 2 turns 3 into 6 in
                                    ' XUnits.
                                    Select Case .JValve.FlowType
                                        Case 0
                                            FlowVariable *= Convert_From_CFS(XUnits)
                                        Case 1
                                            FlowVariable *= Convert_from_lbm_s(XUnits, -1, -1, -1)
                                        Case 2
                                            FlowVariable *= Convert_From_FPS(XUnits)
                                        Case 3
                                            'Do nothing the conversion from fps to m3/s is not defined yet
                                    End Select
                                    ' Flows at or below the value from GetSpecialOutputFlags(0,
                                    ' True) are never flagged. Example: with a cutoff of 0.01, a
                                    ' flow of 0.005 sets no flag even when the curve's minimum is
                                    ' 2.
                                    If CDbl(FlowVariable) > GetSpecialOutputFlags(0, True) Then
                                        ' Below the minimum wins over above the maximum. Example:
                                        ' with range 2 to 10, a flow of 1 sets LowFlag, 12 sets
                                        ' HighFlag, and 5 sets neither.
                                        If FlowVariable < MinDataValue Then
                                            LowFlag = True
                                        ElseIf FlowVariable > MaxDataValue Then
                                            HighFlag = True
                                        End If
                                    End If
                                End If
                            End If
                        ' Check valves follow the same steps as the valve branch, reading their
                        ' settings from JCheckValve.
                        Case JctTypeEnum.CHECK_JCT
                            If .JCheckValve.LossType = 3 Then
                                RawDataIndex = RawDataManager.GetDataSetIndex(JctObj(JctNo).RawDataFileName)
                                If RawDataIndex > 0 Then
                                    MinDataValue = CType(RawDataManager.Item(RawDataIndex).GetMinXValue, Single)
                                    MaxDataValue = CType(RawDataManager.Item(RawDataIndex).GetMaxXValue, Single)
                                    XUnits = RawDataManager.Item(RawDataIndex).XUnits
                                    PipeNo = JctObj(JctNo).PipeIndex(1)
                                    DiaNoz = PipeObj(PipeNo).Area(diaChangeEnum.diaSolverReduced)
                                    GetJctOutputVars(rgFlowValues, 29, "lbm/sec", JctNo, True, -1, False, 3, True)
                                    tempDouble = Abs(rgFlowValues(JctNo))
                                    FlowVariable = FindFlowVariable(JctNo, PipeNo, .JCheckValve.FlowType, tempDouble, DiaNoz, -1)
                                    Select Case .JCheckValve.FlowType
                                        Case 0
                                            FlowVariable *= Convert_From_CFS(XUnits)
                                        Case 1
                                            FlowVariable *= Convert_from_lbm_s(XUnits, -1, -1, -1)
                                        Case 2
                                            FlowVariable *= Convert_From_FPS(XUnits)
                                        Case 3
                                            'Do nothing the conversion from fps to m3/s is not defined yet
                                    End Select
                                    If CDbl(FlowVariable) > GetSpecialOutputFlags(0, True) Then
                                        If FlowVariable < MinDataValue Then
                                            LowFlag = True
                                        ElseIf FlowVariable > MaxDataValue Then
                                            HighFlag = True
                                        End If
                                    End If
                                End If
                            End If
                        ' Relief valves follow the same steps, except that the output variable
                        ' read depends on the valve type.
                        Case JctTypeEnum.RELIEF_VALVE
                            If .JReliefValve.LossType = 3 Then
                                RawDataIndex = RawDataManager.GetDataSetIndex(JctObj(JctNo).RawDataFileName)
                                If RawDataIndex > 0 Then
                                    MinDataValue = CType(RawDataManager.Item(RawDataIndex).GetMinXValue, Single)
                                    MaxDataValue = CType(RawDataManager.Item(RawDataIndex).GetMaxXValue, Single)
                                    XUnits = RawDataManager.Item(RawDataIndex).XUnits
                                    PipeNo = JctObj(JctNo).PipeIndex(1)
                                    DiaNoz = PipeObj(PipeNo).Area(diaChangeEnum.diaSolverReduced)
                                    ' ValveType 3 reads output variable 27 instead of 29. Every
                                    ' other relief valve type reads 29.
                                    If .JReliefValve.ValveType = 3 Then
                                        GetJctOutputVars(rgFlowValues, 27, "lbm/sec", JctNo, True, -1, False, 3, True)
                                    Else
                                        GetJctOutputVars(rgFlowValues, 29, "lbm/sec", JctNo, True, -1, False, 3, True)
                                    End If
                                    tempDouble = Abs(rgFlowValues(JctNo))
                                    FlowVariable = FindFlowVariable(JctNo, PipeNo, .JReliefValve.FlowType, tempDouble, DiaNoz, -1)
                                    Select Case .JReliefValve.FlowType
                                        Case 0
                                            FlowVariable *= Convert_From_CFS(XUnits)
                                        Case 1
                                            FlowVariable *= Convert_from_lbm_s(XUnits, -1, -1, -1)
                                        Case 2
                                            FlowVariable *= Convert_From_FPS(XUnits)
                                        Case 3
                                            'Do nothing the conversion from fps to m3/s is not defined yet
                                    End Select
                                    If CDbl(FlowVariable) > GetSpecialOutputFlags(0, True) Then
                                        If FlowVariable < MinDataValue Then
                                            LowFlag = True
                                        ElseIf FlowVariable > MaxDataValue Then
                                            HighFlag = True
                                        End If
                                    End If
                                End If
                            End If
                        ' Orifices repeat the valve steps unchanged, using their JOrifice
                        ' settings.
                        Case JctTypeEnum.ORIFICE_JCT
                            If .JOrifice.LossType = 3 Then
                                RawDataIndex = RawDataManager.GetDataSetIndex(JctObj(JctNo).RawDataFileName)
                                If RawDataIndex > 0 Then
                                    MinDataValue = CType(RawDataManager.Item(RawDataIndex).GetMinXValue, Single)
                                    MaxDataValue = CType(RawDataManager.Item(RawDataIndex).GetMaxXValue, Single)
                                    XUnits = RawDataManager.Item(RawDataIndex).XUnits
                                    PipeNo = JctObj(JctNo).PipeIndex(1)
                                    DiaNoz = PipeObj(PipeNo).Area(diaChangeEnum.diaSolverReduced)
                                    GetJctOutputVars(rgFlowValues, 29, "lbm/sec", JctNo, True, -1, False, 3, True)
                                    tempDouble = Abs(rgFlowValues(JctNo))
                                    FlowVariable = FindFlowVariable(JctNo, PipeNo, .JOrifice.FlowType, tempDouble, DiaNoz, -1)
                                    Select Case .JOrifice.FlowType
                                        Case 0
                                            FlowVariable *= Convert_From_CFS(XUnits)
                                        Case 1
                                            FlowVariable *= Convert_from_lbm_s(XUnits, -1, -1, -1)
                                        Case 2
                                            FlowVariable *= Convert_From_FPS(XUnits)
                                        Case 3
                                            'Do nothing the conversion from fps to m3/s is not defined yet
                                    End Select
                                    If CDbl(FlowVariable) > GetSpecialOutputFlags(0, True) Then
                                        If FlowVariable < MinDataValue Then
                                            LowFlag = True
                                        ElseIf FlowVariable > MaxDataValue Then
                                            HighFlag = True
                                        End If
                                    End If
                                End If
                            End If
                        ' Venturis repeat the same steps, using their JVenturi settings.
                        Case JctTypeEnum.VENTURI
                            If .JVenturi.LossType = 3 Then
                                RawDataIndex = RawDataManager.GetDataSetIndex(JctObj(JctNo).RawDataFileName)
                                If RawDataIndex > 0 Then
                                    MinDataValue = CType(RawDataManager.Item(RawDataIndex).GetMinXValue, Single)
                                    MaxDataValue = CType(RawDataManager.Item(RawDataIndex).GetMaxXValue, Single)
                                    XUnits = RawDataManager.Item(RawDataIndex).XUnits
                                    PipeNo = JctObj(JctNo).PipeIndex(1)
                                    DiaNoz = PipeObj(PipeNo).Area(diaChangeEnum.diaSolverReduced)
                                    GetJctOutputVars(rgFlowValues, 29, "lbm/sec", JctNo, True, -1, False, 3, True)
                                    tempDouble = Abs(rgFlowValues(JctNo))
                                    FlowVariable = FindFlowVariable(JctNo, PipeNo, .JVenturi.FlowType, tempDouble, DiaNoz, -1)
                                    Select Case .JVenturi.FlowType
                                        Case 0
                                            FlowVariable *= Convert_From_CFS(XUnits)
                                        Case 1
                                            FlowVariable *= Convert_from_lbm_s(XUnits, -1, -1, -1)
                                        Case 2
                                            FlowVariable *= Convert_From_FPS(XUnits)
                                        Case 3
                                            'Do nothing the conversion from fps to m3/s is not defined yet
                                    End Select
                                    If CDbl(FlowVariable) > GetSpecialOutputFlags(0, True) Then
                                        If FlowVariable < MinDataValue Then
                                            LowFlag = True
                                        ElseIf FlowVariable > MaxDataValue Then
                                            HighFlag = True
                                        End If
                                    End If
                                End If
                            End If
                        ' Screens repeat the same steps, using their JScreen settings.
                        Case JctTypeEnum.SCREEN_JCT
                            If .JScreen.LossType = 3 Then
                                RawDataIndex = RawDataManager.GetDataSetIndex(JctObj(JctNo).RawDataFileName)
                                If RawDataIndex > 0 Then
                                    MinDataValue = CType(RawDataManager.Item(RawDataIndex).GetMinXValue, Single)
                                    MaxDataValue = CType(RawDataManager.Item(RawDataIndex).GetMaxXValue, Single)
                                    XUnits = RawDataManager.Item(RawDataIndex).XUnits
                                    PipeNo = JctObj(JctNo).PipeIndex(1)
                                    DiaNoz = PipeObj(PipeNo).Area(diaChangeEnum.diaSolverReduced)
                                    GetJctOutputVars(rgFlowValues, 29, "lbm/sec", JctNo, True, -1, False, 3, True)
                                    tempDouble = Abs(rgFlowValues(JctNo))
                                    FlowVariable = FindFlowVariable(JctNo, PipeNo, .JScreen.FlowType, tempDouble, DiaNoz, -1)
                                    Select Case .JScreen.FlowType
                                        Case 0
                                            FlowVariable *= Convert_From_CFS(XUnits)
                                        Case 1
                                            FlowVariable *= Convert_from_lbm_s(XUnits, -1, -1, -1)
                                        Case 2
                                            FlowVariable *= Convert_From_FPS(XUnits)
                                        Case 3
                                            'Do nothing the conversion from fps to m3/s is not defined yet
                                    End Select
                                    If CDbl(FlowVariable) > GetSpecialOutputFlags(0, True) Then
                                        If FlowVariable < MinDataValue Then
                                            LowFlag = True
                                        ElseIf FlowVariable > MaxDataValue Then
                                            HighFlag = True
                                        End If
                                    End If
                                End If
                            End If
                        ' Heat exchangers repeat the same steps, using their JHeatExch settings.
                        Case JctTypeEnum.HEAT_EXCHANGER
                            If .JHeatExch.LossType = 3 Then
                                RawDataIndex = RawDataManager.GetDataSetIndex(JctObj(JctNo).RawDataFileName)
                                If RawDataIndex > 0 Then
                                    MinDataValue = CType(RawDataManager.Item(RawDataIndex).GetMinXValue, Single)
                                    MaxDataValue = CType(RawDataManager.Item(RawDataIndex).GetMaxXValue, Single)
                                    XUnits = RawDataManager.Item(RawDataIndex).XUnits
                                    PipeNo = JctObj(JctNo).PipeIndex(1)
                                    DiaNoz = PipeObj(PipeNo).Area(diaChangeEnum.diaSolverReduced)
                                    GetJctOutputVars(rgFlowValues, 29, "lbm/sec", JctNo, True, -1, False, 3, True)
                                    tempDouble = Abs(rgFlowValues(JctNo))
                                    FlowVariable = FindFlowVariable(JctNo, PipeNo, .JHeatExch.FlowType, tempDouble, DiaNoz, -1)
                                    Select Case .JHeatExch.FlowType
                                        Case 0
                                            FlowVariable *= Convert_From_CFS(XUnits)
                                        Case 1
                                            FlowVariable *= Convert_from_lbm_s(XUnits, -1, -1, -1)
                                        Case 2
                                            FlowVariable *= Convert_From_FPS(XUnits)
                                        Case 3
                                            'Do nothing the conversion from fps to m3/s is not defined yet
                                    End Select
                                    If CDbl(FlowVariable) > GetSpecialOutputFlags(0, True) Then
                                        If FlowVariable < MinDataValue Then
                                            LowFlag = True
                                        ElseIf FlowVariable > MaxDataValue Then
                                            HighFlag = True
                                        End If
                                    End If
                                End If
                            End If
                        ' Spray junctions repeat the same steps, but the output variable read
                        ' depends on how many pipes are connected.
                        Case JctTypeEnum.SPRAY_JUNCT
                            If .JSpray.LossType = 3 Then
                                RawDataIndex = RawDataManager.GetDataSetIndex(JctObj(JctNo).RawDataFileName)
                                If RawDataIndex > 0 Then
                                    MinDataValue = CType(RawDataManager.Item(RawDataIndex).GetMinXValue, Single)
                                    MaxDataValue = CType(RawDataManager.Item(RawDataIndex).GetMaxXValue, Single)
                                    XUnits = RawDataManager.Item(RawDataIndex).XUnits
                                    PipeNo = JctObj(JctNo).PipeIndex(1)
                                    DiaNoz = PipeObj(PipeNo).Area(diaChangeEnum.diaSolverReduced)
                                    ' A spray junction with exactly one pipe reads variable 29.
                                    ' Any other pipe count reads variable 27.
                                    If .NumberOfPipes = 1 Then
                                        GetJctOutputVars(rgFlowValues, 29, "lbm/sec", JctNo, True, -1, False, 3, True)
                                    Else
                                        GetJctOutputVars(rgFlowValues, 27, "lbm/sec", JctNo, True, -1, False, 3, True)
                                    End If
                                    tempDouble = Abs(rgFlowValues(JctNo))
                                    FlowVariable = FindFlowVariable(JctNo, PipeNo, .JSpray.FlowType, tempDouble, DiaNoz, -1)
                                    Select Case .JSpray.FlowType
                                        Case 0
                                            FlowVariable *= Convert_From_CFS(XUnits)
                                        Case 1
                                            FlowVariable *= Convert_from_lbm_s(XUnits, -1, -1, -1)
                                        Case 2
                                            FlowVariable *= Convert_From_FPS(XUnits)
                                        Case 3
                                            'Do nothing the conversion from fps to m3/s is not defined yet
                                    End Select
                                    If CDbl(FlowVariable) > GetSpecialOutputFlags(0, True) Then
                                        If FlowVariable < MinDataValue Then
                                            LowFlag = True
                                        ElseIf FlowVariable > MaxDataValue Then
                                            HighFlag = True
                                        End If
                                    End If
                                End If
                            End If
                        ' General components repeat the same steps, using their JGenComp settings.
                        Case JctTypeEnum.GENERAL_COMP
                            If .JGenComp.LossType = 3 Then
                                RawDataIndex = RawDataManager.GetDataSetIndex(JctObj(JctNo).RawDataFileName)
                                If RawDataIndex > 0 Then
                                    MinDataValue = CType(RawDataManager.Item(RawDataIndex).GetMinXValue, Single)
                                    MaxDataValue = CType(RawDataManager.Item(RawDataIndex).GetMaxXValue, Single)
                                    XUnits = RawDataManager.Item(RawDataIndex).XUnits
                                    PipeNo = JctObj(JctNo).PipeIndex(1)
                                    DiaNoz = PipeObj(PipeNo).Area(diaChangeEnum.diaSolverReduced)
                                    GetJctOutputVars(rgFlowValues, 29, "lbm/sec", JctNo, True, -1, False, 3, True)
                                    tempDouble = Abs(rgFlowValues(JctNo))
                                    FlowVariable = FindFlowVariable(JctNo, PipeNo, .JGenComp.FlowType, tempDouble, DiaNoz, -1)
                                    Select Case .JGenComp.FlowType
                                        Case 0
                                            FlowVariable *= Convert_From_CFS(XUnits)
                                        Case 1
                                            FlowVariable *= Convert_from_lbm_s(XUnits, -1, -1, -1)
                                        Case 2
                                            FlowVariable *= Convert_From_FPS(XUnits)
                                        Case 3
                                            'Do nothing the conversion from fps to m3/s is not defined yet
                                    End Select
                                    If CDbl(FlowVariable) > GetSpecialOutputFlags(0, True) Then
                                        If FlowVariable < MinDataValue Then
                                            LowFlag = True
                                        ElseIf FlowVariable > MaxDataValue Then
                                            HighFlag = True
                                        End If
                                    End If
                                End If
                            End If
                    End Select
                End If
            End With

            ' Each junction adds at most one message, minimum or maximum. It is raised only after
            ' the type branch has finished, so every branch shares this reporting code.
            If LowFlag Then
                Dim MsgParameters As New List(Of String)
                MsgParameters.Add(JctObj(JctNo).NumberAndName(False, 1, False))
                ' FlowVariable still holds this junction's converted value, because a flag can
                ' only be True when it was computed on this pass.
                MsgParameters.Add(CommonStrings.ToSTR(FlowVariable))
                MsgParameters.Add(XUnits)
                ' The parameters are passed in order: the junction's number and name, the
                ' converted flow as text, and the curve's X units. The message is tied to the
                ' junction's Number.
                MessageManager.AddMessage(MessageMgr.messageTypeEnum.JctFlowRateMin, MsgParameters, JctObj(JctNo).Number, False)
            ElseIf HighFlag Then
                Dim MsgParameters As New List(Of String)
                MsgParameters.Add(JctObj(JctNo).NumberAndName(False, 1, False))
                MsgParameters.Add(CommonStrings.ToSTR(FlowVariable))
                MsgParameters.Add(XUnits)
                ' Same parameter layout as the low-flow message, but posted under the maximum
                ' message type.
                MessageManager.AddMessage(MessageMgr.messageTypeEnum.JctFlowRateMax, MsgParameters, JctObj(JctNo).Number, False)
            End If

        Next JctNo

    End Sub

    ''' <summary>
    ''' For each open pipe with a convective external model, the method first finds the applied
    ''' resistance that comes last in the pipe's resistance order and reads that resistance's bulk
    ''' and wall temperatures. It then branches on the HF_EXT convection coefficient type: forced,
    ''' free, or combined. Each branch compares its own quantity with fixed limits and adds at most
    ''' one warning per pipe.
    ''' </summary>
    Private Sub ChkConvectionCoefficientRanges()

        'This subroutine checks the ranges of values for the Prandtl and Reynolds numbers and
        'the ratio of pipe diameter to length based on Figure 3-2-8, pg 3-98 of EPRI NP-2233
        'SGSS User's Manual, March 1982.

        If Not IsHeatTransferModeled() Then Exit Sub

        ' ResIndx is the one value that carries from the ordering loop into the temperature lookup
        ' that follows it.
        Dim PipeNo As Integer, ctr As Integer, ResIndx As Integer, SectionIndx As Integer
        ' Sized so that index PipeNo is valid. Each GetPipeHTOutputVars call refills it, and only
        ' element PipeNo is read.
        Dim rgTempOutputValues(MaxPipeIndex) As Double
        ' The names do not match the contents: in the forced branch these variables hold inlet and
        ' outlet Prandtl and Reynolds values, and in the free and combined branches they also hold
        ' Grashof values.
        Dim ReTrans, ReLam, PrTrans, PrLam, Grashof As Single
        Dim FilmTemperature As Single, OutsideFilmTemp As Single
        Dim InstantBulkTemp As Single, InstantWallTemp As Single, SectionLength As Single
        Dim ODAmb As Single
        Dim LineFlg As Boolean, ShowMsg As Boolean

        ' Pipe indices run from 1 to MaxPipeIndex inclusive. Each pipe is checked on its own, and
        ' each case can add at most one message for it.
        For PipeNo = 1 To MaxPipeIndex

            'Ignore closed pipes
            If Not String.IsNullOrEmpty(PipeObj(PipeNo).PipeClosedBy) Then Continue For

            'We only need to check the film coefficients if the pipe has convective heat transfer
            If (PipeObj(PipeNo).HeatTransferModel = HT.Convection Or _
                PipeObj(PipeNo).HeatTransferModel = HT.Convection_HeatFlux Or _
                PipeObj(PipeNo).HeatTransferModel = HT.Convection_HeatTrace) _
                        And PipeObj(PipeNo).HTResistance(HTResist.HF_EXT).ConductivitySourceType = 1 Then

                'Find the source with the highest resistance order
                For ctr = HTResist.LIQ_EXT To HTResist.AMBIENT_EXT
                    ' HTResistanceOrder maps each position to a resistance. Because later
                    ' positions overwrite earlier ones, ResIndx ends as the applied resistance in
                    ' the last position. Example: if only the resistances at the second and fourth
                    ' positions are applied, the one at the fourth position is used.
                    If PipeObj(PipeNo).HTResistance(PipeObj(PipeNo).HTResistanceOrder(ctr)).Applied <> 0 Then
                        ResIndx = PipeObj(PipeNo).HTResistanceOrder(ctr)
                    End If
                Next ctr

                'Get the bulk and film temperature of the user-defined highest resistance order
                Select Case ResIndx
                    ' Liquid resistance reads output variables 4 (bulk) and 10 (wall) in degrees
                    ' Rankine.
                    Case HTResist.LIQ_EXT 'Liquid Bulk Temperature
                        GetPipeHTOutputVars(rgTempOutputValues, 4, "deg. R", PipeNo, False, True)
                        InstantBulkTemp = CType(rgTempOutputValues(PipeNo), Single)

                        GetPipeHTOutputVars(rgTempOutputValues, 10, "deg. R", PipeNo, False, True)
                        InstantWallTemp = CType(rgTempOutputValues(PipeNo), Single)

                    ' Gas resistance reads variables 5 and 11, the same pattern shifted by one.
                    Case HTResist.GAS_EXT
                        GetPipeHTOutputVars(rgTempOutputValues, 5, "deg. R", PipeNo, False, True)
                        InstantBulkTemp = CType(rgTempOutputValues(PipeNo), Single)

                        GetPipeHTOutputVars(rgTempOutputValues, 11, "deg. R", PipeNo, False, True)
                        InstantWallTemp = CType(rgTempOutputValues(PipeNo), Single)

                    ' Two-phase resistance reads variables 6 and 12.
                    Case HTResist.TWOPHASE_EXT
                        GetPipeHTOutputVars(rgTempOutputValues, 6, "deg. R", PipeNo, False, True)
                        InstantBulkTemp = CType(rgTempOutputValues(PipeNo), Single)

                        GetPipeHTOutputVars(rgTempOutputValues, 12, "deg. R", PipeNo, False, True)
                        InstantWallTemp = CType(rgTempOutputValues(PipeNo), Single)

                    ' Ambient resistance reads variables 7 and 13. A ResIndx value outside these
                    ' four cases leaves both temperatures unchanged.
                    Case HTResist.AMBIENT_EXT
                        GetPipeHTOutputVars(rgTempOutputValues, 7, "deg. R", PipeNo, False, True)
                        InstantBulkTemp = CType(rgTempOutputValues(PipeNo), Single)

                        GetPipeHTOutputVars(rgTempOutputValues, 13, "deg. R", PipeNo, False, True)
                        InstantWallTemp = CType(rgTempOutputValues(PipeNo), Single)


                End Select

                'We only need to check the conditions if the highest order resistance is convective
                If PipeObj(PipeNo).HTResistance(HTResist.HF_EXT).Applied Then

                    ' The coefficient is rounded to an Integer, and only 0, 1 and 2 lead to a
                    ' check. Any other value adds no message.
                    Select Case CInt(PipeObj(PipeNo).HTResistance(HTResist.HF_EXT).ConvectionCoeff)
                        Case 0 'Forced Convection
                            ' The inlet pair (Prandtl, Reynolds) and the outlet pair are each
                            ' multiplied in the test below.
                            ReTrans = PipeObj(PipeNo).Prandtl_Ext_Inlet
                            ReLam = PipeObj(PipeNo).Reynolds_Ext_Inlet
                            PrTrans = PipeObj(PipeNo).Prandtl_Ext_Outlet
                            PrLam = PipeObj(PipeNo).Reynolds_Ext_Outlet

                            'Calculate the product for the inlet and cell
                            If (ReTrans * ReLam < 0.2) Or (PrTrans * PrLam < 0.2) Then
                                'Prandtl-Reynolds number product is less than 0.2. Show message
                                Dim MsgParameters As New List(Of String)
                                MsgParameters.Add(PipeObj(PipeNo).NumberAndName(False, 1, False))
                                MessageManager.AddMessage(MessageMgr.messageTypeEnum.PrandtlReynoldsProductLow, MsgParameters, PipeObj(PipeNo).Number, False)
                            End If

                        ' Free convection multiplies Grashof by Prandtl at the inlet and again at
                        ' the outlet.
                        Case 1 'Free Convection
                            ReTrans = PipeObj(PipeNo).Prandtl_Ext_Inlet
                            Grashof = PipeObj(PipeNo).Grashof_Ext_Inlet
                            ' This inlet product is compared with the bounds 0.00001 and 1E12.
                            ' Both bounds are exclusive, so a value exactly on a limit passes.
                            Dim rTrans As Single = Grashof * ReTrans

                            PrTrans = PipeObj(PipeNo).Prandtl_Ext_Outlet
                            PrLam = PipeObj(PipeNo).Grashof_Ext_Outlet
                            ' The outlet product is computed the same way from the outlet Grashof
                            ' and Prandtl values. Example: 2E12 for either product exceeds the
                            ' upper limit and triggers the warning.
                            Dim rLam As Single = PrLam * PrTrans

                            'Calculate the product for the inlet and cell
                            If (rTrans < 0.00001) Or (rTrans > 1000000000000.0) Or (rLam < 0.00001) Or (rLam > 1000000000000.0) Then
                                'Raleighs number is not between 10^-5 and 10^12. Show message
                                Dim MsgParameters As New List(Of String)
                                MsgParameters.Add(PipeObj(PipeNo).NumberAndName(False, 1, False))
                                MessageManager.AddMessage(MessageMgr.messageTypeEnum.RayleighsOutsideRange, MsgParameters, PipeObj(PipeNo).Number, False)
                            End If

                        ' The combined case compares a diameter-like value from Calc_ODAmb against
                        ' the length of one wall section, at the inlet and at the outlet.
                        Case 2 'Forced and free conv. comnbined with losing convection off a cylander
                            ' Despite its name, this holds the section length: the total length in
                            ' feet divided by the number of wall sections. Example: 100 ft over 10
                            ' sections gives 10.
                            OutsideFilmTemp = PipeObj(PipeNo).LengthTotalFeet / PipeObj(PipeNo).PipeWallHT.NumSections
                            ' Calc_ODAmb supplies the numerator of the ratio tested below.
                            ODAmb = Calc_ODAmb(PipeObj(PipeNo))

                            Grashof = PipeObj(PipeNo).Grashof_Ext_Inlet
                            PrLam = PipeObj(PipeNo).Grashof_Ext_Outlet

                            ' The limit is 35 divided by the fourth root of Grashof, checked for
                            ' the inlet and the outlet. Example: Grashof 1E8 has a fourth root of
                            ' 100, so the limit is 0.35. ODAmb 2 over a 10 ft section gives 0.2,
                            ' which is below the limit and raises the warning.
                            If ((ODAmb / OutsideFilmTemp) < (35.0 / (Grashof ^ 0.25))) Or ((ODAmb / OutsideFilmTemp) < (35.0 / (PrLam ^ 0.25))) Then
                                'Pipe diameter to section length ratio is too small. Show message
                                Dim MsgParameters As New List(Of String)
                                MsgParameters.Add(PipeObj(PipeNo).NumberAndName(False, 1, False))
                                ' The ratio message is tied to the pipe's Number and carries only
                                ' its number and name.
                                MessageManager.AddMessage(MessageMgr.messageTypeEnum.PipeDiamLenRatio, MsgParameters, PipeObj(PipeNo).Number, False)
                            End If


                    End Select

                End If

            End If
        Next PipeNo

    End Sub

End Module
