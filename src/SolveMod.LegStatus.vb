' Classifies every solver leg as variable, set, dependent or closed, and stamps a solution status
' on the junctions and pipes along it. DetermineLegStatus does this by checking the leg's end
' junctions first, then walking pipe by pipe from the first junction to the last. At junctions
' shared by several legs, it reads the LegType of those other legs, so it depends on their current
' values. A small helper computes a pressure difference for a suction-controlled pump leg. Two
' steady-state output routines add total energy inflow and outflow to the general output list, and
' raise a warning for each junction whose energy imbalance is too large.
#Region "Imports"
Imports System.Math
Imports EGIS.ShapeFileLib
Imports EGIS.Projections
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports System.Runtime.InteropServices
Imports DevExpress.Utils
Imports DevExpress.XtraCharts
#End Region
Partial Module SolveMod

#Region "DetermineLegStatus"
    ''' <summary>
    ''' Legs are handled in index order. When a shared junction is checked, legs with a higher index
    ''' still hold the LegType from before this pass, because they have not been reclassified yet.
    ''' </summary>
    Friend Sub DetermineLegStatus(Optional ByRef ShowFormIterateMessages As Boolean = False)

        'Purpose:   To determine the type of each solver leg (variable, set, dependent or closed)
        '           and the solution status of its junctions and pipes.

        If ShowFormIterateMessages Then
            ' The progress message is only added when the iterate form is loaded and its progress
            ' window is visible. Otherwise the flag has no effect.
            If IsFormLoaded("FormIterate") = -1 Then
                If FORMSolutionProgress.Visible Then
                    Call AddMessageToIterateForm("Determining status...")
                End If
            End If
        End If

        For LegLoop As Integer = 1 To NumSolverLegObjs
            ' Variable is the default. The end-junction checks below run in sequence and each can
            ' overwrite the last, so a later match wins. For example, a PSV at the first junction
            ' makes the leg dependent, but an FCV at the last junction then makes it set.
            SolverLegObj(LegLoop).LegType = SolverLegObject.legtypeEnum.legtypeVariable

            Dim SolutionStatus As Integer = 0
            Dim JctIndex As Integer
            Dim PipeIndex As Integer

            If JctObj(SolverLegObj(LegLoop).FirstJctIndex).JctType = jTypeEnum.jTypeControlValve Then
                JctIndex = SolverLegObj(LegLoop).FirstJctIndex
                If JctIsPSV(JctIndex) Then
                    SolverLegObj(LegLoop).LegType = SolverLegObject.legtypeEnum.legtypeDependent
                ElseIf JctIsFCV(JctIndex) Then
                    SolverLegObj(LegLoop).LegType = SolverLegObject.legtypeEnum.legtypeSet
                End If
            End If

            If JctObj(SolverLegObj(LegLoop).LastJctIndex).JctType = jTypeEnum.jTypeControlValve Then
                JctIndex = SolverLegObj(LegLoop).LastJctIndex
                If JctIsPRV(JctIndex) Then
                    SolverLegObj(LegLoop).LegType = SolverLegObject.legtypeEnum.legtypeDependent
                ElseIf JctIsFCV(JctIndex) Then
                    SolverLegObj(LegLoop).LegType = SolverLegObject.legtypeEnum.legtypeSet
                End If
            End If

            ' Pumps at the leg ends only change the type when they control pressure. Suction
            ' control applies at the first junction and discharge control at the last.
            If JctObj(SolverLegObj(LegLoop).FirstJctIndex).JctType = jTypeEnum.jTypePump Then '=17 Then
                JctIndex = SolverLegObj(LegLoop).FirstJctIndex
                If JctIsControlSuctionPressurePump(JctIndex) Then
                    SolverLegObj(LegLoop).LegType = SolverLegObject.legtypeEnum.legtypeDependent
                End If
            End If

            If JctObj(SolverLegObj(LegLoop).LastJctIndex).JctType = jTypeEnum.jTypePump Then
                JctIndex = SolverLegObj(LegLoop).LastJctIndex
                If JctIsControlDischargePressurePump(JctIndex) Then
                    SolverLegObj(LegLoop).LegType = SolverLegObject.legtypeEnum.legtypeDependent
                End If
            End If

            ' A transformer-type junction at the first end always makes the leg dependent,
            ' overriding any end checks above.
            If JctObj(SolverLegObj(LegLoop).FirstJctIndex).JctType = jTypeEnum.jTypeXForm Then '=28 Then
                SolverLegObj(LegLoop).LegType = SolverLegObject.legtypeEnum.legtypeDependent
            End If

            '--A variable relief valve with a fixed flow system curve is a variable element!
            If _
                    JctObj(SolverLegObj(LegLoop).FirstJctIndex).JctType = jTypeEnum.jTypeReliefValve Then
                ' A balanced, open type-5 relief valve that is not marked as a fixed-flow valve
                ' resets the leg to variable. This undoes a set or dependent type given by the
                ' earlier checks.
                JctIndex = SolverLegObj(LegLoop).FirstJctIndex
                If JctObj(JctIndex).JReliefValve.ValveType = ReliefValve.valveTypeEnum.ReliefValveType_5 _
                        And _
                        JctObj(JctIndex).JReliefValve.Balanced And _
                        JctObj(JctIndex).JReliefValve.ValveState = ReliefValve.tattributeEnum.open And _
                        JctObj(JctIndex).SpecialCondition <> JunctionCommon.specialConditionEnum.FixedFlowValve Then _
                        SolverLegObj(LegLoop).LegType = SolverLegObject.legtypeEnum.legtypeVariable
            End If

            With SolverLegObj(LegLoop)
                JctIndex = .FirstJctIndex
                ' The walk starts on the leg's first stored pipe. If that pipe does not touch the
                ' first junction, the walk starts from the last pipe instead, so that it always
                ' leaves from FirstJctIndex.
                PipeIndex = .PipeIndex(1)

                If PipeObj(PipeIndex).UpstreamJctIndex <> JctIndex And _
                        PipeObj(PipeIndex).DownstreamJctIndex <> JctIndex Then _
                        PipeIndex = .LastPipeIndex(False)
            End With

            If PipeIndex > 0 Then
                ' A non-empty PipeClosedBy on the starting pipe closes the whole leg. StatusClosed
                ' is then stamped on every junction and pipe the walk reaches. Otherwise
                ' SolutionStatus stays 0.
                If Not String.IsNullOrEmpty(PipeObj(PipeIndex).PipeClosedBy) Then
                    SolverLegObj(LegLoop).LegType = SolverLegObject.legtypeEnum.legtypeClosed
                    SolutionStatus = SolutionConstantEnum.StatusClosed
                End If
            End If

            Dim LoopEnd As Integer

            Do
                ' Each junction reached in the walk, including the first, can still change the leg
                ' type. A closed relief valve closes the leg only in classic mode, and for type 5
                ' only when it has no solver special condition.
                If _
                    JctObj(JctIndex).JctType = jTypeEnum.jTypeReliefValve And
                    SolverLegObj(LegLoop).LegType <> SolverLegObject.legtypeEnum.legtypeClosed And
                    ReliefValveType(JctIndex) <= 2 And JctObj(JctIndex).GetJctState() = jctstatusEnum.jctstatusClosed Then
                    Select Case ReliefValveType(JctIndex)
                        Case ReliefValve.valveTypeEnum.ReliefValveType_6
                            If JctObj(JctIndex).ModelStatus = JunctionCommon.solutionStateEnum.ClassicMode Then _
                                    SolverLegObj(LegLoop).LegType = SolverLegObject.legtypeEnum.legtypeClosed
                        Case ReliefValve.valveTypeEnum.ReliefValveType_5
                            If JctObj(JctIndex).ModelStatus = JunctionCommon.solutionStateEnum.ClassicMode And _
                                    JctObj(JctIndex).SpecialConditionSolver = SolveSpecCondEnum.NoSolveSpecialCondition Then _
                                    SolverLegObj(LegLoop).LegType = SolverLegObject.legtypeEnum.legtypeClosed
                    End Select
                Else

                ' Dead-end junctions close the leg. A fixed-flow system curve, a single-pipe flow
                ' junction, a tank that is not a reference pressure, or a flow pump make the leg
                ' set.
                If IsDeadEndType(JctIndex) And SolverLegObj(LegLoop).LegType <> SolverLegObject.legtypeEnum.legtypeClosed Then
                    SolverLegObj(LegLoop).LegType = SolverLegObject.legtypeEnum.legtypeClosed
                ElseIf JctObj(JctIndex).SystemCurveIsFixedFlow Or (JctObj(JctIndex).JctType = jcttypeFLOWJUNCTION And JctObj(JctIndex).NumberOfPipes = 1) Then
                    SolverLegObj(LegLoop).LegType = SolverLegObject.legtypeEnum.legtypeSet
                ElseIf _
                        JctObj(JctIndex).JctType = jTypeEnum.jTypeTank And Not _
                        JctObj(JctIndex).IsReferencePressure() And
                        SolverLegObj(LegLoop).LegType <> SolverLegObject.legtypeEnum.legtypeClosed Then
                    SolverLegObj(LegLoop).LegType = SolverLegObject.legtypeEnum.legtypeSet
                ElseIf JctIsFlowPump(JctIndex) And
                        SolverLegObj(LegLoop).LegType <> SolverLegObject.legtypeEnum.legtypeClosed Then
                    SolverLegObj(LegLoop).LegType = SolverLegObject.legtypeEnum.legtypeSet
                End If

                End If

                ' When fewer legs meet here than pipes, the junction's status is left unchanged.
                ' When several legs meet, the junction takes this leg's status only if every other
                ' leg there is closed. Otherwise it gets StatusGreatestPressure.
                If JctObj(JctIndex).NumLegsAtJct < JctObj(JctIndex).NumberOfPipes Then
                ElseIf JctObj(JctIndex).NumLegsAtJct > 1 Then
                    ' -1 means "every other leg is closed". It drops to 0 at the first open leg
                    ' found.
                    Dim ClosedLegs As Integer = -1
                    Dim LegIndex As Integer
                    For LegCount As Integer = 1 To JctObj(JctIndex).NumLegsAtJct
                        LegIndex = JctObj(JctIndex).LegsAtJct(LegCount)
                        If LegLoop <> LegIndex And SolverLegObj(LegIndex).LegType <> SolverLegObject.legtypeEnum.legtypeClosed Then
                            ClosedLegs = 0
                            Exit For
                        End If
                    Next LegCount

                    If ClosedLegs = -1 Then
                        JctObj(JctIndex).SolutionStatus = SolutionStatus
                    Else
                        JctObj(JctIndex).SolutionStatus = SolutionConstantEnum.StatusGreatestPressure
                    End If
                Else
                    ' A junction with one leg and a known pressure is marked greatest-pressure.
                    ' Otherwise it takes this leg's status.
                    If IsKnownPressure(JctIndex) Then _
                        JctObj(JctIndex).SolutionStatus = SolutionConstantEnum.StatusGreatestPressure Else _
                        JctObj(JctIndex).SolutionStatus = SolutionStatus
                End If


                ' The walk stops after processing the last junction, or when no next pipe is left.
                ' Otherwise it marks the pipe just crossed and moves to the junction at the pipe's
                ' far end.
                LoopEnd = -1
                If JctIndex = SolverLegObj(LegLoop).LastJctIndex Then Exit Do
                If PipeIndex <= 0 Then Exit Do
                LoopEnd = 0
                PipeObj(PipeIndex).SolutionStatus = SolutionStatus
                JctIndex = PipeObj(PipeIndex).GetOtherJctIndex(JctIndex)
                With JctObj(JctIndex)
                    ' A junction where no leg starts or ends is an interior node of this leg. The
                    ' walk continues along whichever of its first two pipes it did not arrive by.
                    If .NumLegsAtJct = 0 Then
                        .SolutionStatus = SolutionStatus

                        If .PipeIndex(1) = PipeIndex Then _
                            PipeIndex = .PipeIndex(2) Else _
                            PipeIndex = .PipeIndex(1)
                    ' At a junction whose legs are all not open, for a leg whose type is below
                    ' closed, the walk looks for another pipe here that belongs to this leg. If
                    ' none is found, PipeIndex becomes 0 and the walk ends on the next pass.
                    ElseIf .NumOpenLegsAtJct = 0 And SolverLegObj(LegLoop).LegType < SolverLegObject.legtypeEnum.legtypeClosed Then

                        .SolutionStatus = SolutionStatus
                        Dim PipeIndex2 As Integer = 0
                        For PipeCount As Integer = 1 To .NumberOfPipes
                            Dim FirstNode As Boolean = False
                            Dim Pipe As Integer
                            Pipe = GetNthPipeIndex(JctIndex, PipeCount, FirstNode)
                            If Pipe > 0 Then
                                If Pipe <> PipeIndex Then

                                    If PipeObj(Pipe).PipeInWhichLeg = LegLoop Then
                                        PipeIndex2 = Pipe
                                        Exit For
                                    End If
                                End If
                            End If
                        Next PipeCount
                        PipeIndex = PipeIndex2
                    Else
                        ' At any other leg junction the walk ends. Setting PipeIndex to 0 lets the
                        ' next pass classify this junction and set its status before exiting.
                        If .NumLegsAtJct = .NumberOfPipes Then _
                            .SolutionStatus = SolutionStatus
                        PipeIndex = 0
                    End If

                End With 'JctObj(JctIndex)
            Loop While LoopEnd = 0
        Next LegLoop

    End Sub
