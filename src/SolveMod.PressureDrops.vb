' Works out pressure drops after a solve, from the pipe, junction and leg results the solver has
' already stored, for inline and boundary junctions, pumps, flow control valves,
' pressure-regulating valves, relief valves and pipes. When a junction has no usable value, its
' pressure-drop methods return status flag values from GetSpecialOutputFlags instead of a number.
' Several methods call XferSolutionVars on a leg before reading its flow, resistance and
' added-pressure fields. The module also lists the stock viscosity coefficients in use, computes
' enthalpy for each project fluid type, and resets the shared solver arrays and per-object solver
' state between runs.
Option Strict Off
Option Explicit On

Imports System.Math

Partial Module SolveMod

#Region "SolverArrays"

#End Region

#Region "Jct DP"
    ''' <summary>
    ''' Gathers the distinct pulp types that use the Duffy-Hendricks or Brecht-Heller viscosity
    ''' models and writes their coefficients to the general output list. When VariableProperties is
    ''' 0, only the system-level viscosity data is checked, so each model has at most one entry.
    ''' Otherwise every pipe is scanned and repeated pulp types are skipped.
    ''' </summary>
    Public Sub DispStockData()
        Dim i As Integer
        ' The lists are 1-based: slot 0 is never used, and ReDim Preserve adds one slot for each
        ' new pulp type.
        Dim DuffyNum(1) As Integer
        Dim BHNum(1) As Integer
        Dim DuffyCount As Integer = 0
        Dim BHCount As Integer = 0

        Dim Alpha, Beta, Gamma, SigmaFactor, KDuffy, KBH As Single
        Dim j As Integer
        Dim Found As Integer

        Dim outstr As String
        Dim cv = ComponentData.SystemData

        Select Case cv.VariableProperties
            Case 0
                With cv.ViscosityData
                    Select Case .adh
                        Case clsViscosityModel.PipeModel.DuffyHendricks
                            DuffyCount = 1
                            ReDim Preserve DuffyNum(DuffyCount)
                            DuffyNum(DuffyCount) = .PulpType
                        Case clsViscosityModel.PipeModel.BrechtHeller
                            BHCount = 1
                            ReDim Preserve BHNum(BHCount)
                            BHNum(BHCount) = .PulpType
                    End Select
                End With
            Case Else
                For i = 1 To MaxPipeIndex
                    ' Found is reset for every pipe, and -1 marks a pulp type that is already
                    ' listed. Example: pipes with Duffy types 3, 3 and 5 give DuffyCount 2 with
                    ' DuffyNum(1)=3 and DuffyNum(2)=5.
                    Found = 0
                    With PipeObj(i).ViscosityData
                        If .adh = clsViscosityModel.PipeModel.DuffyHendricks Then
                            For j = 1 To DuffyCount
                                If DuffyNum(j) = .PulpType Then
                                    Found = -1
                                    Exit For
                                End If
                            Next j
                            If Found = 0 Then
                                DuffyCount += 1
                                ReDim Preserve DuffyNum(DuffyCount)
                                DuffyNum(DuffyCount) = .PulpType
                            End If
                        ElseIf .adh = clsViscosityModel.PipeModel.BrechtHeller Then
                            For j = 1 To BHCount
                                If BHNum(j) = .PulpType Then
                                    Found = -1
                                    Exit For
                                End If
                            Next j
                            If Found = 0 Then
                                BHCount += 1
                                ReDim Preserve BHNum(BHCount)
                                BHNum(BHCount) = .PulpType
                            End If
                        End If
                    End With
                Next i
        End Select

        ' The blank separator line is written only when there is at least one stock to report.
        If (DuffyCount + BHCount) > 0 Then
            FORMOutput.LST_GeneralOutput.Items.Add("") 'send blank line
        End If
        For j = 1 To DuffyCount
            ' GetStockCoeffDuffy fills all six coefficients by reference for this pulp type, and
            ' each one is printed below.
            GetStockCoeffDuffy(DuffyNum(j), Alpha, Beta, Gamma, KDuffy, SigmaFactor, KBH)
            FORMOutput.LST_GeneralOutput.Items.Add("Duffy Data Used:")
            ' The stock label always comes from the system-level ViscosityData text table, indexed
            ' by pulp type, even when the types were gathered from pipes.
            outstr = "".PadLeft(5) + cv.ViscosityData.StockTextDuffy(DuffyNum(j))
            outstr = outstr + ", alpha= " + ToSTR(Alpha)
            outstr = outstr + ", beta= " + ToSTR(Beta)
            outstr = outstr + ", gamma= " + ToSTR(Gamma)
            outstr = outstr + ", k= " + ToSTR(KDuffy)
            outstr = outstr + ", sigma= " + ToSTR(SigmaFactor)
            outstr = outstr + ", K'= " + ToSTR(KBH)
            FORMOutput.LST_GeneralOutput.Items.Add(outstr)
        Next j
        For j = 1 To BHCount
            ' KDuffy is reused here to receive the Brecht-Heller k value, which is the only
            ' coefficient printed for that model.
            GetStockCoeffBH(BHNum(j), KDuffy)
            FORMOutput.LST_GeneralOutput.Items.Add("Brecht & Heller " + LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Data Used", "", "", "", "", "", "") + ":")
            outstr = "".PadLeft(5) + cv.ViscosityData.StockTextBH(BHNum(j))
            outstr = outstr + ", k= " + ToSTR(KDuffy)
            FORMOutput.LST_GeneralOutput.Items.Add(outstr)
        Next j
    End Sub

    ''' <summary>
    ''' Returns 0 for any junction that is neither a pump nor a flow control valve. jct is passed
    ''' ByRef but is not changed. By default the junction's hydrostatic term is included, with a
    ''' sign that depends on the junction type.
    ''' </summary>
    Public Function DP_FCV_or_PumpFlow(ByRef jct As Integer, Optional ByVal IncludeHydoPressure As Boolean = True) As Single
        'Returns DP across FCV or pump
        Dim DPLeg As Single
        Dim inleg, OutLeg As Integer
        Dim TempJct As Integer
        Dim pipe1, pipe2 As Integer
        Dim TempLegobj As SolverLegObject
        With JctObj(jct)
            If .JctType = JunctionType.PUMP Then
            ElseIf (.JctType = JunctionType.CV) AndAlso (.JControlValve.ValveType = clsControlValve.CValveType.FCV) Then
            Else 'not a FCV or PUMP jct 
                Return 0
            End If

            ' A negative signed entry in slot 1 marks that leg as flowing into the junction, so
            ' the other leg is the outlet.
            If .LegsAtJctSigned(1) < 0 Then
                inleg = .LegsAtJct(1)
                OutLeg = .LegsAtJct(2)
            Else
                inleg = .LegsAtJct(2)
                OutLeg = .LegsAtJct(1)
            End If

            If .SpecialConditionSolver = clsJunction.SpecialConditions.FCVClosed Then
                Return 0
            ElseIf ((.SpecialConditionSolver = clsJunction.SpecialConditions.PumpOff) Or (inleg = 0)) Then
                pipe1 = .PipeIndex(1)
                pipe2 = .PipeIndex(2)
                inleg = PipeObj(pipe1).PipeInWhichLeg
                XferSolutionVars(inleg, False, True, False, 0)
                DP_FCV_or_PumpFlow = PipeObj(pipe1).OutputPressureStag(2) - PipeObj(pipe2).OutputPressureStag(1) - DP_JctHydro(jct)
            ElseIf inleg > 0 Then
                TempLegobj = SolverLegObj(inleg)
                ' TempJct is the inlet leg's LastJctIndex. The leg's added pressure and its R·Q²
                ' loss are combined with the pressure difference measured against that junction.
                TempJct = TempLegobj.LastJctIndex
                If (JctObj(jct).JctType = JunctionType.PUMP) AndAlso (JctObj(jct).JPump.SubmergedPump = True) Then
                    XferSolutionVars(inleg, False, True, False, 0) 'Gets Q for K=0 pipes
                    If JctObj(jct).JPump.PumpType = clsPump.PumpTypeEnum.MDPtype OrElse JctObj(jct).JPump.PumpType = clsPump.PumpTypeEnum.CentrifugalType Then
                        ' Example for an MDP or centrifugal submerged pump:
                        ' SubmergedPressureSolver 50, TempJct pressure 20, dPAddLeg 5, RLeg 0.01
                        ' and flow 10 give 50 - 20 + 5 - 1 = 34.
                        DPLeg = JctObj(jct).JPump.SubmergedPressureSolver - JctObj(TempJct).OutputPressureStag + TempLegobj.dPAddLeg - TempLegobj.RLeg * (Math.Abs(TempLegobj.FlowLeg)) ^ 2
                    Else 'PumpType 0=DelP=specified
                        ' Every other submerged pump type uses only the negated leg term of added
                        ' pressure minus R·Q².
                        DPLeg = -(TempLegobj.dPAddLeg - TempLegobj.RLeg * (Math.Abs(TempLegobj.FlowLeg)) ^ 2)
                    End If
                Else
                    ' Both legs are transferred before the junction pressures are read, so the
                    ' values below come from the current solution.
                    XferSolutionVars(inleg, False, True, False, 0)
                    XferSolutionVars(OutLeg, False, True, False, 0)
                    DPLeg = JctObj(jct).OutputPressureStag - JctObj(TempJct).OutputPressureStag + TempLegobj.dPAddLeg - TempLegobj.RLeg * Abs(TempLegobj.FlowLeg) ^ 2
                End If
                ' The hydrostatic term is subtracted for pumps and added for control valves. When
                ' IncludeHydoPressure is False, the raw leg difference is returned.
                If IncludeHydoPressure Then
                    Select Case JctObj(jct).JctType
                        Case JunctionType.PUMP
                            DP_FCV_or_PumpFlow = DPLeg - DP_JctHydro(jct)
                        Case JunctionType.CV
                            DP_FCV_or_PumpFlow = DPLeg + DP_JctHydro(jct)
                    End Select
                Else
                    DP_FCV_or_PumpFlow = DPLeg
                End If
            End If
        End With

    End Function

    ''' <summary>
    ''' Returns the pressure drop across a junction, or a flag value for closed, turned-off or
    ''' no-equation cases. The status checks come first: a SolutionStatus of 8 or more always
    ''' reports closed, before the type tests run. Branches with no assignment return the default 0.
    ''' </summary>
    Friend Function DP_Jct(ByRef JctIndex As Integer) As Single
        Dim pipeout, PipeIndex As Integer
        Dim PipeEndpoint, PipeEndpointOut As Integer
        Dim pcip As Integer

        Dim jv = JctObj(JctIndex)

        If jv.SolutionStatus >= 8 Then
            Return GetSpecialOutputFlags(StatusCodeEnum.Jct_Closed, False)
        End If
        ' A pump that is off, or a junction closed by something and not yet solved, reports
        ' turned-off rather than a pressure.
        If (jv.JctType = JunctionType.PUMP And jv.SpecialConditionSolver = clsJunction.SpecialConditions.PumpOff) Or
        (Not String.IsNullOrEmpty(jv.JctClosedBy) And jv.SolutionStatus <> SolutionStatuses.Solved) Then
            Return GetSpecialOutputFlags(StatusCodeEnum.Jct_turned_OFF, False)
        End If

        If jv.JctType = JunctionType.NODE Then Return 0
        ' The long exclusion list picks the ordinary inline junctions. For these, the drop is the
        ' inlet pipe's stagnation pressure at the junction end minus the outlet pipe's.
        If (jv.JctType <> JunctionType.PRV) _
                And (jv.JctType <> JunctionType.PSV) _
                And (jv.JctType <> JunctionType.TURBINE) _
                And (jv.JctType <> JunctionType.NodeFlow) _
                And (jv.JctType <> JunctionType.TEE) _
                And (jv.JctType <> JunctionType.SPRAY) _
                And (jv.JctType <> JunctionType.NODEPRESSURE) _
                And (jv.JctType <> JunctionType.NodeGrade) _
                And (jv.JctType <> JunctionType.NodeSource) _
                And (jv.JctType <> JunctionType.VacuumBrkr) _
                And (jv.JctType <> JunctionType.DeadEnd) _
                And (jv.JctType <> JunctionType.STRAINER) _
                And Not (ReliefValveType(JctIndex) = clsReliefValve.valvetypeEnum.vlvAtm And jv.GetJctState = clsJunction.jctstatusEnum.jctstatusOpen) _
                And Not (ReliefValveType(JctIndex) = clsReliefValve.valvetypeEnum.vlvExit And jv.GetJctState = clsJunction.jctstatusEnum.jctstatusOpen) _
                And Not Is_Exit_Type(JctIndex) _
                And Not IsSubmergedPump(JctIndex) Then
            'Single junction

            With JctObj(JctIndex)
                ' A positive signed pipe entry in slot 1 means pipe 1 is the inlet. Otherwise the
                ' two slots swap roles.
                If .PipeIndexSigned(1) > 0 Then
                    PipeIndex = .PipeIndex(1)
                    pipeout = .PipeIndex(2)
                Else
                    PipeIndex = .PipeIndex(2)
                    pipeout = .PipeIndex(1)
                End If
            End With

            ' FindPipeEndpoint gives the end index of each pipe at this junction, which is used to
            ' select the matching OutputPressureStag entry.
            PipeEndpoint = FindPipeEndpoint(PipeIndex, JctIndex)
            PipeEndpointOut = FindPipeEndpoint(pipeout, JctIndex)

            DP_Jct = PipeObj(PipeIndex).OutputPressureStag(PipeEndpoint) - PipeObj(pipeout).OutputPressureStag(PipeEndpointOut)
        ElseIf (jv.JctType = JunctionType.NodeFlow) And (JctObj(JctIndex).NumberOfPipes = 2) Then
            pcip = JctObj(JctIndex).PipeIndex(1)
            ' For a two-pipe flow node, the drop is the sum of RJct·Q² over both pipes. Because Q
            ' is squared, each term keeps the sign of its RJct result whatever the flow direction.
            DP_Jct = RJct(JctIndex, pcip, PipeObj(pcip).OutputFlowPipe, 0, -1, 0, False, False) * PipeObj(pcip).OutputFlowPipe ^ 2
            pcip = JctObj(JctIndex).PipeIndex(2)
            DP_Jct = DP_Jct + RJct(JctIndex, pcip, PipeObj(pcip).OutputFlowPipe, 0, -1, 0, False, False) * PipeObj(pcip).OutputFlowPipe ^ 2
        ElseIf jv.JctType = JunctionType.SPRAY AndAlso jv.JctEqnNumber = 0 AndAlso SprayJctIsOpen(JctIndex) Then
            'spray equation uses DPUp
            pcip = JctObj(JctIndex).GetFirstOpenUpstreamPipeIndex(False)
            ' An open spray with equation number 0 uses the first open upstream pipe: RSpray·Q²
            ' scaled by the non-Newtonian correction for the spray loss type.
            DP_Jct = (jv.JSpray.RSpray * PipeObj(pcip).OutputFlowPipe ^ 2 *
                          GetKCorrectForNonnewtonian(JctIndex, pcip, JctObj(JctIndex).JSpray.LossType, -1, -1.2201901E+20F, False))
        ElseIf jv.JctType = JunctionType.SPRAY AndAlso SprayJctIsOpen(JctIndex) Then
            DP_Jct = GetSpecialOutputFlags(StatusCodeEnum.Jct_turned_OFF, False)
        ElseIf jv.JctType = JunctionType.SPRAY And jv.NumberOfPipes > 1 Then
            'already first two checks are True
            If jv.SpecialConditionSolver = clsJunction.SpecialConditions.none And String.IsNullOrEmpty(JctObj(JctIndex).JctClosedBy) Then
                DP_Jct = GetSpecialOutputFlags(StatusCodeEnum.Jct_turned_OFF, False)
            Else
                'pumpoff, Fcvclosed, or closed by  For now put 0
            End If
        ElseIf ReliefValveType(JctIndex) = clsReliefValve.valvetypeEnum.vlvAtm And jv.GetJctState = clsJunction.jctstatusEnum.jctstatusOpen And jv.NumberOfPipes = 1 Then
            ' An open atmospheric relief valve with one pipe reports the junction stagnation
            ' pressure minus its exit pressure.
            DP_Jct = JctObj(JctIndex).OutputPressureStag - P_Exit(JctIndex)
        ElseIf (IsSubmergedPump(JctIndex)) Then
            pcip = JctObj(JctIndex).PipeIndex(1)
            ' When a submerged pump is under FCVClosed, the resistance form RJct·Q² on pipe 1 is
            ' used. Otherwise the drop is the submerged pump pressure minus pipe 1's stagnation
            ' pressure at end 1.
            If JctObj(JctIndex).SpecialConditionSolver = clsJunction.SpecialConditions.FCVClosed Then
                Return RJct(JctIndex, pcip, PipeObj(pcip).OutputFlowPipe, 0, -1, 0, False, False) * PipeObj(pcip).OutputFlowPipe ^ 2
            Else
                Return JctObj(JctIndex).JPump.SubmergedPressureSolver - PipeObj(pcip).OutputPressureStag(1)
            End If

        ElseIf ((jv.JctType = JunctionType.PRV) Or (jv.JctType = JunctionType.PSV) Or (jv.JctType = JunctionType.TURBINE) Or (jv.JctType = JunctionType.Entrain) Or (jv.JctType = JunctionType.RV) Or (jv.JctType = JunctionType.NodeGrade) Or (jv.JctType = JunctionType.SpecGrav) Or (jv.JctType = JunctionType.STRAINER)) And jv.NumberOfPipes = 1 Then
            pcip = JctObj(JctIndex).PipeIndex(1)
            ' ReliefValveType returns -1 for non-relief junctions, so this test is passed only by
            ' relief valves with a positive valve type.
            If ReliefValveType(JctIndex) > 0 Then
                If JctObj(JctIndex).JReliefValve.LossType = clsReliefValve.vlvLossTypeEnum.vlvHendryk Then
                    ' Hendryk-loss relief valves take their drop from GetReliefValveDP without
                    ' updating pressures. In that call the exit and atmospheric types use pipe
                    ' pressures and the module type returns its stored DPValve.
                    DP_Jct = GetReliefValveDP(JctIndex, 0, False)
                Else
                    DP_Jct = RJct(JctIndex, pcip, PipeObj(pcip).OutputFlowPipe, 0, -1, 0, False, False) * PipeObj(pcip).OutputFlowPipe ^ 2
                End If
            Else 'not relief valve pipe
                DP_Jct = RJct(JctIndex, pcip, PipeObj(pcip).OutputFlowPipe, 0, -1, 0, False, False) * PipeObj(pcip).OutputFlowPipe ^ 2
            End If
        ElseIf ((jv.JctType = JunctionType.NodeFlow) And jv.NumberOfPipes > 2) Or (((jv.JctType = JunctionType.PRV) Or (jv.JctType = JunctionType.PSV) Or (jv.JctType = JunctionType.TURBINE) Or (jv.JctType = JunctionType.NodeGrade)) And (jv.NumberOfPipes > 1)) Then
            ' Branching flow nodes and multi-pipe control junctions have no single drop. They
            ' report 0 only when AllZeroK holds, and the no-equation flag otherwise.
            If AllZeroK(JctIndex, -1, False) = False Then
                DP_Jct = GetSpecialOutputFlags(StatusCodeEnum.No_equation_to_solve_for_this_branch, False)
            Else
                DP_Jct = 0
            End If
        ElseIf (jv.JctType = JunctionType.TEE) Then
            ' A tee with symmetric-sides loss always reports 0. Other tee loss types return the
            ' no-equation flag early unless AllZeroK holds.
            If jv.JTeeWye.LossType = clsTeeWye.TeeWyeLossType.SymmetricSides Then
                DP_Jct = 0
            Else
                If AllZeroK(JctIndex, -1, False) = False Then
                    Return GetSpecialOutputFlags(StatusCodeEnum.No_equation_to_solve_for_this_branch, False)
                End If
                DP_Jct = 0
            End If
        ElseIf (jv.JctType = JunctionType.DeadEnd) Then
            DP_Jct = GetSpecialOutputFlags(StatusCodeEnum.No_equation_to_solve_for_this_branch, False)
        ElseIf (jv.JctType = JunctionType.NODEPRESSURE) Or (jv.JctType = JunctionType.NodeGrade) Or (jv.JctType = JunctionType.NodeSource) Or (jv.JctType = JunctionType.VacuumBrkr) Or (jv.JctType = JunctionType.STRAINER) Then
            'No check valves if closed yet
            DP_Jct = 0
        Else
            DP_Jct = GetSpecialOutputFlags(StatusCodeEnum.No_equation_to_solve_for_this_branch, False)
        End If
    End Function

    ''' <summary>
    ''' Returns 0 unless the junction is a relief valve with Hendryk or AGA-curve loss, has no
    ''' RVClosed condition and counts as open. The RVClosed test reads SpecialCondition, while the
    ''' open test reads SpecialConditionSolver. The valve type then chooses how the drop is
    ''' computed.
    ''' </summary>
    Private Function GetReliefValveDP(ByRef JctIndex As Integer, ByRef DPType As Integer, Optional ByRef UpdatePressures As Boolean = True) As Single
        '0=DeltaPMain
        '1=DeltaPmodule
        '2=DPval
        GetReliefValveDP = 0
        If JctObj(JctIndex).JctType <> JunctionType.RV Then Exit Function
        If JctObj(JctIndex).JReliefValve.LossType <> clsReliefValve.vlvLossTypeEnum.vlvHendryk And JctObj(JctIndex).JReliefValve.LossType <> clsReliefValve.vlvLossTypeEnum.vlvAGACurves Then Exit Function
        If JctObj(JctIndex).SpecialCondition = clsJunction.SpecialConditions.RVClosed Then Exit Function

        If Not ReliefValveJctIsOpen(JctIndex) Then Exit Function

        Select Case JctObj(JctIndex).JReliefValve.ValveType
            Case clsReliefValve.valvetypeEnum.vlvExit
                Dim PipeIndex As Integer = JctObj(JctIndex).PipeIndex(1)
                Dim PipeEndpoint As Integer = FindPipeEndpoint(PipeIndex, JctIndex)

                ' GLOB option for velocity or static
                GetReliefValveDP = PipeObj(PipeIndex).OutputPressureStag(PipeEndpoint) - P_Exit(JctIndex)
            Case clsReliefValve.valvetypeEnum.vlvModule
                ' The loss type was already limited to Hendryk or AGA curves above, so only
                ' UpdatePressures chooses between the RJct·|Q|² loss on exit pipe 2 and the stored
                ' DPValve.
                If UpdatePressures And (JctObj(JctIndex).JReliefValve.LossType = clsReliefValve.vlvLossTypeEnum.vlvHendryk Or JctObj(JctIndex).JReliefValve.LossType = clsReliefValve.vlvLossTypeEnum.vlvAGACurves) Then
                    Dim ExitPipe As Integer = JctObj(JctIndex).PipeIndex(2)
                    GetReliefValveDP = RJct(JctIndex, ExitPipe, PipeObj(ExitPipe).OutputFlowPipe, 0, -1, 0, False, False) * Abs(PipeObj(ExitPipe).OutputFlowPipe) ^ 2
                Else
                    GetReliefValveDP = JctObj(JctIndex).JReliefValve.DPValve
                End If
            Case clsReliefValve.valvetypeEnum.vlvAtm 'not allowed yet, solver won't use this jct
                Dim PipeIndex As Integer = JctObj(JctIndex).PipeIndex(1)
                Dim PipeEndpoint As Integer = FindPipeEndpoint(PipeIndex, JctIndex)
                GetReliefValveDP = PipeObj(PipeIndex).OutputPressureStag(PipeEndpoint) - P_Exit(JctIndex) 'P_Atm
        End Select

    End Function

    ''' <summary>
    ''' The order of tests matters. FCVClosed counts as open before any other condition is checked.
    ''' PumpOff, a closed junction state, or a non-empty closed-by name each count as closed, and
    ''' any other case counts as open.
    ''' </summary>
    Private Function ReliefValveJctIsOpen(ByRef JctIndex As Integer) As Boolean
        ReliefValveJctIsOpen = True
        With JctObj(JctIndex)
            If .SpecialConditionSolver = clsJunction.SpecialConditions.FCVClosed Then
                ReliefValveJctIsOpen = True 'so plays with original code
            ElseIf .SpecialConditionSolver = clsJunction.SpecialConditions.PumpOff Then
                ReliefValveJctIsOpen = False
            ElseIf .GetJctState = clsJunction.jctstatusEnum.jctstatusClosed Then
                ReliefValveJctIsOpen = False
            ElseIf Not String.IsNullOrEmpty(.JctClosedBy) Then
                ReliefValveJctIsOpen = False
            End If
        End With
    End Function

    ''' <summary>
    ''' Returns -1 for every junction that is not a relief valve, so callers can compare the result
    ''' without first checking the type.
    ''' </summary>
    Friend Function ReliefValveType(ByRef JctIndex As Integer) As Integer
        ReliefValveType = -1
        If JctObj(JctIndex).JctType = JunctionType.RV Then
            ReliefValveType = JctObj(JctIndex).JReliefValve.ValveType
        End If
    End Function

    ''' <summary>
    ''' Returns R·Q² with the sign of the flow, so reverse flow gives a negative drop. Example: R
    ''' 0.02 and Q -5 give -0.5. Zero flow returns 0 directly.
    ''' </summary>
    Friend Function DP_PipeFriction(ByRef PipeIndex As Integer) As Single

        Select Case PipeObj(PipeIndex).OutputFlowPipe
            Case 0.0
                DP_PipeFriction = 0
            Case Is > 0.0
                DP_PipeFriction = PipeObj(PipeIndex).OutputRPipe * PipeObj(PipeIndex).OutputFlowPipe ^ 2
            Case Is < 0.0
                DP_PipeFriction = -PipeObj(PipeIndex).OutputRPipe * PipeObj(PipeIndex).OutputFlowPipe ^ 2
        End Select

    End Function

    Friend Function DP_PipeHydro(ByRef PipeIndex As Integer) As Single
        With PipeObj(PipeIndex)
            ' Outlet elevation minus inlet elevation, scaled by this pipe's HToP factor at gravity
            ' G. The result is positive when the pipe rises from end 1 to end 2.
            DP_PipeHydro = (.PipeElevationFeet(2) - .PipeElevationFeet(1)) * HToP(PipeIndex, G, True, False)
        End With
    End Function

    Friend Function DP_PipeTotal(ByRef PipeIndex As Integer) As Single

        ' Signed friction plus elevation term, so both follow the pipe's end-1 to end-2
        ' orientation.
        DP_PipeTotal = DP_PipeFriction(PipeIndex) + DP_PipeHydro(PipeIndex)

    End Function

    ''' <summary>
    ''' In the normal state, the drop is pipe 1's end-2 stagnation pressure minus the set pressure
    ''' and the junction hydrostatic term. Under the high-outlet-pressure override,
    ''' OverrideControlSolver replaces the set pressure. Every other override returns 0.
    ''' </summary>
    Private Function DP_PRV(ByRef jct As Integer) As Single
        Dim PipeIndex As Integer = JctObj(jct).PipeIndex(1)

        With JctObj(jct).JControlValve
            If .OverrideState = clsControlValve.cvoverrideStateEnum.cvoverrideStateNormal Then
                DP_PRV = PipeObj(PipeIndex).OutputPressureStag(2) - .PrSet - DP_JctHydro(jct)
            ElseIf .OverrideFunction = clsControlValve.cvoverrideFunctionEnum.cvoverrideFunctionHighOutletPressure Then
                DP_PRV = PipeObj(PipeIndex).OutputPressureStag(2) - .OverrideControlSolver - DP_JctHydro(jct)
            Else
                DP_PRV = 0
            End If
        End With
    End Function
    ''' <summary>
    ''' Measured along the given leg: the set pressure minus the pressure at the leg's other
    ''' junction, plus the leg's added pressure minus R·Q². The low-inlet-pressure override replaces
    ''' the set pressure with OverrideControlSolver, and any other override returns 0.
    ''' </summary>
    Public Function DP_PSV(ByRef jct As Integer, ByRef Leg As Integer) As Single
        Dim jctout As Integer
        With SolverLegObj(Leg)
            jctout = .GetOtherJctIndex(jct)
            If JctObj(jct).JControlValve.OverrideState = clsControlValve.cvoverrideStateEnum.cvoverrideStateNormal Then
                DP_PSV = JctObj(jct).JControlValve.PrSet - JctObj(jctout).OutputPressureStag + .dPAddLeg - .RLeg * (Abs(.FlowLeg)) ^ 2
            ElseIf JctObj(jct).JControlValve.OverrideFunction = clsControlValve.cvoverrideFunctionEnum.cvoverrideFunctionLowInletPressure Then
                DP_PSV = JctObj(jct).JControlValve.OverrideControlSolver - JctObj(jctout).OutputPressureStag + .dPAddLeg - .RLeg * (Abs(.FlowLeg)) ^ 2
            Else
                DP_PSV = 0
            End If
        End With
    End Function
    ''' <summary>
    ''' Chooses an enthalpy source by the fluid type of ProjectFluid(FluidIndex); any type not
    ''' listed leaves the result at 0. T1 is an Object, so the arithmetic on it is late-bound under
    ''' Option Strict Off.
    ''' </summary>
    Public Function Enthalpy(ByRef CP1 As Single, ByRef T1 As Object, ByRef P1 As Double, Optional ByRef FluidIndex As Integer = 1) As Single
        Dim ChempakStatus As Integer

        With ComponentData.SystemData.ProjectFluid(FluidIndex)
            Select Case .FluidType
                Case clsProjectFluid.ProjectFluidType.User
                    ' User and Standard fluids use a linear reference form. Example: reference
                    ' enthalpy 100, CP1 0.5, T1 80 and reference temperature 60 give 100 + 0.5·20
                    ' = 110.
                    Enthalpy = RefEnthalpy(FluidIndex) + CP1 * (T1 - RefTemp(FluidIndex))

                Case clsProjectFluid.ProjectFluidType.CoolProp, clsProjectFluid.ProjectFluidType.Chempak
                    ' CoolProp and Chempak fluids both go through the same Chempak
                    ' pressure-temperature property call, requesting property 3. The status it
                    ' reports is not checked here.
                    Enthalpy = Chempak.AFTGetChempakPropertyPT(3, P1, T1, 0, ChempakStatus, 0, True, 1)

                Case clsProjectFluid.ProjectFluidType.Steam 'English only
                    Enthalpy = Fluid_Mod.SteamCalcProp(Fluid_Mod.stmcalcPropEnum.stmcalcPressure, Fluid_Mod.stmcalcPropEnum.stmcalcTemperature, Fluid_Mod.stmcalcPropEnum.stmcalcEnthalpy,
                                               P1, CDbl(T1), -1, True, FluidIndex)
                Case clsProjectFluid.ProjectFluidType.Standard
                    Enthalpy = RefEnthalpy(FluidIndex) + CP1 * (T1 - RefTemp(FluidIndex))

                Case clsProjectFluid.ProjectFluidType.Hydrocarbon, clsProjectFluid.ProjectFluidType.RefProp
                    ' Hydrocarbon and RefProp fluids pass the fluid's RefProp composition and the
                    ' system Chempak phase to the pressure-temperature lookup.
                    Enthalpy = RefProp.GetProperty_FromPT(RefProp.DynamicPropertyEnum.Enthalpy, P1, T1, .RefPropComposition,
                                                          ComponentData.SystemData.ChempakPhase, False, False, "")
            End Select
        End With

    End Function

    ''' <summary>
    ''' Resets the shared solver state between runs. The module arrays are set to Nothing so the
    ''' next solve must allocate them again. Leg and loop objects and transient messages are
    ''' cleared, and output is cleared on every junction and pipe.
    ''' </summary>
    Public Sub EraseSolverArrays()
        History = Nothing
        JctConstant = Nothing
        JctIndexFromRow = Nothing
        JctNumOfEqn = Nothing
        JctTagArray = Nothing
        KLJ_DownJctFlowNegative = Nothing
        KLJ_DownJctFlowPositive = Nothing
        KLJ_UpJctFlowPositive = Nothing
        KLJ_UpJctFlowNegative = Nothing
        PipeIndexFromRow = Nothing
        PipeTagArray = Nothing
        FlowAtEqnJct = Nothing
        P_Exit = Nothing
        SpecialValveChange = Nothing
        JctFluidSource = Nothing
        DT_In = Nothing
        DT_Out = Nothing
        ClearSolverLegObjs()
        ClearSolverLoopObjs()
        Solver3.ClearTransientMessagesByTime()
        For i As Integer = 1 To MaxJctIndex
            JctObj(i).ClearTransientMessages()
            JctObj(i).ClearOutput()
            ' The solver's working special condition is reset to the user's setting, so conditions
            ' changed during a solve, such as a pump turned off, do not carry over to the next
            ' run.
            JctObj(i).SpecialConditionSolver = JctObj(i).SpecialCondition
        Next i
        For i As Integer = 1 To MaxPipeIndex
            PipeObj(i).ClearOutput()
            PipeObj(i).SpecialConditionSolver = PipeObj(i).SpecialCondition
        Next i
        ' Sizing parameters are erased only when automated sizing is used somewhere in the model.
        If IsAutomatedSizingUsedAny() Then EraseOptParameters()
        NumStoredWarnings = 0
        ' The warning store becomes a one-slot array with a count of 0, rather than Nothing, so
        ' later code can index it without reallocating first.
        ReDim StoredWarnings(NumStoredWarnings)
        VacValveMgsShown = False
    End Sub

#End Region

End Module
