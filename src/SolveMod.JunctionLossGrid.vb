' Builds the junction loss output table and prepares the data behind it. CalcFinalDP fills the
' shared per-pipe arrays DP_In, DP_Out, KPipe_In and KPipe_Out, either by evaluating RJct at each
' end of every flowing pipe or by copying two stored pipe output variables.
' PrintJunctionLossToGrid then reads those arrays and writes one tab-separated row per connected
' pipe for each qualifying junction, so CalcFinalDP is expected to run first for the same time
' step. ChkExtrapolatedTransientData posts a message per junction whose transient data was
' extrapolated, and UpdateOptimizationParameters refreshes constraint and objective values in
' optimization modes.
Option Strict Off
Option Explicit On
Imports System.Math
Imports DevExpress.XtraPrinting
Imports C1.Win.C1FlexGrid.Classic
Imports C1.Win.C1FlexGrid
Imports DevExpress.XtraSpreadsheet.Commands

Partial Module SolveMod

    ''' <summary>
    ''' Has an empty body, so calling it has no effect.
    ''' </summary>
    Private Sub ChkArtificialTransients_DEAD()
    End Sub
    ''' <summary>
    ''' Adds one message per flagged junction, carrying its number and name; the ExtrapolateData
    ''' preference picks the message type, JctExtrapolatedTrans when extrapolation is on and
    ''' TransNotExtendToStop otherwise.
    ''' </summary>
    Private Sub ChkExtrapolatedTransientData() 'project 169
        'code to report any junctions where transient data extrapolated
        Dim I As Integer
        Dim JctIndex As Integer

        For I = 1 To GlobalDeclarations.MaxJctIndex
            ' Rows are mapped to junction indices through JctIndexFromRow, so junctions are
            ' visited in that mapping's row order rather than by raw index.
            JctIndex = JctIndexFromRow(I)
            If GlobalDeclarations.JctObj(JctIndex).TransientDataExtrapolated Then
                ' A new list is made per junction so each message carries only its own junction's
                ' text.
                Dim MessageTexts As New List(Of String)
                If ComponentData.GeneralPref.ExtrapolateData Then
                    MessageTexts.Add(GlobalDeclarations.JctObj(JctIndex).NumberAndName(False, 1, False))
                    GlobalDeclarations.MessageManager.addMessage(MessageMgr.messageTypeEnum.JctExtrapolatedTrans, MessageTexts, GlobalDeclarations.JctObj(JctIndex).Number, False)
                Else
                    MessageTexts.Add(GlobalDeclarations.JctObj(JctIndex).NumberAndName(False, 1, False))
                    GlobalDeclarations.MessageManager.addMessage(MessageMgr.messageTypeEnum.TransNotExtendToStop, MessageTexts, GlobalDeclarations.JctObj(JctIndex).Number, False)
                End If
            End If
        Next I
    End Sub
    '    ***************************************************************
    '    *                                                             *
    '    *            SUBROUTINE PRTJCT                                *
    '    *                                                             *
    '    ***************************************************************
    Friend Sub PrintJunctionLossToGrid(Optional ByRef SetupOutput As Boolean = True, Optional ByVal TimeStep As Integer = -1)
        'IF TimeStep is provided -- the optional parameter -- then it is a zero-based step index

        Dim IJct, IPipe, INSIGN, PipeCount, COUT As Integer

        Dim Loss As Single
        Dim DoneTopBorder As Boolean
        Dim Txt As String
        Dim LD As Double
        Dim RD As Single
        Dim KFactor As Single
        Dim UserUnitP, UserUnitQ As String
        ' Set only when output-file-only mode substitutes step 0 for a missing step; the header
        ' then shows just the junction title without a time line.
        Dim AnyTimeSteps As Boolean = False
        Dim AnyPressureDrops As Boolean = False

        Dim ColCnt As Integer
        Dim PressureDropCol As Integer
        Dim FlowCol As Integer
        Dim KCol As Integer

        Dim RowCnt As Integer
        Dim I As Integer
        Dim NewRow As Boolean

        Dim LastCol As Integer

        ' In output-file-only mode a negative (absent) time step becomes step 0, because stored
        ' results are read per step.
        If UseOutputFileOnly Then
            If (TimeStep < 0) Then
                TimeStep = 0
                AnyTimeSteps = True
            End If
        End If

        ' Columns 0 to 2 are fixed, and COUT is the next free column index: each optional column
        ' takes the current COUT and then increments it. Example: with parameters 6 and 38 used
        ' but not 11, PressureDropCol is 3, FlowCol stays 0, KCol is 4 and the grid gets 5
        ' columns. A zero means the column is absent, which is unambiguous because column 0 always
        ' holds the junction number.
        ColCnt = 3  'jct #, In/out, Pipe #
        COUT = ColCnt
        PressureDropCol = 0
        FlowCol = 0
        KCol = 0
        If IsJctOutputParameterUsed(6) Or AnyPressureDrops Then
            PressureDropCol = COUT
            COUT = COUT + 1
            ' Unit fallback: the output unit chosen for parameter 6, else the one for parameter 5,
            ' else preferred unit slot 11.
            If IsJctOutputParameterUsed(6) Then
                UserUnitP = GetOutputUnitsForType(ComponentData.objtypesEnum.objtypeJct, 6)
            ElseIf IsJctOutputParameterUsed(5) Then
                UserUnitP = GetOutputUnitsForType(ComponentData.objtypesEnum.objtypeJct, 5)
            Else
                UserUnitP = ComponentData.ParameterData.PreferredUnits(11)
            End If
        End If

        If IsJctOutputParameterUsed(11) Or AnyPressureDrops Then
            FlowCol = COUT
            COUT = COUT + 1
            If IsJctOutputParameterUsed(11) Then
                UserUnitQ = GetOutputUnitsForType(ComponentData.objtypesEnum.objtypeJct, 11)
            Else
                UserUnitQ = ComponentData.ParameterData.PreferredUnits(0)
            End If
        End If

        ' The K column is dimensionless, so no unit is chosen for it.
        If IsJctOutputParameterUsed(38) Or AnyPressureDrops Then
            KCol = COUT
            COUT = COUT + 1
        End If

        ' With SetupOutput the grid is rebuilt from a header-only state and rows are appended;
        ' without it, existing rows are overwritten in place by row number with redraw off, so the
        ' same junctions and pipes must qualify in the same order as in the setup call.
        If SetupOutput Then
            With GlobalDeclarations.FORMOutput.GRD_JunctionLoss
                .Visible = False
                .Clear() 'Clear the table 
                .Rows = 1
                .Cols = COUT
                .Dock = DockStyle.Fill
                .InitAFTGrid(GlobalDeclarations.FORMOutput.Name, True)
                GlobalDeclarations.FORMOutput.GRD_JunctionLoss.Redraw = RedrawSettings.flexRDDirect
            End With
        Else 'PROJECT 90
            'VISIBILIY HANDLED BY CALLER
            GlobalDeclarations.FORMOutput.GRD_JunctionLoss.Redraw = RedrawSettings.flexRDNone
        End If

        ' Counts data rows written so far; row 0 is the header, so the first data row is 1.
        RowCnt = 0

        For I = 1 To (GlobalDeclarations.MaxJctIndex)
            IJct = JctIndexFromRow(I)
            If GlobalDeclarations.JctObj(IJct).ShowInOutput <> 0 Then
                ' A junction qualifies if it has more than two pipes, is type 1 with junction flow
                ' above 1e-8 in magnitude, is type 16 with a positive equation number, or is type
                ' 4, 24 or 2 with more than one pipe.
                If (GlobalDeclarations.JctObj(IJct).NumberOfPipes > 2) Or (((GlobalDeclarations.JctObj(IJct).JctType = 1) And (Math.Abs(GlobalDeclarations.JctObj(IJct).FlowJct) > 0.00000001))) Or (((GlobalDeclarations.JctObj(IJct).JctType = 16) And (GlobalDeclarations.JctObj(IJct).JctEqnNumber > 0))) Or (GlobalDeclarations.JctObj(IJct).JctType = 4 And GlobalDeclarations.JctObj(IJct).NumberOfPipes > 1) Or (GlobalDeclarations.JctObj(IJct).JctType = 24 And GlobalDeclarations.JctObj(IJct).NumberOfPipes > 1) Or (GlobalDeclarations.JctObj(IJct).JctType = 2 And GlobalDeclarations.JctObj(IJct).NumberOfPipes > 1) Then
                    Dim ShowJct As Boolean = False
                    ' A qualifying junction is still skipped when AllZeroK reports every loss
                    ' factor zero at this step, except a type 7 junction whose JTeeWye.LossType is
                    ' not 2.
                    If Not AllZeroK(IJct, TimeStep, True) Then 'project 90
                        ShowJct = True
                    Else
                        If GlobalDeclarations.JctObj(IJct).JctType = 7 Then
                            If GlobalDeclarations.JctObj(IJct).JTeeWye.LossType <> 2 Then ShowJct = True
                        ElseIf AnyPressureDrops Then
                            ShowJct = True
                        End If
                    End If
                    If ShowJct Then
                        ' Marks whether the junction's first row has been written; only that row
                        ' gets the junction number and a separating top border.
                        DoneTopBorder = False
                        For IPipe = 1 To GlobalDeclarations.JctObj(IJct).NumberOfPipes
                            NewRow = False
                            ' The sign of PipeIndexSigned selects the end: a positive sign reads
                            ' the pipe's DP_Out and is labelled In, a negative sign reads DP_In
                            ' and is labelled Out.
                            INSIGN = GlobalDeclarations.JctObj(IJct).PipeIndexSigned(IPipe)
                            PipeCount = Abs(INSIGN)

                            ' Txt is built as a tab-separated row that AddItem or Clip splits into
                            ' cells, e.g. junction 12, pipe 5 gives "12", "P5", "In", then the
                            ' optional values.
                            Txt = ""
                            If INSIGN > 0 Then
                                Loss = DP_Out(PipeCount)
                                Txt = "P" & ToSTR(GlobalDeclarations.PipeObj(PipeCount).Number) & vbTab & GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "In", "", "", "", "", "", "")
                            ElseIf INSIGN < 0 Then
                                Loss = DP_In(PipeCount)
                                Txt = "P" & ToSTR(GlobalDeclarations.PipeObj(PipeCount).Number) & vbTab & GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Out", "", "", "", "", "", "")
                            End If
                            If Not DoneTopBorder Then
                                Txt = ToSTR(GlobalDeclarations.JctObj(IJct).Number) & vbTab & Txt
                            Else
                                ' Rows after the first leave the junction cell empty so the number
                                ' appears once per group.
                                Txt = vbTab & Txt
                            End If

                            If PressureDropCol > 0 Then
                                ' Converts the end loss to the chosen pressure unit and formats it
                                ' with the configured number of output digits.
                                RD = Units_Mod.ConvertPressure(Loss, "", UserUnitP, -1)
                                NewRow = True
                                Txt = Txt & vbTab & FormattedNumber(RD, Abs(RD), Abs(RD), ComponentData.OutputData.Digits)
                            End If
                            If FlowCol > 0 Then
                                ' Turns the pressure loss into head through PToH for this pipe and
                                ' G, then scales by the unit factor; e.g. Loss 10, PToH 2.31 and
                                ' factor 1 give 23.1.
                                RD = Units_Mod.Convert_From_Feet(UserUnitQ) * Loss * PToH(PipeCount, G)
                                NewRow = True
                                Txt = Txt & vbTab & FormattedNumber(RD, Abs(RD), Abs(RD), ComponentData.OutputData.Digits)
                            End If

                            If KCol > 0 Then
                                'write pseudo K value
                                If UseOutputFileOnly Then
                                    If (INSIGN > 0) Then  'pipe leaving
                                        KFactor = KPipe_Out(PipeCount)
                                    ElseIf (INSIGN < 0) Then
                                        KFactor = KPipe_In(PipeCount)
                                    End If
                                Else
                                    LD = RJct(IJct, PipeCount, GlobalDeclarations.PipeObj(PipeCount).OutputFlowPipe, 0.0#, TimeStep, KFactor, False, False)
                                End If

                                NewRow = True
                                Txt = Txt & vbTab & FormattedNumber(KFactor, KFactor, KFactor, ComponentData.OutputData.Digits)
                            End If

                            ' NewRow is set only when at least one optional column exists, so with
                            ' none selected no rows are written for any junction.
                            If NewRow Then
                                With GlobalDeclarations.FORMOutput.GRD_JunctionLoss
                                    RowCnt = RowCnt + 1
                                    If SetupOutput Then 'add row to grid
                                        .AddItem(Txt)
                                        .InitCellDataStructForRow(RowCnt)

                                    Else
                                        ' Selects the whole target row from column 0 to the last
                                        ' column so assigning Clip spreads the tab-separated
                                        ' values across its cells.
                                        LastCol = .Cols - 1
                                        .Row = RowCnt
                                        .RowSel = RowCnt
                                        .Col = 0
                                        .ColSel = LastCol
                                        .Clip = Txt
                                    End If
                                    ' Draws a border above the first row of each junction group to
                                    ' separate groups; the first data row is skipped because it
                                    ' already sits under the header.
                                    If Not DoneTopBorder Then
                                        If RowCnt > 1 Then
                                            .DrawTopBorder(RowCnt, 0, RowCnt, (.Cols - 1), 1)
                                        End If
                                    End If
                                End With  'GRD_JunctionLoss
                                DoneTopBorder = True
                            End If
                        Next IPipe
                    End If
                End If
            End If
        Next I
        'HIDE THE TAB IF NO RECORDS ARE FOUND
        With GlobalDeclarations.FORMOutput.GRD_JunctionLoss
            ' Only the header row remains after a setup pass, so the grid is hidden and its tab
            ' removed from the junction output tab strip.
            If .Rows = 1 And SetupOutput Then
                .Visible = False
                CommonControls.RemoveTabFromTabStrip(GlobalDeclarations.FORMOutput.TAB_JunctionOutput, "Junction_Loss_Table")
            Else
                .Row = 0
                .Col = 0
                Dim s As String
                ' The header cell shows just the junction title for steady results or a
                ' substituted step; otherwise it stacks the time label, the current time text and
                ' the junction title on separate lines.
                If TimeStep < 0 Or AnyTimeSteps Then
                    .Text = GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Jct", "", "", "", "", "", "")
                Else
                    s = GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Time", "", "", "", "", "", "") & ":"
                    s = s & vbCrLf & GlobalDeclarations.FORMOutput.CurrentTimeText(TimeStep, False)
                    s = s & vbCrLf & GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Jct", "", "", "", "", "", "")
                    .Text = s
                End If

                'SET COLUMN TITLES

                CommonControls.SetGridColAlignment(GlobalDeclarations.FORMOutput.GRD_JunctionLoss, TextAlignEnum.CenterBottom, .Col, 1, TextAlignEnum.CenterTop)
                ' Sizes column 0 to fit the multi-line header set above.
                .AutoSizeCol(0)
                .Col = 1
                .Text = GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Pipe", "", "", "", "", "", "") & vbCrLf & "#"
                CommonControls.SetGridColAlignment(GlobalDeclarations.FORMOutput.GRD_JunctionLoss, TextAlignEnum.CenterBottom, .Col, 1, TextAlignEnum.CenterTop)
                .AutoSizeCol(.Col)
                .Col = 2
                .Text = GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Pipe", "", "", "", "", "", "") & vbCrLf & GlobalDeclarations.LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Dir.", "", "", "", "", "", "")
                CommonControls.SetGridColAlignment(GlobalDeclarations.FORMOutput.GRD_JunctionLoss, TextAlignEnum.CenterBottom, .Col, 1, TextAlignEnum.CenterTop)
                .AutoSizeCol(.Col)

                If PressureDropCol > 0 Then
                    .Col = PressureDropCol
                    ' Optional column headers come from the matching junction output parameter and
                    ' include the unit chosen earlier; numeric columns are right-aligned.
                    .Text = ComponentData.JctOutputParams(6).HeaderText(UserUnitP)
                    CommonControls.SetGridColAlignment(GlobalDeclarations.FORMOutput.GRD_JunctionLoss, TextAlignEnum.RightBottom, .Col, 1, TextAlignEnum.CenterTop)
                    .AutoSizeCol(.Col)
                End If

                If FlowCol > 0 Then
                    .Col = FlowCol
                    .Text = ComponentData.JctOutputParams(11).HeaderText(UserUnitQ)
                    CommonControls.SetGridColAlignment(GlobalDeclarations.FORMOutput.GRD_JunctionLoss, TextAlignEnum.RightBottom, .Col, 1, TextAlignEnum.CenterTop)
                    .AutoSizeCol(.Col)
                End If

                If KCol > 0 Then
                    .Col = KCol
                    .Text = ComponentData.JctOutputParams(38).HeaderText("")
                    CommonControls.SetGridColAlignment(GlobalDeclarations.FORMOutput.GRD_JunctionLoss, TextAlignEnum.RightBottom, .Col, 1, TextAlignEnum.CenterTop)
                    .AutoSizeCol(.Col)
                End If
            End If
            ' Clears the current cell and scrolls back to the first data cell; redraw is restored
            ' only when the update path had turned it off.
            .Row = -1
            .Col = -1
            .TopRow = 1
            .LeftCol = 1
            If Not SetupOutput Then GlobalDeclarations.FORMOutput.GRD_JunctionLoss.Redraw = RedrawSettings.flexRDDirect
        End With
    End Sub 'Subroutine PrintJunctionLossToGrid

    ''' <summary>
    ''' Two paths: when displaying results from the output file, two stored pipe variables are
    ''' copied into DP_In and DP_Out and the K arrays are left as they are; otherwise each pipe's
    ''' end losses are computed from RJct, which returns a resistance that is multiplied by the
    ''' squared flow, e.g. resistance 0.5 and flow 4 give a drop of 8.
    ''' </summary>
    Friend Sub CalcFinalDP(Optional ByVal DisplayingResults As Boolean = False, Optional ByRef TimeStep As Integer = -1)
        Dim I As Integer
        Dim IJct, JctIn, JctOut As Integer
        Dim FlowRateP2 As Double
        'always display pressure drops, even if not selected for display in results
        Dim FlowLoss As Double
        Dim KValue As Single

        'TIMESTEP comes in as zer0-based index


        If DisplayingResults AndAlso UseOutputFileOnly Then
            'Control type = PIPECONTROLDISTAL
            Dim PipeDP(MaxPipeIndex) As Double
            Dim PipeSt(MaxPipeIndex) As Double

            ' Both reads use the same zero-based time step, so DP_In and DP_Out describe one
            ' instant.
            GetPipeOutputVars(PipeDP, 191, "", 0, False, False, TimeStep, True)
            GetPipeOutputVars(PipeSt, 192, "", 0, False, False, TimeStep, True)

            For I = 1 To GlobalDeclarations.MaxPipeIndex
                DP_In(I) = PipeDP(I)
                DP_Out(I) = PipeSt(I)
            Next

        Else

            For I = 1 To GlobalDeclarations.MaxPipeIndex 'Loop through every pipe
                ' Fills JctIn and JctOut with the junctions at the pipe's inlet and outlet ends
                ' through by-reference arguments.
                GetPipeUpDownJcts(I, JctIn, JctOut)
                ' Resetting first makes pipes with zero flow report zero loss and K instead of
                ' values left from an earlier step.
                DP_In(I) = 0.0#
                DP_Out(I) = 0.0#
                KPipe_In(I) = 0.0#
                KPipe_Out(I) = 0.0#

                If GlobalDeclarations.PipeObj(I).OutputFlowPipe <> 0 Then
                    'calculate DP due to junction at IN and OUT ends of the pipe
                    FlowRateP2 = GlobalDeclarations.PipeObj(I).OutputFlowPipe
                    FlowLoss = RJct(JctIn, I, FlowRateP2, 0.0#, TimeStep, KValue, False, False)
                    ' Flow is squared, so the drop's sign follows the resistance and not the flow
                    ' direction.
                    DP_In(I) = FlowLoss * FlowRateP2 ^ 2
                    KPipe_In(I) = KValue

                    ' The same flow is evaluated at the outlet-end junction, and KValue is reused
                    ' to receive that end's K factor.
                    FlowLoss = RJct(JctOut, I, FlowRateP2, 0.0#, TimeStep, KValue, False, False)
                    DP_Out(I) = FlowLoss * FlowRateP2 ^ 2
                    KPipe_Out(I) = KValue
                End If
            Next I

        End If
    End Sub 'Sub CalcFinalDP

    ''' <summary>
    ''' In both handled modes the same four calls run in the same order: mark solver failure status,
    ''' update constraints, update the objective (which can change SetObjectiveScale by reference),
    ''' then write debug output.
    ''' </summary>
    Private Sub UpdateOptimizationParameters(ByRef SetObjectiveScale As Boolean)
        'set the parameters for optimization

        'only setup the objective function stuff if a Genetic Algorithm is being used for optimization
        If GlobalDeclarations.IsAutomatedSizingUsedAny() Then
            ' Optimize mode is handled only when automated sizing is used somewhere in the model.
            If Optimization_Mod.OptimizationUse = Optimization_Mod.OptimizationUseEnum.OptimizationUseOptimize Then
                SetSolverFailedStatus()
                Optimization_Mod.UpdateConstraintValues()
                Optimization_Mod.UpdateObjectiveFunction(SetObjectiveScale)
                WriteOptDebug(SetObjectiveScale)
            End If
        End If

        ' GSC mode runs the sequence without the automated sizing check.
        If Optimization_Mod.OptimizationUse = Optimization_Mod.OptimizationUseEnum.OptimizationUseGSC Then
            SetSolverFailedStatus()
            Optimization_Mod.UpdateConstraintValues()
            Optimization_Mod.UpdateObjectiveFunction(SetObjectiveScale)
            WriteOptDebug(SetObjectiveScale)
        End If

    End Sub
End Module
