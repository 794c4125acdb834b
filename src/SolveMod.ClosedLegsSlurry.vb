' Propagates a user-requested closure along a solver leg and builds the slurry transient results
' grid. CloseLegByUser walks a leg's pipes in order, marks each pipe with a closed status and tag,
' and tests the junction at each pipe's far end to decide whether that junction can close too or
' must stay open and end the walk. DetermineLegsNew rebuilds the leg objects that CloseLegByUser
' reads through SolverLegObj. DispSlurryTransientResults reads the stored slurry transient output
' per pipe and time step into row text buffers. It then loads them into an outlined grid on a new
' output tab, one group of time rows per displayed pipe.
Option Strict Off
Option Explicit On

Imports System.Text

Partial Module SolveMod

#Region "NEW SS And TR"

    ''' <summary>
    ''' Walks every pipe of leg LegIndex from its first junction onward, setting each pipe's status
    ''' and closed-by tag and closing each junction reached unless that junction still serves other
    ''' open flow paths. StoppedInLeg returns 0 when the whole leg was processed and -1 when a
    ''' junction beyond the first had to stay open, which ends the walk early. Pipes after that
    ''' junction keep their old status.
    ''' </summary>
    Private Sub CloseLegByUser(ByRef LegIndex As Integer, ByRef ClosedByTag As String, ByRef StoppedInLeg As Integer)
#If WantPrints Then
        If DebugBW Then Console.WriteLine("CloseLegByUser")
#End If
        Dim TestJctIndex As Integer
        Dim CurrentLegHasEndBeenReached As Integer
        Dim CurrentPipeIndex As Integer
        Dim LooseEndJctStatus As Integer
        Dim StartLegPipeIndex As Integer
        Dim LoadClosedByTag As String
        Dim thisjctclosedbytag As String
        Dim LegPipeCount As Integer
        Dim TestPipeCount As Integer
        Dim ThisPipePreviouslyStopped As Integer
        Dim i As Integer
        Dim ThisPipeJctState2 As Integer 'assumes protected jt
        Dim PassedModelStatus As Integer

        ' Walk state: 0 means the first junction of the leg has not been tested yet, 1 means it
        ' was tested, and 2 means the walk is testing the far end of the current pipe.
        CurrentLegHasEndBeenReached = 0
        StoppedInLeg = 0
        LoadClosedByTag = ClosedByTag
        'now must check if has a new tag (think about re-solving with a constraint)

        StartLegPipeIndex = CInt(SolverLegObj(LegIndex).PipeIndex(1))
        ' The tag is stored on the first pipe before the loop, and each pipe in the leg, the first
        ' included, gets it again inside the loop.
        PipeObj(StartLegPipeIndex).PipeClosedBy = LoadClosedByTag

        ' One status, derived from the tag, is applied to every pipe and closable junction in this
        ' leg.
        PassedModelStatus = GetStatusFromClosedBy(LoadClosedByTag)

        For LegPipeCount = 1 To SolverLegObj(LegIndex).NumPipes

            CurrentPipeIndex = SolverLegObj(LegIndex).PipeIndex(LegPipeCount)

            ' Pipes flagged as solid mixture flow keep that status but still receive the closed-by
            ' tag.
            If Not PipeObj(CurrentPipeIndex).ModelStatus = CalcPipeStatusEnum.pipecalcSolidMixtureFlow Then 'not solid
                PipeObj(CurrentPipeIndex).ModelStatus = PassedModelStatus
            End If
            PipeObj(CurrentPipeIndex).PipeClosedBy = LoadClosedByTag

            'now get next jct
            Do
                ' For the first pipe the Do loop runs twice: first on the leg's FirstJctIndex,
                ' then on the pipe's other end. Every later pipe runs once, because the state is
                ' already 2.
                If CurrentLegHasEndBeenReached = 0 Then
                    CurrentLegHasEndBeenReached = 1
                    TestJctIndex = SolverLegObj(LegIndex).FirstJctIndex
                Else
                    ' Each pipe's far end is whichever of its two junctions is not the junction
                    ' tested last. This relies on the leg's pipes being stored in connected order.
                    If PipeObj(CurrentPipeIndex).UpstreamJctIndex = TestJctIndex Then
                        CurrentLegHasEndBeenReached = 2
                        TestJctIndex = PipeObj(CurrentPipeIndex).DownstreamJctIndex
                    Else
                        CurrentLegHasEndBeenReached = 2
                        TestJctIndex = PipeObj(CurrentPipeIndex).UpstreamJctIndex
                    End If
                End If

                ' BuildClosedByTags may fill this with a junction-specific tag. If it stays empty,
                ' the junction takes the leg's tag.
                thisjctclosedbytag = "" 'used to see if jct closed by can be more complex than pipe  - assume not by default
                ' Index 0 means the pipe end has no junction. It is treated like a junction that
                ' cannot close, so the walk stops there.
                If TestJctIndex = 0 Then   'at the end of a branch - must stop here 
                    LooseEndJctStatus = 0
                Else '                     tes not at end of a branch
                    ' -1 means the junction may close; the checks below reset it to 0 when the
                    ' junction must stay open.
                    LooseEndJctStatus = -1
                    If (JctObj(TestJctIndex).JctType = ComponentData.JunctionComponentEnum.compSingleBranch) Then    'if a branch
                        ' Counts connected pipes that are still open (status OK) and belong to a
                        ' different leg. Pipes of this leg are never counted, so a plain two-pipe
                        ' junction inside the leg never blocks the closure.
                        TestPipeCount = 0 'then count the number of other open pipes
                        For i = 1 To JctObj(TestJctIndex).NumberOfPipes
                            ThisPipePreviouslyStopped = Junction_Mod.GetNthPipeIndex(TestJctIndex, i, False)
                            If ThisPipePreviouslyStopped > 0 Then
                                If PipeObj(ThisPipePreviouslyStopped).ModelStatus = CalcPipeStatusEnum.pipecalcOK And Not PipeObj(ThisPipePreviouslyStopped).PipeInWhichLeg = LegIndex Then 'if open pipe connected to jct
                                    TestPipeCount = TestPipeCount + 1
                                End If
                            End If
                        Next i
                        ' Example: a three-pipe branch with this leg on one pipe and both other
                        ' pipes open gives a count of 2, so it stays open. With only one other
                        ' pipe open, the count is 1 and the junction is closed using tags from
                        ' BuildClosedByTags.
                        If JctObj(TestJctIndex).NumberOfPipes > 2 And TestPipeCount > 1 Then 'if already have 2 open pipes then cant close jct
                            LooseEndJctStatus = 0
                        ElseIf JctObj(TestJctIndex).JBranch.IsThereBoundaryFlow And TestPipeCount > 0 Then  'if  have boundary condition and 2 open pipes then cant close jct
                            LooseEndJctStatus = 0
                        ElseIf JctObj(TestJctIndex).NumberOfPipes > 2 Then
                            BuildClosedByTags(TestJctIndex, LegIndex, thisjctclosedbytag, ThisPipeJctState2)
                        End If

                    ElseIf IsBranchType(TestJctIndex) Then                                                     'if a branch
                        TestPipeCount = 0 'then count the number of other open pipes
                        For i = 1 To JctObj(TestJctIndex).NumberOfPipes
                            ThisPipePreviouslyStopped = Junction_Mod.GetNthPipeIndex(TestJctIndex, i, False)
                            If ThisPipePreviouslyStopped > 0 Then
                                If PipeObj(ThisPipePreviouslyStopped).ModelStatus = CalcPipeStatusEnum.pipecalcOK And Not PipeObj(ThisPipePreviouslyStopped).PipeInWhichLeg = LegIndex Then 'if open pipe connected to jct
                                    TestPipeCount = TestPipeCount + 1
                                End If
                            End If
                        Next i
                        ' Same counting rule as the single branch, but without the boundary-flow
                        ' check.
                        If JctObj(TestJctIndex).NumberOfPipes > 2 And TestPipeCount > 1 Then 'if already have 2 open pipes then cant close jct
                            LooseEndJctStatus = 0
                        ElseIf JctObj(TestJctIndex).NumberOfPipes > 2 Then
                            BuildClosedByTags(TestJctIndex, LegIndex, thisjctclosedbytag, ThisPipeJctState2)
                        End If
                    ElseIf JctObj(TestJctIndex).JctType = ComponentData.JunctionComponentEnum.compTakeOff Then      'if a TakeOff
                        ' A take-off or dead end closes only when this leg's pipe is its sole
                        ' pipe.
                        If JctObj(TestJctIndex).NumberOfPipes > 1 Then
                            LooseEndJctStatus = 0
                        End If
                    ElseIf JctObj(TestJctIndex).JctType = ComponentData.JunctionComponentEnum.compDeadEnd Then      'if a dead end
                        If JctObj(TestJctIndex).NumberOfPipes > 1 Then
                            LooseEndJctStatus = 0
                        End If
                    ElseIf JctObj(TestJctIndex).JctType = ComponentData.JunctionComponentEnum.compReferencePressure Then      'if a ref Pressure
                        ' A reference-pressure junction stays open only if it is flagged as a
                        ' reference pressure and has more than one pipe.
                        If JctObj(TestJctIndex).IsReferencePressure And JctObj(TestJctIndex).NumberOfPipes > 1 Then
                            LooseEndJctStatus = 0
                        End If

                    ElseIf JctObj(TestJctIndex).JctType = ComponentData.JunctionComponentEnum.compHeaderBegin Or JctObj(TestJctIndex).JctType = ComponentData.JunctionComponentEnum.compHeaderEnd Then   'if a header
                        TestPipeCount = 0 'then count the number of other open pipes
                        For i = 1 To JctObj(TestJctIndex).NumberOfPipes
                            ThisPipePreviouslyStopped = Junction_Mod.GetNthPipeIndex(TestJctIndex, i, False)

                            If ThisPipePreviouslyStopped > 0 Then
                                If PipeObj(ThisPipePreviouslyStopped).ModelStatus = CalcPipeStatusEnum.pipecalcOK And Not PipeObj(ThisPipePreviouslyStopped).PipeInWhichLeg = LegIndex Then 'if open pipe connected to jct
                                    TestPipeCount = TestPipeCount + 1
                                End If
                            End If
                        Next i

                        ' Headers use a stricter count than branches: two other open pipes keep
                        ' the header open whatever its pipe total. Otherwise BuildClosedByTags is
                        ' called even when only one pipe is connected.
                        If TestPipeCount > 1 Then
                            LooseEndJctStatus = 0
                        Else
                            BuildClosedByTags(TestJctIndex, LegIndex, thisjctclosedbytag, ThisPipeJctState2)
                        End If

                    ElseIf JctObj(TestJctIndex).JctType = ComponentData.JunctionComponentEnum.compControlValve Then   'if a control valve not active
                        ' A control valve already closed by its controller is tagged with this
                        ' leg's tag but left as an open-status junction, so past the first
                        ' junction it ends the walk.
                        If JctObj(TestJctIndex).ModelStatus = CalcJctStatusEnum.jctcalcClosedByController Then
                            LooseEndJctStatus = 0
                            JctObj(TestJctIndex).JctClosedBy = LoadClosedByTag
                        ElseIf Not JctObj(TestJctIndex).JControlValve.ValveType = ComponentData.ValveTypeData.valvedataTwoWay Then
                            ' A valve that is not two-way stays open, and stops the closure,
                            ' unless it always controls or its state is inadequate.
                            If (JctObj(TestJctIndex).JControlValve.AlwaysControl = False) And Not (JctObj(TestJctIndex).GetJctState = jctstatusEnum.jctstatusInadequate) Then
                                LooseEndJctStatus = 0
                            End If
                        End If
                    ElseIf JctObj(TestJctIndex).JctType = ComponentData.JunctionComponentEnum.compCheckValve Then   'if a check valve
                        ' A check valve always counts as closable here; when its controller closed
                        ' it, only the tag is updated, since the Select below leaves that status
                        ' alone.
                        If JctObj(TestJctIndex).ModelStatus = CalcJctStatusEnum.jctcalcClosedByController Then
                            JctObj(TestJctIndex).JctClosedBy = LoadClosedByTag
                        End If
                    ElseIf JctObj(TestJctIndex).JctType = ComponentData.JunctionComponentEnum.compSidewallRiserConstantElevation Then
                        TestPipeCount = 0 'then count the number of other open pipes
                        For i = 1 To JctObj(TestJctIndex).NumberOfPipes
                            ThisPipePreviouslyStopped = Junction_Mod.GetNthPipeIndex(TestJctIndex, i, False)
                            If ThisPipePreviouslyStopped > 0 Then
                                If PipeObj(ThisPipePreviouslyStopped).ModelStatus = CalcPipeStatusEnum.pipecalcOK And Not PipeObj(ThisPipePreviouslyStopped).PipeInWhichLeg = LegIndex Then
                                    TestPipeCount = TestPipeCount + 1
                                End If
                            End If
                        Next i
                        ' A sidewall riser stays open when two other pipes are open. It also stays
                        ' open when the riser is OK and one other pipe is open, unless its special
                        ' condition marks a single pipe closed at start.
                        If JctObj(TestJctIndex).NumberOfPipes > 1 And TestPipeCount > 1 Then
                            LooseEndJctStatus = 0
                        ElseIf JctObj(TestJctIndex).ModelStatus = CalcJctStatusEnum.jctcalcOK And TestPipeCount > 0 And JctObj(TestJctIndex).SpecialConditionSolver <> loopsolvedrowSCJctSinglePipeClosedAtStart Then
                            LooseEndJctStatus = 0
                        ElseIf JctObj(TestJctIndex).NumberOfPipes > 1 Then
                            BuildClosedByTags(TestJctIndex, LegIndex, thisjctclosedbytag, ThisPipeJctState2)
                        End If
                    End If


                End If

                If LooseEndJctStatus <> 0 Then
                    ' The statuses listed in the first two Case branches are kept as they are, so
                    ' only junctions in any other state take the leg's closed status.
                    Select Case JctObj(TestJctIndex).ModelStatus
                        Case CalcJctStatusEnum.jctcalcSolidMixtureFlow, CalcJctStatusEnum.jctcalcClosedByController
                        Case ComponentData.CalcPipeStatusEnum.pipecalcMomentumError, ComponentData.CalcJctStatusEnum.jctcalcAlreadyStopped
                        Case Else
                            JctObj(TestJctIndex).ModelStatus = PassedModelStatus
                    End Select

                    If Not String.IsNullOrEmpty(thisjctclosedbytag) Then
                        JctObj(TestJctIndex).JctClosedBy = thisjctclosedbytag
                    Else
                        JctObj(TestJctIndex).JctClosedBy = LoadClosedByTag

                    End If
                Else                    'shut off jct
#If WantPrints Then
                    If DebugBW Then Console.WriteLine("close pipe index = ", CurrentPipeIndex & " jct index = " & TestJctIndex & " not closed")
#End If
                    ' A junction that must stay open ends the walk only when it is beyond the
                    ' start of the leg. An open first junction just means the leg is closed from
                    ' its first pipe onward.
                    If CurrentLegHasEndBeenReached = 2 Then
                        StoppedInLeg = -1
                        Exit Sub
                    End If
                End If
            Loop Until CurrentLegHasEndBeenReached = 2
        Next LegPipeCount
    End Sub
#End Region

    ''' <summary>
    ''' Rebuilds the solver leg objects, including closed pipes when IncludeClosed is True. It can
    ''' optionally post a progress line first.
    ''' </summary>
    Friend Sub DetermineLegsNew(ByRef IncludeClosed As Boolean, Optional ByRef ShowFormIterateMessages As Boolean = False)
        Dim NumLegs As Integer

        If ShowFormIterateMessages Then
            ' The list is scrolled to its last entry and DoEvents lets the progress form repaint
            ' before the leg setup runs.
            Solver3.AddMessageToIterateForm("Determining connectivity...")
            FORMSolutionProgress.LST_Message.TopIndex = FORMSolutionProgress.LST_Message.Items.Count - 1
            Application.DoEvents()
        End If

        SetupSolverLegObjects(IncludeClosed)
        NumLegs = NumSolverLegObjs
        If NumLegs < 1 Then NumLegs = 1
    End Sub

#Region "TRANSIENT RESULTS"

    ''' <summary>
    ''' Builds the slurry transient output grid. Each displayed pipe has one row per saved time
    ''' step, grouped in outline form under the pipe's time-zero row, with one column per chosen
    ''' slurry transient parameter.
    ''' </summary>
    Private Sub DispSlurryTransientResults()
        Dim PipeIndex As Integer
        Dim SpCondStatus As Integer
        Dim MaxValue As Double
        Dim MinValue As Double
        Dim RowCount As Integer
        Dim ParamCount As Integer
        Dim ColCount As Integer
        Dim ArrayIndex As Integer
        Dim PPTag As String
        Dim PCol As Integer
        Dim FormatText As String
        Dim ParamDisplayedArray() As SlurryOutputEnum
        Dim strParamUnits() As String
        Dim PipeIndexDisplayedArray() As Integer
        Dim PipeNumDisplayedArray() As Integer
        Dim ColPipeHeaderArray() As String
        Dim ColDataIndex() As Integer

        Dim PipeSortedList As New List(Of StringBuilder)

        ' In settling slurry mode, both the steady and the transient output parameter sets are
        ' adjusted before they are read.
        If SlurryMode() = slurrymodeEnum.slurrymodeSettling Then
            ChangeSlurryOutputParameters(SlurryOutputParams)
            ChangeSlurryOutputParameters(SlurryTransOutputParams)

        End If

        PCol = 0
        ColCount = MaxPipeIndex

        ' With no pipes or no chosen transient parameters, the routine leaves without touching the
        ' grid or adding a tab.
        If ColCount = 0 Or OutputData.NumSlurryTransParamsUsed = 0 Then Exit Sub


        'build param to display
        ReDim ParamDisplayedArray(OutputData.NumSlurryTransParamsUsed)
        ReDim strParamUnits(OutputData.NumSlurryTransParamsUsed)
        ' Parameter columns are 1-based. PCol ends equal to the number of parameters used, and
        ' each parameter records the grid column it lands in.
        For ParamCount = 1 To OutputData.NumSlurryTransParamsUsed
            PCol = PCol + 1
            ParamDisplayedArray(PCol) = OutputData.DisplayOrderSlurryTrans(ParamCount).ParamID
            strParamUnits(PCol) = OutputData.DisplayOrderSlurryTrans(ParamCount).OutputDisplayUnits
            OutputData.DisplayOrderSlurryTrans(ParamCount).GridColumn = PCol
        Next ParamCount

        'build pipe/col array
        Dim NumPipesToSolve As Integer = 0
        ReDim PipeIndexDisplayedArray(ColCount)
        ReDim PipeNumDisplayedArray(ColCount)
        ReDim ColPipeHeaderArray(ColCount)
        ReDim ColDataIndex(ColCount)
        ' Pipes are gathered in row order, keeping only those shown in output. ColDataIndex holds
        ' each pipe's row in the stored slurry output for the current scenario and is the key for
        ' every later lookup.
        For RowCount = 1 To MaxPipeIndex
            PipeIndex = PipeIndexFromRow(RowCount)
            With PipeObj(PipeIndex)
                If .ShowInOutput Then
                    NumPipesToSolve = NumPipesToSolve + 1
                    PipeIndexDisplayedArray(NumPipesToSolve) = PipeIndex
                    PipeNumDisplayedArray(NumPipesToSolve) = PipeObj(PipeIndex).Number
                    ColPipeHeaderArray(NumPipesToSolve) = Format(PipeNumDisplayedArray(NumPipesToSolve), "###0")
                    ColDataIndex(NumPipesToSolve) = MSSlurryOutput.GetRowFromTag(PipeObj(PipeIndex).Number, ScenarioMgr.CurrentNumber)
                End If
            End With

        Next RowCount


        ' NumPipesToSolve counts displayed pipes; with none shown, the grid is hidden and no tab
        ' is added.
        If NumPipesToSolve = 0 Then 'don't draw if have no data

            FORMOutput.GRD_PipeSlurryTransient.Visible = False
        Else

            Dim TotalTimeSteps As Integer
            Dim RowsToDraw As Integer

            With FORMOutput.GRD_PipeSlurryTransient
                .Rows = 1
                .Visible = False
                .Dock = DockStyle.Fill
                Call .InitAFTGrid(FORMOutput.Name, True)
                .Tag = FORMOutput.GridTagPipeSlurryTransient

                ' Number of saved time points per pipe. For example, 100 steps at frequency 10
                ' gives 100 \ 10 + 1 = 11 rows for each pipe (times 0, 10, ..., 100).
                TotalTimeSteps = (TransientControl.TotalTimeSteps) \ TransientControl.Frequency + 1
                RowsToDraw = NumPipesToSolve
                ' One StringBuilder per grid row, plus one at index 0, since buffer indexes start
                ' at 1.
                For MaxColCount As Integer = 0 To RowsToDraw * TotalTimeSteps
                    PipeSortedList.Add(New StringBuilder)
                Next

                .Cols = PCol + 1
                .Enabled = True
                .Rows = (RowsToDraw * TotalTimeSteps) + 1
            End With

            Dim ColBufferIndex As Integer = 0
            ' Outer loop is over saved times; the row buffers are filled pipe-major so each pipe's
            ' rows end up contiguous.
            For Time As Integer = 0 To TransientControl.TotalTimeSteps Step TransientControl.Frequency
                ColBufferIndex = ColBufferIndex + 1
                For RowCount = 1 To NumPipesToSolve
                    ' Each pipe's SolutionStatus is refreshed from the stored error code for this
                    ' time, before any values are formatted. The no-solution branch below depends
                    ' on it.
                    PipeObj(Math.Abs(PipeIndexDisplayedArray(RowCount))).SolutionStatus = GetSpecCondAndStatus(ComponentData.objtypesEnum.objtypeSlurryOutput, ColDataIndex(RowCount), SlurryOutputEnum.slurryoutErrorCode, Time)
                Next
                For ParamColIndex As Integer = 1 To PCol
                    If SlurryTransOutputParams(ParamDisplayedArray(ParamColIndex)).TextOnlyOutput Then
                        Dim TextValues(NumPipesToSolve) As String
                        GetSlurryTextOnlyVars(NumPipesToSolve, PipeIndexDisplayedArray, TextValues, ParamDisplayedArray(ParamColIndex), 0)
                        For Looper As Integer = 1 To NumPipesToSolve
                            ' Buffer index = pipe offset plus time slot. For example, pipe 2 with
                            ' 11 points at time 30 and frequency 10 gives 1 * 11 + 1 + 3 = 15.
                            ArrayIndex = (Looper - 1) * TotalTimeSteps + 1 + Time \ TransientControl.Frequency
                            PipeSortedList(ArrayIndex).Append(TextValues(Looper)).Append(vbTab)
                        Next
                    Else
                        Dim OutputValues(NumPipesToSolve) As Double
                        GetSlurryOutputVars(NumPipesToSolve, PipeIndexDisplayedArray, OutputValues, ParamDisplayedArray(ParamColIndex), strParamUnits(ParamColIndex), 0, True, Time, False)
                        ' The largest and smallest absolute values across all pipes at this time
                        ' are passed to FormattedNumber, so the column is formatted against the
                        ' whole range.
                        CommonNumbers.Find_MaxMin_AbsoluteValues_In_Array(OutputValues, NumPipesToSolve, MaxValue, MinValue)
                        For Looper As Integer = 1 To NumPipesToSolve
                            PipeIndex = PipeIndexDisplayedArray(Looper)
                            ArrayIndex = (Looper - 1) * TotalTimeSteps + 1 + Time \ TransientControl.Frequency
                            If ParamDisplayedArray(ParamColIndex) = SlurryOutputEnum.slurryoutRe Then
                                ' Reynolds number is always shown in scientific form. For example,
                                ' 4 digits gives the pattern "0.000E+00".
                                FormatText = "0." & New String("0"c, OutputData.Digits - 1) & "E+00"
                                PipeSortedList(ArrayIndex).Append(Format(OutputValues(Looper), FormatText)).Append(vbTab)
                            Else
                                ' Values above the special-flag threshold are real numbers. Values
                                ' at or below it are shown as "No Solution" when the pipe has an
                                ' error status, and otherwise as the special text for that flag.
                                If OutputValues(Looper) > Common_Mod.GetSpecialOutputFlags(0, True) Then
                                    PipeSortedList(ArrayIndex).Append(CommonNumbers.FormattedNumber(OutputValues(Looper), MaxValue, MinValue, OutputData.Digits)).Append(vbTab)
                                ElseIf PipeObj(PipeIndex).SolutionStatus <> 0 Then
                                    PipeSortedList(ArrayIndex).Append(LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "No Solution", "", "", "", "", "", "")).Append(vbTab)
                                Else
                                    PipeSortedList(ArrayIndex).Append(Common_Mod.GetSpecialOutputText(OutputValues(Looper))).Append(vbTab)
                                End If
                            End If
                        Next
                    End If
                Next
            Next

            Err.Clear() 'clear any errors so that uneditable entries in an editable grid don't cause us to throw an error

            'add a tab for the setup
            Dim TAB_PipeSlurryTransientOuput As New AFTTabPage With {
                .Name = "Slurry_Transient_Output",
                .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Slurry Transient", "", "", "", "", "", ""),
                .Tag = CommonStrings.ToSTR(ComponentData.FormModeEnum.outformtypeSlurryTransData)
            }
            ' The grid is moved onto a newly created tab, which is removed again further down if
            ' the grid ends up with no data rows.
            TAB_PipeSlurryTransientOuput.Controls.Add(FORMOutput.GRD_PipeSlurryTransient)
            TAB_PipeSlurryTransientOuput.BackColor = SystemColors.Control
            FORMOutput.TAB_PipeOutput.TabPages.Add(TAB_PipeSlurryTransientOuput)

            'set grid rows
            With FORMOutput.GRD_PipeSlurryTransient
                ' The grid is reset to just its header row; AddItem below appends one row per
                ' buffer entry in buffer order.
                .Rows = 1
                .Cols = PCol + 1
                .OutlineCol = 0
                .OutlineBar = C1.Win.C1FlexGrid.Classic.OutlineBarSettings.Simple
                For PipeCount As Integer = 1 To NumPipesToSolve

                    ColBufferIndex = 0
                    ' Pipe N owns rows (N-1)*TotalTimeSteps+1 through N*TotalTimeSteps, matching
                    ' the buffer index formula used when filling the buffers.
                    Dim StartingRow As Integer = 1 + (PipeCount - 1) * TotalTimeSteps
                    Dim EndingRow As Integer = PipeCount * TotalTimeSteps
                    ' ColBufferIndex restarts at 0 for each pipe and advances by Frequency, so it
                    ' holds the actual time step of this row. It is used both for the closure
                    ' lookup and for the time label.
                    For Time As Integer = StartingRow To EndingRow
                        SpCondStatus = GetSpecCondAndStatus(ComponentData.objtypesEnum.objtypeSlurryOutput, ColDataIndex(PipeCount), SlurryOutputEnum.slurryoutCausedClosure, ColBufferIndex)
                        ' A result of 1 for the caused-closure flag prefixes the row label with
                        ' the workspace's closed-pipe symbol.
                        If SpCondStatus = 1 Then
                            PPTag = ComponentData.WorkspacePref.ClosedPipeSymbol.ToString.Trim()
                        Else
                            PPTag = ""
                        End If

                        PPTag = "    " & PPTag

                        ' The label is indent, optional symbol, pipe number and time in
                        ' parentheses. The tab-separated buffered values after it fill the
                        ' parameter columns.
                        .AddItem(PPTag & ColPipeHeaderArray(PipeCount) & " " & CommonStrings.AddParen(FORMOutput.CurrentTimeText(ColBufferIndex, False), False) & vbTab & PipeSortedList(Time).ToString)
                        .InitCellDataStructForRow(Time)
                        ' RowData links each grid row back to its pipe index.
                        .RowData(.Rows - 1) = PipeIndexDisplayedArray(PipeCount)
                        ' Only the time-zero row of each pipe is a subtotal. With OutlineCol 0,
                        ' the later time rows group beneath it and can be collapsed.
                        If ColBufferIndex = 0 Then
                            .IsSubtotal(.Rows - 1) = True
                        Else
                            .IsSubtotal(.Rows - 1) = False
                        End If

                        ColBufferIndex = ColBufferIndex + TransientControl.Frequency

                    Next
                Next
                .DrawTopBorder(1, 0, 1, PCol, 1)

                Dim RowsPerPipe As Integer = TotalTimeSteps
                ' Draws a border above the first row of every pipe group after the first. For
                ' example, 3 pipes with 11 points each gives borders on rows 12 and 23.
                For LoopRow As Integer = RowsPerPipe To (RowsToDraw - 1) * TotalTimeSteps Step TotalTimeSteps
                    .DrawTopBorder(LoopRow + 1, 0, LoopRow + 1, PCol, 1)
                Next

                ' A grid holding only the header row gets hidden, and its tab is taken off the
                ' output tab strip again.
                If .Rows = 1 Then 'no rows so hide
                    .Visible = False
                    CommonControls.RemoveTabFromTabStrip(FORMOutput.TAB_PipeOutput, "Slurry_Transient_Output")
                Else
                    .Row = 0
                    .Col = 0
                    ' The top-left header cell reads "Pipe" above "(Time)", both from the language
                    ' tables.
                    .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Pipe", "", "", "", "", "", "") & vbCrLf & CommonStrings.AddParen(LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Time", "", "", "", "", "", ""), False)
                    CommonControls.SetGridColAlignment(FORMOutput.GRD_PipeSlurryTransient, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, 0, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)
                    .AutoSizeCol(0)
                    .ColWidth(0) = .ColWidth(0) + 20

                    ' Header text comes from each parameter in its chosen units, on a single line
                    ' or on three lines depending on the wrap setting. Numeric columns are
                    ' right-aligned and text-only columns left-aligned.
                    For ColCount = 1 To PCol
                        .Col = ColCount
                        .Row = 0
                        If OutputData.WrapHeaders = 0 Then
                            .Text = SlurryTransOutputParams(ParamDisplayedArray(ColCount)).HeaderText(strParamUnits(ColCount))
                        Else
                            .Text = SlurryTransOutputParams(ParamDisplayedArray(ColCount)).HeaderText3Lines(strParamUnits(ColCount))
                        End If
                        .AutoSizeCol(ColCount)
                        If Not SlurryTransOutputParams(ParamDisplayedArray(ColCount)).TextOnlyOutput = True Then
                            CommonControls.SetGridColAlignment(FORMOutput.GRD_PipeSlurryTransient, C1.Win.C1FlexGrid.TextAlignEnum.RightBottom, ColCount, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                        Else 'text output, so left align data and header
                            CommonControls.SetGridColAlignment(FORMOutput.GRD_PipeSlurryTransient, C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom, ColCount, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                        End If

                        With SlurryTransOutputParams(ParamDisplayedArray(ColCount))
                            ' ColData stores the unit index of each column's display units, or -1
                            ' for parameters without a unit type.
                            If .UnitType >= 0 Then
                                ArrayIndex = Units_Mod.GetUnitIndex(.UnitType, strParamUnits(ColCount))
                            Else
                                ArrayIndex = -1
                            End If
                        End With
                        .ColData(ColCount) = ArrayIndex
                    Next
                    ' The grid starts collapsed, so at first only the time-zero row of each pipe
                    ' shows.
                    CommonControls.CollapseEntireGrid(FORMOutput.GRD_PipeSlurryTransient)

                    ' The current cell selection is cleared and the view is scrolled back to the
                    ' first data row and column before the grid is shown.
                    .Row = -1
                    .Col = -1
                    .TopRow = 1
                    .LeftCol = 1
                    .Visible = True
                End If
            End With
        End If
    End Sub

#End Region

End Module
