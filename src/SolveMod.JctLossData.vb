Option Compare Text
Option Strict Off
Option Explicit On

Partial Module SolveMod

    ''' <summary>
    ''' Sets the per-junction loss constants in JctConstant and the related curve fits, tables and
    ''' spray resistances that the solver reads. A LocalJctIndex above zero handles that one
    ''' junction only. Zero (the default) or a negative value handles every junction from 1 to
    ''' MaxJctIndex. With SetAll False this is a lighter pass. Curve-fit and table setup,
    ''' pipe-specific K values, known-flow K, the 3-way divert setpoint and all sprinkler work are
    ''' skipped, so their earlier values stay as they were.
    ''' </summary>
    Friend Sub SetJctLossData(Optional ByVal LocalJctIndex As Integer = 0, Optional ByRef SetAll As Boolean = True, Optional ByRef UpdateSTP As Boolean = False)

        'SetJctLossData routine sets up all arrays needed by the solver to calculate pressure change across a junction.

        Dim j, BPPipe As Integer
        ' CvVal also carries a Kv value in the control-valve Kv branch. It is reassigned before
        ' each read, so nothing carries over between junctions.
        Dim CvVal, OpenPct, JctReduction As Single
        ' Five curve-fit coefficients, usually already multiplied by the junction's
        ' LossMultiplierValue. The array is shared by every junction and refilled before each use.
        ' The relief-valve branch reads it again after SetupJctVarLoss, so it must still hold that
        ' valve's values at that point.
        Dim CurveFitVectorE(4) As Single
        Dim DSNum, StartJct, EndJct As Integer
        Dim ConcatLoss, OrificeCurrentPipeAreaRatio As Single
        Dim tJct As JunctionCommon

        ' Any index of zero or below means the full pass. If MaxJctIndex is below 1, the loop body
        ' never runs.
        If LocalJctIndex > 0 Then
            StartJct = LocalJctIndex
            EndJct = LocalJctIndex
        Else
            StartJct = 1
            EndJct = MaxJctIndex
        End If

        For j = StartJct To EndJct
            tJct = JctObj(j)
            ' The area refresh runs before the type-specific setup. A full pass refreshes every
            ' junction. A partial pass refreshes only junctions that already have a positive loss
            ' area and whose BaseAreaType is at or below baseareaDownstream. This relies on the
            ' enum order.
            If SetAll = True Then
                tJct.UpdatePipeAreaForLoss(diaChangeEnum.diaSolverReduced)
            Else
                If tJct.PipeAreaForLossSqFt > 0 Then
                    If tJct.SpecificJunctionType.BaseAreaType <= BaseAreaTypeEnum.baseareaDownstream Then
                        tJct.UpdatePipeAreaForLoss(diaChangeEnum.diaSolverReduced)
                    End If
                End If
            End If
            Select Case tJct.JctType

                Case JunctionTypes.frictionLoss, JunctionTypes.contractionLoss
                    ' Dividing by the square of BaseAreaRatio rescales K. For example, K = 0.5
                    ' with a ratio of 0.5 gives 0.5 / 0.25 = 2.0, and a ratio of 1 leaves K
                    ' unchanged. A ratio of zero gives infinity rather than an error, because this
                    ' is floating-point division.
                    JctConstant(j, 0) = tJct.JAreaChange(diaChangeEnum.diaSolver) / tJct.BaseAreaRatio ^ 2.0F
                Case JunctionTypes.bypass
                    'all of the setup for a bypass is done separately in Setup_Bypass
                Case JunctionTypes.pipeSpecific
                    'don't change K during solve - either read in, or user input at time K was entered
                    If SetAll = True Then SetPipeSpecificJctKValues(j)
                Case JunctionTypes.cvLoss
                    With tJct.JCheckValve
                        Select Case .LossType
                            Case checkValveLossTypeEnum.lossTypeCvKnown
                                ' The reference pipe is the first connected pipe when its signed
                                ' index is positive, otherwise the second. The Cv-to-K conversion
                                ' is based on that pipe.
                                If JctObj(j).PipeIndexSigned(1) > 0 Then
                                    BPPipe = JctObj(j).PipeIndex(1)
                                Else
                                    BPPipe = JctObj(j).PipeIndex(2)
                                End If
                                ' The multiplier is applied to the converted K, not to Cv.
                                JctConstant(j, 0) = K_From_Cv_Fathom(BPPipe, .LossValue(diaChangeEnum.diaInput)) * .LossMultiplierValue
                            Case checkValveLossTypeEnum.lossTypeKvKnown
                                If JctObj(j).PipeIndexSigned(1) > 0 Then
                                    BPPipe = JctObj(j).PipeIndex(1)
                                Else
                                    BPPipe = JctObj(j).PipeIndex(2)
                                End If
                                JctConstant(j, 0) = K_From_Kv_Fathom(BPPipe, .LossValue(diaChangeEnum.diaInput)) * .LossMultiplierValue
                            Case checkValveLossTypeEnum.lossTypekKnown
                                JctConstant(j, 0) = .LossValue(diaChangeEnum.diaInput) / (JctObj(j).BaseAreaRatio ^ 2.0F) * .LossMultiplierValue
                            Case checkValveLossTypeEnum.lossTypeVariable, checkValveLossTypeEnum.lossTypeVariableTable
                                'the K for this junction is changing during the solve
                                If SetAll = True And .CurveFitType <> checkValveFitTypeEnum.CheckTableSimple Then
                                    For DSNum = 0 To 4
                                        CurveFitVectorE(DSNum) = .CurveFitConstant(DSNum) * .LossMultiplierValue
                                    Next DSNum
                                    SetupJctVarLoss(j, .LossType, .FlowType, .FlowUnits, .PressureType, .PressureUnits, CurveFitVectorE)
                                ElseIf SetAll = True And .CurveFitType = checkValveFitTypeEnum.CheckTableSimple Then
                                    ' DSNum is reused here as a data-set index. When no data set
                                    ' matches the file name (index of zero or below), nothing is
                                    ' prepared and no error is raised.
                                    DSNum = RawDataManager.GetDataSetIndex(JctObj(j).RawDataFileName)
                                    If DSNum > 0 Then RawDataManager.Item(DSNum).SetupArraysInSolverUnits(-1.0F, -1.0F, -1.0F, False)
                                End If
                        End Select
                    End With
                Case JunctionTypes.diaChangeJct
                    With tJct.JControlValve
                        ' Valves other than the 3-way divert are given their fully open K. The
                        ' 3-way divert instead stores a control setpoint in JctConstant(j, 0), and
                        ' only on a full pass.
                        If .ValveType <> controlValveTypeEnum.controlValve3WayDivert Then
                            If JctObj(j).PipeIndexSigned(1) > 0 Then
                                BPPipe = JctObj(j).PipeIndex(1)
                            Else
                                BPPipe = JctObj(j).PipeIndex(2)
                            End If
                            Select Case .LossType
                                Case controlValveLossTypeEnum.valveLosscv
                                    If .CvKvFromTable = 0 Then
                                        CvVal = .FullOpenLoss
                                        OpenPct = .FullOpenXt
                                    Else
                                        ' A tabulated valve reads its Cv at 100 percent opening.
                                        CvVal = .OpenPctInfo.GetInterpolatedValue(100, 1, True, False, 0) 'fully open
                                    End If
                                    JctConstant(j, 0) = K_From_Cv_Fathom(BPPipe, CvVal)

                                Case controlValveLossTypeEnum.valveLosskv
                                    If .CvKvFromTable = 0 Then
                                        CvVal = .FullOpenLoss
                                        OpenPct = .FullOpenXt
                                    Else
                                        CvVal = .OpenPctInfo.GetInterpolatedValue(100, 1, True, False, 0) 'fully open
                                    End If
                                    JctConstant(j, 0) = K_From_Kv_Fathom(BPPipe, CvVal)
                                Case controlValveLossTypeEnum.valveLossk
                                    JctConstant(j, 0) = .FullOpenLoss
                                Case Else
                                    ' Any other loss type gives no loss.
                                    JctConstant(j, 0) = 0.0F
                            End Select
                        ElseIf .ValveType = controlValveTypeEnum.controlValve3WayDivert And SetAll = True Then
                            ' Without control units the setpoint is zero.
                            If UnitsExist(.ControlUnits) Then
                                If .ControlType = controlTypeEnum.ControlStpPressure Then
                                    ' For stagnation-pressure control the value is in length
                                    ' units. It is converted to feet and then to pressure through
                                    ' HToP on the first pipe, using the module-level G.
                                    JctConstant(j, 0) = HToP(JctObj(j).PipeIndex(1), G, True, False) * (Convert_To_Feet(.ControlUnits) * .ControlValue)
                                Else
                                    JctConstant(j, 0) = ConvertPressure(.ControlValue, .ControlUnits, "", -1.0F)
                                End If
                            Else
                                JctConstant(j, 0) = 0.0F
                            End If
                        End If
                    End With
                Case JunctionTypes.junctionOpen
                    'this junction has zero pressure change, so there is nothing to constain
                Case JunctionTypes.junctionElbow
                    With tJct.JElbow
                        ' This elbow type with R/D in [0.5, 1) is the only case using
                        ' K_Bend_Miller_Smooth. It needs the bend pipe's OutputFlowPipe.
                        If .ElbowType = elbowLossTypeEnum.ellLabel95 And .R_D < 1 And .R_D >= 0.5 Then
                            'special case - R/D between 0.5 and 1
                            If JctObj(j).PipeIndexSigned(1) > 0 Then
                                BPPipe = JctObj(j).PipeIndex(1)
                            Else
                                BPPipe = JctObj(j).PipeIndex(2)
                            End If
                            JctConstant(j, 0) = K_Bend_Miller_Smooth(j, BPPipe, PipeObj(BPPipe).OutputFlowPipe) / (tJct.BaseAreaRatio ^ 2.0F) 'the K_Bend_Miller_Smooth routine returns a solver K
                        ' These standard elbows take the solver-side loss value with no
                        ' multiplier. All other elbow types take the input value times the
                        ' multiplier.
                        ElseIf .ElbowType = elbowLossTypeEnum.ell90 Or .ElbowType = elbowLossTypeEnum.ell45 Or .ElbowType = elbowLossTypeEnum.ellGeneric Then
                            JctConstant(j, 0) = .LossValue(diaChangeEnum.diaSolver) / (tJct.BaseAreaRatio ^ 2.0F)
                        Else
                            JctConstant(j, 0) = .LossValue(diaChangeEnum.diaInput) / (tJct.BaseAreaRatio ^ 2.0F) * .LossMultiplierValue
                        End If
                    End With
                Case JunctionTypes.flowRateKnown
                    'don't change K during solve - either read in, or calculated once and stored
                    If SetAll = True Then
                        ' Set only on a full pass, and not scaled by any multiplier.
                        JctConstant(j, 0) = tJct.JFlowKnown.LossValue / (tJct.BaseAreaRatio ^ 2.0F)
                    End If
                Case JunctionTypes.groundHeat
                    'all of the setup for a ground heat is done separately in Setup_Ground_Heat
                Case JunctionTypes.mainEnergy
                    'there is no thermal loss
                Case JunctionTypes.genericComponent
                    With tJct.JGenComp
                        Select Case .LossType
                            Case genCompLossEnum.lossTypekKnown
                                JctConstant(j, 0) = .LossValue(diaChangeEnum.diaInput) / (JctObj(j).BaseAreaRatio ^ 2.0F) * .LossMultiplierValue
                            Case genCompLossEnum.lossTypeCurveFit, genCompLossEnum.lossTypeVariableK
                                'the K for this junction is changing during the solve
                                If SetAll = True And .CurveFitType <> genCompFitTypeEnum.GenCompTableSimple Then
                                    For DSNum = 0 To 4
                                        CurveFitVectorE(DSNum) = .CurveFitConstant(DSNum) * .LossMultiplierValue
                                    Next DSNum
                                    SetupJctVarLoss(j, .LossType, .FlowType, .FlowUnits, .PressureType, .PressureUnits, CurveFitVectorE)
                                ElseIf SetAll = True And tJct.JGenComp.CurveFitType = genCompFitTypeEnum.GenCompTableSimple Then
                                    DSNum = RawDataManager.GetDataSetIndex(JctObj(j).RawDataFileName)
                                    If DSNum > 0 Then RawDataManager.Item(DSNum).SetupArraysInSolverUnits(-1.0F, -1.0F, -1.0F, False)
                                End If
                        End Select
                    End With
                Case JunctionTypes.heatExchanger
                    With tJct.JHeatExch
                        Select Case .LossType
                            Case HeatExchanger.heatXLossEnum.lossTypekKnown
                                JctConstant(j, 0) = .LossValue(diaChangeEnum.diaInput) / (JctObj(j).BaseAreaRatio ^ 2.0F) * .LossMultiplierValue
                            Case HeatExchanger.heatXLossEnum.lossTypeCurveFit, HeatExchanger.heatXLossEnum.lossTypeVariableK
                                'the K for this junction is changing during the solve
                                If SetAll = True And .CurveFitType <> heatXFitTypeEnum.HXTableSimple Then
                                    For DSNum = 0 To 4
                                        CurveFitVectorE(DSNum) = .CurveFitConstant(DSNum) * .LossMultiplierValue
                                    Next DSNum
                                    SetupJctVarLoss(j, .LossType, .FlowType, .FlowUnits, .PressureType, .PressureUnits, CurveFitVectorE)
                                ElseIf SetAll = True And tJct.JHeatExch.CurveFitType = heatXFitTypeEnum.HXTableSimple Then
                                    DSNum = RawDataManager.GetDataSetIndex(JctObj(j).RawDataFileName)
                                    If DSNum > 0 Then RawDataManager.Item(DSNum).SetupArraysInSolverUnits(-1.0F, -1.0F, -1.0F, False)
                                End If
                        End Select
                    End With
                Case JunctionTypes.junctionIsentropic
                    'no thermal losses
                Case JunctionTypes.jctThermalOnly
                    'all of the setup for a jctThermalOnly is done separately in Setup_thermal_only
                Case JunctionTypes.orificeLoss
                    With tJct.JOrifice
                        ' This test relies on the enum order: every orifice type numbered at or
                        ' below orifModelDP uses the lumped K.
                        If .OrificeType <= orificeTypeEnum.orifModelDP Then
                            'for the DP meter and the lumped loss types
                            JctConstant(j, 0) = .LossValue(diaChangeEnum.diaSolver) / (JctObj(j).BaseAreaRatio ^ 2.0F) * .LossMultiplierValue
                        ElseIf .OrificeType = orificeTypeEnum.orifFLO Then
                            'for a DP meter
                            If UnitsExist(.FlowAreaUnits) Then
                                ' Area ratio of the orifice to the reduced area of the first pipe.
                                ' For example, 0.02 / 0.05 gives 0.4. Without area units the ratio
                                ' is taken as 1.
                                OrificeCurrentPipeAreaRatio = .FlowAreaSolver / PipeObj(JctObj(j).PipeIndex(1)).Area(diaChangeEnum.diaSolverReduced)
                            Else
                                OrificeCurrentPipeAreaRatio = 1.0F
                            End If
                            Select Case .LossType
                                Case FLOBasicTypeEnum.lossTypeCdKnown
                                    JctConstant(j, 0) = K_Orifice_From_Cd(.LossValue(diaChangeEnum.diaInput), OrificeCurrentPipeAreaRatio) * .LossMultiplierValue
                                Case FLOBasicTypeEnum.lossTypekKnown
                                    JctConstant(j, 0) = .LossValue(diaChangeEnum.diaInput) / (JctObj(j).BaseAreaRatio ^ 2.0F) * .LossMultiplierValue
                                Case FLOBasicTypeEnum.lossTypeCurveFit, FLOBasicTypeEnum.lossTypeVariableK
                                    'the K for this junction is changing during the solve
                                    If SetAll = True And tJct.JOrifice.CurveFitType <> orifFitTypeEnum.OrifTableSimple Then
                                        For DSNum = 0 To 4
                                            CurveFitVectorE(DSNum) = .CurveFitConstant(DSNum) * .LossMultiplierValue
                                        Next DSNum
                                        SetupJctVarLoss(j, .LossType, .FlowType, .FlowUnits, .PressureType, .PressureUnits, CurveFitVectorE)
                                    ElseIf SetAll = True And tJct.JOrifice.CurveFitType = orifFitTypeEnum.OrifTableSimple Then
                                        DSNum = RawDataManager.GetDataSetIndex(JctObj(j).RawDataFileName)
                                        If DSNum > 0 Then RawDataManager.Item(DSNum).SetupArraysInSolverUnits(-1.0F, -1.0F, -1.0F, False)
                                    End If
                            End Select
                        End If
                    End With
                Case JunctionTypes.pipeEnd, JunctionTypes.pipeEndWithInput
                    'for pipe end types 1 (pipe to plenum) & 3 (reservoir to plenum, these are solver-internal types
                    '   0 (plenum to pipe) & 2 (plenum to reservoir with vapor pool), the K value is a function of area ratio
                    '           and is constant during the solve - will only need to be calculated when the input changes
                    If SetAll = True Then SetPipeSpecificJctKValues(j)
                Case JunctionTypes.boundaryWithStagnation
                    'there is no pressure loss
                Case JunctionTypes.reliefValve
                    With tJct.JReliefValve
                        Select Case .LossType
                            Case reliefValveLossTypeEnum.lossTypeCvKnown
                                If JctObj(j).PipeIndexSigned(1) > 0 Then
                                    BPPipe = JctObj(j).PipeIndex(1)
                                Else
                                    BPPipe = JctObj(j).PipeIndex(2)
                                End If
                                JctConstant(j, 0) = K_From_Cv_Fathom(BPPipe, .LossValue(diaChangeEnum.diaInput)) * .LossMultiplierValue
                                If .ValveType = reliefValveTypeEnum.valveSpray Then
                                    ' Spray resistance falls as the square of Cv times the
                                    ' multiplier, so a multiplier of 2 cuts RSpray to a quarter.
                                    ' This branch does not check SetAll, so RSpray and MDotSpray
                                    ' are recomputed on every call using the current AvgRhoAtJct
                                    ' and SumFlowAtJct.
                                    .RSpray = 1 / ((.LossValue(diaChangeEnum.diaInput) * .LossMultiplierValue) ^ 2.0F * AvgRhoAtJct(j) * 62.375 * 0.00222801 ^ 2.0F)
                                    .MDotSpray = SumFlowAtJct(j)
                                End If
                            Case reliefValveLossTypeEnum.lossTypeKvKnown
                                If JctObj(j).PipeIndexSigned(1) > 0 Then
                                    BPPipe = JctObj(j).PipeIndex(1)
                                Else
                                    BPPipe = JctObj(j).PipeIndex(2)
                                End If
                                JctConstant(j, 0) = K_From_Kv_Fathom(BPPipe, .LossValue(diaChangeEnum.diaInput)) * .LossMultiplierValue
                                If .ValveType = reliefValveTypeEnum.valveSpray Then
                                    ' Kv is turned into Cv first so that the same spray formula
                                    ' applies.
                                    CvVal = Kv_To_Cv(.LossValue(diaChangeEnum.diaInput))
                                    .RSpray = 1 / ((CvVal * .LossMultiplierValue) ^ 2.0F * AvgRhoAtJct(j) * 62.375 * 0.00222801 ^ 2.0F)
                                    .MDotSpray = SumFlowAtJct(j)
                                End If

                            Case reliefValveLossTypeEnum.lossTypekKnown
                                JctConstant(j, 0) = .LossValue(diaChangeEnum.diaInput) / (JctObj(j).BaseAreaRatio ^ 2.0F) * .LossMultiplierValue
                                If .ValveType = reliefValveTypeEnum.valveSpray Then
                                    If JctObj(j).PipeIndexSigned(1) > 0 Then
                                        BPPipe = JctObj(j).PipeIndex(1)
                                    Else
                                        BPPipe = JctObj(j).PipeIndex(2)
                                    End If
                                    ' This back-converts the K stored just above, which already
                                    ' includes the multiplier and the area scaling. That is why no
                                    ' multiplier appears in the next line, and why the K line must
                                    ' run first.
                                    CvVal = Cv_From_K_Fathom(BPPipe, JctConstant(j, 0), diaChangeEnum.diaSolverReduced)
                                    .RSpray = 1 / (CvVal ^ 2.0F * AvgRhoAtJct(j) * 62.375 * 0.00222801 ^ 2.0F)
                                    .MDotSpray = SumFlowAtJct(j)
                                End If

                            Case reliefValveLossTypeEnum.lossTypeCurveFit, reliefValveLossTypeEnum.lossTypeVariableKHandbook, reliefValveLossTypeEnum.lossTypeCurveFitTable, reliefValveLossTypeEnum.lossTypeVariableK
                                'the K for this junction is changing during the solve
                                If SetAll = True And .CurveFitType <> reliefValveFitTypeEnum.RVTableSimple Then
                                    For DSNum = 0 To 4
                                        CurveFitVectorE(DSNum) = .CurveFitConstant(DSNum) * .LossMultiplierValue
                                    Next DSNum
                                    SetupJctVarLoss(j, .LossType, .FlowType, .FlowUnits, .PressureType, .PressureUnits, CurveFitVectorE)

                                    ' For these two loss types the writes below come after
                                    ' SetupJctVarLoss, so JctConstant(j, 0..4) ends up holding the
                                    ' stored coefficients times ConcatLoss. Other pressure types
                                    ' leave JctConstant untouched here.
                                    If .LossType = reliefValveLossTypeEnum.lossTypeCurveFitTable Or .LossType = reliefValveLossTypeEnum.lossTypeVariableKHandbook Then
                                        Select Case .PressureType 'factor to remove from K in order to use h,p
                                            Case reliefValvePressureTypeEnum.valveDeltaPPressure
                                                'divide by fluid density (same as multiply by specific weight) at STP (Convert to hp at STP)
                                                ConcatLoss = HToP(JctObj(j).PipeIndex(1), 32.17404F, True, False) * Convert_To_Feet(.PressureUnits)  ' Converts "hp" to "hstp"
                                                For DSNum = 0 To 4
                                                    JctConstant(j, DSNum) = ConcatLoss * CurveFitVectorE(DSNum)
                                                Next DSNum
                                            Case reliefValvePressureTypeEnum.valveGaugePressure
                                                ConcatLoss = ConvertPressure(1.0F, .PressureUnits, "psid", -1.0F) 'this converts pressure to ft^2/sec^2
                                                For DSNum = 0 To 4
                                                    JctConstant(j, DSNum) = ConcatLoss * CurveFitVectorE(DSNum)
                                                Next DSNum
                                        End Select
                                    End If
                                    If .ValveType = reliefValveTypeEnum.valveSpray Then
                                        ' The design factor applies only to junctions that have an
                                        ' equation number. A zero resistance is then replaced by
                                        ' 1.
                                        If JctObj(j).JctEqnNumber > 0 Then .RSpray = JctObj(j).DesignFactor * .RSpray
                                        If .RSpray = 0 Then .RSpray = 1.0F
                                        .MDotSpray = SumFlowAtJct(j)
                                    End If
                                ElseIf SetAll = True And .CurveFitType = reliefValveFitTypeEnum.RVTableSimple Then
                                    DSNum = RawDataManager.GetDataSetIndex(JctObj(j).RawDataFileName)
                                    If DSNum > 0 Then RawDataManager.Item(DSNum).SetupArraysInSolverUnits(-1.0F, -1.0F, -1.0F, False)
                                End If
                            Case reliefValveLossTypeEnum.lossTypeOrificeBasic
                                If UnitsExist(.FlowAreaUnits) Then
                                    OrificeCurrentPipeAreaRatio = .FlowAreaSolver / PipeObj(JctObj(j).PipeIndex(1)).Area(diaChangeEnum.diaSolverReduced)
                                Else
                                    OrificeCurrentPipeAreaRatio = 1.0F
                                End If

                                ' Same area-ratio rule as the orifice: the first pipe's reduced
                                ' area, with a ratio of 1 when there are no area units.
                                JctConstant(j, 0) = K_Orifice_From_Cd(.LossValue(diaChangeEnum.diaInput), OrificeCurrentPipeAreaRatio) * .LossMultiplierValue
                                If .ValveType = reliefValveTypeEnum.valveSpray Then
                                    If JctObj(j).PipeIndexSigned(1) > 0 Then
                                        BPPipe = JctObj(j).PipeIndex(1)
                                    Else
                                        BPPipe = JctObj(j).PipeIndex(2)
                                    End If
                                    ' As in the K-known case, the Cv is derived from the stored K,
                                    ' which already carries the multiplier.
                                    CvVal = Cv_From_K_Fathom(BPPipe, JctConstant(j, 0), diaChangeEnum.diaSolverReduced)
                                    .RSpray = 1 / (CvVal ^ 2.0F * AvgRhoAtJct(j) * 62.375 * 0.00222801 ^ 2.0F)
                                    .MDotSpray = SumFlowAtJct(j)
                                End If

                        End Select
                    End With
                Case JunctionTypes.pipeSpecificHdl
                    'don't change K during solve - either read in, or user input at time K was entered
                    If SetAll = True Then SetPipeSpecificJctKValues(j)
                Case JunctionTypes.screen
                    With tJct.JScreen
                        Select Case .LossType
                            Case ScreenLossTypeEnum.lossTypekKnown
                                ' This relies on the enum order: screen types numbered below
                                ' straightScreen take the solver-side loss value.
                                If .ScreenType < straightScreenTypeEnum.straightScreen Then
                                    'this line of code does not make sense, but I am leaving it as is for legacy reasons
                                    JctConstant(j, 0) = .LossValue(diaChangeEnum.diaSolver) / (JctObj(j).BaseAreaRatio ^ 2.0F) * .LossMultiplierValue
                                Else
                                    JctConstant(j, 0) = .LossValue(diaChangeEnum.diaInput) / (JctObj(j).BaseAreaRatio ^ 2.0F) * .LossMultiplierValue
                                End If
                            Case ScreenLossTypeEnum.lossTypeCurveFit, ScreenLossTypeEnum.lossTypeVariableK
                                'the K for this junction is changing during the solve
                                If SetAll = True And .CurveFitType <> screenFITypeEnum.ScreenTableSimple Then
                                    For DSNum = 0 To 4
                                        CurveFitVectorE(DSNum) = .CurveFitConstant(DSNum) * .LossMultiplierValue
                                    Next DSNum
                                    SetupJctVarLoss(j, .LossType, .FlowType, .FlowUnits, .PressureType, .PressureUnits, CurveFitVectorE)
                                ElseIf SetAll = True And tJct.JScreen.CurveFitType = screenFITypeEnum.ScreenTableSimple Then
                                    DSNum = RawDataManager.GetDataSetIndex(JctObj(j).RawDataFileName)
                                    If DSNum > 0 Then RawDataManager.Item(DSNum).SetupArraysInSolverUnits(-1.0F, -1.0F, -1.0F, False)
                                End If
                        End Select
                    End With
                Case JunctionTypes.sprinkler
                    With tJct.JSpray
                        If SetAll Then
                            'this call reads the arrays with the specific reductions from the pipe-specific data file
                            SetPipeSpecificJctKValues(j)
                            ' Sprinkler work runs only on a full pass, and pipe-specific values
                            ' are read first. The CdA type also needs flow-area units, while the
                            ' sprinkler type does not.
                            If (.LossType = SprayTypeEnum.lossTypeCdA And UnitsExist(.FlowAreaUnits)) Or .LossType = SprayTypeEnum.lossTypeSprinkler Then
                                'this branch of the code is going to calculate what the effective CdA for the spray head is going to be
                                'this N/A for the old Spraylight code or when the spray head is closed
                                'if old code - quit so that we maintain the correct(?) values of rSpray based on results of the Fathom spray head pressure relationships
                                If .LossType = SprayTypeEnum.lossTypeCdA Then
                                    ' The enclosing condition guarantees that one of these two
                                    ' branches runs, so JctReduction always holds this junction's
                                    ' own CdA.
                                    JctReduction = .SprayCdA
                                ElseIf .LossType = SprayTypeEnum.lossTypeSprinkler Then
                                    JctReduction = .SprinklerCdA
                                End If
                                ' The closed check comes first, so a closed head gets -1 even when
                                ' its CdA is positive. An open head also needs CdA > 0 and
                                ' SpecialConditionSolver <> 1. In the formula, dividing by
                                ' 0.08333333 squared multiplies by about 144. For example, CdA
                                ' 0.01 and density 1 give 2 * 0.0001 * 32.17404 * 144 ≈ 0.927, so
                                ' RSpray ≈ 1.079.
                                If Not String.IsNullOrEmpty(JctObj(j).JctClosedBy) Then
                                    'this junction is closed
                                    'if there is a lookup table specifying CdA as a function of valve opening
                                    '   then rSpray has already been updated based on the opening percentage
                                    .RSpray = -1.0!
                                ElseIf JctReduction > 0 And JctObj(j).SpecialConditionSolver <> 1 And String.IsNullOrEmpty(JctObj(j).JctClosedBy) Then
                                    'the spray head is open and there is a CdA for it - calculate the r_Spray that equates the calculated mdot (using the pressure from the solution from the
                                    'previous solver iteration) to the calculated mdot using the implied pressure loss for the calculated mdot using CdA
                                    'the value of the pressure loss corresponding to the calculated mdot is given by the equation below

                                    .RSpray = 1 / (2 * JctReduction ^ 2.0F * AvgRhoAtJct(j) * 32.17404 / 0.08333333 ^ 2.0F)
                                    ' The design factor is applied only when the junction has an
                                    ' equation number.
                                    If JctObj(j).JctEqnNumber > 0 Then .RSpray = JctObj(j).DesignFactor * .RSpray
                                Else
                                    'spray head is closed - make rSpray negative so that we don't use a junction constant and use mass = 0
                                    .RSpray = -1.0!
                                End If
                            ElseIf UnitsExist(.FlowUnits) And .LossType = SprayTypeEnum.lossTypeStaticCurveFit Then
                                'the flow is a function of the pressure drop
                                'fathom changes the sign of k to force flow to match the loss equation
                                'so as to not break the code, we are not going to use a negative k (changing k changes the direction of flow we want)
                                'so, here, the r_Spray parameter will be negative make mdot negative (and then positive, after it flips the sign)
                                'let the code calculate the r_spray based on the k value - done below
                                If SetAll = True And .CurveFitType <> sprayFitTypeEnum.SprayTableSimple Then
                                    ' Unlike the other curve fits, these coefficients are not
                                    ' multiplied by a loss multiplier.
                                    For DSNum = 0 To 4
                                        CurveFitVectorE(DSNum) = .CurveFitConstant(DSNum)
                                    Next DSNum
                                    SetupJctVarLoss(j, .LossType, .FlowType, .FlowUnits, .PressureType, .PressureUnits, CurveFitVectorE)
                                ElseIf SetAll = True And tJct.JSpray.CurveFitType = sprayFitTypeEnum.SprayTableSimple Then
                                    DSNum = RawDataManager.GetDataSetIndex(JctObj(j).RawDataFileName)
                                    If DSNum > 0 Then RawDataManager.Item(DSNum).SetupArraysInSolverUnits(-1.0F, -1.0F, -1.0F, False)
                                End If
                                ' Zero is replaced by 1 after the design factor, so this path
                                ' never leaves a zero RSpray.
                                If JctObj(j).JctEqnNumber > 0 Then .RSpray = JctObj(j).DesignFactor * .RSpray
                                If .RSpray = 0 Then .RSpray = 1.0F
                            Else
                                'this is the condition that happens during initialization
                                .RSpray = 1
                            End If

                        End If
                    End With
                Case JunctionTypes.stagnationPressure
                    'this is an endpoint and there is no pressure change
                Case JunctionTypes.innerBoundary
                    'this is an isentropic node without a pressure loss
                Case JunctionTypes.valve
                    With tJct.JValve
                        Select Case .LossType
                            Case valveLossTypeEnum.lossTypeCvKnown
                                If JctObj(j).PipeIndexSigned(1) > 0 Then
                                    BPPipe = JctObj(j).PipeIndex(1)
                                Else
                                    BPPipe = JctObj(j).PipeIndex(2)
                                End If
                                JctConstant(j, 0) = K_From_Cv_Fathom(BPPipe, .LossValue(diaChangeEnum.diaInput)) * .LossMultiplierValue
                            Case valveLossTypeEnum.lossTypeKvKnown
                                If JctObj(j).PipeIndexSigned(1) > 0 Then
                                    BPPipe = JctObj(j).PipeIndex(1)
                                Else
                                    BPPipe = JctObj(j).PipeIndex(2)
                                End If
                                JctConstant(j, 0) = K_From_Kv_Fathom(BPPipe, .LossValue(diaChangeEnum.diaInput)) * .LossMultiplierValue
                            Case valveLossTypeEnum.lossTypekKnown, valveLossTypeEnum.lossTypeVariableK
                                ' Handbook valves use the solver-side loss value, and all others
                                ' use the input value. Both take the multiplier and the area
                                ' scaling.
                                If .ValveSource = valveSourceEnum.valveSourceHandbook Then
                                    JctConstant(j, 0) = .LossValue(diaChangeEnum.diaSolver) / (JctObj(j).BaseAreaRatio ^ 2.0F) * .LossMultiplierValue
                                Else
                                    JctConstant(j, 0) = .LossValue(diaChangeEnum.diaInput) / (JctObj(j).BaseAreaRatio ^ 2.0F) * .LossMultiplierValue
                                End If
                            Case valveLossTypeEnum.lossTypeCurveFit, valveLossTypeEnum.lossTypeVariableKHandbook
                                'the K for this junction is changing during the solve
                                If SetAll = True And .CurveFitType <> valveFitTypeEnum.ValveTableSimple Then
                                    For DSNum = 0 To 4
                                        CurveFitVectorE(DSNum) = .CurveFitConstant(DSNum) * .LossMultiplierValue
                                    Next DSNum
                                    SetupJctVarLoss(j, .LossType, .FlowType, .FlowUnits, .PressureType, .PressureUnits, CurveFitVectorE)
                                ElseIf SetAll = True And tJct.JValve.CurveFitType = valveFitTypeEnum.ValveTableSimple Then
                                    DSNum = RawDataManager.GetDataSetIndex(JctObj(j).RawDataFileName)
                                    If DSNum > 0 Then RawDataManager.Item(DSNum).SetupArraysInSolverUnits(-1.0F, -1.0F, -1.0F, False)
                                End If
                            Case valveLossTypeEnum.lossTypeDrillingMudCurveFit
                                'there are no additional parameters to setup - everything is done using the Bin and exponents on the tube elements
                            Case valveLossTypeEnum.lossTypeStatoilCurveFit
                                'there are no additional parameters to setup - everything is done using the Bin and exponents on the tube elements
                            Case valveLossTypeEnum.lossTypeStatic2CurveFit
                                'there are no additional parameters to setup - everything is done using the Bin and exponents on the tube elements
                            Case valveLossTypeEnum.lossTypeDynamicCurveFit
                                'there are no additional parameters to setup - everything is done using the Bin and exponents on the tube elements
                        End Select
                    End With
                Case JunctionTypes.venturi
                    With tJct.JVenturi
                        If UnitsExist(.FlowAreaUnits) Then
                            ' The venturi area is converted from its own units here. The ratio is
                            ' always taken against the first pipe, whatever the sign of its index.
                            OrificeCurrentPipeAreaRatio = Convert_To_Feet_Squared(.FlowAreaUnits) * .FlowArea / PipeObj(JctObj(j).PipeIndex(1)).Area(diaChangeEnum.diaSolverReduced)
                        Else
                            OrificeCurrentPipeAreaRatio = 1.0F
                        End If
                        Select Case .LossType
                            Case venturiLossTypeEnum.lossVenturiCdKnown
                                JctConstant(j, 0) = K_Orifice_From_Cd(.LossValue(diaChangeEnum.diaInput), OrificeCurrentPipeAreaRatio) * .LossMultiplierValue
                            Case venturiLossTypeEnum.lossVenturikKnown
                                JctConstant(j, 0) = .LossValue(diaChangeEnum.diaInput) / (JctObj(j).BaseAreaRatio ^ 2.0F) * .LossMultiplierValue
                            Case venturiLossTypeEnum.lossVenturiCurveFit, venturiLossTypeEnum.lossVenturiVariableK
                                'the K for this junction is changing during the solve
                                If SetAll = True And .CurveFitType <> venturiFitTypeEnum.VenturiTableSimple Then
                                    For DSNum = 0 To 4
                                        CurveFitVectorE(DSNum) = .CurveFitConstant(DSNum) * .LossMultiplierValue
                                    Next DSNum
                                    SetupJctVarLoss(j, .LossType, .FlowType, .FlowUnits, .PressureType, .PressureUnits, CurveFitVectorE)
                                ElseIf SetAll = True And tJct.JVenturi.CurveFitType = venturiFitTypeEnum.VenturiTableSimple Then
                                    DSNum = RawDataManager.GetDataSetIndex(JctObj(j).RawDataFileName)
                                    If DSNum > 0 Then RawDataManager.Item(DSNum).SetupArraysInSolverUnits(-1.0F, -1.0F, -1.0F, False)
                                End If
                        End Select
                    End With
                Case JunctionTypes.superHeat
                    'there are no pressure losses
                Case JunctionTypes.outputFlow
                    'all of the setup for an output flow is done separately in Setup_output_flow
            End Select
        Next j

    End Sub 'Set_Jct_Loss_Data

End Module
