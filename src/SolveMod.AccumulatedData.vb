' Keeps end-of-timestep bookkeeping for the solver module and works on the shared JctObj and
' PipeObj arrays, indexed from 1 to MaxJctIndex and MaxPipeIndex. One routine reports whether a
' junction counts as open, from its special condition, its closing reference and, for skinny
' junctions, its spray state. Another scans control valves and posts a message when the computed
' valve value stays outside 0 to 1. The third routine adds each rate times DeltaTime to running
' totals on pipes, junctions, pumps, valves and heat exchangers. It must run once per step after
' the output getters can return that step's values.
Option Compare Text
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.VisualBasic.ControlChars
Imports System.Math
Imports CFSQNumericalLib
Imports MatLibFathom13D
Imports DevExpress.Utils

Partial Module SolveMod

    ''' <summary>
    ''' Returns False as soon as one closing condition matches and True otherwise. The checks run in
    ''' order: the close-junction special condition, then a non-empty JctClosedBy, then the spray
    ''' state. JctIndex is passed ByRef but only read here.
    ''' </summary>
    Private Function SprayJctIsOpen(ByRef JctIndex As Integer) As Boolean
        Dim JctIsOpen As Boolean = True
        With JctObj(JctIndex)
            If .SpecialConditionSolver = GlobalDeclarations.specialsituationEnum.specsitCloseJct Then
                JctIsOpen = False
            ElseIf (.JctClosedBy) <> "" Then
                JctIsOpen = False
            ' FlowState is consulted only for a skinny junction whose special condition is
            ' open/close spray. A closed spray state on any other junction leaves the result True.
            ElseIf .JctType = JunctionTypes.elemtypeSkinnyJunc AndAlso .SpecialConditionSolver = GlobalDeclarations.specialsituationEnum.specsitOpenCloseSpray Then
                If .JSpray.FlowState = GlobalDeclarations.openCloseEnum.objstateCLOSED Then JctIsOpen = False

            End If
        End With
        Return JctIsOpen
    End Function
    ''' <summary>
    ''' Walks junctions in row order and checks control valves only. For each one it fetches a
    ''' single computed value, or the value over every transient timestep, and builds a message when
    ''' the value lies outside 0 to 1. The value is reported as a percentage. Nothing is returned;
    ''' the only output is MessageManager.addMessage.
    ''' </summary>
    Private Sub ChkControlValveRange()
        Dim JctIndex As Integer
        Dim MinMaxIndex(1) As Integer
        Dim percentage As Single
        Dim MinMaxValue(1) As Double
        Dim JctIndex1 As Integer
        Dim MinValue As Double
        Dim MaxValue As Double
        Dim MinTime As String
        Dim MaxTime As String
        Dim MinTimeValue As String
        Dim TempValveOpen As Boolean

        For JctIndex1 = 1 To MaxJctIndex
            ' JctIndexFromRow maps the display row to the junction index, so messages come out in
            ' row order rather than index order.
            JctIndex = JctIndexFromRow(JctIndex1)

            If JctObj(JctIndex).JctType = ComponentData.FTypeEnum.elemtypeControlValve Then

                ' The flag is reset for every valve. The message block below fires only when one
                ' of the analysis cases clears it.
                TempValveOpen = True

                ' Continue For skips only this valve, so rows after this one are still
                ' examined.
                If JctObj(JctIndex).ModelStatus = GlobalDeclarations.statusCodeEnum.statCodeControlValveAutoClosedByDS Or JctObj(JctIndex).ModelStatus = GlobalDeclarations.statusCodeEnum.statCodeControlValve Then Continue For
                ' Analysis types other than steady and transient fall to Case Else. There the flag
                ' stays True and no message is raised.
                Select Case FORMMDI.AnalysisType
                    Case GlobalDeclarations.analysisTypeEnum.analysisTypeSteady
                        ' A valve with a non-empty JctClosedBy is not checked in steady analysis.
                        If GlobalDeclarations.JctObj(JctIndex).JctClosedBy = "" Then
                            With GlobalDeclarations.JctObj(JctIndex).JControlValve
                                MinMaxIndex(1) = JctIndex
                                ' MinMaxIndex and MinMaxValue are used from slot 1 with a count of
                                ' 1, so slot 0 of each is left alone.
                                Call GetValveSumOutputVars(1, MinMaxIndex, MinMaxValue,
                                                                    9, "", 1, False, -1, False)
                                percentage = MinMaxValue(1)
                                ' Values at or below the GetSpecialOutputFlags(0, True) threshold
                                ' are never flagged. Only values above it go on to the 0 to 1
                                ' range test.
                                If percentage > GetSpecialOutputFlags(0, True) Then
                                    ' A value of 1.25 fails the test and becomes 125 for the
                                    ' message, while 0.4 passes and raises nothing. Only a failing
                                    ' value is scaled, and only a failing value is reported.
                                    If percentage < 0.0! Or percentage > 1.0! Then
                                        TempValveOpen = False
                                        percentage = percentage * 100.0!
                                    End If
                                End If
                            End With
                        End If
                    Case GlobalDeclarations.analysisTypeEnum.analysisTypeTransientXTS
                        MinMaxIndex(1) = JctIndex
                        ' the user wants to look at all the timesteps so fill a 2-D array
                        Dim VoutTimeRange_(1, ComponentData.TransientControl.TotalTimeSteps) As Double
                        GetValveSumOutputVarsTimeRange(1, MinMaxIndex, VoutTimeRange_, 9, "", 1, False, -1, -1)
                        ' MinValue and MaxValue span all timesteps of row 1. MinTime and MaxTime
                        ' are the matching times as strings.
                        Call GetMaxMin2D(VoutTimeRange_, ComponentData.objtypesEnum.objtypePumpSummary, 1, MinValue, MaxValue, MinTime, MaxTime, -1, -1)
                        ' A minimum above 1 means every timestep is above 1, so the minimum is
                        ' reported with its time. For example, a minimum of 1.1 gives 110. A valve
                        ' that leaves the range only at some timesteps is not flagged by either
                        ' branch.
                        If MinValue > 1 Then
                            TempValveOpen = False
                            MinTimeValue = MinTime
                            percentage = MinValue * 100.0!
                        ElseIf MaxValue < 0 And MaxValue > GetSpecialOutputFlags(0, True) Then
                            TempValveOpen = False
                            MinTimeValue = MaxTime
                            percentage = MaxValue * 100.0!
                        End If
                    Case Else

                End Select

                If TempValveOpen = False Then
                    Dim CreatingSCADAFiles As Boolean = False
                    Dim messageStrings As New List(Of String)
                    ' The message arguments are, in order, the valve's number and name and the
                    ' formatted percentage. In transient analysis a third argument holds the time
                    ' in parentheses.
                    messageStrings.Add(JctObj(JctIndex).NumberAndName(False, 1, False))
                    messageStrings.Add(CommonNumbers.FormattedNumber(percentage, percentage, percentage, ComponentData.OutputData.Digits))
                    If FORMMDI.AnalysisType = GlobalDeclarations.analysisTypeEnum.analysisTypeTransientXTS Then
                        CreatingSCADAFiles = True
                        messageStrings.Add(CommonStrings.AddParen(MinTimeValue + " seconds", False))
                    End If

                    MessageManager.addMessage(MessageMgr.messageTypeEnum.CtrValveOutsideValidRange, messageStrings, JctObj(JctIndex).Number, CreatingSCADAFiles)

                End If
            End If
        Next JctIndex1
    End Sub

    ''' <summary>
    ''' Integrates rates over the step by the rectangle rule, adding rate times DeltaTime to each
    ''' total. For example, a rate of 2.0 over a DeltaTime of 0.5 adds 1.0. Each component group
    ''' fetches its rates in bulk into arrays that start at index 1. It then walks the junctions
    ''' again in the same order, so each rate lands on the matching component.
    ''' </summary>
    Private Sub UpdateAccumulatedData()
        Dim MyMassFlow1() As Double
        Dim MyVolFlow1() As Double
        Dim MassFlow() As Double
        Dim VolFlow() As Double
        Dim PipeIndexList() As Integer
        Dim EnergyAcc() As Double
        Dim j1 As Integer
        Dim PipeCount As Integer
        Dim JIndex As Integer
        Dim MassFlowThru() As Double
        Dim VolFlowThru() As Double
        Dim CalculateHeadLoss As Boolean
        Dim SpatialIndex As Integer = -1
        Dim JctCount As Integer
        Dim PumpCount As Integer
        Dim JctIndexList() As Integer

        '---- new for slurry interface 3/14/2008


        If Workspace_Mod.SlurryMode() = GlobalDeclarations.slurrymodeEnum.slurrymodeSettling Then
            ' The solids arrays are filled only in settling slurry mode. The pipe loop reads them
            ' under the same condition, so they are never read while unallocated.
            PipeCount = MaxPipeIndex
            ReDim PipeIndexList(PipeCount)
            Call FillPipeArray(GlobalDeclarations.ObjSelectEnum.ObjSelectAll, PipeIndexList, PipeCount, False, -1)
            ReDim MyMassFlow1(PipeCount)
            ReDim MyVolFlow1(PipeCount)
            Call GetSlurryOutputVars(PipeCount, PipeIndexList, MyMassFlow1,
                                     GlobalDeclarations.SlurryOutputEnum.slurryoutMdotSolids, "", 0, False, SpatialIndex, False)
            Call GetSlurryOutputVars(PipeCount, PipeIndexList, MyVolFlow1,
                                     GlobalDeclarations.SlurryOutputEnum.slurryoutQSolids, "", 0, False, SpatialIndex, False)
        End If

        '---- end of slurry interface 

        For j1 = 1 To MaxPipeIndex

            With PipeObj(j1)
                ' The pipe flow total is updated in every mode, with no threshold check.
                .OutputFlowAccPipe = (.OutputFlowAccPipe + .OutputFlowPipe * DeltaTime)


                '---- new for slurry interface 3/14/2008 
                If Workspace_Mod.SlurryMode() = GlobalDeclarations.slurrymodeEnum.slurrymodeSettling Then
                    ' Position j1 of the solids arrays is read for pipe j1, so these arrays are
                    ' taken to follow pipe index order.
                    .OutputSolidMassFlowAcc = .OutputSolidMassFlowAcc + MyMassFlow1(j1) * DeltaTime
                    .OutputSolidVolFlowAcc = .OutputSolidVolFlowAcc + MyVolFlow1(j1) * DeltaTime
                End If
                '---- end of slurry interface 

            End With

        Next j1


        'now update JUNCTIONS
        ReDim MassFlow(MaxJctIndex)
        ReDim VolFlow(MaxJctIndex)
        ReDim MassFlowThru(MaxJctIndex)
        ReDim VolFlowThru(MaxJctIndex)

        ' Each of the four junction arrays is sized MaxJctIndex and read by junction index, not by
        ' a compacted list.
        Call GetJctOutputVars(MassFlow, 27, "", _
               0, False, SpatialIndex, False, 3, True)
        Call GetJctOutputVars(VolFlow, 28, "", _
        0, False, SpatialIndex, False, 3, True)
        Call GetJctOutputVars(MassFlowThru, 29, "", _
               0, False, SpatialIndex, False, 3, True)
        Call GetJctOutputVars(VolFlowThru, 30, "", _
        0, False, SpatialIndex, False, 3, True)

        For JIndex = 1 To MaxJctIndex
            With JctObj(JIndex)

                ' Mass and volume totals take every value, including negative ones. The
                ' through-flow totals below skip values at or below the special-output threshold.
                .OutputMassFlowAcc = .OutputMassFlowAcc + MassFlow(JIndex) * DeltaTime
                .OutputVolFlowAcc = .OutputVolFlowAcc + VolFlow(JIndex) * DeltaTime
                If MassFlowThru(JIndex) > GetSpecialOutputFlags(0, True) Then
                    .OutputMassFlowThruAcc = .OutputMassFlowThruAcc + MassFlowThru(JIndex) * DeltaTime
                End If
                If VolFlowThru(JIndex) > GetSpecialOutputFlags(0, True) Then
                    .OutputVolFlowThruAcc = .OutputVolFlowThruAcc + VolFlowThru(JIndex) * DeltaTime
                End If
            End With
        Next JIndex


        'now the pumps
        If NumberOfComponentTypes(ComponentData.FTypeEnum.elemtypePump) > 0 Then
            ' The pump list is built in ascending junction order. The accumulation loop below
            ' relies on the same filter and order to match PumpCount to each slot.
            JctCount = 0
            ReDim JctIndexList(NumberOfComponentTypes(ComponentData.FTypeEnum.elemtypePump))
            For JIndex = 1 To MaxJctIndex
                If JctObj(JIndex).JctType = ComponentData.FTypeEnum.elemtypePump Then
                    JctCount = JctCount + 1
                    JctIndexList(JctCount) = JIndex
                End If
            Next JIndex
            ' Whether viscous pump corrections exist decides the head-loss flag passed to all six
            ' pump getters.
            CalculateHeadLoss = ViscousPumpCorrectionsExist(0)

            ReDim MassFlow(JctCount)
            ReDim VolFlow(JctCount)
            Dim OverallPower(JctCount) As Double
            Dim IdealPower(JctCount) As Double
            Dim ShaftPower(JctCount) As Double
            Dim MotorPower(JctCount) As Double

            Call GetPumpSumOutputVars(JctCount, JctIndexList, MassFlow,
                                       GlobalDeclarations.pumpsumOutputEnum.pumpsumMassFlow,
                                       "", 0, CalculateHeadLoss, False, SpatialIndex, False)
            Call GetPumpSumOutputVars(JctCount, JctIndexList, VolFlow,
                                       GlobalDeclarations.pumpsumOutputEnum.pumpsumVolumeFlow,
                                       "", 0, CalculateHeadLoss, False, SpatialIndex, False)
            Call GetPumpSumOutputVars(JctCount, JctIndexList, OverallPower,
                                       GlobalDeclarations.pumpsumOutputEnum.pumpsumOverallPower,
                                       "", 0, CalculateHeadLoss, False, SpatialIndex, False)
            Call GetPumpSumOutputVars(JctCount, JctIndexList, IdealPower,
                                       GlobalDeclarations.pumpsumOutputEnum.pumpsumIdealPower,
                                       "", 0, CalculateHeadLoss, False, SpatialIndex, False)
            Call GetPumpSumOutputVars(JctCount, JctIndexList, ShaftPower,
                                       GlobalDeclarations.pumpsumOutputEnum.pumpsumShaftPower,
                                       "", 0, CalculateHeadLoss, False, SpatialIndex, False)
            Call GetPumpSumOutputVars(JctCount, JctIndexList, MotorPower,
                                       GlobalDeclarations.pumpsumOutputEnum.pumpsumMotorPower,
                                       "", 0, CalculateHeadLoss, False, SpatialIndex, False)
            ' PumpCount restarts at 0 so that the n-th pump found gets slot n of each power and
            ' flow array.
            PumpCount = 0
            For JIndex = 1 To MaxJctIndex
                If JctObj(JIndex).JctType = ComponentData.FTypeEnum.elemtypePump Then
                    With JctObj(JIndex).JPump
                        PumpCount = PumpCount + 1
                        .OutputMassFlowAcc = .OutputMassFlowAcc + MassFlow(PumpCount) * DeltaTime
                        .OutputVolFlowAcc = .OutputVolFlowAcc + VolFlow(PumpCount) * DeltaTime
                        If OverallPower(PumpCount) > GetSpecialOutputFlags(0, True) Then
                            ' Each power is scaled by the Convert_To_kW_hr("Btu") factor before
                            ' being multiplied by DeltaTime. Powers at or below the special-output
                            ' threshold are skipped, while flows are always added.
                            .OutputOverallPowerAcc = .OutputOverallPowerAcc + OverallPower(PumpCount) * Convert_To_kW_hr("Btu") * DeltaTime
                        End If
                        If IdealPower(PumpCount) > GetSpecialOutputFlags(0, True) Then
                            .OutputIdealPowerAcc = .OutputIdealPowerAcc + IdealPower(PumpCount) * Convert_To_kW_hr("Btu") * DeltaTime
                        End If
                        If ShaftPower(PumpCount) > GetSpecialOutputFlags(0, True) Then
                            .OutputShaftPowerAcc = .OutputShaftPowerAcc + ShaftPower(PumpCount) * Convert_To_kW_hr("Btu") * DeltaTime
                        End If
                        If MotorPower(PumpCount) > GetSpecialOutputFlags(0, True) Then
                            .OutputMotorPowerAcc = .OutputMotorPowerAcc + MotorPower(PumpCount) * Convert_To_kW_hr("Btu") * DeltaTime
                        End If
                    End With
                End If
            Next JIndex
        End If

        'UPDATE VALVES AND RELIEF VALVES *********************************************
        If NumberOfComponentTypes(ComponentData.FTypeEnum.elemtypeValve) + NumberOfComponentTypes(ComponentData.FTypeEnum.elemtypeControlValve) + NumberOfComponentTypes(ComponentData.FTypeEnum.elemtypeCheckValve) + NumberOfComponentTypes(ComponentData.FTypeEnum.elemtypeReliefValve) + NumberOfComponentTypes(ComponentData.FTypeEnum.elemtypeThreeWayValve) > 0 Then

            '---- new for 3-way valves 10/13/2011

            JctCount = 0
            ' Three-way valves are counted twice because each one takes two slots, one per branch.
            ReDim JctIndexList(NumberOfComponentTypes(ComponentData.FTypeEnum.elemtypeValve) + _
                         NumberOfComponentTypes(ComponentData.FTypeEnum.elemtypeControlValve) + _
                         NumberOfComponentTypes(ComponentData.FTypeEnum.elemtypeCheckValve) + _
                         NumberOfComponentTypes(ComponentData.FTypeEnum.elemtypeReliefValve) + _
                         2 * NumberOfComponentTypes(ComponentData.FTypeEnum.elemtypeThreeWayValve))
            For JIndex = 1 To MaxJctIndex
                Select Case JctObj(JIndex).JctType
                    Case ComponentData.FTypeEnum.elemtypeValve, ComponentData.FTypeEnum.elemtypeControlValve, _
                         ComponentData.FTypeEnum.elemtypeCheckValve, ComponentData.FTypeEnum.elemtypeReliefValve
                        JctCount = JctCount + 1
                        JctIndexList(JctCount) = JIndex

                    Case ComponentData.FTypeEnum.elemtypeThreeWayValve
                        JctCount = JctCount + 1
                        JctIndexList(JctCount) = JIndex
                        JctCount = JctCount + 1
                        ' For example, a valve at junction 4 and a three-way valve at junction 7
                        ' give the list 4, 7, -7 and a JctCount of 3.
                        JctIndexList(JctCount) = -JIndex 'put -JIndex into the list to mark this as the second branch

                    Case Else

                End Select

            Next JIndex


            '---- end of 3-way-valves change 10/13/2011 

            ReDim MassFlow(JctCount)
            ReDim VolFlow(JctCount)

            ' The getters fill MassFlow and VolFlow slot by slot, following JctIndexList,
            ' including the negative entries.
            Call GetValveSumOutputVars(JctCount, JctIndexList, MassFlow, 3, _
                "", 0, False, SpatialIndex, False)
            Call GetValveSumOutputVars(JctCount, JctIndexList, VolFlow, 2, _
                "", 0, False, SpatialIndex, False)


            ' The second pass must visit the same types in the same junction order as the
            ' list-building loop. Otherwise rates would be credited to the wrong valve.
            JctCount = 0
            For JIndex = 1 To MaxJctIndex
                Select Case JctObj(JIndex).JctType
                    Case ComponentData.FTypeEnum.elemtypeValve
                        With JctObj(JIndex).JValve
                            JctCount = JctCount + 1
                            .OutputMassFlowAcc = .OutputMassFlowAcc + MassFlow(JctCount) * DeltaTime
                            .OutputVolFlowAcc = .OutputVolFlowAcc + VolFlow(JctCount) * DeltaTime
                        End With
                    Case ComponentData.FTypeEnum.elemtypeControlValve
                        With JctObj(JIndex).JControlValve
                            JctCount = JctCount + 1
                            .OutputMassFlowAcc = .OutputMassFlowAcc + MassFlow(JctCount) * DeltaTime
                            .OutputVolFlowAcc = .OutputVolFlowAcc + VolFlow(JctCount) * DeltaTime
                        End With
                    Case ComponentData.FTypeEnum.elemtypeCheckValve
                        With JctObj(JIndex).JCheckValve
                            JctCount = JctCount + 1
                            .OutputMassFlowAcc = .OutputMassFlowAcc + MassFlow(JctCount) * DeltaTime
                            .OutputVolFlowAcc = .OutputVolFlowAcc + VolFlow(JctCount) * DeltaTime
                        End With
                    Case ComponentData.FTypeEnum.elemtypeReliefValve
                        With JctObj(JIndex).JReliefValve
                            JctCount = JctCount + 1
                            .OutputMassFlowAcc = .OutputMassFlowAcc + MassFlow(JctCount) * DeltaTime
                            .OutputVolFlowAcc = .OutputVolFlowAcc + VolFlow(JctCount) * DeltaTime
                        End With

                    Case ComponentData.FTypeEnum.elemtypeThreeWayValve

                        '---- new for 3-way valves 10/13/2011
                        With JctObj(JIndex).JThreeWayValve
                            ' Following the example above, slot 2 goes to the Acc1 totals of
                            ' junction 7, and slot 3, its negative entry, goes to Acc2.
                            JctCount = JctCount + 1
                            .OutputMassFlowAcc1 = .OutputMassFlowAcc1 + MassFlow(JctCount) * DeltaTime
                            .OutputVolFlowAcc1 = .OutputVolFlowAcc1 + VolFlow(JctCount) * DeltaTime
                            JctCount = JctCount + 1
                            .OutputMassFlowAcc2 = .OutputMassFlowAcc2 + MassFlow(JctCount) * DeltaTime
                            .OutputVolFlowAcc2 = .OutputVolFlowAcc2 + VolFlow(JctCount) * DeltaTime
                        End With

                    Case Else
                End Select

            Next JIndex
        End If


        '*********************************************************

        'UPDATE HEAT EXCHANGERS***********************************
        If NumberOfComponentTypes(ComponentData.FTypeEnum.elemtypeHeatExchanger) > 0 Then
            ' The heat exchanger list uses the same build-then-replay pattern as pumps and valves,
            ' with one slot per exchanger.
            JctCount = 0
            ReDim JctIndexList(NumberOfComponentTypes(ComponentData.FTypeEnum.elemtypeHeatExchanger))
            For JIndex = 1 To MaxJctIndex
                If JctObj(JIndex).JctType = ComponentData.FTypeEnum.elemtypeHeatExchanger Then
                    JctCount = JctCount + 1
                    JctIndexList(JctCount) = JIndex
                End If
            Next JIndex


            ReDim MassFlow(JctCount)

            ReDim VolFlow(JctCount)
            ReDim EnergyAcc(JctCount)

            Call GetHexSumOutputVars(JctCount, JctIndexList, MassFlow, 2, _
                "", 0, False, SpatialIndex, False)
            Call GetHexSumOutputVars(JctCount, JctIndexList, VolFlow, 1, _
                "", 0, False, SpatialIndex, False)
            Call GetHexSumOutputVars(JctCount, JctIndexList, EnergyAcc, 7, _
                "", 0, False, SpatialIndex, False)

            JctCount = 0
            For JIndex = 1 To MaxJctIndex
                If JctObj(JIndex).JctType = ComponentData.FTypeEnum.elemtypeHeatExchanger Then
                    With JctObj(JIndex).JHeatExch
                        JctCount = JctCount + 1
                        .OutputMassFlowAcc = .OutputMassFlowAcc + MassFlow(JctCount) * DeltaTime
                        .OutputVolFlowAcc = .OutputVolFlowAcc + VolFlow(JctCount) * DeltaTime
                        ' The energy total skips values at or below the special-output threshold,
                        ' while mass and volume flow are added unconditionally.
                        If EnergyAcc(JctCount) > GetSpecialOutputFlags(0, True) Then
                            .OutputEnergyAcc = .OutputEnergyAcc + EnergyAcc(JctCount) * DeltaTime
                        End If
                    End With
                End If
            Next JIndex
        End If

    End Sub
End Module