#End Region

    ''' <summary>
    ''' Returns 0 when jct is not a pump, because the function value is never assigned in that case.
    ''' </summary>
    Private Function DP_PumpSuctionControl(ByRef jct As Integer, ByRef Leg As Integer) As Single
        With JctObj(jct)
            If .JctType <> jTypeEnum.jTypePump Then

            Else
                Dim Jct2 As Integer
                Jct2 = SolverLegObj(Leg).GetOtherJctIndex(jct)
                Dim Pump As Pump = .JPump
                Dim Pipe As Integer = .PipeIndex(1)
                ' Computes the pump's control pressure at the dynamic pressure of its first pipe,
                ' minus the stagnation pressure at the leg's other end, minus RLeg times FlowLeg
                ' squared, plus dPAddLeg. For example, 100 − 60 − 2·3² + 5 = 27.
                DP_PumpSuctionControl = CSng(Pump.PumpControlPressure( _
                        DynPressureInPipe_Fathom(PipeObj(Pipe).OutputFlowPipe, Pipe)) _
                        - JctObj(Jct2).OutputPressureStag - SolverLegObj(Leg).RLeg _
                        * (SolverLegObj(Leg).FlowLeg ^ 2 _
                        ) + SolverLegObj(Leg).dPAddLeg)
            End If
        End With
    End Function

    Sub DispGenEnergy()
        'Purpose:   Total energy in and out of the system.

        If FORMMDI.AnalysisType <> analysisTypeEnum.analysisTypeSteady Then Exit Sub
        ' TotalInFlowEnergy takes +1 for energy flowing in and −1 for energy flowing out. Both
        ' totals are scaled from Btu per second into the user's preferred power unit.
        Const Flownode As Integer = 1
        Dim WRKUnitString As String = ComponentData.ParameterData.PreferredUnits(UnitTypeEnum.unittypePower)
        Dim WRKEnthalpyInFlowEnergy As Single = Convert_From_Btu_p_s(WRKUnitString) * TotalInFlowEnergy(Flownode)
        FORMOutput.LST_GeneralOutput.Items.Add(
            LanguageObj.GetLangString(LangGroupEnum.langgroupOVERALL_VALUES, "Total Energy Inflow", "", "", "", "", "", "") & "= " &
            FormattedNumber(WRKEnthalpyInFlowEnergy, WRKEnthalpyInFlowEnergy, WRKEnthalpyInFlowEnergy,
                             ComponentData.OutputData.Digits) _
            & " " & GetCustomDisplayUnit(UnitTypeEnum.unittypePower, WRKUnitString.Trim))
        WRKEnthalpyInFlowEnergy = Convert_From_Btu_p_s(WRKUnitString) * TotalInFlowEnergy(-Flownode)
        FORMOutput.LST_GeneralOutput.Items.Add(
            LanguageObj.GetLangString(LangGroupEnum.langgroupOVERALL_VALUES, "Total Energy Outflow", "", "", "", "", "", "") & "= " &
            FormattedNumber(WRKEnthalpyInFlowEnergy, WRKEnthalpyInFlowEnergy, WRKEnthalpyInFlowEnergy,
                             ComponentData.OutputData.Digits) _
            & " " & GetCustomDisplayUnit(UnitTypeEnum.unittypePower, WRKUnitString.Trim))

    End Sub

    Sub DispGenEnergyBal()
        '--Energy balance at each node.
        If FORMMDI.AnalysisType <> analysisTypeEnum.analysisTypeSteady Then _
            Exit Sub

        Dim WarningFound As Integer
        Dim EnergyAtJct As Single
        Dim WRKUnitString As String
        Dim Tref As Double

        Dim AbsTolerance As Single

        ' When both solution type flags are 1, the larger of the temperature/enthalpy tolerance
        ' and the flow tolerance is used. Otherwise only the temperature/enthalpy tolerance
        ' applies.
        If ComponentData.SolutionData.TemperatureEnthalpyType = 1 And ComponentData.SolutionData.FlowType = 1 Then
            AbsTolerance = CSng(Maximum(AbsTemperatureEnthalpyTolerance, AbsFlowTolerance))
        Else
            AbsTolerance = AbsTemperatureEnthalpyTolerance
        End If

        WRKUnitString = ComponentData.ParameterData.PreferredUnits(UnitTypeEnum.unittypePower)

        For JctIndex As Integer = 1 To MaxJctIndex

            ' Known-pressure junctions, FCVs, valves, pumps and tanks are skipped, so no imbalance
            ' warning is raised for them.
            If _
                Not IsKnownPressure(JctIndex) _
                    And Not JctIsFCV(JctIndex) _
                    And JctObj(JctIndex).JctType <> _
                    jTypeEnum.jTypeValve _
                    And JctObj(JctIndex).JctType <> _
                    jTypeEnum.jTypePump _
                    And JctObj(JctIndex).JctType <> _
                    jTypeEnum.jTypeTank Then
                Tref = CalcTRef(JctIndex)
                WarningFound = 0

                If JctObj(JctIndex).FlowJct = 0 Then
                    EnergyAtJct = Abs(FlowEnergyIntoJct(JctIndex))
                Else
                    If JctFluidSource(JctIndex) Then
                        Dim PipeIndex As Integer = JctObj(JctIndex).PipeIndex(1)

                        EnergyAtJct = Abs(FlowEnergyIntoJct(JctIndex))
                    Else
                        EnergyAtJct = Abs(FlowEnergyIntoJct(JctIndex))
                    End If
                End If

                ' With type 0, a warning is raised only when the imbalance exceeds 10 times the
                ' largest energy flow into the junction. Otherwise the tolerance scales that
                ' limit. For example, a tolerance of 0.001 and a maximum of 5000 give a limit of
                ' 50.
                If ComponentData.SolutionData.TemperatureEnthalpyType = 0 Then
                    If EnergyAtJct > 10 * MaxFlowEnergyIntoJct(JctIndex) Then _
                        WarningFound = -1

                Else
                    If EnergyAtJct > 10 * AbsTolerance * MaxFlowEnergyIntoJct(JctIndex) Then _
                        WarningFound = -1
                End If

                If WarningFound = -1 Then
                    ' Each imbalanced junction sets the output warning level to 4. It then adds a
                    ' message listing the junction's number and name and the imbalance converted
                    ' to the preferred power unit.
                    FORMOutput.WarningLevel = 4
                    Dim MessageList As New List(Of String)
                    MessageList.Add(JctObj(JctIndex).NumberAndName(False, 1, True))
                    MessageList.Add(ToSTR(Convert_From_Btu_p_s(WRKUnitString) * EnergyAtJct) & " " & _
                                    WRKUnitString.Trim)
                    MessageManager.addMessage(MessageMgr.messageTypeEnum.JctEnergyImbalance, MessageList, JctObj(JctIndex).Number, False)
                End If
            End If
        Next

    End Sub

End Module
