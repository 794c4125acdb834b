Option Explicit On

Imports CodeBase.ComponentData
Imports CodeBase.Common_Mod
Imports CodeBase.CommonNumbers


Partial Module SolveMod


#Region " General Solver Declarations"


#End Region

#Region " Leg Boundary Detection Declarations"

#End Region

#Region " Loop Detection Declarations"

#End Region

#Region " Solver Data Set up for MS Output Grids"

    ' These multi-scenario objects are utilized by all the output grids to set up the
    '  appropriate scenario views (current, fraction, subset, etc.)

#End Region

#Region " Subroutines"

    Friend Function GetRowTextWithSpclCondSymbol(ByRef ObjType As objtypesEnum, ByRef Row As Integer, _
      ByVal UseOutputFile As Boolean, ByRef TimeStep As Integer) As String

        ' This function checks to see if there are any spcl conds (closed symbol for now) to add to the display string
        Dim RowText As String
        Dim AlignText As String
        Dim SpecCondText As String
        Dim SpecCondStatus As Integer
        Dim ObjIndex As Integer
        Dim SpclCondFieldName As Integer
        Dim OutType As objtypesEnum

        SpecCondText = ""
        If OutputData.MultiScenDisplay = 0 Then
            AlignText = ""
        Else
            ' Four leading spaces are added only in multi-scenario display, so every row is
            ' shifted the same amount whether or not it has a symbol.
            AlignText = New String(" ", 4) 'This is to align the output properly
        End If

        Select Case ObjType
            Case objtypesEnum.objtypePipe
                RowText = MSPipeOutput.DispText(Row)
                ' Live solver flags are used only for the current solve with no time step. Any
                ' saved-file or time-step view reads the flag stored in the output file instead.
                If UseOutputFile = False And TimeStep < 0 Then
                    ObjIndex = MSPipeOutput.CurrentScenarioObjIndex(Row)
                    If PipeObj(ObjIndex).SpecialConditionSolver = 1 Then
                        SpecCondText = WorkspacePref.ClosedPipeSymbol.ToString.Trim()
                    End If
                Else
                    OutType = objtypesEnum.objtypePipe
                    ' Pipe-based rows and junction-based rows use different field numbers. Each
                    ' number must match the object type read from the file in
                    ' GetSpecCondAndStatus.
                    SpclCondFieldName = 145
                    SpecCondStatus = GetSpecCondAndStatus(OutType, Row, SpclCondFieldName, TimeStep)
                    If SpecCondStatus = 1 Then
                        SpecCondText = WorkspacePref.ClosedPipeSymbol.ToString.Trim()
                    End If
                End If
            Case objtypesEnum.objtypeJct
                RowText = MSJctOutput.DispText(Row)
                If UseOutputFile = False And TimeStep < 0 Then
                    ObjIndex = MSJctOutput.CurrentScenarioObjIndex(Row)
                    If JctObj(ObjIndex).SpecialConditionSolver = 1 Then
                        SpecCondText = WorkspacePref.ClosedJctSymbol.ToString.Trim()
                    End If
                Else
                    OutType = objtypesEnum.objtypeJct
                    SpclCondFieldName = 61
                    SpecCondStatus = GetSpecCondAndStatus(OutType, Row, SpclCondFieldName, TimeStep)
                    If SpecCondStatus = 1 Then
                        SpecCondText = WorkspacePref.ClosedJctSymbol.ToString.Trim()
                    End If
                End If
            Case objtypesEnum.objtypePumpSummary
                RowText = MSPumpSumOutput.DispText(Row)
                If UseOutputFile = False And TimeStep < 0 Then
                    ObjIndex = MSPumpSumOutput.CurrentScenarioObjIndex(Row)
                    If JctObj(ObjIndex).SpecialConditionSolver = 1 Then
                        SpecCondText = WorkspacePref.ClosedJctSymbol.ToString.Trim()
                    End If
                Else
                    OutType = objtypesEnum.objtypePumpSummary
                    SpclCondFieldName = 61
                    SpecCondStatus = GetSpecCondAndStatus(OutType, Row, SpclCondFieldName, TimeStep)
                    If SpecCondStatus = 1 Then
                        SpecCondText = WorkspacePref.ClosedJctSymbol.ToString.Trim()
                    End If
                End If
            Case objtypesEnum.objtypeValveSummary
                RowText = MSValveSumOutput.DispText(Row)
                If UseOutputFile = False And TimeStep < 0 Then
                    ' Valve summary rows store a signed junction index, so Math.Abs gives the
                    ' junction. A positive index treats status 3 as closed and a negative one
                    ' treats status 4 as closed. Status 1 marks the row closed for either sign.
                    ObjIndex = MSValveSumOutput(Row)
                    SpecCondStatus = JctObj(Math.Abs(ObjIndex)).SpecialConditionSolver
                    If ObjIndex > 0 Then
                        If SpecCondStatus = 1 Or SpecCondStatus = 3 Then
                            SpecCondText = WorkspacePref.ClosedJctSymbol.ToString.Trim()
                        End If
                    Else
                        If SpecCondStatus = 1 Or SpecCondStatus = 4 Then
                            SpecCondText = WorkspacePref.ClosedJctSymbol.ToString.Trim()
                        End If
                    End If
                Else
                    OutType = objtypesEnum.objtypeValveSummary
                    SpclCondFieldName = 61
                    SpecCondStatus = GetSpecCondAndStatus(OutType, Row, SpclCondFieldName, TimeStep)
                    If SpecCondStatus = 1 Then
                        SpecCondText = WorkspacePref.ClosedJctSymbol.ToString.Trim()
                    ElseIf SpecCondStatus = 3 And MSValveSumOutput(Row) > 0 Then
                        SpecCondText = WorkspacePref.ClosedJctSymbol.ToString.Trim()
                    ElseIf SpecCondStatus = 4 And MSValveSumOutput(Row) < 0 Then
                        SpecCondText = WorkspacePref.ClosedJctSymbol.ToString.Trim()
                    End If
                End If
            Case objtypesEnum.objtypeHexSummary
                RowText = MSHexSumOutput.DispText(Row)
                If UseOutputFile = False And TimeStep < 0 Then
                    ObjIndex = MSHexSumOutput.CurrentScenarioObjIndex(Row)
                    If JctObj(ObjIndex).SpecialConditionSolver = 1 Then
                        SpecCondText = WorkspacePref.ClosedJctSymbol.ToString.Trim()
                    End If
                Else
                    OutType = objtypesEnum.objtypeHexSummary
                    SpclCondFieldName = 61
                    SpecCondStatus = GetSpecCondAndStatus(OutType, Row, SpclCondFieldName, TimeStep)
                    If SpecCondStatus = 1 Then
                        SpecCondText = WorkspacePref.ClosedJctSymbol.ToString.Trim()
                    End If
                End If
            Case objtypesEnum.objtypeTankSummary
                RowText = MSTankSumOutput.DispText(Row)
                If UseOutputFile = False And TimeStep < 0 Then
                    ObjIndex = MSTankSumOutput.CurrentScenarioObjIndex(Row)
                    If JctObj(ObjIndex).SpecialConditionSolver = 1 Then
                        SpecCondText = WorkspacePref.ClosedJctSymbol.ToString.Trim()
                    End If
                Else
                    OutType = objtypesEnum.objtypeTankSummary
                    SpclCondFieldName = 61
                    SpecCondStatus = GetSpecCondAndStatus(OutType, Row, SpclCondFieldName, TimeStep)
                    If SpecCondStatus = 1 Then
                        SpecCondText = WorkspacePref.ClosedJctSymbol.ToString.Trim()
                    End If
                End If
            Case objtypesEnum.objtypePipeOptOutput
                RowText = MSOptPipeOutput.DispText(Row)
                If UseOutputFile = False And TimeStep < 0 Then
                    ObjIndex = MSOptPipeOutput.CurrentScenarioObjIndex(Row)
                    If PipeObj(ObjIndex).SpecialConditionSolver = 1 Then
                        SpecCondText = WorkspacePref.ClosedPipeSymbol.ToString.Trim()
                    End If
                Else
                    OutType = objtypesEnum.objtypePipeOptOutput
                    SpclCondFieldName = 145
                    SpecCondStatus = GetSpecCondAndStatus(OutType, Row, SpclCondFieldName, TimeStep)
                    If SpecCondStatus = 1 Then
                        SpecCondText = WorkspacePref.ClosedPipeSymbol.ToString.Trim()
                    End If
                End If
            Case objtypesEnum.objtypeSlurryOutput
                RowText = MSSlurryOutput.DispText(Row)
                If UseOutputFile = False And TimeStep < 0 Then
                    ObjIndex = MSSlurryOutput.CurrentScenarioObjIndex(Row)
                    If PipeObj(ObjIndex).SpecialConditionSolver = 1 Then
                        SpecCondText = WorkspacePref.ClosedPipeSymbol.ToString.Trim()
                    End If
                Else
                    OutType = objtypesEnum.objtypeSlurryOutput
                    SpclCondFieldName = 145
                    SpecCondStatus = GetSpecCondAndStatus(OutType, Row, SpclCondFieldName, TimeStep)
                    If SpecCondStatus = 1 Then
                        SpecCondText = WorkspacePref.ClosedPipeSymbol.ToString.Trim()
                    End If
                End If
        End Select

        ' The result is the alignment spaces, then the symbol (empty when no special condition),
        ' then the trimmed row text.
        GetRowTextWithSpclCondSymbol = AlignText & SpecCondText & RowText.Trim()

    End Function

    Friend Function GetSpecCondAndStatus(ByRef ObjType As objtypesEnum, ByRef OutputRow As Integer, _
ByRef OutputType As Integer, ByVal TimeStep As Integer) As Integer

        ' Get Spec Cond and Status at any time point in output file
        Dim ObjIndex, SpclCondFlag As Integer
        Dim OutFlag As Single
        Dim OutFile As Integer
        Dim OutFileIndex As Integer
        Dim ObjTypeinFile As TransObjTypeEnum

        GetSpecCondAndStatus = 0
        ' TimeStep is passed ByVal, so clamping a negative step to the first stored step does not
        ' change the caller's value.
        If TimeStep < 0 Then TimeStep = 0
        ' Row 0 returns 0 before any grid or file lookup is made.
        If OutputRow = 0 Then Exit Function

        Select Case ObjType
            Case objtypesEnum.objtypePipe
                ObjTypeinFile = TransObjTypeEnum.TransObjTypePipe
                OutFileIndex = MSPipeOutput.MSOutScenIndex(OutputRow)
                ObjIndex = MSPipeOutput(OutputRow)
            Case objtypesEnum.objtypeJct
                ObjTypeinFile = TransObjTypeEnum.TransObjTypeJct
                OutFileIndex = MSJctOutput.MSOutScenIndex(OutputRow)
                ObjIndex = MSJctOutput(OutputRow)
            Case objtypesEnum.objtypePumpSummary
                ObjTypeinFile = TransObjTypeEnum.TransObjTypeJct
                OutFileIndex = MSPumpSumOutput.MSOutScenIndex(OutputRow)
                ObjIndex = MSPumpSumOutput(OutputRow)
            Case objtypesEnum.objtypeValveSummary
                ObjTypeinFile = TransObjTypeEnum.TransObjTypeJct
                OutFileIndex = MSValveSumOutput.MSOutScenIndex(OutputRow)
                ObjIndex = Math.Abs(MSValveSumOutput(OutputRow))
            Case objtypesEnum.objtypeHexSummary
                ObjTypeinFile = TransObjTypeEnum.TransObjTypeJct
                OutFileIndex = MSHexSumOutput.MSOutScenIndex(OutputRow)
                ObjIndex = MSHexSumOutput(OutputRow)
            Case objtypesEnum.objtypeTankSummary
                ObjTypeinFile = TransObjTypeEnum.TransObjTypeJct
                OutFileIndex = MSTankSumOutput.MSOutScenIndex(OutputRow)
                ObjIndex = MSTankSumOutput(OutputRow)
            Case objtypesEnum.objtypePipeOptOutput
                ObjTypeinFile = TransObjTypeEnum.TransObjTypePipe
                OutFileIndex = MSOptPipeOutput.MSOutScenIndex(OutputRow)
                ObjIndex = MSOptPipeOutput(OutputRow)
            Case objtypesEnum.objtypeSlurryOutput
                ObjTypeinFile = TransObjTypeEnum.TransObjTypePipe
                OutFileIndex = MSSlurryOutput.MSOutScenIndex(OutputRow)
                ObjIndex = MSSlurryOutput(OutputRow)
        End Select

        ' A file index of 0 means the global transient output file. Any other value selects the
        ' per-scenario file loaded for multi-scenario output.
        OutFile = MSOutputTransFileIndex(OutFileIndex)
        If OutFile = 0 Then
            OutFlag = GlobalDeclarations.TransOutFile.GetSingleValue(ObjTypeinFile, ObjIndex, OutputType, 0, TimeStep, "None", True, 0)
        Else
            OutFlag = MSOutputTransFile(OutFile).GetSingleValue(ObjTypeinFile, ObjIndex, OutputType, 0, TimeStep, "None", True, 0)
        End If
        ' Only values above the threshold from GetSpecialOutputFlags are treated as
        ' special-condition flags. Anything at or below it returns 0, so no symbol is shown.
        If OutFlag > GetSpecialOutputFlags(0, True) Then
            SpclCondFlag = CInteger(OutFlag, False)
        Else
            SpclCondFlag = 0
        End If

        GetSpecCondAndStatus = SpclCondFlag

    End Function

    Friend Function GetTransFileIndexFromTag(ByRef TransFileIndex As Integer, ByRef ObjectType As TransObjTypeEnum, ByRef Tag As Integer, _
    Optional SuggestedIndex As Integer = 0) As Integer

        Dim ObjIndex As Integer

        ObjIndex = 0
        ' Returns 0 when the requested file is not loaded, or when the index is outside 1 to
        ' MSOutputNumScenarios.
        If TransFileIndex = 0 Then
            If GlobalDeclarations.TransOutFile IsNot Nothing Then ObjIndex = GlobalDeclarations.TransOutFile.GetObjIndexFromTag(ObjectType, Tag, SuggestedIndex)
        Else
            If TransFileIndex > 0 And TransFileIndex <= MSOutputNumScenarios Then
                If MSOutputTransFile(TransFileIndex) IsNot Nothing Then ObjIndex = MSOutputTransFile(TransFileIndex).GetObjIndexFromTag(ObjectType, Tag, SuggestedIndex)
            End If
        End If

        GetTransFileIndexFromTag = ObjIndex

    End Function
    ''' <summary>
    ''' True only for an open junction of this type whose relief valve is enabled and whose loss
    ''' type makes Cv variable.
    ''' </summary>
    Private Function JctIsInternalReliefValveCvVariableOpen(ByRef JctIndex As Integer) As Boolean
        Dim KeepValveOpen As Boolean = False

        KeepValveOpen = False

        'Internal relief valves will remain open if the relief valve Cv is variable
        'from the OpMode Protection Panel
        If JctObj(JctIndex).JctType = 21 And JctObj(JctIndex).GetJctState = jctstatusEnum.jctstatusOpen Then
            'Now check if relief valve is enabled
            If JctObj(JctIndex).JReliefValve.ValveType = 1 Then
                'Now check if Cv = f(%open) with a pressure relief value
                'This means the relief valve will allowed to have a upper limit of Cv
                ' with Pressure Seiz based on time or pressure (however transients force
                'it (as a subset) to only be time base
                Select Case JctObj(JctIndex).JReliefValve.LossType
                    Case 5 ' loss from table
                        ' It is Cv which is variable - yes
                        KeepValveOpen = True
                    Case 8 ' Cv max table
                        ' It is Cv which is variable - yes
                        KeepValveOpen = True
                End Select
            End If
        End If

        JctIsInternalReliefValveCvVariableOpen = KeepValveOpen

    End Function

    Private Sub CheckOptCostConsistency()

        ' The call to this routine at the end of OptimizeNetwork is a duplicate safeguard
        ' if user ends optimization in the midst of ShowFullCostInfo change.

        If ShowFullCostInfo() = False Then
            ' A cost level of 0 leaves the settings untouched. Otherwise hidden full cost info
            ' forces a single operation cost type. A monetary setting with zero cost types is left
            ' unchanged.
            With CostSettings
                If .CostLevel = 0 Then Exit Sub
                ' if not monetary convert units to monetary
                If .CostDataType <> optobjCategoryEnum.optobjCatMonetary Then
                    .CostDataType = optobjCategoryEnum.optobjCatMonetary
                    .NumCostTypes = 1
                    .CostType(.NumCostTypes) = optobjCostTypeEnum.optobjCostTypeOperation
                Else
                    ' if show full data turned off - only total cost & ops cost available
                    If .NumCostTypes > 1 Then
                        .NumCostTypes = 1
                        .CostType(.NumCostTypes) = optobjCostTypeEnum.optobjCostTypeOperation
                    Else
                        ' if only 1 cost type it should be operation for compatibility with showfullcost setting
                        If .NumCostTypes = 1 Then
                            If .CostType(1) <> optobjCostTypeEnum.optobjCostTypeOperation Then
                                .CostType(1) = optobjCostTypeEnum.optobjCostTypeOperation
                            End If
                        End If
                    End If
                End If
            End With
        End If

    End Sub

    Friend Sub ReOrderMSOutputObj(ByRef ObjType As objtypesEnum, ByRef RefRowOrder() As Integer)

        Dim ObjIndex, RowNum, ScenNum As Integer

        Select Case ObjType

            Case objtypesEnum.objtypePipe
                MSPipeOutput.ReOrderGridInfo(RefRowOrder)
                ScenNum = ScenarioMgr.CurrentNumber
                ' Only rows of the current scenario write their new row number back to the pipe
                ' objects. Rows from other scenarios share the same object indexes and must not
                ' overwrite it.
                With MSPipeOutput
                    For RowNum = 1 To .NumItems
                        If .ScenIndex(RowNum) = ScenNum Then
                            ObjIndex = .Item(RowNum)
                            PipeObj(ObjIndex).OutputGridRow = RowNum
                        End If
                    Next RowNum
                End With

            Case objtypesEnum.objtypeJct
                MSJctOutput.ReOrderGridInfo(RefRowOrder)
                ScenNum = ScenarioMgr.CurrentNumber
                With MSJctOutput
                    For RowNum = 1 To .NumItems
                        If .ScenIndex(RowNum) = ScenNum Then
                            ObjIndex = .Item(RowNum)
                            JctObj(ObjIndex).OutputGridRow = RowNum
                        End If
                    Next RowNum
                End With

            ' Summary grids are only reordered here, since no object keeps their row number. Cost
            ' report and calibration difference grids are left unchanged.
            Case objtypesEnum.objtypePumpSummary
                MSPumpSumOutput.ReOrderGridInfo(RefRowOrder)

            Case objtypesEnum.objtypeValveSummary
                MSValveSumOutput.ReOrderGridInfo(RefRowOrder)
            Case objtypesEnum.objtypeHexSummary
                MSHexSumOutput.ReOrderGridInfo(RefRowOrder)
            Case objtypesEnum.objtypeTankSummary
                MSTankSumOutput.ReOrderGridInfo(RefRowOrder)
            Case objtypesEnum.objtypeSlurryOutput
                MSSlurryOutput.ReOrderGridInfo(RefRowOrder)
            Case objtypesEnum.objtypeCostReport

            Case objtypesEnum.objtypeCalibDifferenceOutput
        End Select

    End Sub

    Private Sub ResetControllingPumps()

        Dim JctIndex As Integer

        ' This must run before the pump boundary conditions are determined, because that step sets
        ' IsPumpControlling again for pumps that are still controlling.
        For JctIndex = 1 To MaxJctIndex
            If JctObj(JctIndex).JctType = 17 Then
                With JctObj(JctIndex).JPump
                    ' If we are no longer controling the pump, determine what the condition now is.
                    If (.IsControlDischargePressurePump Or .IsControlSuctionPressurePump) _
                      And .ControlIfExceeded >= 1 Then

                        ' Reset the flag in any case, if we are still controlling we will find this condition
                        '  is true during the determination of the pump key boundary conditions.
                        .IsPumpControlling = False

                    End If  ' if monitor pressure
                End With   ' pump
            End If  ' if pump
        Next JctIndex

    End Sub

    Private Sub SetSolverFailedStatus()

        ' SolverFailed is updated only under these conditions and otherwise keeps its previous
        ' value. It is cleared first so that an error from an earlier run does not remain.
        If FORMMDI.gscAccess = gscAccessEnum.gscAccessUse Or OptimizationData.OptimizeLevel >= 4 Then
            SolverFailed = 0
            If FatalSolverErrorExists() Then
                SolverFailed = SolverError
            End If
        End If

    End Sub

    ' Purpose - Called recursively determines how many boundaries in a leg loop
    '  and updates the loop information accordingly
    Private Sub CheckForBoundaries(ByRef StartingJct As Integer, ByRef StartingLeg As Integer, ByRef NumBound As Integer, ByRef NumPress As Integer)

        Dim NewLeg, NewJct, LegAtJctIndex As Integer

        ' Mark the leg before descending so it is not followed again from its other end.
        SolverLegObj(StartingLeg).LegDoneStatus = 1
        NewJct = SolverLegObj(StartingLeg).GetOtherJctIndex(StartingJct)
        ' A junction that is already done ends the branch, which is what stops the recursion on
        ' cycles. It also means each junction is counted toward NumBound and NumPress at most
        ' once. The caller must clear the junction and leg done flags before the first call.
        If JctObj(NewJct).JctDoneStatus = 0 Then
            JctObj(NewJct).JctDoneStatus = 1
            If IsJctABoundary(NewJct) Then NumBound = NumBound + 1
            If IsJctAPressTypeBoundary(NewJct) Then NumPress = NumPress + 1
            For LegAtJctIndex = 1 To JctObj(NewJct).NumLegsAtJct
                NewLeg = JctObj(NewJct).LegsAtJct(LegAtJctIndex)
                If SolverLegObj(NewLeg).LegDoneStatus = 0 And NewLeg <> StartingLeg Then
                    CheckForBoundaries(NewJct, NewLeg, NumBound, NumPress)
                End If
            Next LegAtJctIndex
        End If

    End Sub

    ''' <summary>
    ''' Depth-first search for closed paths that return to StartingJct. The legs on the current path
    ''' are held as a stack in LegsBeingChecked, with the junction each one was entered from in
    ''' LegCheckedStartJctIndex.
    ''' </summary>
    Private Sub CheckForLoop(ByRef JctIndex As Integer, ByRef LegIndex As Integer, ByRef StartingJct As Integer, ByRef LoopFound As Boolean)

        Dim NewLeg, NewJct As Integer
        Dim JctIndexStart As Integer
        Dim PrevJctIndexChecked As Boolean
        Dim ii, jj, LegAtJctIndex As Integer

        SolverLegObj(LegIndex).LegDoneStatus = 1

        NumLegsBeingChecked = NumLegsBeingChecked + 1

        LegsBeingChecked(NumLegsBeingChecked) = LegIndex
        LegCheckedStartJctIndex(NumLegsBeingChecked) = JctIndex

        NewJct = SolverLegObj(LegIndex).GetOtherJctIndex(JctIndex)

        If NewJct = StartingJct Then

            'Check to make sure that this loop is not already in the Loop object
            LoopFound = True

            ' The same cycle is found again from every loop junction with more than two pipes, and
            ' in both directions. CheckLoop is what stops duplicates from being stored.
            For ii = 1 To NumSolverLoopObjs
                If SolverLoopObj(ii).CheckLoop(NumLegsBeingChecked, LegsBeingChecked) Then
                    LoopFound = False
                    Exit For
                End If
            Next ii

            If LoopFound Then
                ' Add the loop to the object
                NumSolverLoopObjs = NumSolverLoopObjs + 1
                ReDim Preserve SolverLoopObj(NumSolverLoopObjs)
                SolverLoopObj(NumSolverLoopObjs) = New Loop_Cls
                JctIndexStart = StartingJct
                ' Walk the path from StartingJct and record which endpoint each leg is entered
                ' from. Example: start junction 10, leg 4 with ends (10,11) is added with endpoint
                ' 1 and the walk moves to 11. Leg 7 with ends (12,11) is then added with endpoint
                ' 2 and the walk moves to 12.
                For jj = 1 To NumLegsBeingChecked
                    If SolverLegObj(LegsBeingChecked(jj)).JctIndexAtEndPoint(1) = JctIndexStart Then
                        SolverLoopObj(NumSolverLoopObjs).AddLeg(LegsBeingChecked(jj), 1)
                        JctIndexStart = SolverLegObj(LegsBeingChecked(jj)).JctIndexAtEndPoint(2)
                    Else
                        SolverLoopObj(NumSolverLoopObjs).AddLeg(LegsBeingChecked(jj), 2)
                        JctIndexStart = SolverLegObj(LegsBeingChecked(jj)).JctIndexAtEndPoint(1)
                    End If
                Next jj
            End If
        Else
            PrevJctIndexChecked = False
            ' The scan starts at 2 because entry 1 was entered from StartingJct, and reaching
            ' StartingJct is handled by the loop-closing branch above. Reaching any other junction
            ' already on the path would close a cycle that does not pass through the start, so
            ' that path is dropped.
            For jj = 2 To NumLegsBeingChecked
                If NewJct = LegCheckedStartJctIndex(jj) Then
                    PrevJctIndexChecked = True
                    Exit For
                End If
            Next jj
            If Not PrevJctIndexChecked Then
                For LegAtJctIndex = 1 To JctObj(NewJct).NumLegsAtJct
                    NewLeg = JctObj(NewJct).LegsAtJct(LegAtJctIndex)
                    If SolverLegObj(NewLeg).LegDoneStatus = 0 And NewLeg <> LegIndex Then
                        CheckForLoop(NewJct, NewLeg, StartingJct, LoopFound)
                        If LoopFound Then
                        End If
                    End If
                Next LegAtJctIndex
            End If
        End If

        ' Pop the leg pushed at entry so sibling branches continue from the same path.
        ' LegDoneStatus is not reset here, so within one search from a starting leg each leg is
        ' entered at most once. This is also why the stack can never hold more than
        ' NumSolverLegObjs entries.
        LegsBeingChecked(NumLegsBeingChecked) = 0
        LegCheckedStartJctIndex(NumLegsBeingChecked) = 0
        NumLegsBeingChecked = NumLegsBeingChecked - 1


    End Sub
    Friend Sub dbgPrintAllLoopObjs(Optional ByRef IncludeFullLegInfo As Boolean = False, Optional ByRef LoopIndex As Integer = 0)
        Dim StartLoop, EndLoop, LoopNum As Integer

        ' A LoopIndex of 0 prints every loop; any other value prints only that loop.
        If LoopIndex = 0 Then
            StartLoop = 1
            EndLoop = NumSolverLoopObjs
        Else
            StartLoop = LoopIndex
            EndLoop = LoopIndex
        End If
        For LoopNum = StartLoop To EndLoop
            SolverLoopObj(LoopNum).dbgPrintLoopInfo(IncludeFullLegInfo)
        Next LoopNum
    End Sub

    ' At this point the solver leg objects must be established, but the leg indexes
    '  must not have been changed since the solver leg objects were created.
    Private Sub DetermineIsolatedLoops()

        'Purpose - This routine creates a set of leg loops by Adding a "boundary" to each leg with
        '          more than two pipes connected to it and determining the number of new disconnected
        '          systems that are created. The routine determines if the loop system is pressure dependent
        '          or pressure independent. If all boundaries are pressure independent, it is considered
        '          to be a PRESSURE INDEPENDENT isolated system. If the system has only one pressure dependent
        '          boundary the loop is considered a PRESSURE DEPENDENT isolated loop and the calculation of 
        '          pressure is possible. If there are two or more, pressure dependent boundaries, then a number
        '          of pressures have to be guessed at and solved for simultaneously.
        'Structure - The current boundary is created, then all loops starting at leg boundaries are found. For each
        '            loop, an new leg loop boundary is added at each leg in the loop. When all the loops
        '            are considered at a leg boundary, the boundary is reset back to the original boundary because
        '            another leg may also be a preliminary boundary.

        Dim LegStartJct As Integer
        Dim LegIndex As Integer
        Dim LoopFound As Boolean

        Dim LoopIndex, StartLegNum, NumBound, NumPress, LegAtJctIndex As Integer
        Dim StartJctIndex, jj As Integer
        Dim iReq As Integer
        Dim BoundaryJctIndex As Integer
        Dim PSetFlag, NumPressJcts, NumPressAtJct As Integer

        ClearSolverLoopObjs()

        ' determine if a possible loop
        For StartJctIndex = 1 To MaxJctIndex
            ' Loops are started only from junctions with more than two pipes. Every cycle passes
            ' through such a junction unless the whole network is a single ring.
            If JctObj(StartJctIndex).NumberOfPipes > 2 Then
                ' loop finder
                For StartLegNum = 1 To JctObj(StartJctIndex).NumLegsAtJct
                    LegIndex = JctObj(StartJctIndex).LegsAtJct(StartLegNum)
                    'Only initiate a loop from a pipe-pipe type leg
                    If SolverLegObj(LegIndex).LegType < 8 Then
                        LegStartJct = StartJctIndex
                        LoopFound = False
                        'Reset the leg's done status to 0
                        For jj = 1 To NumSolverLegObjs
                            SolverLegObj(jj).LegDoneStatus = 0
                        Next jj
                        ReDim LegsBeingChecked(NumSolverLegObjs)
                        ReDim LegCheckedStartJctIndex(NumSolverLegObjs)
                        'Keep track of the legs searched at the beginning - all are not done
                        NumLegsBeingChecked = 0
                        'For the leg being checked, create a loop with the two ends as boundaries
                        CheckForLoop(StartJctIndex, LegIndex, LegStartJct, LoopFound)
                        If LoopFound Then
                        End If
                    End If
                Next StartLegNum
            End If
        Next StartJctIndex

        ' determine system type
        ' Add each leg one at a time in the loop as a boundary
        For LoopIndex = 1 To NumSolverLoopObjs
            PSetFlag = 0
            NumPressJcts = 0
            ' Junction done flags are cleared once per loop, not once per outside branch. A
            ' junction reached through one branch is therefore counted only once for the whole
            ' loop.
            For StartJctIndex = 1 To MaxJctIndex
                JctObj(StartJctIndex).JctDoneStatus = 0
            Next StartJctIndex
            For StartLegNum = 1 To SolverLoopObj(LoopIndex).NumLegs
                LegIndex = SolverLoopObj(LoopIndex)(StartLegNum)
                'Determine the starting point of this leg
                LegStartJct = SolverLoopObj(LoopIndex).StartingEndpoint(StartLegNum)
                BoundaryJctIndex = SolverLegObj(LegIndex).JctIndexAtEndPoint(LegStartJct)
                NumPressAtJct = 0
                ' Only loop junctions with more than two open legs can have a branch leading out
                ' of the loop.
                If JctObj(BoundaryJctIndex).NumOpenLegsAtJct > 2 Then
                    For LegAtJctIndex = 1 To JctObj(BoundaryJctIndex).NumLegsAtJct
                        iReq = JctObj(BoundaryJctIndex).LegsAtJct(LegAtJctIndex)
                        'If the leg at the junction is a pipelike object and is not in the loop,
                        'add a boundary as seen from that leg
                        If SolverLegObj(iReq).LegType < 8 _
                            And SolverLoopObj(LoopIndex).LegPositionInLoop(iReq) = 0 Then
                            'Reset all legs and mark the legs of the loop as done
                            For jj = 1 To NumSolverLegObjs
                                SolverLegObj(jj).LegDoneStatus = 0
                            Next jj
                            For jj = 1 To SolverLoopObj(LoopIndex).NumLegs
                                SolverLegObj(SolverLoopObj(LoopIndex)(jj)).LegDoneStatus = 1
                            Next jj

                            'Now find how many boundaries there are from this leg and
                            'determine # of pressure dep. boundaries
                            ReDim LegsBeingChecked(NumSolverLegObjs)
                            ReDim LegCheckedStartJctIndex(NumSolverLegObjs)
                            NumLegsBeingChecked = 0
                            NumBound = 0
                            NumPress = 0
                            CheckForBoundaries(BoundaryJctIndex, iReq, NumBound, NumPress)
                            If NumBound > 0 Then
                                PSetFlag += 1
                            End If
                            If NumPress > 0 Then
                                ' Count each loop junction with pressure dependent boundaries only once
                                If NumPressAtJct = 0 Then
                                    NumPressJcts = NumPressJcts + 1
                                End If
                                NumPressAtJct = NumPressAtJct + 1
                                'Store the junction index in the loop array (only makes sense if one boundary
                                ' is pressure dependent, but we have to store something...
                                SolverLoopObj(LoopIndex).PressureJctIndex = BoundaryJctIndex
                            End If
                        End If
                    Next LegAtJctIndex
                End If
            Next StartLegNum
            'Determine the loop type based upon the # of boundaries and # of pressure dependent boundaries.
            If NumPressJcts = 0 Then
                SolverLoopObj(LoopIndex).LoopType = Loop_Cls.looptypeEnum.looptypeNoPressure
            ElseIf NumPressJcts = 1 Then
                If PSetFlag = 1 Then
                    SolverLoopObj(LoopIndex).LoopType = Loop_Cls.looptypeEnum.looptypeSetPressure
                Else
                    SolverLoopObj(LoopIndex).LoopType = Loop_Cls.looptypeEnum.looptypeCalcPressure
                End If
                ' Below should no longer occur with enhanced pressure check for multiple pressure and pressure independent senario
            ElseIf NumPressJcts >= 2 Then
                SolverLoopObj(LoopIndex).LoopType = Loop_Cls.looptypeEnum.looptypeNotIsolated
            End If
        Next LoopIndex

    End Sub


    Friend Function GetControlParameterValue(ByVal jct As Integer, ByVal CurrentTime As Single, ByVal SteadyValue As Single, _
                                            Optional ByVal FlowType As Integer = -1, Optional ByVal PressureType As Integer = -1, _
                                            Optional ByVal PressureTypeDiffential As Boolean = False, _
                                           Optional ByVal ValveWithKData As Boolean = False, Optional AlwaysUseAbsolute As Boolean = False, _
                                           Optional ByVal TransientDataYCol As Integer = 1, Optional ByVal EventStartTimeOffset As Single = 0.0) As Double

        'This function returns the value of the flow or pressure for the specified junction based on whether
        'they are steady state or transient. Evaluate whether transients exist and if so if they are generated
        'by an 'event' - yes, then evaluate whether the requested time is between the start time and the end time
        'of the transient. After determining that the requested time is within the first or second transient, calculate
        'the flow or pressure requested. If the transient is not an 'event' timeseries transients is easily found
        'using the requested time in the transient data

        'jct - junction object to get control value from
        'CurentTime - time at which a control value is needed
        'SteadyValue - Steady (snapshot) Value to use if there are no Transients - Transient data is a % of the SteadyValue
        ' if flagged to do so
        'FlowType - Optional junction property 0 = measured in flow units the value is absolute, not a % of the Sapshot value
        '           is FlowType not specifed for a pressure value - that is, it is the PressureType that has a value
        'PressureType - Optional junction property 0 = measured in pressure units the value is absolute, not a % o fthe Snapshot value
        '               if PressureType not specifed for a flow value- that is, it is the FlowType that has a value
        'PressureTypeDiffential - this is a poor name for Pressure computation: imbalance, general in pipe/pipe computations,
        '                          note such that for imbalance the transient value, snap shot value, and result are negative
        '                          result of control value and snap shot value is absolute when not using imbalance (differential = false)
        '                          and signed (+/-) when using differential.  The sign indicates inflow/oustow of the control (flow sign convention)
        'ValveWithKData - flag for control valve parameter that is specifed with a subsidiary transient of parameter k value (in ft/ft of head), this 
        '                 value is converted to either flow or pressure value depending upon the computational need

        'AlwaysUseAbsolute - flag for control valve operation on cv is % open that contains both the absolute transient and relative to snap shot value
        '                   When a valve is closed (due to a transient) it must be opened using the absolute and the transient % percent value - not 
        '                   using the relative transient value; if false use relative, if true use % based transient for pipe system valve operations
        'Returns the actual control value based on time and transient data. Returns it in the internal units for use in calculations.

        GetControlParameterValue = 0.0
        Dim LocalTransientTime As Single
        Dim LocalTransientData As RawDataSet

        Dim Value As Single
        Dim Warn As Boolean
        Dim JctCopy As JunctionCommon

        Dim RepeatTransValue As Boolean
        Dim UseSteadyValue As Boolean

        Warn = False
        UseSteadyValue = False

        ' In this mode every junction except the pulse location returns its steady value at once.
        ' This also skips the extrapolation flag and valve state updates below.
        If FORMMDI.pfaAccess = pfaAccessEnum.pfaAccessUse And ScenarioMgr.ActiveScenario.ScenarioTypeFlag = 1 _
          And jct <> PFAParameters.PFAPulseLocationJctIndex Then
            GetControlParameterValue = SteadyValue
            Exit Function
        End If

        JctCopy = JctObj(jct)

        ' Transient data is used only when a transient exists and the event flag is nonzero.
        ' Otherwise the steady value is returned as is.
        If JctCopy.TransientExists = True And JctCopy.TransEventFlag <> 0 Then

            ' With AbsoluteTime 0 the first data set is used whatever the event flag is. Event
            ' flag 2 selects the second data set and its own repeat setting.
            If JctCopy.AbsoluteTime = 0 Then
                LocalTransientData = JctCopy.TransientData0      ' timeseries data
                RepeatTransValue = JctCopy.RepeatTransient(0)
            ElseIf JctCopy.TransEventFlag = 1 Then
                LocalTransientData = JctCopy.TransientData0
                RepeatTransValue = JctCopy.RepeatTransient(0)
            ElseIf JctCopy.TransEventFlag = 2 Then
                LocalTransientData = JctCopy.TransientData1
                RepeatTransValue = JctCopy.RepeatTransient(1)
            End If

            'Set LocalTransientTime, get the transient value (absolute or %)
            LocalTransientTime = GetLocalTransientTime(CurrentTime, LocalTransientData, RepeatTransValue, JctCopy.EventStartTime, EventStartTimeOffset)
            'get the transient parameter value which may be absolute in solver units or a multiplier
            Value = LocalTransientData.GetInterpolatedValueSolverUnits(LocalTransientTime, TransientDataYCol, AllowExtrapolation, JctCopy.StartIndex, Warn, ValveWithKData, False)
            ' A percent-dependent curve scales the steady value. Example: steady value 200 and
            ' curve value 0.75 gives 150. AlwaysUseAbsolute bypasses this and uses the curve value
            ' directly.
            If JctCopy.PctDependentValues = 1 And AlwaysUseAbsolute = False Then
                'Based on type the transient data curve either absolute valve
                '(pctdependentvalues = 0) or should be applied as a % of the
                'steady state value (pctdependtentvalues = 1)
                GetControlParameterValue = (SteadyValue * Value)
            Else
                GetControlParameterValue = Value
                If JctCopy.PctDependentValues = 0 Or AlwaysUseAbsolute = True Then
                    ' Conversion happens only when one of the types is explicitly 0. The defaults
                    ' of -1 return the interpolated value unchanged.
                    If PressureType = 0 Or FlowType = 0 Then
                        GetControlParameterValue = SolverParameterValue(GetControlParameterValue, FlowType, PressureType, _
                                                                                PressureTypeDiffential, JctCopy.rho)
                    End If
                End If
            End If
        Else
            GetControlParameterValue = SteadyValue
            UseSteadyValue = True
        End If

        ' A repeating transient never raises the extrapolation flag.
        If RepeatTransValue Then Warn = False

        ' Extrapolation is recorded only for times up to the transient stop time.
        If Warn And CurrentTime <= TransientControl.StopTimeSeconds Then JctCopy.TransientDataExtrapolated = True

        ' The valve state is set only when transient data actually drove the value, never when the
        ' steady value was used.
        If JctCopy.JctType = 9 And UseSteadyValue = False Then
            If JctCopy.JControlValve.TransientParameter_Cv = 1 Then
                JctCopy.JControlValve.TransientState = 10
            End If
        End If

    End Function
#End Region

End Module
