' Fills TempArray with one pump summary quantity, chosen by OutType, for a range of output rows,
' and converts it from internal units to the requested Units when ConvertUnits is True. For each
' row, GetPumpSumJctIndexOrValueFromOutFile either returns a positive junction index in
' ObjDataIndex, or hands back a stored value in SpecFlag. With a junction index, the value is
' computed from the live JctObj and PipeObj data and the solver arrays. Results greater than the
' notCalculatedValue threshold from GetSpecialOutputFlags are treated as numbers and scaled;
' anything at or below it is passed on unchanged as a special flag. Derived quantities such as the
' NPSH margins and the reliability factors call this same routine recursively for their parts, so
' TimeStep and the row range are settled before any case runs.
Option Strict Off
Option Explicit On

Partial Module SolveMod

    ''' <summary>
    ''' Index selects the rows. A positive value is one row, -1 means every row of MSPumpSumOutput,
    ''' and any other value means rows 1 to NumDataObjs. TempArray must already be sized for the
    ''' largest row written, and entries outside the range keep their old contents. RowPumpIndex is
    ''' passed through to the lookups and also gives the junction output row for stored pressure
    ''' rows. TimeStep is ByVal, so the adjustments made below stay local to this call and the
    ''' recursive calls it makes.
    ''' </summary>
    Friend Sub GetPumpSumOutputVars(ByRef NumDataObjs As Integer, ByRef RowPumpIndex() As Integer, ByRef TempArray() As Double, ByRef OutType As pumpsumOutputEnum, ByRef Units As String, ByRef Index As Integer, ByRef ViscDataExist As Boolean, Optional ByRef ConvertUnits As Boolean = True, Optional ByVal TimeStep As Integer = -1, Optional ByVal UseOutputFile As Boolean = False)
        Dim n As Integer, ObjDataIndex As Integer, StartIdx As Integer, EndIdx As Integer, SpecFlag As Double
        ' Single-precision factor from internal units to output units. When ConvertUnits is False
        ' it is set to 1 below, and most cases leave it there. When ConvertUnits is True, each
        ' case assigns its own factor before its loop, or per row where the factor depends on the
        ' attached pipe.
        Dim JctConversionFactor As Single
        Dim FromLocationPres As Single, ToLocationPres As Single, VariableLocationUse As Integer
        Dim ArrayIdx As Integer, PresVal As Integer
        Dim PipeIdx As Integer
        ' Holds the relative pump speed in the efficiency and power cases, and is reused to hold
        ' the POR percentage limit in the POR case.
        Dim PumpSpeed As Single
        Dim PressureVal As Double
        ' Holds a volume flow in the percent-of-BEP and RFq cases. In the pressure-rise and head
        ' cases it holds the solver's junction pressure change instead.
        Dim FlowRate As Double
        Dim BEPFlowRate As Single
        ' Running product of the three reliability factors in the total reliability factor case.
        Dim ValueIdx3D1 As Double
        ' Holds the AOR lower or upper flow limit read from the current pump configuration.
        Dim AccHeadCurveMargin As Single
        ' Working copy of UseOutputFile that is passed to every lookup helper as its file flag.
        ' For analysis types other than steady and waterhammer transient, it is switched on
        ' whenever a time step of zero or more is in effect.
        Dim BooleanParam As Boolean = UseOutputFile

        'Retrieve the information being asked for
        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Or FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH Then
            ' Steady and waterhammer runs ignore the caller's TimeStep. Only the all-rows request
            ' (Index -1) with UseOutputFile set uses step 0; every other request uses -1. For
            ' example, Index 5 with TimeStep 12 ends up with TimeStep -1.
            If Index = -1 Then
                If UseOutputFile Then
                    TimeStep = 0
                Else
                    TimeStep = -1
                End If
            Else
                TimeStep = -1
            End If
        Else
            ' When no step was passed but file values are wanted, the step currently selected in
            ' the output form is used.
            If TimeStep = -1 And BooleanParam Then TimeStep = FORMOutput.CurrentStep
            ' Any step of zero or more forces the file flag on, even when the caller passed
            ' UseOutputFile False.
            If TimeStep >= 0 Then
                BooleanParam = True
            End If
        End If

        ' Worked example: Index 3 writes only TempArray(3), Index -1 writes rows 1 to
        ' MSPumpSumOutput.NumItems, and Index 0 writes rows 1 to NumDataObjs.
        If Index > 0 Then
            StartIdx = Index
            EndIdx = Index
        ElseIf Index = -1 Then
            StartIdx = 1
            EndIdx = MSPumpSumOutput.NumItems
        Else
            StartIdx = 1
            EndIdx = NumDataObjs
        End If

        'Variable to allow converting from internal units to output units
        If ConvertUnits = False Then
            JctConversionFactor = 1
        End If

        'there is probably an easier way to do this - but what happens is that the base value for each different type of calculated variable
        ' is compared to a few special conditions. then the code proceeds to convert the value to the proper output units if needed.
        'so this code uses a common routine and passes in a Basecalc and then this routine does the unit conversion if selected
        'some different pump output and element input can be handled with this routine. 
        Select Case OutType
            ' Volume flow is taken from the first pipe attached to the pump junction: its output
            ' flow divided by its density. A closed valve, or a junction closed by another
            ' element, gives 0 here rather than a special flag.
            Case pumpsumOutputEnum.pumpsumVolumeFlow
                If ConvertUnits Then JctConversionFactor = Convert_From_CFS(Units)
                For n = StartIdx To EndIdx
                    ' The lookup fills ObjDataIndex and SpecFlag for row n, and the enum is passed
                    ' as an integer item code. Each per-row loop below starts with this call, so
                    ' ObjDataIndex refers to the current row before it is tested.
                    GetPumpSumJctIndexOrValueFromOutFile(Index, n, RowPumpIndex, CInteger(OutType, False), TimeStep, BooleanParam, ObjDataIndex, SpecFlag)
                    ' A positive index means live junction data is used. Otherwise the value for
                    ' the row comes back in SpecFlag.
                    If ObjDataIndex > 0 Then
                        If JctObj(ObjDataIndex).SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionClosedValve Or JctObj(ObjDataIndex).JctClosedBy <> "" Then
                            TempArray(n) = 0
                        Else
                            PipeIdx = JctObj(ObjDataIndex).PipeIndex(1)
                            ' Example: an output flow of 124.8 over a density of 62.4 gives 2.
                            ' With ConvertUnits False the factor of 1 leaves it at 2.
                            TempArray(n) = JctConversionFactor * PipeObj(PipeIdx).OutputFlowPipe / PipeObj(PipeIdx).rho
                        End If
                    Else
                        ' Stored values are multiplied here with no threshold test, unlike most
                        ' cases below.
                        TempArray(n) = JctConversionFactor * SpecFlag
                    End If
                Next n
            Case pumpsumOutputEnum.pumpsumMassFlow
                ' Mass flow is the pipe output flow itself, so there is no density division as in
                ' the volume flow case.
                If ConvertUnits Then JctConversionFactor = Convert_from_lbm_s(Units, -1, -1, -1)

                For n = StartIdx To EndIdx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, n, RowPumpIndex, CInteger(OutType, False), TimeStep, BooleanParam, ObjDataIndex, SpecFlag)
                    If ObjDataIndex > 0 Then
                        If JctObj(ObjDataIndex).SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionClosedValve Or JctObj(ObjDataIndex).JctClosedBy <> "" Then
                            TempArray(n) = 0
                        Else
                            PipeIdx = JctObj(ObjDataIndex).PipeIndex(1)
                            TempArray(n) = JctConversionFactor * PipeObj(PipeIdx).OutputFlowPipe
                        End If
                    Else

                        ' When all scenarios are displayed and the row belongs to a scenario other
                        ' than the current one, units accepted by IsStdNormFlow give the
                        ' not-available flag. Continue For then skips the scaling for that row.
                        If ComponentData.OutputData.MultiScenDisplay = JctMultiScenarioDisplayEnum.DisplayAllScenarios Then
                            If MSOutputScenarioIndex(MSPumpSumOutput.MSOutScenIndex(n)) <> ComponentData.ScenarioMgr.CurrentNumber Then 'if not the current scenario then the output data variable is the last calculated for that scenario and is a future value for the current scenario. 
                                If IsStdNormFlow(Units) Then 'NScFD or SCFD both have no output
                                    TempArray(n) = GetSpecialOutputFlags(GlobalDeclarations.SpecialValueEnum.notAvailableValue, False)
                                    Continue For
                                End If
                            End If
                        End If

                        TempArray(n) = JctConversionFactor * SpecFlag
                    End If
                Next n

            ' Pressure rise. Here a closed valve gives the not-available flag, whereas the flow
            ' cases above give 0. Live rows are converted through ConvertPressure, and the
            ' JctConversionFactor set here is used only for stored rows.
            Case pumpsumOutputEnum.pumpsumDP
                If ConvertUnits Then JctConversionFactor = Convert_From_psid(Units)

                For n = StartIdx To EndIdx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, n, RowPumpIndex, CInteger(OutType, False), TimeStep, BooleanParam, ObjDataIndex, SpecFlag)
                    If ObjDataIndex > 0 Then 'valid data index if variable is a junction
                        With JctObj(ObjDataIndex)
                            If .SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionClosedValve Then
                                TempArray(n) = GetSpecialOutputFlags(GlobalDeclarations.SpecialValueEnum.notAvailableValue, False)
                            ElseIf .SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionConstantPRV Then
                                ' For constant-pressure valves the solver's junction pressure
                                ' change is read directly into the variable named FlowRate. Values
                                ' at or below the notCalculatedValue threshold are flags and are
                                ' copied out untouched.
                                FlowRate = DP_Jct(ObjDataIndex)
                                If FlowRate > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                                    ' The rise is the negated drop net of the hydrostatic part.
                                    ' With DP_Jct -50 and DP_JctHydro -2, PressureVal = -(-50 -
                                    ' -2) = 48.
                                    PressureVal = -(DP_Jct(ObjDataIndex) - DP_JctHydro(ObjDataIndex))
                                    If ConvertUnits = True Then
                                        ' ConvertPressure gets an empty source-unit string and -1.
                                        ' When ConvertUnits is False, the internal pressure is
                                        ' stored as is.
                                        TempArray(n) = ConvertPressure(PressureVal, "", Units, -1)
                                    Else
                                        TempArray(n) = PressureVal
                                    End If
                                Else
                                    TempArray(n) = FlowRate
                                End If
                            ' Fixed-flow and control-flow pumps take the same solver-array path as
                            ' the constant-pressure valve, rather than a pump curve.
                            ElseIf .JPump.IsFixedFlowPump Or .JPump.IsControlFlowPump Then

                                FlowRate = DP_Jct(ObjDataIndex)
                                If FlowRate > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                                    PressureVal = -(FlowRate - DP_JctHydro(ObjDataIndex))
                                    If ConvertUnits = True Then
                                        TempArray(n) = ConvertPressure(PressureVal, "", Units, -1)
                                    Else
                                        TempArray(n) = PressureVal
                                    End If
                                Else
                                    TempArray(n) = FlowRate
                                End If
                            Else
                                PipeIdx = .PipeIndex(1)
                                ' Category 4 pumps also use the solver arrays. Other pumps
                                ' evaluate PumpDP at the output flow of the first attached pipe,
                                ' so their rise follows the pump curve at the solved flow.
                                If .JPump.PumpCategory = 4 Then
                                    PressureVal = -(DP_Jct(ObjDataIndex) - DP_JctHydro(ObjDataIndex))
                                Else
                                    PressureVal = PumpDP(ObjDataIndex, PipeObj(PipeIdx).OutputFlowPipe, False, False, -1, False, False)
                                End If
                                If ConvertUnits = True Then
                                    TempArray(n) = ConvertPressure(PressureVal, "", Units, -1)
                                Else
                                    TempArray(n) = PressureVal
                                End If
                            End If
                        End With
                    Else
                        ' Stored values above the threshold get the factor from Convert_From_psid,
                        ' and flags pass through unchanged.
                        If CDbl(SpecFlag) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                            TempArray(n) = JctConversionFactor * SpecFlag
                        Else
                            TempArray(n) = SpecFlag
                        End If
                    End If
                Next n

            ' Head has no case-level factor. It is set per row because PToH depends on the pipe,
            ' and it turns the same pressure changes used in the rise case into head.
            Case pumpsumOutputEnum.pumpsumDH
                For n = StartIdx To EndIdx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, n, RowPumpIndex, CInteger(OutType, False), TimeStep, BooleanParam, ObjDataIndex, SpecFlag)
                    If ObjDataIndex > 0 Then 'valid data index if variable is a junction
                        PipeIdx = JctObj(ObjDataIndex).PipeIndex(1)
                        If ConvertUnits = True Then
                            ' The factor is the length conversion times the pipe's
                            ' pressure-to-head ratio for gravity G. For example, a PToH of 2 and a
                            ' length factor of 1 turn a rise of 10 into a head of 20.
                            JctConversionFactor = Convert_From_Feet(Units) * PToH(PipeIdx, G)
                        Else
                            JctConversionFactor = PToH(PipeIdx, G)
                        End If
                        With JctObj(ObjDataIndex)
                            If .SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionClosedValve Then
                                TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.notAvailableValue, False)
                            ElseIf .SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionConstantPRV Then
                                FlowRate = DP_Jct(ObjDataIndex)
                                If FlowRate > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                                    ' Same negated drop-minus-hydrostatic value as the rise case,
                                    ' multiplied by the per-row head factor. Flags are copied
                                    ' unchanged.
                                    TempArray(n) = JctConversionFactor * -(DP_Jct(ObjDataIndex) - DP_JctHydro(ObjDataIndex))
                                Else
                                    TempArray(n) = FlowRate
                                End If
                            ElseIf JctObj(ObjDataIndex).JPump.IsFixedFlowPump Or JctObj(ObjDataIndex).JPump.IsControlFlowPump Then
                                FlowRate = DP_Jct(ObjDataIndex)
                                If FlowRate > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                                    TempArray(n) = JctConversionFactor * -(DP_Jct(ObjDataIndex) - DP_JctHydro(ObjDataIndex))
                                Else
                                    TempArray(n) = FlowRate
                                End If
                            Else
                                If JctObj(ObjDataIndex).JPump.PumpCategory = 4 Then
                                    TempArray(n) = JctConversionFactor * -(DP_Jct(ObjDataIndex) - DP_JctHydro(ObjDataIndex))
                                Else
                                    ' Pumps other than category 4 take the PumpDP curve value at
                                    ' the pipe's solved flow and multiply it by the per-row head
                                    ' factor.
                                    TempArray(n) = JctConversionFactor * PumpDP(ObjDataIndex, PipeObj(PipeIdx).OutputFlowPipe, False, False, -1, False, False)
                                End If
                            End If
                        End With
                    Else
                        ' Stored rows get only the length factor, with no PToH term, because there
                        ' is no junction to pick a pipe from.
                        If ConvertUnits = True Then JctConversionFactor = Convert_From_Feet(Units) Else JctConversionFactor = 1

                        If CDbl(SpecFlag) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                            TempArray(n) = JctConversionFactor * SpecFlag
                        Else
                            TempArray(n) = SpecFlag
                        End If
                    End If
                Next n

            ' Efficiency for a closed-valve, constant-pressure or closed-by junction is not
            ' available. For category 4 pumps only the pump efficiency is evaluated. The other
            ' pumps read the value from their curve after it has been refreshed.
            Case pumpsumOutputEnum.pumpsumOverallEff, pumpsumOutputEnum.pumpsumPumpEff, pumpsumOutputEnum.pumpsumMotorEff, pumpsumOutputEnum.pumpsumVFDEff
                'efficiency variables are a value between zero and one and are output as fraction
                If ConvertUnits = True Then JctConversionFactor = Convert_From_decimal(Units)
                For n = StartIdx To EndIdx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, n, RowPumpIndex, CInteger(OutType, False), TimeStep, BooleanParam, ObjDataIndex, SpecFlag)
                    If ObjDataIndex > 0 Then 'valid data index if variable is a junction
                        PipeIdx = JctObj(ObjDataIndex).PipeIndex(1)
                        With JctObj(ObjDataIndex)
                            If .SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionClosedValve Or .SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionConstantPRV Or .JctClosedBy <> "" Then
                                TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.notAvailableValue, False)
                            ElseIf .JPump.PumpCategory = 4 And OutType <> pumpsumOutputEnum.pumpsumPumpEff Then
                                TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.notAvailableValue, False) 'cant get other pump info for Control pumps
                            Else
                                With JctObj(ObjDataIndex).JPump
                                    ' GetPowerEffValueAt is called only after UpdatePumpCurveData,
                                    ' so that it works from curve data for the speed just returned
                                    ' by GetPumpSpeed and the solver impeller size and ratio.
                                    PumpSpeed = GetPumpSpeed(ObjDataIndex, False)
                                    .UpdatePumpCurveData(.ImpellerSizeSolver, .ImpellerRatioSolver, PumpSpeed, .PumpCH, .PumpCQ, .PumpCE)
                                End With
                                TempArray(n) = JctObj(ObjDataIndex).JPump.GetPowerEffValueAt(OutType, PipeIdx, ViscDataExist, False, True, True)
                                ' Only real values are scaled, so a flag returned by the pump is
                                ' kept. For example, an efficiency of 0.75 with a factor of 100
                                ' gives 75.
                                If TempArray(n) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                                    TempArray(n) = JctConversionFactor * TempArray(n)
                                End If
                            End If

                            'efficiency variables should never be negative -  this in cases where the jct output is a large negative flow
                            If TempArray(n) < 0 Then TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.notAvailableValue, False)
                        End With
                    Else
                        ' Stored efficiencies above the threshold get the decimal factor, and
                        ' flags pass through unchanged.
                        If CDbl(SpecFlag) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                            TempArray(n) = JctConversionFactor * SpecFlag
                        Else
                            TempArray(n) = SpecFlag
                        End If
                    End If
                Next n

            ' Relative speed uses Convert_From_decimal, so a speed of 0.9 becomes 90 when the
            ' factor is 100. Closed-valve and constant-pressure junctions report 0 rather than a
            ' flag.
            Case pumpsumOutputEnum.pumpsumSpeed
                If ConvertUnits = True Then JctConversionFactor = Convert_From_decimal(Units)

                For n = StartIdx To EndIdx 'output overall is consistent between iterations
                    GetPumpSumJctIndexOrValueFromOutFile(Index, n, RowPumpIndex, CInteger(OutType, False), TimeStep, BooleanParam, ObjDataIndex, SpecFlag)
                    If ObjDataIndex > 0 Then 'valid data index if variable is a junction
                        With JctObj(ObjDataIndex)
                            If .SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionClosedValve Or .SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionConstantPRV Then
                                TempArray(n) = 0
                            ElseIf JctObj(ObjDataIndex).JPump.PumpType <> PumpTypeEnum.pumpTypeStandard Then
                                TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.NotDefinedValue, False) 'only standard pumps have impeller size and speed ratios
                            Else
                                ' A tripped control pump with no flow reports its speed as pipe
                                ' output flow over the no-load mass flow: 5 over 10 gives 0.5.
                                ' Every other standard pump reports GetPumpSpeed.
                                If JctObj(ObjDataIndex).JPump.PumpCategory = GlobalDeclarations.PumpCategoryEnum.Control AndAlso JctObj(ObjDataIndex).ModelStatus = ModelStatusEnum.ControlNoFlowTripPump Then
                                    PipeIdx = JctObj(ObjDataIndex).PipeIndex(1)
                                    TempArray(n) = JctConversionFactor * PipeObj(PipeIdx).OutputFlowPipe / JctObj(ObjDataIndex).JPump.NoLoadMassFlow
                                Else
                                    TempArray(n) = JctConversionFactor * GetPumpSpeed(ObjDataIndex, False)
                                End If
                            End If
                        End With
                    Else
                        If CDbl(SpecFlag) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                            TempArray(n) = JctConversionFactor * SpecFlag
                        Else
                            TempArray(n) = SpecFlag
                        End If
                    End If
                Next n
            ' Power for closed-valve and constant-pressure junctions is flagged. Unlike the
            ' efficiency case, a junction closed by another element is still evaluated. Category 4
            ' pumps only give the overall power.
            Case pumpsumOutputEnum.pumpsumOverallPower, pumpsumOutputEnum.pumpsumIdealPower, pumpsumOutputEnum.pumpsumShaftPower, pumpsumOutputEnum.pumpsumMotorPower
                'The power output variables result from efficiency * Flow rate * delta P
                'they will produce large negative numbers for high flows at closed valves
                If ConvertUnits = True Then
                    JctConversionFactor = Convert_From_Btu_p_s(Units)
                End If
                For n = StartIdx To EndIdx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, n, RowPumpIndex, CInteger(OutType, False), TimeStep, BooleanParam, ObjDataIndex, SpecFlag)
                    If ObjDataIndex > 0 Then 'valid data index if variable is a junction
                        PipeIdx = JctObj(ObjDataIndex).PipeIndex(1)
                        With JctObj(ObjDataIndex)
                            If .SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionClosedValve Or .SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionConstantPRV Then
                                TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.notAvailableValue, False)
                            ElseIf .JPump.PumpCategory = 4 And OutType <> pumpsumOutputEnum.pumpsumOverallPower Then
                                TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.notAvailableValue, False) 'cant get other pump info for Control pumps
                            Else
                                If .JPump.PumpCategory = 4 Then
                                    With .JPump
                                        ' A tripped control pump reports zero power, which the
                                        ' negative-value check after this branch leaves alone.
                                        If JctObj(ObjDataIndex).ModelStatus = ModelStatusEnum.ControlNoFlowTripPump Then
                                            TempArray(n) = 0
                                        Else
                                            ' For category 4, power is evaluated per pump. The
                                            ' total pipe flow is split evenly over
                                            ' NumberParallelPumps, so 30 over 3 pumps gives 10 per
                                            ' pump.
                                            TempArray(n) = .GetPumpPower(PipeObj(PipeIdx).OutputFlowPipe / .NumberParallelPumps)
                                        End If
                                    End With
                                Else
                                    With .JPump
                                        ' Same curve refresh as the efficiency case, but
                                        ' GetPowerEffValueAt receives False for its last three
                                        ' flags here.
                                        PumpSpeed = GetPumpSpeed(ObjDataIndex, False)
                                        .UpdatePumpCurveData(.ImpellerSizeSolver, .ImpellerRatioSolver, PumpSpeed, .PumpCH, .PumpCQ, .PumpCE)
                                    End With
                                    TempArray(n) = .JPump.GetPowerEffValueAt(OutType, PipeIdx, ViscDataExist, False, False, False)
                                End If
                                ' Scaling happens before the negative check. A negative live value
                                ' from a pump other than category 4 is replaced by a flag whatever
                                ' the factor, while category 4 results keep their sign.
                                If TempArray(n) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                                    TempArray(n) = JctConversionFactor * TempArray(n)
                                End If
                            End If

                            'negative values might indicate a pump handbook no performance data point - but not for control pumps
                            If TempArray(n) < 0 AndAlso .JPump.PumpCategory <> 4 Then TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.notAvailableValue, False)
                        End With
                    Else
                        If CDbl(SpecFlag) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                            TempArray(n) = JctConversionFactor * SpecFlag
                        Else
                            TempArray(n) = SpecFlag
                        End If
                    End If
                Next n

            ' Best-efficiency flow comes from GetBEP with no speed adjustment and is scaled by the
            ' volume flow factor. Non-standard pumps and control pumps are not defined.
            Case pumpsumOutputEnum.pumpsumBEP
                If ConvertUnits = True Then JctConversionFactor = Convert_From_CFS(Units)

                For n = StartIdx To EndIdx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, n, RowPumpIndex, CInteger(OutType, False), TimeStep, BooleanParam, ObjDataIndex, SpecFlag)
                    If ObjDataIndex > 0 Then 'valid data index if variable is a junction
                        PipeIdx = JctObj(ObjDataIndex).PipeIndex(1)
                        With JctObj(ObjDataIndex)
                            If JctObj(ObjDataIndex).SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionClosedValve Or JctObj(ObjDataIndex).SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionConstantPRV Or JctObj(ObjDataIndex).JctClosedBy <> "" Then
                                TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.notAvailableValue, False)
                            ElseIf .JPump.PumpType <> PumpTypeEnum.pumpTypeStandard Then
                                TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.NotDefinedValue, False)
                            ElseIf .JPump.PumpCategory = PumpCategoryEnum.Control Then
                                TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.NotDefinedValue, False)
                            Else
                                ' GetBEP is called with PumpSpeedEnum.None. Its result is scaled
                                ' only when it is above the threshold.
                                TempArray(n) = .JPump.GetBEP(Graph.AORPORProcessor.PumpSpeedEnum.None)
                                If TempArray(n) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                                    TempArray(n) = JctConversionFactor * TempArray(n)
                                End If
                            End If

                            If TempArray(n) < 0 Then TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.notAvailableValue, False)
                        End With
                    Else
                        If CDbl(SpecFlag) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                            TempArray(n) = JctConversionFactor * SpecFlag
                        Else
                            TempArray(n) = SpecFlag
                        End If
                    End If
                Next n

            ' Percent of BEP is the actual volume flow divided by the BEP flow, times the decimal
            ' factor. A flow of 2 with a BEP of 2.5 gives 0.8, or 80 with a factor of 100.
            Case pumpsumOutputEnum.pumpsumPctBEP
                If ConvertUnits = True Then JctConversionFactor = Convert_From_decimal(Units)

                For n = StartIdx To EndIdx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, n, RowPumpIndex, CInteger(OutType, False), TimeStep, BooleanParam, ObjDataIndex, SpecFlag)
                    If ObjDataIndex > 0 Then 'valid data index if variable is a junction
                        PipeIdx = JctObj(ObjDataIndex).PipeIndex(1)
                        With JctObj(ObjDataIndex)
                            If JctObj(ObjDataIndex).SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionClosedValve Or JctObj(ObjDataIndex).SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionConstantPRV Or JctObj(ObjDataIndex).JctClosedBy <> "" Then
                                TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.notAvailableValue, False)
                            ElseIf .JPump.PumpType <> PumpTypeEnum.pumpTypeStandard Then
                                TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.NotDefinedValue, False)
                            ElseIf .JPump.PumpCategory = PumpCategoryEnum.Control Then 'ignore control pumps
                                TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.NotDefinedValue, False)
                            Else
                                ' The flow is read before TempArray(n) is reused to hold the BEP.
                                FlowRate = PipeObj(PipeIdx).OutputFlowPipe / PipeObj(PipeIdx).rho
                                TempArray(n) = .JPump.GetBEP(Graph.AORPORProcessor.PumpSpeedEnum.None)
                                ' A zero or flagged BEP gives the not-defined flag, so the
                                ' division below never divides by zero.
                                If TempArray(n) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) And TempArray(n) <> 0 Then
                                    TempArray(n) = JctConversionFactor * FlowRate / TempArray(n)
                                Else
                                    TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.NotDefinedValue, False)
                                End If
                            End If

                            If TempArray(n) < 0 Then TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.notAvailableValue, False)
                        End With
                    Else
                        If CDbl(SpecFlag) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                            TempArray(n) = JctConversionFactor * SpecFlag
                        Else
                            TempArray(n) = SpecFlag
                        End If
                    End If
                Next n

            ' NPSH available needs vapour data for the junction's fluid; without it the row is not
            ' defined. Unlike the NPSHR case, a junction closed by another element is not checked
            ' here.
            Case pumpsumOutputEnum.pumpsumNPSHA
                If ConvertUnits = True Then JctConversionFactor = Convert_From_Feet(Units)

                For n = StartIdx To EndIdx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, n, RowPumpIndex, CInteger(OutType, False), TimeStep, BooleanParam, ObjDataIndex, SpecFlag)
                    If ObjDataIndex > 0 Then 'valid data index if variable is a junction  
                        With JctObj(ObjDataIndex)
                            If VaporDataExists(JctObj(ObjDataIndex).FluidIndex) Then
                                If .SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionClosedValve Or .SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionConstantPRV Then
                                    TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.notAvailableValue, False)
                                ElseIf JctObj(ObjDataIndex).JPump.PumpCategory = PumpCategoryEnum.Control Then 'ignore control pumps
                                    TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.NotDefinedValue, False)
                                Else
                                    'use c constant based form of equations for part B
                                    'since cavitation margins evaluated against c const method
                                    'regardless of option setting
                                    TempArray(n) = CalcNPSHA(ObjDataIndex, False)
                                    ' With a nonzero G the value is scaled as a length; with G of
                                    ' zero it is converted as a pressure instead. The case-level
                                    ' factor is used only for stored rows.
                                    If ConvertUnits = True Then
                                        If G <> 0 Then
                                            TempArray(n) = Convert_From_Feet(Units) * TempArray(n)
                                        Else
                                            TempArray(n) = ConvertPressure(TempArray(n), "", Units, -1)
                                        End If
                                    End If
                                End If
                            Else
                                TempArray(n) = GetSpecialOutputFlags(GlobalDeclarations.SpecialValueEnum.NotDefinedValue, False)
                            End If
                        End With
                    Else
                        If CDbl(SpecFlag) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                            TempArray(n) = JctConversionFactor * SpecFlag
                        Else
                            TempArray(n) = SpecFlag
                        End If
                    End If
                Next n

            ' NPSH required has three sources, tried in order. First a nominal value when its
            ' units are recognised, then the pump's NPSH curve when Pump_Mod reports data for it,
            ' otherwise the not-defined flag.
            Case pumpsumOutputEnum.pumpsumNPSHR
                If ConvertUnits = True Then JctConversionFactor = Convert_From_Feet(Units)

                For n = StartIdx To EndIdx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, n, RowPumpIndex, CInteger(OutType, False), TimeStep, BooleanParam, ObjDataIndex, SpecFlag)
                    If ObjDataIndex > 0 Then 'valid data index if variable is a junction
                        With JctObj(ObjDataIndex)
                            If .SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionClosedValve Or .SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionConstantPRV Or JctObj(ObjDataIndex).JctClosedBy <> "" Then
                                TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.notAvailableValue, False)
                            ElseIf JctObj(ObjDataIndex).JPump.PumpCategory = PumpCategoryEnum.Control Then 'ignore control pumps
                                TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.NotDefinedValue, False)
                            Else
                                If UnitsExist(JctObj(ObjDataIndex).JPump.NominalNPSHUnits) Then
                                    'probably an old units format is in use the value is converted when retrieved
                                    'so use fixed units now- conversion has already occurred
                                    If ConvertUnits = True Then JctConversionFactor = Convert_From_Feet(Units)
                                    ' NominalNPSHFeet is multiplied by the length factor. With
                                    ' ConvertUnits False that factor stays 1.
                                    TempArray(n) = JctConversionFactor * JctObj(ObjDataIndex).JPump.NominalNPSHFeet
                                ElseIf Pump_Mod.NPSHDataExists(ObjDataIndex) Then
                                    ' The curve value follows the same G-dependent conversion as
                                    ' NPSHA, so margins built from both share units.
                                    TempArray(n) = Solver3.CalcNPSHR(ObjDataIndex)
                                    If ConvertUnits = True Then
                                        If G <> 0 Then
                                            TempArray(n) = Convert_From_Feet(Units) * TempArray(n)
                                        Else
                                            TempArray(n) = ConvertPressure(TempArray(n), "", Units, -1)
                                        End If
                                    End If
                                Else
                                    TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.NotDefinedValue, False)
                                End If
                            End If
                        End With
                    Else
                        If CDbl(SpecFlag) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                            TempArray(n) = JctConversionFactor * SpecFlag
                        Else
                            TempArray(n) = SpecFlag
                        End If
                    End If
                Next n


            ' Curve correction values are reported raw, with no unit factor, and only when
            ' ViscDataExist is True; otherwise the row is not defined. Stored rows pass SpecFlag
            ' through unchanged.
            Case pumpsumOutputEnum.pumpsumCH
                For n = StartIdx To EndIdx 'output overall is consistent between iterations
                    GetPumpSumJctIndexOrValueFromOutFile(Index, n, RowPumpIndex, CInteger(OutType, False), TimeStep, BooleanParam, ObjDataIndex, SpecFlag)
                    If ObjDataIndex > 0 Then 'valid junction output
                        If ViscDataExist Then
                            With JctObj(ObjDataIndex)
                                If .SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionClosedValve Or
                                        .SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionConstantPRV Or
                                        JctObj(ObjDataIndex).JctClosedBy <> "" Then
                                    TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.notAvailableValue, False)
                                ElseIf .JPump.PumpCategory = PumpCategoryEnum.Control Then 'ignore control pumps
                                    TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.NotDefinedValue, False)
                                Else
                                    ' Reads PumpCH as it is currently held on the pump; this case
                                    ' does not recompute it.
                                    TempArray(n) = JctObj(ObjDataIndex).JPump.PumpCH
                                End If
                            End With
                        Else
                            TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.NotDefinedValue, False)
                        End If
                    Else
                        TempArray(n) = SpecFlag
                    End If
                Next n
            ' Same checks and raw output as the CH case, reading PumpCQ.
            Case pumpsumOutputEnum.pumpsumCQ
                For n = StartIdx To EndIdx 'output overall is consistent between iterations
                    GetPumpSumJctIndexOrValueFromOutFile(Index, n, RowPumpIndex, CInteger(OutType, False), TimeStep, BooleanParam, ObjDataIndex, SpecFlag)
                    If ObjDataIndex > 0 Then 'valid data indexn
                        If ViscDataExist Then
                            With JctObj(ObjDataIndex)
                                If .SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionClosedValve Or
                                        .SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionConstantPRV Or
                                        JctObj(ObjDataIndex).JctClosedBy <> "" Then
                                    TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.notAvailableValue, False)
                                ElseIf .JPump.PumpCategory = PumpCategoryEnum.Control Then 'ignore control pumps
                                    TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.NotDefinedValue, False)
                                Else
                                    TempArray(n) = JctObj(ObjDataIndex).JPump.PumpCQ
                                End If
                            End With
                        Else
                            TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.NotDefinedValue, False)
                        End If
                    Else
                        TempArray(n) = SpecFlag
                    End If
                Next n

            ' Same checks and raw output as the CH case, reading PumpCE.
            Case pumpsumOutputEnum.pumpsumCE
                For n = StartIdx To EndIdx 'output overall is consistent between iterations
                    GetPumpSumJctIndexOrValueFromOutFile(Index, n, RowPumpIndex, CInteger(OutType, False), TimeStep, BooleanParam, ObjDataIndex, SpecFlag)
                    If ObjDataIndex > 0 Then 'valid data index
                        If ViscDataExist Then
                            With JctObj(ObjDataIndex)
                                If .SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionClosedValve Or
                                        .SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionConstantPRV Or
                                        JctObj(ObjDataIndex).JctClosedBy <> "" Then
                                    TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.notAvailableValue, False)
                                ElseIf .JPump.PumpCategory = PumpCategoryEnum.Control Then 'ignore control pumps
                                    TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.NotDefinedValue, False)
                                Else
                                    TempArray(n) = JctObj(ObjDataIndex).JPump.PumpCE
                                End If
                            End With
                        Else
                            TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.NotDefinedValue, False)
                        End If
                    Else
                        TempArray(n) = SpecFlag
                    End If
                Next n

            ' Steady runs have no accumulation, so accumulated volume is not available for them.
            ' Step 0 of a transient gives 0, and other steps read the pump's accumulator or the
            ' stored value. The lookup runs first even when its result is discarded.
            Case pumpsumOutputEnum.pumpsumVolumeFlowAcc
                If ConvertUnits = True Then JctConversionFactor = Convert_From_Feet_Cubed(Units)

                For n = StartIdx To EndIdx
                    ' need a proper conversion for feet^3 because sometimes sqr ft only in numerator of other units.
                    GetPumpSumJctIndexOrValueFromOutFile(Index, n, RowPumpIndex, CInteger(OutType, False), TimeStep, BooleanParam, ObjDataIndex, SpecFlag)
                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                        TempArray(n) = GetSpecialOutputFlags(GlobalDeclarations.SpecialValueEnum.notAvailableValue, False)
                    Else
                        If TimeStep = 0 Then 'the accumulator is zero on the first time step
                            TempArray(n) = 0
                        Else
                            If ObjDataIndex > 0 Then
                                ' The accumulator is scaled only when above the threshold. For
                                ' example, an accumulated 100 with a factor of 1 stays 100.
                                TempArray(n) = JctObj(ObjDataIndex).JPump.OutputVolFlowAcc
                                If TempArray(n) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                                    TempArray(n) = JctConversionFactor * TempArray(n)
                                End If
                            Else
                                If CDbl(SpecFlag) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                                    TempArray(n) = JctConversionFactor * SpecFlag
                                Else
                                    TempArray(n) = SpecFlag
                                End If
                            End If
                        End If
                    End If
                Next n

            Case pumpsumOutputEnum.pumpsumMassFlowAcc
                ' Accumulated mass follows the same steady, step 0 and live-or-stored rules, with
                ' a mass factor from Convert_From_lbm.
                If ConvertUnits = True Then JctConversionFactor = Convert_From_lbm(Units)

                For n = StartIdx To EndIdx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, n, RowPumpIndex, CInteger(OutType, False), TimeStep, BooleanParam, ObjDataIndex, SpecFlag)
                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                        TempArray(n) = GetSpecialOutputFlags(GlobalDeclarations.SpecialValueEnum.notAvailableValue, False)
                    Else
                        If TimeStep = 0 Then 'the accumulator is zero on the first time step
                            TempArray(n) = 0
                        Else
                            If ObjDataIndex > 0 Then
                                TempArray(n) = JctObj(ObjDataIndex).JPump.OutputMassFlowAcc
                                If TempArray(n) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                                    TempArray(n) = JctConversionFactor * TempArray(n)
                                End If
                            Else
                                If CDbl(SpecFlag) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                                    TempArray(n) = JctConversionFactor * SpecFlag
                                Else
                                    TempArray(n) = SpecFlag
                                End If
                            End If
                        End If
                    End If
                Next n

            ' Accumulated overall power uses an energy factor from Convert_From_kW_hr. The same
            ' steady, step 0 and live-or-stored rules apply.
            Case pumpsumOutputEnum.pumpsumOverallPowerAcc
                If ConvertUnits = True Then JctConversionFactor = Convert_From_kW_hr(Units)

                For n = StartIdx To EndIdx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, n, RowPumpIndex, CInteger(OutType, False), TimeStep, BooleanParam, ObjDataIndex, SpecFlag)
                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                        TempArray(n) = GetSpecialOutputFlags(GlobalDeclarations.SpecialValueEnum.notAvailableValue, False)
                    Else
                        If TimeStep = 0 Then 'the accumulator is zero on the first time step
                            TempArray(n) = 0
                        Else
                            If ObjDataIndex > 0 Then
                                TempArray(n) = JctObj(ObjDataIndex).JPump.OutputOverallPowerAcc
                                If TempArray(n) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                                    TempArray(n) = JctConversionFactor * TempArray(n)
                                End If
                            Else
                                If CDbl(SpecFlag) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                                    TempArray(n) = JctConversionFactor * SpecFlag
                                Else
                                    TempArray(n) = SpecFlag
                                End If
                            End If
                        End If
                    End If
                Next n

            ' Ideal power accumulator, with the same rules and energy factor as the overall power
            ' accumulator.
            Case pumpsumOutputEnum.pumpsumIdealPowerAcc
                If ConvertUnits = True Then JctConversionFactor = Convert_From_kW_hr(Units)

                For n = StartIdx To EndIdx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, n, RowPumpIndex, CInteger(OutType, False), TimeStep, BooleanParam, ObjDataIndex, SpecFlag)
                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                        TempArray(n) = GetSpecialOutputFlags(GlobalDeclarations.SpecialValueEnum.notAvailableValue, False)
                    Else
                        If TimeStep = 0 Then 'the accumulator is zero on the first time step
                            TempArray(n) = 0
                        Else
                            If ObjDataIndex > 0 Then
                                TempArray(n) = JctObj(ObjDataIndex).JPump.OutputIdealPowerAcc
                                If TempArray(n) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                                    TempArray(n) = JctConversionFactor * TempArray(n)
                                End If
                            Else
                                If CDbl(SpecFlag) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                                    TempArray(n) = JctConversionFactor * SpecFlag
                                Else
                                    TempArray(n) = SpecFlag
                                End If
                            End If
                        End If
                    End If
                Next n

            ' Shaft power accumulator, with the same rules and energy factor as the overall power
            ' accumulator.
            Case pumpsumOutputEnum.pumpsumShaftPowerAcc
                If ConvertUnits = True Then JctConversionFactor = Convert_From_kW_hr(Units)

                For n = StartIdx To EndIdx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, n, RowPumpIndex, CInteger(OutType, False), TimeStep, BooleanParam, ObjDataIndex, SpecFlag)
                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                        TempArray(n) = GetSpecialOutputFlags(GlobalDeclarations.SpecialValueEnum.notAvailableValue, False)
                    Else
                        If TimeStep = 0 Then 'the accumulator is zero on the first time step
                            TempArray(n) = 0
                        Else
                            If ObjDataIndex > 0 Then
                                TempArray(n) = JctObj(ObjDataIndex).JPump.OutputShaftPowerAcc
                                If TempArray(n) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                                    TempArray(n) = JctConversionFactor * TempArray(n)
                                End If
                            Else
                                If CDbl(SpecFlag) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                                    TempArray(n) = JctConversionFactor * SpecFlag
                                Else
                                    TempArray(n) = SpecFlag
                                End If
                            End If
                        End If
                    End If
                Next n

            ' Motor power accumulator, with the same rules and energy factor as the overall power
            ' accumulator.
            Case pumpsumOutputEnum.pumpsumMotorPowerAcc
                If ConvertUnits = True Then JctConversionFactor = Convert_From_kW_hr(Units)

                For n = StartIdx To EndIdx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, n, RowPumpIndex, CInteger(OutType, False), TimeStep, BooleanParam, ObjDataIndex, SpecFlag)
                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                        TempArray(n) = GetSpecialOutputFlags(GlobalDeclarations.SpecialValueEnum.notAvailableValue, False)
                    Else
                        If TimeStep = 0 Then 'the accumulator is zero on the first time step
                            TempArray(n) = 0
                        Else
                            If ObjDataIndex > 0 Then
                                TempArray(n) = JctObj(ObjDataIndex).JPump.OutputMotorPowerAcc
                                If TempArray(n) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                                    TempArray(n) = JctConversionFactor * TempArray(n)
                                End If
                            Else
                                If CDbl(SpecFlag) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                                    TempArray(n) = JctConversionFactor * SpecFlag
                                Else
                                    TempArray(n) = SpecFlag
                                End If
                            End If
                        End If
                    End If
                Next n

            Case pumpsumOutputEnum.pumpsumNPSHMarginAbsolute
                If ObjDataIndex > 0 AndAlso JctObj(ObjDataIndex).JPump.PumpCategory = PumpCategoryEnum.Control Then 'ignore control pumps
                    TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.NotDefinedValue, False)
                Else
                    Dim NPSHA() As Double
                    Dim NPSHR() As Double
                    ReDim NPSHA(NumDataObjs)
                    ReDim NPSHR(NumDataObjs)

                    ' Two recursive calls fill whole NPSHA and NPSHR arrays, using the same Units,
                    ' Index and conversion and the already adjusted TimeStep. The margin is then
                    ' their row-by-row difference; for example, 30 and 12 give 18.
                    GetPumpSumOutputVars(NumDataObjs, RowPumpIndex, NPSHA, pumpsumOutputEnum.pumpsumNPSHA, Units, Index, ViscDataExist, ConvertUnits, TimeStep, UseOutputFile)
                    GetPumpSumOutputVars(NumDataObjs, RowPumpIndex, NPSHR, pumpsumOutputEnum.pumpsumNPSHR, Units, Index, ViscDataExist, ConvertUnits, TimeStep, UseOutputFile)
                    For n = StartIdx To EndIdx
                        ' If either side is a flag the margin is not available, so a flag never
                        ' enters the subtraction.
                        If NPSHA(n) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) And NPSHR(n) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                            TempArray(n) = (NPSHA(n) - NPSHR(n))
                        Else
                            TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.notAvailableValue, False)
                        End If
                    Next
                End If

            ' Operating cost is given only for steady runs; live transient rows are not available.
            ' Stored rows are multiplied by the dollar factor directly.
            Case pumpsumOutputEnum.pumpsumEnergyCost
                If ConvertUnits = True Then JctConversionFactor = Convert_From_USDollars(Units)
                'Us dollars was selected as the only currency accepted
                'for this variable because  otherwise variable or weird conversions are needed
                For n = StartIdx To EndIdx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, n, RowPumpIndex, CInteger(OutType, False), TimeStep, BooleanParam, ObjDataIndex, SpecFlag)
                    If ObjDataIndex > 0 Then
                        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                            TempArray(n) = JctObj(ObjDataIndex).GetCostForType(optobjCostTypeEnum.optobjCostTypeOperation) * JctConversionFactor
                        Else
                            TempArray(n) = GetSpecialOutputFlags(GlobalDeclarations.SpecialValueEnum.notAvailableValue, False)
                        End If
                    Else
                        TempArray(n) = JctConversionFactor * SpecFlag
                    End If
                Next
            Case pumpsumOutputEnum.pumpsumNPSHMarginRatio
                If ObjDataIndex > 0 AndAlso JctObj(ObjDataIndex).JPump.PumpCategory = PumpCategoryEnum.Control Then 'ignore control pumps
                    TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.NotDefinedValue, False)
                Else
                    Dim NPSHA() As Double
                    Dim NPSHR() As Double
                    ReDim NPSHA(NumDataObjs)
                    ReDim NPSHR(NumDataObjs)

                    ' The ratio calls pass ConvertUnits False, so both parts stay in the same
                    ' internal units and the result is unit-free. For example, 30 over 12 gives
                    ' 2.5. A zero NPSHR gives not-available instead of a division.
                    GetPumpSumOutputVars(NumDataObjs, RowPumpIndex, NPSHA, pumpsumOutputEnum.pumpsumNPSHA, Units, Index, ViscDataExist, False, TimeStep, UseOutputFile)
                    GetPumpSumOutputVars(NumDataObjs, RowPumpIndex, NPSHR, pumpsumOutputEnum.pumpsumNPSHR, Units, Index, ViscDataExist, False, TimeStep, UseOutputFile)
                    For n = StartIdx To EndIdx
                        If NPSHA(n) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) And NPSHR(n) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) And NPSHR(n) <> 0 Then
                            TempArray(n) = (NPSHA(n) / NPSHR(n))
                        Else
                            TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.notAvailableValue, False)
                        End If
                    Next
                End If


            ' Closed, constant-pressure or closed-by junctions give no speed reliability factor
            ' (not available). Pumps rejected by IsPumpOKForReliability are not defined. Otherwise
            ' the value is CalcRFr of the speed ratio, times the decimal factor.
            Case pumpsumOutputEnum.pumpsumRFr
                If ConvertUnits = True Then JctConversionFactor = Convert_From_decimal(Units)

                For n = StartIdx To EndIdx 'output overall is consistent between iterations
                    GetPumpSumJctIndexOrValueFromOutFile(Index, n, RowPumpIndex, CInteger(OutType, False), TimeStep, BooleanParam, ObjDataIndex, SpecFlag)
                    If ObjDataIndex > 0 Then 'valid data indexn
                        If JctObj(ObjDataIndex).SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionClosedValve Or
                                JctObj(ObjDataIndex).SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionConstantPRV Or
                                JctObj(ObjDataIndex).JctClosedBy <> "" Then
                            TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.notAvailableValue, False)
                        ElseIf Not IsPumpOKForReliability(ObjDataIndex) Then
                            TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.NotDefinedValue, False)
                        Else
                            TempArray(n) = JctConversionFactor * CalcRFr(JctObj(ObjDataIndex).JPump.GetSpeedRatio())
                        End If
                    Else
                        If CDbl(SpecFlag) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                            TempArray(n) = JctConversionFactor * SpecFlag
                        Else
                            TempArray(n) = SpecFlag
                        End If
                    End If
                Next n

            Case pumpsumOutputEnum.pumpsumRFq
                If ConvertUnits = True Then JctConversionFactor = Convert_From_decimal(Units)

                For n = StartIdx To EndIdx 'output overall is consistent between iterations
                    GetPumpSumJctIndexOrValueFromOutFile(Index, n, RowPumpIndex, CInteger(OutType, False), TimeStep, BooleanParam, ObjDataIndex, SpecFlag)
                    If ObjDataIndex > 0 Then 'valid data indexn
                        If JctObj(ObjDataIndex).SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionClosedValve Or
                                JctObj(ObjDataIndex).SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionConstantPRV Or
                                JctObj(ObjDataIndex).JctClosedBy <> "" Then
                            TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.notAvailableValue, False)
                        ElseIf Not IsPumpOKForReliability(ObjDataIndex) Then
                            TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.NotDefinedValue, False)
                        Else
                            ' The recursive call with Index n writes percent of BEP for this row
                            ' only into TempArray(n), converted to the units named "decimal". It
                            ' must run before TempArray(n) is read below.
                            GetPumpSumOutputVars(NumDataObjs, RowPumpIndex, TempArray, pumpsumOutputEnum.pumpsumPctBEP, "decimal", n, ViscDataExist, True, TimeStep, UseOutputFile)
                            PipeIdx = JctObj(ObjDataIndex).PipeIndex(1)
                            ' The volume flow is converted to gal/min with the same helper used
                            ' for output units. CalcRFq then combines it with the percent of BEP.
                            FlowRate = PipeObj(PipeIdx).OutputFlowPipe / PipeObj(PipeIdx).rho
                            FlowRate = FlowRate * Convert_From_CFS("gal/min")
                            TempArray(n) = JctConversionFactor * CalcRFq(TempArray(n), FlowRate)
                        End If
                    Else
                        If CDbl(SpecFlag) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                            TempArray(n) = JctConversionFactor * SpecFlag
                        Else
                            TempArray(n) = SpecFlag
                        End If
                    End If
                Next n

            Case pumpsumOutputEnum.pumpsumRFd
                If ConvertUnits = True Then JctConversionFactor = Convert_From_decimal(Units)

                For n = StartIdx To EndIdx 'output overall is consistent between iterations
                    GetPumpSumJctIndexOrValueFromOutFile(Index, n, RowPumpIndex, CInteger(OutType, False), TimeStep, BooleanParam, ObjDataIndex, SpecFlag)
                    If ObjDataIndex > 0 Then 'valid data indexn
                        If JctObj(ObjDataIndex).SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionClosedValve Or
                                JctObj(ObjDataIndex).SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionConstantPRV Or
                                JctObj(ObjDataIndex).JctClosedBy <> "" Then
                            TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.notAvailableValue, False)
                        ElseIf Not IsPumpOKForReliability(ObjDataIndex) Then
                            TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.NotDefinedValue, False)
                        Else
                            ' The diameter factor passes both the speed ratio and the impeller
                            ' diameter ratio to CalcRFd, then scales the result by the decimal
                            ' factor.
                            TempArray(n) = JctConversionFactor * CalcRFd(JctObj(ObjDataIndex).JPump.GetSpeedRatio(), JctObj(ObjDataIndex).JPump.GetImpellerDiameterRatio())
                        End If
                    Else
                        If CDbl(SpecFlag) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                            TempArray(n) = JctConversionFactor * SpecFlag
                        Else
                            TempArray(n) = SpecFlag
                        End If
                    End If
                Next n

            Case pumpsumOutputEnum.pumpsumRFt
                If ConvertUnits = True Then JctConversionFactor = Convert_From_decimal(Units)

                For n = StartIdx To EndIdx 'output overall is consistent between iterations
                    GetPumpSumJctIndexOrValueFromOutFile(Index, n, RowPumpIndex, CInteger(OutType, False), TimeStep, BooleanParam, ObjDataIndex, SpecFlag)
                    If ObjDataIndex > 0 Then 'valid data indexn
                        If JctObj(ObjDataIndex).SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionClosedValve Or
                                JctObj(ObjDataIndex).SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionConstantPRV Or
                                JctObj(ObjDataIndex).JctClosedBy <> "" Then
                            TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.notAvailableValue, False)
                        ElseIf Not IsPumpOKForReliability(ObjDataIndex) Then
                            TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.NotDefinedValue, False)
                        Else
                            ' The total factor is the product of the three factors. Each one is
                            ' written into TempArray(n) by a single-row recursive call and copied
                            ' into ValueIdx3D1 before the next call overwrites it. For example,
                            ' 0.9 × 0.8 × 0.95 = 0.684.
                            GetPumpSumOutputVars(NumDataObjs, RowPumpIndex, TempArray, pumpsumOutputEnum.pumpsumRFr, "decimal", n, ViscDataExist, True, TimeStep, UseOutputFile)
                            ValueIdx3D1 = TempArray(n)
                            GetPumpSumOutputVars(NumDataObjs, RowPumpIndex, TempArray, pumpsumOutputEnum.pumpsumRFq, "decimal", n, ViscDataExist, True, TimeStep, UseOutputFile)
                            ValueIdx3D1 *= TempArray(n)
                            GetPumpSumOutputVars(NumDataObjs, RowPumpIndex, TempArray, pumpsumOutputEnum.pumpsumRFd, "decimal", n, ViscDataExist, True, TimeStep, UseOutputFile)
                            ValueIdx3D1 *= TempArray(n)
                            ' Only the product is scaled by this case's factor; its parts were
                            ' each computed in the units named "decimal".
                            TempArray(n) = JctConversionFactor * ValueIdx3D1
                        End If
                    Else
                        If CDbl(SpecFlag) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                            TempArray(n) = JctConversionFactor * SpecFlag
                        Else
                            TempArray(n) = SpecFlag
                        End If
                    End If
                Next n

            ' Static and stagnation pressures at inlet or outlet. Here OutType is passed to the
            ' lookup without CInteger.
            Case pumpsumOutputEnum.pumpsumPStaticIn, pumpsumOutputEnum.pumpsumPStaticOut, pumpsumOutputEnum.pumpsumPStagIn, pumpsumOutputEnum.pumpsumPStagOut
                For n = StartIdx To EndIdx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, n, RowPumpIndex, OutType, TimeStep, BooleanParam, ObjDataIndex, SpecFlag)
                    If ObjDataIndex > 0 Then 'valid junction output
                        Select Case OutType
                            Case pumpsumOutputEnum.pumpsumPStaticIn
                                ' Columns 1 to 4 of InOutJctPress map to static in, static out,
                                ' stagnation in and stagnation out. VariableLocationUse 1 or 2
                                ' picks the inlet or outlet elevation used for the ambient
                                ' pressure.
                                FromLocationPres = InOutJctPress(ObjDataIndex, 1)
                                VariableLocationUse = 1
                            Case pumpsumOutputEnum.pumpsumPStaticOut
                                FromLocationPres = InOutJctPress(ObjDataIndex, 2)
                                VariableLocationUse = 2
                            Case pumpsumOutputEnum.pumpsumPStagIn
                                FromLocationPres = InOutJctPress(ObjDataIndex, 3)
                                VariableLocationUse = 1
                            Case pumpsumOutputEnum.pumpsumPStagOut
                                FromLocationPres = InOutJctPress(ObjDataIndex, 4)
                                VariableLocationUse = 2
                        End Select

                        If FromLocationPres > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                            If ConvertUnits = True Then
                                'some output units variable like IOScFM require an ambient pressure
                                If Not IsPressAbsolute(Units) Then
                                    ' Units that IsPressAbsolute rejects need the ambient pressure
                                    ' at the pump's inlet or outlet elevation. Absolute units use
                                    ' 0 as reference. The source pressure is passed as psia.
                                    ToLocationPres = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(ObjDataIndex).JctElevation(VariableLocationUse), 0)
                                Else
                                    ToLocationPres = 0
                                End If
                                TempArray(n) = ConvertPressure(FromLocationPres, "psia", Units, ToLocationPres)
                            Else
                                TempArray(n) = CDbl(FromLocationPres)
                            End If
                            'The model status variables are bitpacked words and 8 is the heat transfer and pipes model 7 is just heat transfer
                        ElseIf JctObj(ObjDataIndex).ModelStatus >= 8 Then
                            ' A pressure at or below the threshold on a junction whose ModelStatus
                            ' is 8 or more gets the isoThermal flag; lower statuses get
                            ' not-available.
                            TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.isoThermalValue, False)
                        Else
                            TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.notAvailableValue, False)
                        End If
                    Else
                        If CDbl(SpecFlag) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                            If ConvertUnits = True Then
                                If Not IsPressAbsolute(Units) Then
                                    ' Stored rows have no junction, so the side is worked out
                                    ' again from OutType to fetch the reference pressure.
                                    Select Case OutType
                                        Case pumpsumOutputEnum.pumpsumPStaticIn
                                            VariableLocationUse = 1
                                        Case pumpsumOutputEnum.pumpsumPStaticOut
                                            VariableLocationUse = 2
                                        Case pumpsumOutputEnum.pumpsumPStagIn
                                            VariableLocationUse = 1
                                        Case pumpsumOutputEnum.pumpsumPStagOut
                                            VariableLocationUse = 2
                                    End Select
                                    If Index = -1 Then
                                        ' For the all-rows request, the junction output row is
                                        ' found by tag and scenario; otherwise RowPumpIndex gives
                                        ' it.
                                        ArrayIdx = MSJctOutput.GetRowFromTag(MSPumpSumOutput.ObjTag(n), MSPumpSumOutput.ScenIndex(n))
                                    Else
                                        ArrayIdx = RowPumpIndex(n)
                                    End If
                                    If VariableLocationUse = 1 Then
                                        ' PresVal is 64 for the inlet side and 65 for the outlet
                                        ' side, and is passed as the item to the junction lookup.
                                        ' The value that lookup returns becomes the reference
                                        ' pressure. The lookup also overwrites ObjDataIndex, which
                                        ' the next row's pump lookup sets again.
                                        PresVal = 64
                                    Else
                                        PresVal = 65
                                    End If
                                    GetJctIndexOrValueFromOutFile(Index, ArrayIdx, PresVal, TimeStep, BooleanParam, ObjDataIndex, ToLocationPres)
                                Else
                                    ToLocationPres = 0
                                End If
                                ' SpecFlag is narrowed to Single before ConvertPressure turns the
                                ' psia value into the output units against that reference.
                                TempArray(n) = ConvertPressure(CSng(SpecFlag), "psia", Units, ToLocationPres)
                            Else
                                TempArray(n) = SpecFlag
                            End If
                        Else
                            TempArray(n) = SpecFlag
                        End If
                    End If
                Next n

            ' Accumulator head applies only to positive displacement pumps that calculated it. The
            ' factor is set per row from Convert_From_Feet, or 1 without conversion.
            Case pumpsumOutputEnum.pumpsumPDAccHead
                For n = StartIdx To EndIdx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, n, RowPumpIndex, CInteger(OutType, False), TimeStep, BooleanParam, ObjDataIndex, SpecFlag)
                    If ObjDataIndex > 0 Then
                        PipeIdx = JctObj(ObjDataIndex).PipeIndex(1)
                        If ConvertUnits = True Then
                            JctConversionFactor = Convert_From_Feet(Units)
                        Else
                            JctConversionFactor = 1
                        End If
                        With JctObj(ObjDataIndex)
                            If .SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionClosedValve Then
                                TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.notAvailableValue, False)
                            ElseIf .SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionConstantPRV Then
                                TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.notAvailableValue, False)
                            ElseIf .JPump.PumpCategory <> PumpCategoryEnum.PosDisp Then
                                'For Non PDis pumps.... no Acc Head data.  PDis pumps only.
                                TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.NotDefinedValue, False)
                            ElseIf .JPump.PumpCategory = PumpCategoryEnum.PosDisp And Not .JPump.CalcPDAccHead Then
                                '  PDis pumps .... but blank keyIn cells.  No accumulation was calculated.
                                TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.NotDefinedValue, False)
                            ' An OutputAccHeadTotal of exactly 4 is reported with the isoThermal
                            ' flag rather than as a head.
                            ElseIf .JPump.PumpCategory = PumpCategoryEnum.PosDisp And .JPump.OutputAccHeadTotal = 4 Then
                                TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.isoThermalValue, False)
                            Else
                                TempArray(n) = JctConversionFactor * .JPump.OutputAccHeadTotal
                            End If
                        End With
                    Else
                        If ConvertUnits = True Then JctConversionFactor = Convert_From_Feet(Units)
                        If CDbl(SpecFlag) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                            TempArray(n) = JctConversionFactor * SpecFlag
                        Else
                            TempArray(n) = SpecFlag
                        End If
                    End If
                Next n

            ' AOR limits come from the current pump configuration at full speed, in that
            ' configuration's own AORFlowUnits. They are converted to internal units first and
            ' then to output units. With no current configuration (0), the row is not defined.
            Case pumpsumOutputEnum.pumpsumAORLower, pumpsumOutputEnum.pumpsumAORUpper
                'When the variable is AOR the value might be in any units (may have been different previously or could be selected
                'arbitrarily) or a special flag for analysis mode mismatch
                If ConvertUnits = True Then JctConversionFactor = Convert_From_CFS(Units)

                For n = StartIdx To EndIdx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, n, RowPumpIndex, CInteger(OutType, False), TimeStep, BooleanParam, ObjDataIndex, SpecFlag)
                    If ObjDataIndex > 0 Then 'valid data index if variable is a junction
                        If JctObj(ObjDataIndex).JPump.CurrentConfig = 0 Then
                            TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.NotDefinedValue, False)
                        Else
                            Select Case OutType
                                Case pumpsumOutputEnum.pumpsumAORLower
                                    AccHeadCurveMargin = JctObj(ObjDataIndex).JPump.PumpConfig(JctObj(ObjDataIndex).JPump.CurrentConfig).AORLowFlowFullSpeed
                                Case pumpsumOutputEnum.pumpsumAORUpper
                                    AccHeadCurveMargin = JctObj(ObjDataIndex).JPump.PumpConfig(JctObj(ObjDataIndex).JPump.CurrentConfig).AORHighFlowFullSpeed
                            End Select

                            If JctObj(ObjDataIndex).SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionClosedValve Or JctObj(ObjDataIndex).JctClosedBy <> "" Then
                                TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.NotDefinedValue, False)
                            ElseIf AccHeadCurveMargin <= 0 Then
                                TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.NotDefinedValue, False)
                            Else
                                PipeIdx = JctObj(ObjDataIndex).PipeIndex(1)
                                With JctObj(ObjDataIndex).JPump
                                    Select Case .FlowType
                                        Case FlowTypeEnum.flowTypeVolume
                                            ' Volume-type limits are the limit ×
                                            ' Convert_To_CFS(AOR units) × output factor. For
                                            ' example, 2 with both factors at 1 gives 2.
                                            TempArray(n) = AccHeadCurveMargin * Convert_To_CFS(.PumpConfig(.CurrentConfig).AORFlowUnits) * JctConversionFactor
                                        Case FlowTypeEnum.flowTypeMass
                                            ' Mass-type limits are divided by the pipe density so
                                            ' the result is a volume flow, as in the volume
                                            ' branch. A FlowType matching neither case leaves
                                            ' TempArray(n) as it was.
                                            TempArray(n) = AccHeadCurveMargin / PipeObj(PipeIdx).rho * Convert_To_lbm_s(.PumpConfig(.CurrentConfig).AORFlowUnits, -1) * JctConversionFactor
                                    End Select
                                End With
                            End If
                        End If
                    Else
                        If CDbl(SpecFlag) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                            TempArray(n) = JctConversionFactor * SpecFlag
                        Else
                            TempArray(n) = SpecFlag
                        End If
                    End If
                Next n

            ' POR limits are percentages of the BEP flow, held in the PumpSpeed variable.
            ' Non-standard pumps, control pumps and limits of zero or less are not defined.
            Case pumpsumOutputEnum.pumpsumPORLower, pumpsumOutputEnum.pumpsumPORUpper
                If ConvertUnits = True Then JctConversionFactor = Convert_From_CFS(Units)

                For n = StartIdx To EndIdx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, n, RowPumpIndex, CInteger(OutType, False), TimeStep, BooleanParam, ObjDataIndex, SpecFlag)
                    If ObjDataIndex > 0 Then 'valid data index if variable is a junction
                        PipeIdx = JctObj(ObjDataIndex).PipeIndex(1)
                        With JctObj(ObjDataIndex)
                            If JctObj(ObjDataIndex).JPump.CurrentConfig = 0 Then
                                TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.NotDefinedValue, False)
                            Else
                                Select Case OutType
                                    Case pumpsumOutputEnum.pumpsumPORLower
                                        PumpSpeed = .JPump.PumpConfig(.JPump.CurrentConfig).PORLower
                                    Case pumpsumOutputEnum.pumpsumPORUpper
                                        PumpSpeed = .JPump.PumpConfig(.JPump.CurrentConfig).PORUpper
                                End Select
                                If .SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionClosedValve Or .SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionConstantPRV Or JctObj(ObjDataIndex).JctClosedBy <> "" Then
                                    TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.NotDefinedValue, False)
                                ElseIf PumpSpeed <= 0 Then
                                    TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.NotDefinedValue, False)
                                ElseIf .JPump.PumpType <> PumpTypeEnum.pumpTypeStandard Then
                                    TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.NotDefinedValue, False)
                                ElseIf .JPump.PumpCategory = PumpCategoryEnum.Control Then 'control pumps have no BEP
                                    TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.NotDefinedValue, False)
                                Else
                                    BEPFlowRate = .JPump.GetBEP(Graph.AORPORProcessor.PumpSpeedEnum.None)
                                    If BEPFlowRate > 0 Then
                                        ' Example: a PORLower of 70 with a BEP of 2 gives 70 / 100
                                        ' × 2 = 1.4, times the volume flow factor. A BEP of zero
                                        ' or less is not defined.
                                        TempArray(n) = PumpSpeed / 100.0F * BEPFlowRate * JctConversionFactor
                                    Else
                                        TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.NotDefinedValue, False)
                                    End If
                                End If
                            End If
                        End With
                    Else
                        If CDbl(SpecFlag) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                            TempArray(n) = JctConversionFactor * SpecFlag
                        Else
                            TempArray(n) = SpecFlag
                        End If
                    End If
                Next n

            ' Inlet density is the density of the first attached pipe, scaled by the density
            ' factor. A zero or negative density is reported as not available.
            Case pumpsumOutputEnum.pumpsumRhoInlet
                If ConvertUnits = True Then JctConversionFactor = Convert_From_lbm_ft3(Units)

                For n = StartIdx To EndIdx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, n, RowPumpIndex, CInteger(OutType, False), TimeStep, BooleanParam, ObjDataIndex, SpecFlag)
                    If ObjDataIndex > 0 Then 'valid data index if variable is a junction
                        PipeIdx = JctObj(ObjDataIndex).PipeIndex(1)
                        With JctObj(ObjDataIndex)
                            If .SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionClosedValve Or
                                    .SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionConstantPRV Or
                                    JctObj(ObjDataIndex).JctClosedBy <> "" Then
                                TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.notAvailableValue, False)
                            Else
                                TempArray(n) = PipeObj(PipeIdx).rho
                                If TempArray(n) > 0 Then
                                    TempArray(n) = TempArray(n) * JctConversionFactor
                                Else
                                    TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.notAvailableValue, False)
                                End If
                            End If
                        End With
                    Else
                        If CDbl(SpecFlag) > GetSpecialOutputFlags(SpecialValueEnum.notCalculatedValue, True) Then
                            TempArray(n) = JctConversionFactor * SpecFlag
                        Else
                            TempArray(n) = SpecFlag
                        End If
                    End If
                Next n
            Case pumpsumOutputEnum.pumpsumSpeedRPM
                ' at least one pump data is in RPM
                ' the other pump data is dimensionless so convert to RPM using the only known to convert
                For n = StartIdx To EndIdx
                    GetPumpSumJctIndexOrValueFromOutFile(Index, n, RowPumpIndex, CInteger(OutType, False), TimeStep, BooleanParam, ObjDataIndex, SpecFlag)
                    If ObjDataIndex > 0 Then 'valid junction output
                        With JctObj(ObjDataIndex)
                            If .SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionClosedValve Or
                    .SpecialConditionSolver = SpecialConditionsEnum.specialJctConditionConstantPRV Then
                                'With special conditions - closed valve, constant PRV no pump data
                                TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.notAvailableValue, False)
                            ElseIf JctObj(ObjDataIndex).JPump.PumpType = PumpTypeEnum.pumpTypePD Then 'Pos disp pump with variable speed
                                ' Positive displacement pumps report PD_SpeedRPM directly, with no
                                ' unit factor.
                                TempArray(n) = JctObj(ObjDataIndex).JPump.PD_SpeedRPM
                            ElseIf .JPump.PumpType <> PumpTypeEnum.pumpTypeStandard Then
                                TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.NotDefinedValue, False)
                            ElseIf .JPump.PumpCategory = PumpCategoryEnum.Control Then 'ignore control pumps
                                TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.NotDefinedValue, False)
                            ' The configuration checks run before PumpConfig is indexed, so a
                            ' missing configuration gives the not-defined flag instead of a
                            ' lookup.
                            ElseIf .JPump.CurrentConfig < 1 Then
                                TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.NotDefinedValue, False)
                            ElseIf .JPump.PumpConfig(.JPump.CurrentConfig) Is Nothing Then
                                TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.NotDefinedValue, False)
                            Else
                                If .JPump.PumpConfig(.JPump.CurrentConfig).RPM > 0 Then
                                    ' RPM is the configuration's rated RPM times the relative
                                    ' speed, so 1780 × 0.9 = 1602. A rated RPM of zero or less is
                                    ' not defined. Stored rows pass SpecFlag through unchanged.
                                    TempArray(n) = .JPump.PumpConfig(.JPump.CurrentConfig).RPM * GetPumpSpeed(ObjDataIndex, False)
                                Else
                                    TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.NotDefinedValue, False)
                                End If
                            End If
                        End With
                    Else
                        TempArray(n) = SpecFlag
                    End If
                Next  'n

            Case Else
                'assign a temp var value so that element output has a default value
                For n = StartIdx To EndIdx
                    ' Any other OutType fills the whole row range with the not-available flag.
                    TempArray(n) = GetSpecialOutputFlags(SpecialValueEnum.notAvailableValue, False)
                Next n
        End Select

    End Sub

 
End Module
