' Fills TempArray with one valve-summary value per row for the quantity chosen by OutType,
' computing it from in-memory junction and pipe results or taking it from an output file. The
' analysis type and Index first settle TimeStep and UseOutputFile, and Index also sets the row
' range. Inside the matching Select Case branch, GetValveSumJctIndexOrValueFromOutFile is called
' for each row. It returns either a junction number Jct > 0, in which case the value is derived
' from JctObj and PipeObj, or a non-positive Jct with the stored value in JctValue. Values at or
' below GetSpecialOutputFlags(0, True) are treated as flags and copied without unit conversion,
' GetSpecialOutputFlags(3, False) is written where no value applies, and the sign of
' RowValveIndex(t) chooses the branch of a three-way valve or pipe splitter.
Option Strict Off
Option Explicit On

Partial Module SolveMod

    '********************************************************************************************
    '*                           GET CURRENT TIME STEP ITEM DATA (VALVES)                       *
    '********************************************************************************************
    '  TimeStep: Time Step of item to be printed
    '            given -1 as TimeStep, the values in memory are used rather than taking them from
    '                  the disk.
    Friend Sub GetValveSumOutputVars(ByRef NumDataObjs As Integer, ByRef RowValveIndex() As Integer, ByRef TempArray As Double(), ByRef OutType As Integer, ByRef Units As String, ByRef Index As Integer, Optional ByRef ConvertUnits As Boolean = True, Optional ByVal TimeStep As Integer = -1, Optional ByVal UseOutputFile As Boolean = False)
        ' Set on every row by GetValveSumJctIndexOrValueFromOutFile; a positive value is a JctObj
        ' index whose in-memory results are used, otherwise the row's value arrives in JctValue.
        Dim Jct As Integer
        Dim Pipe As Integer
        ' End selector passed to MaxMinPipePress in the three-way inlet/outlet pressure branch: 2
        ' when the signed connection is positive, 1 otherwise for the inlet case, and the reverse
        ' test for the outlet case.
        Dim t1 As Integer
        Dim t As Integer
        Dim Deltap As Double
        ' Ambient pressure passed to ConvertPressure so psia can be shown as gauge; it is zero for
        ' absolute units.
        Dim P_Ambient As Single
        Dim PAvg As Single
        ' Multiplier for head output: PToH turns a pressure difference into head for the pipe's
        ' fluid, and it is multiplied by Convert_From_Feet when units are converted.
        Dim Factor As Single
        Dim PipeEnd As Integer
        Dim PAvg1, PAvg2 As Single
        Dim Cv As Single
        Dim Kv As Single
        Dim FromTime, ToTime As Integer
        ' Declared but not assigned anywhere in this routine.
        Dim PUnitsConversion As Single
        Dim IsClosed As Boolean
        Dim JctIndex As Integer
        Dim K As Single
        ' Picks the inlet (1) or outlet (2) side, used to choose the junction elevation for
        ' ambient pressure and the ambient-pressure item read from the file.
        Dim RowOffset As Integer
        ' Holds the units factor that most branches set once before their row loop; in the
        ' inlet/outlet pressure branch for three-way valves and in the non-three-way path it holds
        ' the pressure itself instead.
        Dim TempSingle As Single
        Dim OK2Calc As Boolean
        Dim Velocity As Single
        Dim Area As Single
        Dim FaceArea As Single
        Dim WaterWayArea As Single
        Dim DataExists As Boolean
        Dim JctRow As Integer
        ' Receives the row's stored value from the output file when no in-memory junction is used;
        ' it may itself be a special flag, which is why every branch compares it with the flag
        ' threshold before scaling.
        Dim JctValue As Double
        Dim RowGetting As Boolean

        ' Reset at every call; Factor is recomputed in each head-loss row and IsClosed stays False
        ' through the Cv and Kv tests below.
        DataExists = False
        Factor = 0.0#
        IsClosed = False
        ' For steady and waterhammer-transient analyses the TimeStep argument is ignored. A
        ' whole-list request (Index = -1) that reads the file uses step 0, and every other request
        ' uses -1, which means the values in memory.
        If (FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady) Or (FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH) Then
            ' Only the whole-list case can read from the file here; a single-row or NumDataObjs
            ' request always uses memory in these analyses.
            If Index = -1 Then
                If UseOutputFile Then
                    TimeStep = 0
                Else
                    TimeStep = -1
                End If
            Else
                TimeStep = -1
            End If
        Else 'Transient where a valid time step is required.
            ' In other transient analyses an unspecified step read from the file becomes the step
            ' currently selected in FORMOutput. Any non-negative step then forces file reading, so
            ' TimeStep = 5 with UseOutputFile = False is still read from the file.
            If TimeStep = -1 And UseOutputFile Then TimeStep = FORMOutput.CurrentStep
            If TimeStep >= 0 Then UseOutputFile = True
        End If

        ' Row range: Index > 0 gives the single row Index (Index = 3 runs once with t = 3), Index
        ' = -1 runs over every multi-scenario valve-summary item, and any other value runs
        ' 1..NumDataObjs. TempArray and RowValveIndex must be sized to at least ToTime.
        If Index > 0 Then
            FromTime = Index
            ToTime = Index
        ElseIf (Index = -1) Then
            ' Rows 1..MSValveSumOutput.NumItems are the multi-scenario list; in that mode the
            ' junction row is looked up by tag and scenario further down.
            FromTime = 1
            ToTime = MSValveSumOutput.NumItems
        Else
            ' With Index = 0 (or below -1) the caller's NumDataObjs bounds the loop, so a value of
            ' 0 runs no rows and leaves TempArray untouched.
            FromTime = 1
            ToTime = NumDataObjs
        End If

        ' A factor of 1 leaves results in internal units; the branches below only replace
        ' TempSingle when ConvertUnits is True, except the open-percent branch, which sets it
        ' itself.
        If ConvertUnits = False Then
            TempSingle = 1.0#
        End If

        ' OutType chooses the quantity. By the conversions used: 2 volumetric flow, 3 mass flow, 4
        ' pressure drop, 5 head loss, 6/17 inlet/outlet pressure, 7 Cv, 23 Kv, 8 K, 9 open
        ' fraction, 10 curve area, 13 orifice area, 14 diameter, 15/16 accumulated volume/mass.
        Select Case OutType
            Case Is = 2
                ' Volumetric flow is computed in cubic feet per second, so one factor from cfs to
                ' the requested units is taken before the loop and applied to every valid row.
                If ConvertUnits Then TempSingle = Convert_From_cfs(Units)
                For t = FromTime To ToTime
                    'Get the junction number from the junction data object
                    Call GetValveSumJctIndexOrValueFromOutFile(Index, t, RowValveIndex, OutType, TimeStep, UseOutputFile, Jct, JctValue)
                    ' In-memory path. Closed or blocked conditions give zero flow here rather than
                    ' a flag, because a closed valve passes no flow.
                    If Jct > 0 Then
                        ' SpecialConditionSolver = 1 or any JctClosedBy text means the valve is
                        ' shut for this row; both cases report zero flow.
                        If JctObj(Jct).SpecialConditionSolver = 1 Or (Not String.IsNullOrEmpty(JctObj(Jct).JctClosedBy)) Then
                            TempArray(t) = 0.0#
                        ElseIf JctObj(Jct).SpecialConditionSolver = 3 And RowValveIndex(t) > 0 Then
                            'Pipe splitter open through first downstream pipe.  It is closed through the second pipe and both pipes have zero flow.
                            TempArray(t) = 0.0#
                        ElseIf JctObj(Jct).SpecialConditionSolver = 4 And RowValveIndex(t) < 0 Then
                            'Same but we want the second downstream pipe and it is closed.
                            TempArray(t) = 0.0#
                        ElseIf ReliefValveType(Jct) = 3 Then
                            ' For a relief valve of type 3, flow exists only while it is open. The
                            ' volumetric flow is the spray mass flow divided by the average
                            ' density at the junction, then scaled; a closed relief valve reports
                            ' zero.
                            If ReliefValveJctIsOpen(Jct) Then
                                TempArray(t) = TempSingle * JctObj(Jct).JReliefValve.MDotSpray / AvgRhoAtJct(Jct)
                            Else
                                TempArray(t) = 0.0#
                            End If
                        Else
                            ' Ordinary valves use their first connected pipe. A three-way valve
                            ' row uses pipe 2 when RowValveIndex(t) is positive and pipe 3
                            ' otherwise, so the two branches of one valve appear as two rows with
                            ' opposite signs.
                            If JctObj(Jct).JctType <> JctTypeEnum.jctTypeThreeWayValve Then
                                Pipe = JctObj(Jct).PipeIndex(1)
                            Else
                                If RowValveIndex(t) > 0 Then
                                    Pipe = JctObj(Jct).PipeIndex(2)
                                Else
                                    Pipe = JctObj(Jct).PipeIndex(3)
                                End If
                            End If
                            ' Volumetric flow is the pipe's mass flow over its density, then
                            ' scaled to the output units; e.g. mass flow 10 and density 62.4 give
                            ' about 0.16 before conversion.
                            TempArray(t) = TempSingle * PipeObj(Pipe).OutputFlowPipe / PipeObj(Pipe).rho
                        End If
                    Else
                        ' File values above the flag threshold are real numbers and get the units
                        ' factor; flags at or below it are copied unchanged so their meaning
                        ' survives.
                        If JctValue > GetSpecialOutputFlags(0, True) Then
                            TempArray(t) = TempSingle * JctValue
                        Else
                            TempArray(t) = JctValue
                        End If
                    End If
                Next t
            Case Is = 3
                ' Mass flow is held in lbm/s, and the factor from lbm/s to the requested units is
                ' computed once for the loop.
                If ConvertUnits Then TempSingle = Convert_from_lbm_s(Units, -1, -1, -1)
                For t = FromTime To ToTime
                    ' Same per-row lookup as the other branches: a positive Jct means in-memory
                    ' results, otherwise JctValue carries the stored mass flow.
                    Call GetValveSumJctIndexOrValueFromOutFile(Index, t, RowValveIndex, OutType, TimeStep, UseOutputFile, Jct, JctValue)
                    If Jct > 0 Then
                        If JctObj(Jct).SpecialConditionSolver = 1 Or (Not String.IsNullOrEmpty(JctObj(Jct).JctClosedBy)) Then
                            TempArray(t) = 0.0#
                        ElseIf JctObj(Jct).SpecialConditionSolver = 3 And RowValveIndex(t) > 0 Then
                            'Pipe splitter open through first downstream pipe.  It is closed through the second pipe and both pipes have zero flow.
                            TempArray(t) = 0.0#
                        ElseIf JctObj(Jct).SpecialConditionSolver = 4 And RowValveIndex(t) < 0 Then
                            'Same but we want the second downstream pipe and it is closed.
                            TempArray(t) = 0.0#
                        ElseIf ReliefValveType(Jct) = 3 Then
                            If ReliefValveJctIsOpen(Jct) Then
                                ' An open type-3 relief valve reports its spray mass flow
                                ' directly, with no density division.
                                TempArray(t) = TempSingle * JctObj(Jct).JReliefValve.MDotSpray
                            Else
                                ' Unlike the volumetric branch, a closed type-3 relief valve gets
                                ' the not-applicable flag here instead of zero.
                                TempArray(t) = GetSpecialOutputFlags(3, False)
                            End If
                        Else
                            ' Pipe selection matches the volumetric branch: pipe 1 for ordinary
                            ' valves, pipe 2 or 3 for three-way valves by the sign of
                            ' RowValveIndex(t).
                            If JctObj(Jct).JctType <> JctTypeEnum.jctTypeThreeWayValve Then
                                Pipe = JctObj(Jct).PipeIndex(1)
                            Else
                                If RowValveIndex(t) > 0 Then
                                    Pipe = JctObj(Jct).PipeIndex(2)
                                Else
                                    Pipe = JctObj(Jct).PipeIndex(3)
                                End If
                            End If
                            TempArray(t) = TempSingle * PipeObj(Pipe).OutputFlowPipe
                        End If
                    Else
                        If JctValue > GetSpecialOutputFlags(0, True) Then
                            ' In multi-scenario display, a row from a scenario other than the
                            ' current one gets the not-applicable flag when the requested units
                            ' are standard/normal flow units. Otherwise the stored value is
                            ' scaled.
                            If (ComponentData.OutputData.MultiScenDisplay = 1) AndAlso (MSOutputScenarioIndex(MSValveSumOutput.MSOutScenIndex(t)) <> ComponentData.ScenarioMgr.CurrentNumber) AndAlso (Units_Mod.IsStdNormFlow(Units) <> 0) Then
                                TempArray(t) = GetSpecialOutputFlags(3, False)
                            Else
                                TempArray(t) = TempSingle * JctValue
                            End If
                        Else
                            TempArray(t) = JctValue
                        End If
                    End If
                Next t
            Case Is = 4
                ' This factor applies only to values read from the file; in-memory pressure drops
                ' go through ConvertPressure instead.
                If ConvertUnits Then TempSingle = Convert_From_psid(Units)
                For t = FromTime To ToTime
                    Call GetValveSumJctIndexOrValueFromOutFile(Index, t, RowValveIndex, OutType, TimeStep, UseOutputFile, Jct, JctValue)
                    If Jct > 0 Then
                        ' Closed, split-closed and closed-relief cases report the not-applicable
                        ' flag here, not zero, because no pressure drop is defined for them.
                        With JctObj(Jct)
                            If .SpecialConditionSolver = 1 Or (Not String.IsNullOrEmpty(.JctClosedBy)) Then
                                TempArray(t) = GetSpecialOutputFlags(3, False)
                            ElseIf .SpecialConditionSolver = 3 And RowValveIndex(t) > 0 Then
                                'Pipe splitter open through first downstream pipe.  It is closed through the second pipe and both pipes have zero flow.
                                TempArray(t) = GetSpecialOutputFlags(3, False)
                            ElseIf .SpecialConditionSolver = 4 And RowValveIndex(t) < 0 Then
                                'Same but we want the second downstream pipe and it is closed.
                                TempArray(t) = GetSpecialOutputFlags(3, False)
                            ElseIf ReliefValveType(Jct) = 3 Then
                                If ReliefValveJctIsOpen(Jct) Then
                                    ' An open relief valve's drop is the stagnation pressure at
                                    ' the end of its first pipe that touches the junction, minus
                                    ' the junction exit pressure; FindPipeEndpoint picks which end
                                    ' that is.
                                    Pipe = JctObj(Jct).PipeIndex(1)
                                    PipeEnd = FindPipeEndpoint(Pipe, Jct)
                                    Deltap = PipeObj(Pipe).OutputPressureStag(PipeEnd) - P_Exit(Jct)
                                    If ConvertUnits Then
                                        TempArray(t) = ConvertPressure(Deltap, "", Units, -1)
                                    Else
                                        TempArray(t) = Deltap
                                    End If
                                Else
                                    TempArray(t) = GetSpecialOutputFlags(3, False)
                                End If
                            Else
                                If JctObj(Jct).JctType <> JctTypeEnum.jctTypeThreeWayValve Then
                                    ' The drop for ordinary valves is the junction pressure change
                                    ' minus its hydrostatic part, so elevation effects are left
                                    ' out of the valve drop.
                                    Deltap = DP_Jct(Jct) - DP_JctHydro(Jct)
                                Else
                                    If RowValveIndex(t) > 0 Then
                                        Pipe = JctObj(Jct).PipeIndex(2)
                                    Else
                                        Pipe = JctObj(Jct).PipeIndex(3)
                                    End If
                                    ' For a three-way branch the drop is the branch resistance
                                    ' from RJct times flow squared. Squaring loses the direction,
                                    ' so the sign is restored next; e.g. R = 0.5 with flow -2
                                    ' gives 2, then -2.
                                    Deltap = RJct(Jct, Pipe, PipeObj(Pipe).OutputFlowPipe, 0, -1, 0, False, False) * PipeObj(Pipe).OutputFlowPipe ^ 2#
                                    If PipeObj(Pipe).OutputFlowPipe < 0 Then Deltap = -Deltap
                                End If
                                ' Drops at or below the flag threshold are replaced with the
                                ' not-applicable flag instead of being converted.
                                If Deltap > GetSpecialOutputFlags(0, True) Then
                                    If ConvertUnits Then
                                        TempArray(t) = ConvertPressure(Deltap, "", Units, -1)
                                    Else
                                        TempArray(t) = Deltap
                                    End If
                                Else
                                    TempArray(t) = GetSpecialOutputFlags(3, False)
                                End If
                            End If
                        End With
                    Else
                        If JctValue > GetSpecialOutputFlags(0, True) Then
                            TempArray(t) = TempSingle * JctValue
                        Else
                            TempArray(t) = JctValue
                        End If
                    End If
                Next t
            Case Is = 5
                For t = FromTime To ToTime
                    Call GetValveSumJctIndexOrValueFromOutFile(Index, t, RowValveIndex, OutType, TimeStep, UseOutputFile, Jct, JctValue)
                    If Jct > 0 Then
                        With JctObj(Jct)
                            If .SpecialConditionSolver = 1 Or (Not String.IsNullOrEmpty(.JctClosedBy)) Then
                                TempArray(t) = GetSpecialOutputFlags(3, False)
                            ElseIf JctObj(Jct).SpecialConditionSolver = 3 And RowValveIndex(t) > 0 Then
                                'Pipe splitter open through first downstream pipe.  It is closed through the second pipe and both pipes have zero flow.
                                TempArray(t) = GetSpecialOutputFlags(3, False)
                            ElseIf JctObj(Jct).SpecialConditionSolver = 4 And RowValveIndex(t) < 0 Then
                                'Same but we want the second downstream pipe and it is closed.
                                TempArray(t) = GetSpecialOutputFlags(3, False)
                            ElseIf ReliefValveType(Jct) = 3 Then
                                If ReliefValveJctIsOpen(Jct) Then
                                    ' Both assignments take the first pipe; that pipe is needed by
                                    ' FindPipeEndpoint and by PToH for the fluid properties.
                                    Pipe = .PipeIndex(1)
                                    Pipe = JctObj(Jct).PipeIndex(1)
                                    PipeEnd = FindPipeEndpoint(Pipe, Jct)
                                    Deltap = PipeObj(Pipe).OutputPressureStag(PipeEnd) - P_Exit(Jct)
                                    If ConvertUnits Then
                                        ' Head is pressure drop times PToH for this pipe's fluid.
                                        ' With conversion, the feet result is further scaled to
                                        ' the requested length units.
                                        Factor = Convert_From_Feet(Units) * PToH(Pipe, G)
                                    Else
                                        Factor = PToH(Pipe, G)
                                    End If
                                    TempArray(t) = Factor * Deltap
                                Else
                                    TempArray(t) = GetSpecialOutputFlags(3, False)
                                End If
                            Else
                                If JctObj(Jct).JctType <> JctTypeEnum.jctTypeThreeWayValve Then
                                    ' Pipe 1 is set here only so that PToH below has the fluid
                                    ' properties for the conversion.
                                    Pipe = JctObj(Jct).PipeIndex(1)
                                    Deltap = DP_Jct(Jct) - DP_JctHydro(Jct)
                                Else
                                    If RowValveIndex(t) > 0 Then
                                        Pipe = JctObj(Jct).PipeIndex(2)
                                    Else
                                        Pipe = JctObj(Jct).PipeIndex(3)
                                    End If
                                    Deltap = RJct(Jct, Pipe, PipeObj(Pipe).OutputFlowPipe, 0, -1, 0, False, False) * PipeObj(Pipe).OutputFlowPipe ^ 2#
                                    If PipeObj(Pipe).OutputFlowPipe < 0 Then Deltap = -Deltap
                                End If
                                ' Only real drops become head; values at or below the flag
                                ' threshold become the not-applicable flag, as in the
                                ' pressure-drop branch.
                                If Deltap > GetSpecialOutputFlags(0, True) Then
                                    If ConvertUnits Then
                                        Factor = Convert_From_Feet(Units) * PToH(Pipe, G)
                                    Else
                                        Factor = PToH(Pipe, G)
                                    End If
                                    TempArray(t) = Factor * Deltap
                                Else
                                    TempArray(t) = GetSpecialOutputFlags(3, False)
                                End If
                            End If
                        End With
                    Else
                        ' File values for head already hold head, so they only need the length
                        ' conversion and no PToH factor.
                        If JctValue > GetSpecialOutputFlags(0, True) Then
                            ' Rows read from the output file are taken as feet of head and
                            ' converted with Convert_From_Feet unless ConvertUnits is False.
                            If ConvertUnits Then
                                Factor = Convert_From_Feet(Units)
                            Else
                                Factor = 1.0#
                            End If
                            TempArray(t) = Factor * JctValue
                        Else
                            TempArray(t) = JctValue
                        End If
                    End If
                Next t
            ' One branch serves both sides: OutType 6 is the inlet and 17 the outlet, and
            ' RowOffset carries that choice into the ambient-pressure lookup.
            Case Is = 6, Is = 17
                'Inlet or outlet pressure
                For t = FromTime To ToTime
                    Call GetValveSumJctIndexOrValueFromOutFile(Index, t, RowValveIndex, OutType, TimeStep, UseOutputFile, Jct, JctValue)
                    If Jct > 0 Then
                        ' A three-way valve has three pipes, so the pressure is taken from the
                        ' pipe at the relevant side through MaxMinPipePress rather than from
                        ' InOutJctPress.
                        If JctObj(Jct).JctType = JctTypeEnum.jctTypeThreeWayValve Then
                            If OutType = 6 Then
                                RowOffset = 1
                            Else
                                RowOffset = 2
                            End If
                            ' Inlet side: pipe 1 is used when its signed index is positive;
                            ' otherwise the row's branch pipe (2 or 3 by the sign of
                            ' RowValveIndex(t)) is used. PipeEnd records which connection slot was
                            ' taken.
                            If OutType = 6 Then
                                'Find max pressure that occurs in pipe attached to input or output end of valve object
                                If JctObj(Jct).PipeIndexSigned(1) > 0 Then
                                    Pipe = JctObj(Jct).PipeIndex(1)
                                    PipeEnd = 1
                                ElseIf RowValveIndex(t) > 0 Then
                                    Pipe = JctObj(Jct).PipeIndex(2)
                                    PipeEnd = 2
                                ElseIf RowValveIndex(t) < 0 Then
                                    Pipe = JctObj(Jct).PipeIndex(3)
                                    PipeEnd = 3
                                End If
                                ' The sign of the chosen connection decides which end of that pipe
                                ' MaxMinPipePress reads: 2 when positive, 1 otherwise.
                                If JctObj(Jct).PipeIndexSigned(PipeEnd) > 0 Then
                                    t1 = 2
                                Else
                                    t1 = 1
                                End If
                                TempSingle = MaxMinPipePress(Pipe, t1, False, False, False)
                                'Apply ambient pressure offset to "TempSingle", the value returned by "MaxMinPipePress" function
                            Else
                                'Find min pressure that occurs in pipe attached to input or output end of valve object
                                If JctObj(Jct).PipeIndexSigned(1) < 0 Then
                                    ' Outlet side mirrors the inlet test: pipe 1 is chosen when
                                    ' its signed index is negative, and a negative connection
                                    ' reads end 1 while a positive one reads end 2.
                                    Pipe = JctObj(Jct).PipeIndex(1)
                                    PipeEnd = 1
                                ElseIf RowValveIndex(t) > 0 Then
                                    Pipe = JctObj(Jct).PipeIndex(2)
                                    PipeEnd = 2
                                ElseIf RowValveIndex(t) < 0 Then
                                    Pipe = JctObj(Jct).PipeIndex(3)
                                    PipeEnd = 3
                                End If
                                If JctObj(Jct).PipeIndexSigned(PipeEnd) < 0 Then
                                    t1 = 1
                                Else
                                    t1 = 2
                                End If
                                TempSingle = MaxMinPipePress(Pipe, t1, False, False, False)
                            End If
                            ' Pressures are held as psia. For gauge units the ambient pressure at
                            ' the inlet or outlet elevation of the junction is subtracted by
                            ' ConvertPressure, while absolute units pass an ambient of zero.
                            If ConvertUnits Then 'Convert from psia to gauge
                                If Not IsPressAbsolute(Units) Then
                                    P_Ambient = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(Jct).JctElevation(RowOffset), 0)
                                Else
                                    P_Ambient = 0
                                End If
                                TempArray(t) = ConvertPressure(TempSingle, "psia", Units, P_Ambient)
                            Else
                                TempArray(t) = TempSingle
                            End If
                        Else 'If valve is not a three way valve
                            If OutType = 6 Then
                                ' For other valve types InOutJctPress gives the junction inlet (1)
                                ' or outlet (2) pressure directly in psia.
                                TempSingle = InOutJctPress(Jct, 1)
                                RowOffset = 1
                            Else
                                TempSingle = InOutJctPress(Jct, 2)
                                RowOffset = 2
                            End If
                            ' Valid pressures are converted. Flagged values are replaced by flag 4
                            ' when the junction's ModelStatus is Blocked or beyond, and by flag 3
                            ' otherwise, so the two states stay distinct.
                            If TempSingle > GetSpecialOutputFlags(0, True) Then
                                If ConvertUnits Then 'Convert from psia to gauge
                                    If Not IsPressAbsolute(Units) Then
                                        P_Ambient = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, JctObj(Jct).JctElevation(RowOffset), 0)
                                    Else
                                        P_Ambient = 0
                                    End If
                                    TempArray(t) = ConvertPressure(TempSingle, "psia", Units, P_Ambient)
                                Else
                                    TempArray(t) = TempSingle
                                End If
                            Else
                                If JctObj(Jct).ModelStatus >= FNFModelStatusEnum.Blocked Then
                                    TempArray(t) = GetSpecialOutputFlags(4, False)
                                Else
                                    TempArray(t) = GetSpecialOutputFlags(3, False)
                                End If
                            End If
                        End If
                    Else 'External valve is being used (Jct = 0)
                        ' Stored pressures from the file are also psia, so only valid values are
                        ' converted and flags pass through unchanged.
                        If JctValue > GetSpecialOutputFlags(0, True) Then
                            If ConvertUnits Then 'Convert from psia to gauge
                                If Not IsPressAbsolute(Units) Then
                                    Select Case OutType
                                        Case Is = 6
                                            RowOffset = 1
                                        Case Is = 17
                                            RowOffset = 2
                                    End Select
                                    ' For the multi-scenario list the matching junction-output row
                                    ' is found from the valve's tag and scenario; otherwise
                                    ' RowValveIndex(t) is taken as the junction row.
                                    If Index = -1 Then
                                        JctRow = MSJctOutput.GetRowFromTag(MSValveSumOutput.ObjTag(t), MSValveSumOutput.ScenIndex(t))
                                    Else
                                        JctRow = RowValveIndex(t)
                                    End If
                                    'Get ambient pressure at junction
                                    If RowOffset = 1 Then
                                        ' The ambient pressure comes from the junction output
                                        ' rather than being recomputed: the inlet row reads item
                                        ' 64 and the outlet row item 65, at the same time step and
                                        ' source as the valve value.
                                        GetJctIndexOrValueFromOutFile(Index, JctRow, 64, TimeStep, UseOutputFile, Jct, P_Ambient)
                                    Else
                                        GetJctIndexOrValueFromOutFile(Index, JctRow, 65, TimeStep, UseOutputFile, Jct, P_Ambient)
                                    End If
                                Else
                                    P_Ambient = 0.0#
                                End If
                                ' ConvertPressure receives the stored psia value and the ambient
                                ' just read, which is zero for absolute units.
                                TempArray(t) = ConvertPressure(JctValue, "psia", Units, P_Ambient)
                            Else
                                TempArray(t) = JctValue
                            End If
                        Else
                            TempArray(t) = JctValue
                        End If
                    End If
                Next t
            Case Is = 7
                For t = FromTime To ToTime
                    Call GetValveSumJctIndexOrValueFromOutFile(Index, t, RowValveIndex, OutType, TimeStep, UseOutputFile, Jct, JctValue)
                    If Jct > 0 Then
                        If JctObj(Jct).SpecialConditionSolver = 1 Or (Not String.IsNullOrEmpty(JctObj(Jct).JctClosedBy)) Then
                            TempArray(t) = 0.0#
                        ElseIf JctObj(Jct).SpecialConditionSolver = 3 And RowValveIndex(t) > 0 Then
                            'Pipe splitter open through first downstream pipe.  It is closed through the second pipe and both pipes have zero flow.
                            TempArray(t) = 0.0#
                        ElseIf JctObj(Jct).SpecialConditionSolver = 4 And RowValveIndex(t) < 0 Then
                            'Same but we want the second downstream pipe and it is closed.
                            TempArray(t) = 0.0#
                        ElseIf ReliefValveType(Jct) = 3 Then
                            If ReliefValveJctIsOpen(Jct) Then
                                ' For an open type-3 relief valve Cv comes from its loss data.
                                ' LossType 0 gives Cv times the multiplier, and LossType 7 gives
                                ' Kv converted to Cv.
                                If JctObj(Jct).JReliefValve.LossType = 0 Then 'CV curve.
                                    Cv = JctObj(Jct).JReliefValve.LossValue(diaChangeEnum.diaSolver) * JctObj(Jct).JReliefValve.LossMultiplierValue
                                ElseIf JctObj(Jct).JReliefValve.LossType = 7 Then 'Kv curve
                                    Kv = JctObj(Jct).JReliefValve.LossValue(diaChangeEnum.diaSolver) * JctObj(Jct).JReliefValve.LossMultiplierValue
                                    Cv = Kv_To_Cv(Kv)
                                Else 'K curve.
                                    ' For any other loss type, Cv is derived from the spray
                                    ' resistance RSpray and the average density. A negative RSpray
                                    ' gives the not-applicable flag instead.
                                    If JctObj(Jct).JReliefValve.RSpray < 0 Then 'Liquid only with undefined flow
                                        Cv = GetSpecialOutputFlags(3, False)
                                    Else
                                        'Calculate Cv based on R factor (flow constant).
                                        Cv = (1.0# / (JctObj(Jct).JReliefValve.RSpray * AvgRhoAtJct(Jct) * 62.375 * 4.964028560100001E-06)) ^ 0.5 '(ft3/gal * ft2/sec to ft3/min * psi)
                                        'This works as long as R is in consistent units and NOT out of steam tables when 2 phase exists
                                    End If
                                End If
                                'Output Cv at choked open position
                                If Cv < 0 Or IsClosed Then
                                    TempArray(t) = GetSpecialOutputFlags(3, False)
                                Else
                                    TempArray(t) = Cv
                                End If
                            Else
                                TempArray(t) = GetSpecialOutputFlags(3, False)
                            End If
                        Else
                            ' Ordinary valves get Cv from the final K factor on pipe 1 at the
                            ' solver's reduced diameter. Three-way valves use the solver Cv of the
                            ' row's branch.
                            If JctObj(Jct).JctType <> JctTypeEnum.jctTypeThreeWayValve Then
                                Pipe = JctObj(Jct).PipeIndex(1)
                                K = FinalKFactor(Jct, False)
                                Cv = Cv_From_K_Fathom(Pipe, K, diaChangeEnum.diaSolverReduced)
                            Else
                                If RowValveIndex(t) > 0 Then
                                    Cv = JctObj(Jct).JThreeWayValve.Cv1Solver
                                Else
                                    Cv = JctObj(Jct).JThreeWayValve.Cv2Solver
                                End If
                            End If
                            ' A closed valve reports Cv = 0 rather than a flag; negative Cv from
                            ' the conversion becomes the not-applicable flag.
                            If JctObj(Jct).GetJctState = jctstatusEnum.jctstatusClosed Then
                                TempArray(t) = 0.0#
                            Else
                                If Cv < 0 Then
                                    TempArray(t) = GetSpecialOutputFlags(3, False)
                                Else
                                    TempArray(t) = Cv
                                End If
                            End If
                        End If
                    Else
                        TempArray(t) = JctValue
                    End If
                Next t
            Case Is = 23
                For t = FromTime To ToTime
                    Call GetValveSumJctIndexOrValueFromOutFile(Index, t, RowValveIndex, OutType, TimeStep, UseOutputFile, Jct, JctValue)
                    If Jct > 0 Then
                        If JctObj(Jct).SpecialConditionSolver = 1 Or (Not String.IsNullOrEmpty(JctObj(Jct).JctClosedBy)) Then
                            TempArray(t) = GetSpecialOutputFlags(3, False)
                        ElseIf JctObj(Jct).SpecialConditionSolver = 3 And RowValveIndex(t) > 0 Then
                            'Pipe splitter open through first downstream pipe.  It is closed through the second pipe and both pipes have zero flow.
                            TempArray(t) = GetSpecialOutputFlags(3, False)
                        ElseIf JctObj(Jct).SpecialConditionSolver = 4 And RowValveIndex(t) < 0 Then
                            'Same but we want the second downstream pipe and it is closed.
                            TempArray(t) = GetSpecialOutputFlags(3, False)
                        ElseIf ReliefValveType(Jct) = 3 Then
                            If ReliefValveJctIsOpen(Jct) Then
                                ' Kv mirrors the Cv branch: Cv-type loss data is converted to Kv,
                                ' Kv-type data is used as is, and other types go through the
                                ' RSpray-based Cv first.
                                If JctObj(Jct).JReliefValve.LossType = 0 Then 'CV curve.
                                    Cv = JctObj(Jct).JReliefValve.LossValue(diaChangeEnum.diaSolver) * JctObj(Jct).JReliefValve.LossMultiplierValue
                                    Kv = Cv_To_Kv(Cv)
                                ElseIf JctObj(Jct).JReliefValve.LossType = 7 Then 'Kv curve
                                    Kv = JctObj(Jct).JReliefValve.LossValue(diaChangeEnum.diaSolver) * JctObj(Jct).JReliefValve.LossMultiplierValue
                                Else 'K curve.
                                    If JctObj(Jct).JReliefValve.RSpray < 0 Then 'Liquid only with undefined flow
                                        Kv = GetSpecialOutputFlags(3, False)
                                    Else
                                        'Calculate Cv based on R factor (flow constant).
                                        Cv = (1.0# / (JctObj(Jct).JReliefValve.RSpray * AvgRhoAtJct(Jct) * 62.375 * 4.964028560100001E-06)) ^ 0.5 '(ft3/gal * ft2/sec to ft3/min * psi)
                                        'This works as long as R is in consistent units and NOT out of steam tables when 2 phase exists
                                        Kv = Cv_To_Kv(Cv)
                                    End If
                                End If
                                'Output Kv at choked open position
                                If Kv < 0 Or IsClosed Then
                                    TempArray(t) = GetSpecialOutputFlags(3, False)
                                Else
                                    TempArray(t) = Kv
                                End If
                            Else
                                TempArray(t) = GetSpecialOutputFlags(3, False)
                            End If
                        Else 'Not relief valve
                            ' For non-relief valves Kv is always derived from a Cv, from the final
                            ' K on pipe 1 or from the three-way branch's solver Cv, so both
                            ' outputs stay consistent.
                            If JctObj(Jct).JctType <> JctTypeEnum.jctTypeThreeWayValve Then
                                Pipe = JctObj(Jct).PipeIndex(1)
                                K = FinalKFactor(Jct, False)
                                Cv = Cv_From_K_Fathom(Pipe, K, diaChangeEnum.diaSolverReduced)
                                'Calculam Kv from Cv
                                Kv = Cv_To_Kv(Cv)
                            Else
                                If RowValveIndex(t) > 0 Then
                                    Cv = JctObj(Jct).JThreeWayValve.Cv1Solver
                                Else
                                    Cv = JctObj(Jct).JThreeWayValve.Cv2Solver
                                End If
                                'Calculam Kv from Cv
                                Kv = Cv_To_Kv(Cv)
                            End If
                            ' As with Cv, a closed valve reports zero and a negative Kv reports
                            ' the not-applicable flag.
                            If JctObj(Jct).GetJctState = jctstatusEnum.jctstatusClosed Then
                                TempArray(t) = 0.0#
                            Else
                                If Kv < 0 Then
                                    TempArray(t) = GetSpecialOutputFlags(3, False)
                                Else
                                    TempArray(t) = Kv
                                End If
                            End If
                        End If
                    Else
                        TempArray(t) = JctValue
                    End If
                Next t
            Case Is = 8
                'K - factor
                For t = FromTime To ToTime
                    Call GetValveSumJctIndexOrValueFromOutFile(Index, t, RowValveIndex, OutType, TimeStep, UseOutputFile, Jct, JctValue)
                    If Jct > 0 Then
                        ' Pipe 1 is looked up before the closed tests; only the three-way path
                        ' below replaces it with the branch pipe.
                        Pipe = JctObj(Jct).PipeIndex(1)
                        ' Besides the usual closed conditions, a junction whose ModelStatus is
                        ' HeadLossZero has no meaningful K and gets the flag.
                        If JctObj(Jct).SpecialConditionSolver = 1 Or (Not String.IsNullOrEmpty(JctObj(Jct).JctClosedBy)) Or (JctObj(Jct).ModelStatus = FNFModelStatusEnum.HeadLossZero) Then
                            TempArray(t) = GetSpecialOutputFlags(3, False)
                        ElseIf JctObj(Jct).SpecialConditionSolver = 3 And RowValveIndex(t) > 0 Then
                            'Pipe splitter open through first downstream pipe.  It is closed through the second pipe and both pipes have zero flow.
                            TempArray(t) = GetSpecialOutputFlags(3, False)
                        ElseIf JctObj(Jct).SpecialConditionSolver = 4 And RowValveIndex(t) < 0 Then
                            'Same but we want the second downstream pipe and it is closed.
                            TempArray(t) = GetSpecialOutputFlags(3, False)
                        ElseIf ReliefValveType(Jct) = 3 Then
                            'Relief valve
                            If ReliefValveJctIsOpen(Jct) Then 'Relief valve is open
                                'K_Choked = K_Open * Minor losses welded
                                If JctObj(Jct).JReliefValve.LossType = 1 Then 'Actual K
                                    ' An open relief valve with LossType 1 reports its
                                    ' input-diameter loss value times the multiplier. A negative
                                    ' RSpray gives the flag, and any other loss type uses the
                                    ' final K factor.
                                    K = JctObj(Jct).JReliefValve.LossValue(diaChangeEnum.diaInput) * JctObj(Jct).JReliefValve.LossMultiplierValue
                                ElseIf JctObj(Jct).JReliefValve.RSpray < 0 Then 'Undefined at liquid only
                                    K = GetSpecialOutputFlags(3, False)
                                Else
                                    K = FinalKFactor(Jct, False)
                                End If
                                'Output K at choked open position
                                TempArray(t) = K
                            Else
                                TempArray(t) = GetSpecialOutputFlags(3, False)
                            End If
                        Else
                            ' A closed valve gets the not-applicable flag for K, unlike Cv and Kv,
                            ' which report zero.
                            If JctObj(Jct).GetJctState = jctstatusEnum.jctstatusClosed Then
                                TempArray(t) = GetSpecialOutputFlags(3, False)
                            Else
                                If JctObj(Jct).JctType <> JctTypeEnum.jctTypeThreeWayValve Then
                                    ' The final K factor passes through ToSTR and back through
                                    ' CDouble before being stored, so the result is whatever that
                                    ' string form holds.
                                    TempArray(t) = CommonNumbers.CDouble(CommonStrings.ToSTR(FinalKFactor(Jct, False)), False, False)
                                Else
                                    If RowValveIndex(t) > 0 Then
                                        Pipe = JctObj(Jct).PipeIndex(2)
                                        ' Three-way branches have no K of their own, so K is
                                        ' recovered from the branch's solver Cv using that
                                        ' branch's pipe.
                                        TempArray(t) = K_From_Cv_Fathom(Pipe, JctObj(Jct).JThreeWayValve.Cv1Solver)
                                    Else
                                        Pipe = JctObj(Jct).PipeIndex(3)
                                        TempArray(t) = K_From_Cv_Fathom(Pipe, JctObj(Jct).JThreeWayValve.Cv2Solver)
                                    End If
                                End If
                                ' Any negative K from either path is replaced by the
                                ' not-applicable flag.
                                If TempArray(t) < 0 Then TempArray(t) = GetSpecialOutputFlags(3, False)
                            End If
                        End If
                    Else
                        TempArray(t) = JctValue
                    End If
                Next t
            Case Is = 9
                ' GetOpenPctFromCV works in percent, and every valid result below is divided by
                ' 100 and then multiplied by this factor. Known units use the decimal-to-units
                ' factor, unknown units use 100 (percent unchanged) and no conversion uses 1; e.g.
                ' 45 percent gives 45 with unknown units and 0.45 unconverted.
                If ConvertUnits Then
                    If UnitsExist(Units) Then
                        TempSingle = Convert_From_decimal(Units)
                    Else
                        TempSingle = 100.0#
                    End If
                Else
                    TempSingle = 1.0#
                End If
                For t = FromTime To ToTime
                    Call GetValveSumJctIndexOrValueFromOutFile(Index, t, RowValveIndex, OutType, TimeStep, UseOutputFile, Jct, JctValue)
                    If Jct > 0 Then
                        ' Closure counts differently here. Special condition 1 gives the flag only
                        ' when the valve type supports an open-percent curve with fewer than two
                        ' points. JctClosedBy gives the flag only when something other than the
                        ' valve itself closed it, so a self-closed valve can still report its
                        ' position.
                        If (JctObj(Jct).SpecialConditionSolver = 1 AndAlso JctObj(Jct).SpecificJunctionType.ValveTypeSupportsOpenPct AndAlso (JctObj(Jct).SpecificJunctionType.OpenPctInfo.NumDataPoints < 2)) Or _
                              (Not String.IsNullOrEmpty(JctObj(Jct).JctClosedBy) AndAlso Not IsObjClosedByItself(ComponentData.objtypesEnum.objtypeJct, JctObj(Jct).Number, JctObj(Jct).JctClosedBy)) Then
                            TempArray(t) = GetSpecialOutputFlags(3, False)
                        ElseIf JctObj(Jct).SpecialConditionSolver = 3 And RowValveIndex(t) > 0 Then
                            'Pipe splitter open through first downstream pipe.  It is closed through the second pipe and both pipes have zero flow.
                            TempArray(t) = GetSpecialOutputFlags(3, False)
                        ElseIf JctObj(Jct).SpecialConditionSolver = 4 And RowValveIndex(t) < 0 Then
                            'Same but we want the second downstream pipe and it is closed.
                            TempArray(t) = GetSpecialOutputFlags(3, False)
                        Else
                            Select Case JctObj(Jct).JctType
                                ' Control valves use FinalKFactor with True here, while the other
                                ' branches pass False. The inverse open-percent curve is then
                                ' applied to a Kv or Cv, by LossType, computed at the reduced
                                ' diameter on pipe 1.
                                Case Is = JctTypeEnum.jctTypeControlValve
                                    Pipe = JctObj(Jct).PipeIndex(1)
                                    K = FinalKFactor(Jct, True)
                                    'Call to calculate Cv_ft3_min_psi
                                    Select Case JctObj(Jct).JControlValve.LossType
                                        Case Is = 7 'Kv
                                            Kv = Kv_From_K_Fathom(Pipe, K, diaChangeEnum.diaSolverReduced)
                                            'Apply inverse valve open position curve
                                            TempArray(t) = JctObj(Jct).JControlValve.GetOpenPctFromCV(Kv)
                                        Case Else
                                            Cv = Cv_From_K_Fathom(Pipe, K, diaChangeEnum.diaSolverReduced)
                                            'Apply inverse valve open position curve
                                            TempArray(t) = JctObj(Jct).JControlValve.GetOpenPctFromCV(Cv)
                                    End Select
                                    ' Only real percentages are scaled; flags returned by the
                                    ' curve lookup are kept as they are.
                                    If TempArray(t) > GetSpecialOutputFlags(0, True) Then
                                        TempArray(t) = TempSingle * TempArray(t) / 100.0#
                                    Else 'no conversion
                                    End If
                                Case Is = JctTypeEnum.jctTypeGenValve
                                    Pipe = JctObj(Jct).PipeIndex(1)
                                    K = FinalKFactor(Jct, True)
                                    ' General valves follow the same route as control valves but
                                    ' call their own curve lookup with False as the second
                                    ' argument.
                                    If JctObj(Jct).JValve.LossType = 7 Then 'Kv
                                        Kv = Kv_From_K_Fathom(Pipe, K, diaChangeEnum.diaSolverReduced)
                                        TempArray(t) = JctObj(Jct).JValve.GetOpenPctFromCV(Kv, False)
                                    Else 'Cv
                                        Cv = Cv_From_K_Fathom(Pipe, K, diaChangeEnum.diaSolverReduced)
                                        TempArray(t) = JctObj(Jct).JValve.GetOpenPctFromCV(Cv, False)
                                    End If
                                    If TempArray(t) > GetSpecialOutputFlags(0, True) Then
                                        TempArray(t) = TempSingle * TempArray(t) / 100.0#
                                    Else 'no conversion
                                    End If
                                ' Three-way branches read the solver Cv or Kv directly for their
                                ' branch (curve side 1 for pipe 2, side 3 for pipe 3), chosen by
                                ' LossType 0 for Cv and otherwise Kv.
                                Case Is = JctTypeEnum.jctTypeThreeWayValve
                                    If RowValveIndex(t) > 0 Then
                                        Pipe = JctObj(Jct).PipeIndex(2)
                                        If JctObj(Jct).JThreeWayValve.LossType = 0 Then 'Cv Curve.
                                            Cv = JctObj(Jct).JThreeWayValve.Cv1Solver
                                            TempArray(t) = JctObj(Jct).JThreeWayValve.GetOpenPctFromCV(Cv, 1)
                                        Else 'Kv Curve.
                                            Kv = JctObj(Jct).JThreeWayValve.Kv1Solver
                                            TempArray(t) = JctObj(Jct).JThreeWayValve.GetOpenPctFromCV(Kv, 1)
                                        End If
                                    Else
                                        Pipe = JctObj(Jct).PipeIndex(3)
                                        If JctObj(Jct).JThreeWayValve.LossType = 0 Then 'Cv Curve.
                                            Cv = JctObj(Jct).JThreeWayValve.Cv2Solver
                                            TempArray(t) = JctObj(Jct).JThreeWayValve.GetOpenPctFromCV(Cv, 3)
                                        Else 'Kv Curve.
                                            Kv = JctObj(Jct).JThreeWayValve.Kv2Solver
                                            TempArray(t) = JctObj(Jct).JThreeWayValve.GetOpenPctFromCV(Kv, 3)
                                        End If
                                    End If
                                    If TempArray(t) > GetSpecialOutputFlags(0, True) Then
                                        TempArray(t) = TempSingle * TempArray(t) / 100.0#
                                    Else 'no conversion
                                    End If
                                ' Valve types without a position curve get the not-applicable
                                ' flag.
                                Case Else
                                    TempArray(t) = GetSpecialOutputFlags(3, False)
                            End Select
                        End If
                    Else
                        ' Stored file values are percentages as well, so they get the same factor;
                        ' flags pass through.
                        If JctValue > GetSpecialOutputFlags(0, True) Then
                            TempArray(t) = TempSingle * JctValue
                        Else
                            TempArray(t) = JctValue
                        End If
                    End If 'End of test to determine if the item exists in the junction file
                Next t
            Case Is = 10
                ' Curve areas are converted to square feet from the curve's own units and then to
                ' the requested units with this factor.
                If ConvertUnits Then TempSingle = Convert_From_Feet_Squared(Units)
                For t = FromTime To ToTime
                    Call GetValveSumJctIndexOrValueFromOutFile(Index, t, RowValveIndex, OutType, TimeStep, UseOutputFile, Jct, JctValue)
                    If Jct > 0 Then
                        If JctObj(Jct).SpecialConditionSolver = 1 Or (Not String.IsNullOrEmpty(JctObj(Jct).JctClosedBy)) Then
                            TempArray(t) = GetSpecialOutputFlags(3, False)
                        ElseIf JctObj(Jct).SpecialConditionSolver = 3 And RowValveIndex(t) > 0 Then
                            'Pipe splitter open through first downstream pipe.  It is closed through the second pipe and both pipes have zero flow.
                            TempArray(t) = GetSpecialOutputFlags(3, False)
                        ElseIf JctObj(Jct).SpecialConditionSolver = 4 And RowValveIndex(t) < 0 Then
                            'Same but we want the second downstream pipe and it is closed.
                            TempArray(t) = GetSpecialOutputFlags(3, False)
                        Else
                            Select Case JctObj(Jct).JctType
                                Case Is = JctTypeEnum.jctTypeControlValve
                                    Pipe = JctObj(Jct).PipeIndex(1)
                                    K = FinalKFactor(Jct, False)
                                    Cv = Cv_From_K_Fathom(Pipe, K, diaChangeEnum.diaSolverReduced)
                                    ' A negative Cv gives the flag. An area also needs an
                                    ' open-percent curve with at least two points and known units
                                    ' on its second Y column; without these the flag is written.
                                    If Cv < 0 Then
                                        TempArray(t) = GetSpecialOutputFlags(3, False)
                                    ElseIf JctObj(Jct).JControlValve.OpenPctInfo.NumDataPoints >= 2 And UnitsExist(JctObj(Jct).JControlValve.OpenPctInfo.YUnits(2)) Then
                                        If JctObj(Jct).JControlValve.LossType = 7 Then 'Kv
                                            ' A Kv-type control valve's curve is keyed by Kv, so
                                            ' the Cv just derived is converted back before the
                                            ' area lookup.
                                            Kv = Cv_To_Kv(Cv)
                                            TempArray(t) = JctObj(Jct).JControlValve.GetAreaFromCV(Kv)
                                        Else 'Cv
                                            TempArray(t) = JctObj(Jct).JControlValve.GetAreaFromCV(Cv)
                                        End If
                                        'multiply by conversion factor for units calculated from What Units
                                        If TempArray(t) > GetSpecialOutputFlags(0, True) Then
                                            ' The curve area is first turned into square feet from
                                            ' the curve's Y units and then into the output units,
                                            ' so curves in any area unit give consistent output.
                                            TempArray(t) = TempSingle * TempArray(t) * Convert_To_Feet_Squared(JctObj(Jct).JControlValve.OpenPctInfo.YUnits(2))
                                        End If
                                    Else
                                        TempArray(t) = GetSpecialOutputFlags(3, False)
                                    End If
                                Case Is = JctTypeEnum.jctTypeGenValve
                                    Pipe = JctObj(Jct).PipeIndex(1)
                                    K = FinalKFactor(Jct, False)
                                    ' For general valves both Kv and Cv are formed for Kv-type
                                    ' loss data, Cv for the negative check and Kv for the curve
                                    ' lookup.
                                    If JctObj(Jct).JValve.LossType = 7 Then 'Kv
                                        Kv = Kv_From_K_Fathom(Pipe, K, diaChangeEnum.diaSolverReduced)
                                        Cv = Kv_To_Cv(Kv)
                                    Else 'Cv
                                        Cv = Cv_From_K_Fathom(Pipe, K, diaChangeEnum.diaSolverReduced)
                                    End If
                                    If Cv < 0 Then
                                        TempArray(t) = GetSpecialOutputFlags(3, False)
                                    ElseIf JctObj(Jct).JValve.OpenPctInfo.NumDataPoints >= 2 And UnitsExist(JctObj(Jct).JValve.OpenPctInfo.YUnits(2)) Then
                                        If JctObj(Jct).JValve.LossType = 7 Then 'Kv
                                            TempArray(t) = JctObj(Jct).JValve.GetAreaFromCV(Kv)
                                        Else 'Cv
                                            TempArray(t) = JctObj(Jct).JValve.GetAreaFromCV(Cv)
                                        End If
                                        'multiply by conversion factor for units calculated from What Units
                                        If TempArray(t) > GetSpecialOutputFlags(0, True) Then
                                            TempArray(t) = TempSingle * TempArray(t) * Convert_To_Feet_Squared(JctObj(Jct).JValve.OpenPctInfo.YUnits(2))
                                        End If
                                    Else
                                        TempArray(t) = GetSpecialOutputFlags(3, False)
                                    End If
                                ' Three-way branch areas come from the area curve columns for that
                                ' branch (1 and 2 for pipe 2, 3 and 4 for pipe 3) using the
                                ' branch's solver Cv.
                                Case Is = JctTypeEnum.jctTypeThreeWayValve
                                    If RowValveIndex(t) > 0 Then
                                        Pipe = JctObj(Jct).PipeIndex(2)
                                        Cv = JctObj(Jct).JThreeWayValve.Cv1Solver
                                        'Apply valve area curve (ft^2)
                                        TempArray(t) = JctObj(Jct).JThreeWayValve.GetAreaFromCV(Cv, 1, 2)
                                    Else
                                        Pipe = JctObj(Jct).PipeIndex(3)
                                        Cv = JctObj(Jct).JThreeWayValve.Cv2Solver
                                        'Apply valve area curve (ft^2)
                                        TempArray(t) = JctObj(Jct).JThreeWayValve.GetAreaFromCV(Cv, 3, 4)
                                    End If
                                    If TempArray(t) > GetSpecialOutputFlags(0, True) Then
                                        ' Both branches take their units from the curve's second Y
                                        ' column before the output factor is applied.
                                        TempArray(t) = TempArray(t) * Convert_To_Feet_Squared(JctObj(Jct).JThreeWayValve.OpenPctInfo.YUnits(2))
                                        TempArray(t) = TempSingle * TempArray(t)
                                    Else 'no conversion
                                    End If
                                Case Else
                                    TempArray(t) = GetSpecialOutputFlags(3, False)
                            End Select
                        End If
                    Else
                        If JctValue > GetSpecialOutputFlags(0, True) Then
                            TempArray(t) = TempSingle * JctValue
                        Else
                            TempArray(t) = JctValue
                        End If
                    End If 'End of test to determine if the item exists in the junction file
                Next t
            Case Is = 13
                If ConvertUnits Then TempSingle = Convert_From_Feet_Squared(Units)
                For t = FromTime To ToTime
                    Call GetValveSumJctIndexOrValueFromOutFile(Index, t, RowValveIndex, OutType, TimeStep, UseOutputFile, Jct, JctValue)
                    If Jct > 0 Then
                        If JctObj(Jct).SpecialConditionSolver = 1 Or (Not String.IsNullOrEmpty(JctObj(Jct).JctClosedBy)) Then
                            TempArray(t) = GetSpecialOutputFlags(3, False)
                        ElseIf JctObj(Jct).SpecialConditionSolver = 3 And RowValveIndex(t) > 0 Then
                            'Pipe splitter open through first downstream pipe.  It is closed through the second pipe and both pipes have zero flow.
                            TempArray(t) = GetSpecialOutputFlags(3, False)
                        ElseIf JctObj(Jct).SpecialConditionSolver = 4 And RowValveIndex(t) < 0 Then
                            'Same but we want the second downstream pipe and it is closed.
                            TempArray(t) = GetSpecialOutputFlags(3, False)
                        Else
                            ' The orifice area is derived from K. Ordinary valves use the final K
                            ' factor on pipe 1, and three-way branches recover K from the branch
                            ' Cv.
                            If JctObj(Jct).JctType <> JctTypeEnum.jctTypeThreeWayValve Then
                                Pipe = JctObj(Jct).PipeIndex(1)
                                K = FinalKFactor(Jct, False)
                            Else
                                If RowValveIndex(t) > 0 Then
                                    Pipe = JctObj(Jct).PipeIndex(2)
                                    K = K_From_Cv_Fathom(Pipe, JctObj(Jct).JThreeWayValve.Cv1Solver)
                                Else
                                    Pipe = JctObj(Jct).PipeIndex(3)
                                    K = K_From_Cv_Fathom(Pipe, JctObj(Jct).JThreeWayValve.Cv2Solver)
                                End If
                                ' The branch K is rescaled by the squared ratio of the solver area
                                ' to the reduced area; e.g. an area ratio of 2 multiplies K by 4.
                                ' K must be positive, which keeps zero or flagged values
                                ' unchanged.
                                If K > 0.0# Then K = K * ((PipeObj(Pipe).Area(diaChangeEnum.diaSolver) / PipeObj(Pipe).Area(diaChangeEnum.diaSolverReduced)) ^ 2)
                            End If

                            'Apply valve area curve (ft^2)
                            TempArray(t) = Orifice_Area_From_K(K, PipeObj(Pipe).Area(diaChangeEnum.diaSolverReduced), 0.6!)

                            ' Orifice areas come out in square feet, so only valid areas get the
                            ' units factor.
                            If TempArray(t) > GetSpecialOutputFlags(0, True) Then
                                TempArray(t) = TempSingle * TempArray(t)
                            Else 'no conversion
                            End If
                        End If
                    Else
                        If JctValue > GetSpecialOutputFlags(0, True) Then
                            TempArray(t) = TempSingle * JctValue
                        Else
                            TempArray(t) = JctValue
                        End If
                    End If 'End of test to determine if the item exists in the junction file
                Next t
            Case Is = 14
                If ConvertUnits Then TempSingle = Convert_From_Feet(Units)
                For t = FromTime To ToTime
                    Call GetValveSumJctIndexOrValueFromOutFile(Index, t, RowValveIndex, OutType, TimeStep, UseOutputFile, Jct, JctValue)
                    If Jct > 0 Then
                        If JctObj(Jct).SpecialConditionSolver = 1 Or (Not String.IsNullOrEmpty(JctObj(Jct).JctClosedBy)) Then
                            TempArray(t) = GetSpecialOutputFlags(3, False)
                        ElseIf JctObj(Jct).SpecialConditionSolver = 3 And RowValveIndex(t) > 0 Then
                            'Pipe splitter open through first downstream pipe.  It is closed through the second pipe and both pipes have zero flow.
                            TempArray(t) = GetSpecialOutputFlags(3, False)
                        ElseIf JctObj(Jct).SpecialConditionSolver = 4 And RowValveIndex(t) < 0 Then
                            'Same but we want the second downstream pipe and it is closed.
                            TempArray(t) = GetSpecialOutputFlags(3, False)
                        Else
                            ' The same K selection and scaling as the orifice-area branch, because
                            ' the diameter is derived from that same orifice area.
                            If JctObj(Jct).JctType <> JctTypeEnum.jctTypeThreeWayValve Then
                                Pipe = JctObj(Jct).PipeIndex(1)
                                K = FinalKFactor(Jct, False)
                            Else
                                If RowValveIndex(t) > 0 Then
                                    Pipe = JctObj(Jct).PipeIndex(2)
                                    K = K_From_Cv_Fathom(Pipe, JctObj(Jct).JThreeWayValve.Cv1Solver)
                                Else
                                    Pipe = JctObj(Jct).PipeIndex(3)
                                    K = K_From_Cv_Fathom(Pipe, JctObj(Jct).JThreeWayValve.Cv2Solver)
                                End If
                                ' As in the area branch, only a positive K is rescaled from the
                                ' reduced area to the solver area.
                                If K > 0.0# Then K = K * ((PipeObj(Pipe).Area(diaChangeEnum.diaSolver) / PipeObj(Pipe).Area(diaChangeEnum.diaSolverReduced)) ^ 2)
                            End If
                            'Apply inverse valve area curve
                            TempArray(t) = Orifice_Area_From_K(K, PipeObj(Pipe).Area(diaChangeEnum.diaSolverReduced), 0.6!)
                        End If
                        ' This check follows both the closed and computed paths, so only values
                        ' above the flag threshold are turned into a diameter.
                        If TempArray(t) > GetSpecialOutputFlags(0, True) Then
                            Area = TempArray(t)
                            ' Converts the area to the diameter of a circle of that area and then
                            ' to the requested length units; e.g. an area of 0.7854 ft² gives 1.0
                            ' ft before conversion.
                            TempArray(t) = TempSingle * (1.2732395259258147 * Area) ^ 0.5
                        Else 'Do not convert units
                        End If
                    Else
                        If JctValue > GetSpecialOutputFlags(0, True) Then
                            TempArray(t) = TempSingle * JctValue
                        Else
                            TempArray(t) = JctValue
                        End If
                    End If 'End of test to determine if the item exists in the junction file
                Next t
            Case Is = 15
                ' Accumulated volume is held in cubic feet and converted with this factor.
                If ConvertUnits Then TempSingle = Convert_From_Feet_Cubed(Units)
                For t = FromTime To ToTime
                    Call GetValveSumJctIndexOrValueFromOutFile(Index, t, RowValveIndex, OutType, TimeStep, UseOutputFile, Jct, JctValue)
                    ' Steady analyses have no accumulation, so every row gets the flag even when a
                    ' file value was read. Time step 0 is the start, so the total is zero.
                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                        TempArray(t) = GetSpecialOutputFlags(3, False)
                    ElseIf TimeStep = 0 Then
                        'Set to zero then do nothing
                        TempArray(t) = 0.0#
                    ElseIf Jct > 0 Then
                        ' Each valve type keeps its own running total of volume flow. Three-way
                        ' valves keep one total per branch, chosen by the sign of
                        ' RowValveIndex(t).
                        Select Case JctObj(Jct).JctType
                            Case Is = JctTypeEnum.jctTypeControlValve
                                'Integrate the volume flow rate at that time step over a time period.
                                TempArray(t) = JctObj(Jct).JControlValve.OutputVolFlowAcc
                            Case Is = JctTypeEnum.jctTypeCheckValve
                                'Integrate the volume flow rate at that time step over a time period.
                                TempArray(t) = JctObj(Jct).JCheckValve.OutputVolFlowAcc
                            Case Is = JctTypeEnum.jctTypeReliefValve
                                'Integrate the volume flow rate at that time step over a time period.
                                TempArray(t) = JctObj(Jct).JReliefValve.OutputVolFlowAcc
                            Case Is = JctTypeEnum.jctTypeGenValve
                                'Integrate the volume flow rate at that time step over a time period.
                                TempArray(t) = JctObj(Jct).JValve.OutputVolFlowAcc
                            Case Is = JctTypeEnum.jctTypeThreeWayValve
                                'Integrate the volume flow rate at that time step over a time period.
                                If RowValveIndex(t) > 0 Then
                                    TempArray(t) = JctObj(Jct).JThreeWayValve.OutputVolFlowAcc1
                                Else
                                    TempArray(t) = JctObj(Jct).JThreeWayValve.OutputVolFlowAcc2
                                End If
                        End Select
                        ' Only real totals are converted; flagged totals are kept as they are.
                        If TempArray(t) > GetSpecialOutputFlags(0, True) Then
                            TempArray(t) = TempSingle * TempArray(t)
                        Else 'no conversion
                        End If
                    Else
                        ' File totals are scaled like in-memory ones, and flags pass through.
                        If JctValue > GetSpecialOutputFlags(0, True) Then
                            TempArray(t) = TempSingle * JctValue
                        Else
                            TempArray(t) = JctValue
                        End If
                    End If 'End of test to determine if the item exists in the junction file
                Next t
            Case Is = 16
                ' Accumulated mass is held in pound-mass and converted with this factor.
                If ConvertUnits Then TempSingle = Convert_From_lbm(Units)
                For t = FromTime To ToTime
                    Call GetValveSumJctIndexOrValueFromOutFile(Index, t, RowValveIndex, OutType, TimeStep, UseOutputFile, Jct, JctValue)
                    ' The same rules as accumulated volume apply: steady gives the flag, time step
                    ' 0 gives zero, and otherwise the per-type running mass total is used.
                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                        TempArray(t) = GetSpecialOutputFlags(3, False)
                    ElseIf TimeStep = 0 Then
                        'Set to zero then do nothing
                        TempArray(t) = 0.0#
                    ElseIf Jct > 0 Then
                        ' Three-way valves keep separate mass totals for their two branches,
                        ' chosen by the sign of RowValveIndex(t).
                        Select Case JctObj(Jct).JctType
                            Case Is = JctTypeEnum.jctTypeControlValve
                                'Integrate the mass flow rate at that time step over a time period.
                                TempArray(t) = JctObj(Jct).JControlValve.OutputMassFlowAcc
                            Case Is = JctTypeEnum.jctTypeCheckValve
                                'Integrate the mass flow rate at that time step over a time period.
                                TempArray(t) = JctObj(Jct).JCheckValve.OutputMassFlowAcc
                            Case Is = JctTypeEnum.jctTypeReliefValve
                                'Integrate the mass flow rate at that time step over a time period.
                                TempArray(t) = JctObj(Jct).JReliefValve.OutputMassFlowAcc
                            Case Is = JctTypeEnum.jctTypeGenValve
                                'Integrate the mass flow rate at that time step over a time period.
                                TempArray(t) = JctObj(Jct).JValve.OutputMassFlowAcc
                            Case Is = JctTypeEnum.jctTypeThreeWayValve
                                'Integrate the mass flow rate at that time step over a time period.
                                If RowValveIndex(t) > 0 Then
                                    TempArray(t) = JctObj(Jct).JThreeWayValve.OutputMassFlowAcc1
                                Else
                                    TempArray(t) = JctObj(Jct).JThreeWayValve.OutputMassFlowAcc2
                                End If
                        End Select
                        ' Totals above the flag threshold get the units factor, and flags are
                        ' copied as they are.
                        If TempArray(t) > GetSpecialOutputFlags(0, True) Then
                            TempArray(t) = TempSingle * TempArray(t)
                        Else 'no conversion
                        End If
                    Else
                        If JctValue > GetSpecialOutputFlags(0, True) Then
                            TempArray(t) = TempSingle * JctValue
                        Else
                            TempArray(t) = JctValue
                        End If
                    End If 'End of test to determine if the item exists in the junction file
                Next t
            ' Any OutType without a branch fills the whole row range with the not-applicable flag,
            ' so callers still get a defined value in every slot.
            Case Else
                For t = FromTime To ToTime
                    TempArray(t) = GetSpecialOutputFlags(3, False)
                Next t
        End Select

    End Sub

End Module
