' Builds the general-output section for a solved network from the global solver arrays (JctDeltas,
' JctObj, PipeObj). It fills a Junction Deltas grid tab, adds jet pump added-pressure or
' added-head lines, and adds the maximum and minimum static pipe pressures to the general output
' list. It also computes an effective Hazen-Williams C factor. Values pass through unit conversion
' and FormattedNumber before they reach FORMOutput controls. DispGenJctDeltas lowers the shared
' OutputData.Digits for its grid and puts the old value back before it returns. Option Strict Off
' permits the implicit conversions used below.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports C1.Win.C1FlexGrid

Partial Module SolveMod

    '=========================================================================================
    '   Displays General Junction Deltas
    '=========================================================================================
    Private Sub DispGenJctDeltas()

        ' Returning here means no Junction Deltas tab is created when there are no deltas.
        If NumJctDeltas = 0 Then Return
        Dim i, cnt As Integer
        Dim sDeltaSign As String
        Dim dDeltaFrom, dDeltaTo, dDeltaValue As Single
        Dim svar As String
        Dim objAFTTab As AFTTab
        Dim objSumPage As AFTTabPage
        Dim sp As Output_Form.SummaryGrid
        Dim j As Integer
        Dim sTempNA As String
        ' OutputData.Digits is shared by other output routines, so the value is saved here and
        ' restored at the end after the cap below.
        Dim saveDigits As Integer = OutputData.Digits

        ' The grid shows at most 5 significant digits, whatever the user chose.
        If OutputData.Digits > 5 Then OutputData.Digits = 5

        ' This text fills the value column of any delta whose end values are flagged as
        ' unavailable.
        sTempNA = GetSpecialOutputTextNA()

        objAFTTab = FORMOutput.TAB_GeneralOutput
        objSumPage = New AFTTabPage With {
            .Name = "Junction_Deltas",
            .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS,
            "Junction Deltas")
            }
        ' The new tab page takes the tag and grid of summary slot 9; the grid is moved into the
        ' page and docked to fill it.
        objSumPage.Tag = FORMOutput.GridTagSummary(9)
        objSumPage.Controls.Add(FORMOutput.GRDLST_Summary(9))
        objSumPage.BackColor = SystemColors.Control
        FORMOutput.GRDLST_Summary(9).Dock = DockStyle.Fill
        objAFTTab.TabPages.Add(objSumPage)

        sp = FORMOutput.GRDLST_Summary(9)
        sp.Clear()
        sp.Tag = "Junction Deltas"
        sp.Cols = 5
        ' One header row plus one row per delta, so data row i is grid row i.
        sp.Rows = NumJctDeltas + 1
        sp.InitAFTGrid((FORMOutput.Name), True)
        sp.Row = 0
        sp.Col = 0
        sp.Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Parameter") + vbCr + LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Type")
        ' Each of the five header cells is centred; the two-line captions are split with vbCr.
        CommonControls.SetGridColAlignment(FORMOutput.GRDLST_Summary(9), 5, sp.Col, 1, TextAlignEnum.CenterCenter)
        sp.Col = 1
        sp.Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "From") + vbCr + LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Jct")
        CommonControls.SetGridColAlignment(FORMOutput.GRDLST_Summary(9), 5, sp.Col, 1, TextAlignEnum.CenterCenter)
        sp.Col = 2
        sp.Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "To") + vbCr + LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Jct")
        CommonControls.SetGridColAlignment(FORMOutput.GRDLST_Summary(9), 5, sp.Col, 1, TextAlignEnum.CenterCenter)
        sp.Col = 3
        sp.Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Parameter") + vbCr + LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Value")
        CommonControls.SetGridColAlignment(FORMOutput.GRDLST_Summary(9), 8, sp.Col, 1, TextAlignEnum.CenterCenter)
        sp.Col = 4
        sp.Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Parameter") + vbCr + LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Units")
        CommonControls.SetGridColAlignment(FORMOutput.GRDLST_Summary(9), 2, sp.Col, 1, TextAlignEnum.CenterCenter)
        ' Later writes go through FORMOutput.GRDLST_Summary(9) directly instead of this reference.
        sp = Nothing

        cnt = 0
        For i = 1 To NumJctDeltas
            ' Each end value is looked up by delta index and the signed junction tag of that end.
            dDeltaFrom = GetJctDeltaValue(i, JctDeltas(i).UpJct)
            dDeltaTo = GetJctDeltaValue(i, JctDeltas(i).DownJct)

            ' A numeric delta is shown only when both end values are above special output flag 0.
            ' Otherwise the row is built the same way but shows the NA text in the value column.
            If dDeltaFrom > GetSpecialOutputFlags(0) And dDeltaTo > GetSpecialOutputFlags(0) Then
                ' The delta is From minus To. For example, From 50 and To 30 gives 20; a larger
                ' downstream value gives a negative result.
                dDeltaValue = dDeltaFrom - dDeltaTo
                sDeltaSign = GetDeltaSymbol(JctDeltas(i).DeltaType)
                ' The magnitude of UpJct is the junction tag, mapped here to a JctObj index. A
                ' positive sign labels the end as inlet, and zero or negative labels it as outlet.
                j = JctIndexFromTag(Math.Abs(JctDeltas(i).UpJct))
                If JctDeltas(i).UpJct > 0 Then svar = "  (" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "inlet") & ")" Else svar = "  (" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "outlet") & ")"
                ' The row is one tab-separated string whose five fields match the five columns:
                ' delta symbol, From junction, To junction, value and units.
                sDeltaSign = sDeltaSign & vbTab & JctObj(j).NumberAndName(False) & svar
                j = JctIndexFromTag(Math.Abs(JctDeltas(i).DownJct))
                If JctDeltas(i).DownJct > 0 Then svar = "  (" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "inlet") & ")" Else svar = "  (" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "outlet") & ")"
                sDeltaSign = sDeltaSign & vbTab & JctObj(j).NumberAndName(False) & svar
                sDeltaSign = sDeltaSign & vbTab & FormattedNumber(dDeltaValue, dDeltaValue, dDeltaValue, OutputData.Digits)
                sDeltaSign = sDeltaSign & vbTab & JctDeltas(i).JctDeltaUnits
            Else
                ' This is the flagged case; the row layout matches the branch above, so columns
                ' stay aligned.
                sDeltaSign = GetDeltaSymbol(JctDeltas(i).DeltaType)
                j = JctIndexFromTag(Math.Abs(JctDeltas(i).UpJct))
                If JctDeltas(i).UpJct > 0 Then svar = "  (" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "inlet") & ")" Else svar = "  (" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "outlet") & ")"
                sDeltaSign = sDeltaSign & vbTab & JctObj(j).NumberAndName(False) & svar
                j = JctIndexFromTag(Math.Abs(JctDeltas(i).DownJct))
                If JctDeltas(i).DownJct > 0 Then svar = "  (" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "inlet") & ")" Else svar = "  (" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "outlet") & ")"
                sDeltaSign = sDeltaSign & vbTab & JctObj(j).NumberAndName(False) & svar
                sDeltaSign = sDeltaSign & vbTab & sTempNA
                sDeltaSign = sDeltaSign & vbTab & JctDeltas(i).JctDeltaUnits
            End If

            With FORMOutput.GRDLST_Summary(9)
                ' cnt advances for every delta, including NA rows, so it stays equal to i and
                ' every row is filled.
                cnt = cnt + 1
                .RowSel = cnt
                .Row = cnt
                .Col = 0
                ' Selecting the whole row and assigning Clip spreads the tab-separated fields
                ' across the row's cells.
                .ColSel = .Cols - 1
                .Clip = sDeltaSign
            End With
        Next

        With FORMOutput.GRDLST_Summary(9)
            ' After filling, the columns are sized to their contents, the current cell is cleared
            ' and the view scrolls to the first data cell.
            .AutoSizeCols()
            .Row = -1
            .Col = -1
            .TopRow = 1
            .LeftCol = 1
        End With

        ' Restores the digit setting saved at entry.
        OutputData.Digits = saveDigits

    End Sub

    '=========================================================================================
    '   Displays General Jet Pump Pressures
    '=========================================================================================
    Private Sub DispGenJetPump()
        Dim C, J, ParamIndex, PipeNum As Integer
        Dim PJ, PG As Single

        ' Jet pump lines are not produced for the transient XTS analysis type.
        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then Return

        ' A blank line separates this block from earlier list output.
        FORMOutput.LST_GeneralOutput.Items.Add("") 'Blank Line Added to list
        ' J walks junctions in row order. C is the matching JctObj index, while the label comes
        ' from JctTagArray indexed by row J.
        For J = 1 To MaxJctIndex
            If JctObj(JctIndexFromRow(J)).JctType = JunctionType.jtJETPUMP Then
                C = JctIndexFromRow(J)

                ' The raw jet pump value is in feet; the branches below convert it for display.
                PJ = JetPumpDP(C) 'Jet Pump Pressure (feet)
                ' In batch mode no list lines are added, but the flow ratio check further down
                ' still runs.
                If BatchMode = False Then
                    ' With PSF pressure type, the value is reported as added head. It is converted
                    ' from feet to the display unit, then multiplied by PToH of the pump's first
                    ' connected pipe.
                    If ParameterData.PressureType = ComponentData.PressureTypes.PressurePSF Then
                        ParamIndex = GetOutputParameterOrder(ComponentData.objtypesEnum.objtypePipe, ComponentData.PipeParamNum.pP1)
                        ' A ParamIndex of 0 means pipe P1 has no display-order entry, so preferred
                        ' unit slot 0 is used instead.
                        If ParamIndex > 0 Then
                            PJ = Units_Mod.Convert_From_Feet(OutputData.DisplayOrderPipe(ParamIndex).OutputDisplayUnits) * PJ
                            PG = PToH(JctObj(C).PipeIndex(1), G)
                            PJ = PJ * PG
                            FORMOutput.LST_GeneralOutput.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO,
                            "Jet Pump Added Head at Junction xxxx",
                            CStr(JctTagArray(J)) & "= " & FormattedNumber(PJ, PJ, PJ, OutputData.Digits) & " " & OutputData.DisplayOrderPipe(ParamIndex).OutputDisplayUnits.Trim))
                        Else
                            PJ = Units_Mod.Convert_From_Feet(ParameterData.PreferredUnits(0)) * PJ
                            PG = PToH(JctObj(C).PipeIndex(1), G)
                            PJ = PJ * PG
                            FORMOutput.LST_GeneralOutput.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO,
                            "Jet Pump Added Head at Junction xxxx",
                            CStr(JctTagArray(J)) & "= " & FormattedNumber(PJ, PJ, PJ, OutputData.Digits) & " " & ParameterData.PreferredUnits(0).Trim))
                        End If
                    Else
                        ' Otherwise the value is reported as pressure, using the display unit of
                        ' pipe P1a, else pipe DP, else preferred unit slot 6.
                        ParamIndex = GetOutputParameterOrder(ComponentData.objtypesEnum.objtypePipe, ComponentData.PipeParamNum.pP1a)
                        If ParamIndex = 0 Then
                            ParamIndex = GetOutputParameterOrder(ComponentData.objtypesEnum.objtypePipe, ComponentData.PipeParamNum.pDP)
                        End If
                        If ParamIndex > 0 Then
                            ' The empty source-unit argument tells ConvertPressure to convert from
                            ' the internal unit.
                            PJ = ConvertPressure(PJ, "", OutputData.DisplayOrderPipe(ParamIndex).OutputDisplayUnits)
                            FORMOutput.LST_GeneralOutput.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO,
                            "Jet Pump Added Pressure at Junction xxxx",
                            CStr(JctTagArray(J)) & "= " & FormattedNumber(PJ, PJ, PJ, OutputData.Digits) & " " & OutputData.DisplayOrderPipe(ParamIndex).OutputDisplayUnits.Trim))
                        Else
                            PJ = ConvertPressure(PJ, "", ParameterData.PreferredUnits(6))
                            FORMOutput.LST_GeneralOutput.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO,
                            "Jet Pump Added Pressure at Junction xxxx",
                            CStr(JctTagArray(J)) & "= " & FormattedNumber(PJ, PJ, PJ, OutputData.Digits) & " " & ParameterData.PreferredUnits(6).Trim))
                        End If
                    End If 'IP /SI
                End If 'batchmode = false

                'Perform Flow Ratio Check if not a Special Condition
                PipeNum = JctObj(C).PipeIndex(1)
                ' FlowJct > 0 guards the division below. Junctions with a nonzero special
                ' condition skip the check.
                If JctObj(C).FlowJct > 0 And JctObj(C).SpecialCondition = 0 Then
                    ' The ratio is first-pipe flow over junction flow. For example, 30 / 10 = 3,
                    ' and with MaxFlowRatio 3 the message is raised because the test is >=.
                    If PipeObj(PipeNum).OutputFlowPipe / JctObj(C).FlowJct >= JctObj(C).JJetPump.MaxFlowRatio Then
                        Dim tmpMsg As New List(Of String)
                        ' The message identifies the junction by number and name.
                        tmpMsg.Add(JctObj(C).NumberAndName(False, 1, True))
                        ' message is Thrown Jet Pump Flow is outside max flow ratio!
                        MessageManager.addMessage(MessageMgr.messageTypeEnum.JctFlowRateDropoff, tmpMsg, JctObj(C).Number, False)
                    End If
                End If
            End If
        Next J

    End Sub

    '=========================================================================================
    '   Displays General Pressures (inlet, outlet, & intermediate pressures)
    '=========================================================================================
    Private Sub DispGenPress()

        Dim Max, Min As Double
        Dim i As Integer
        Dim DispLine(3) As String
        Dim P1 As Single
        Dim P2 As Single
        Dim hi As Boolean
        Dim iHeader, jHeader As Integer
        Dim iDispLine, jDispLine As Integer
        Dim s As String
        Dim t1, t2 As Single

        ' The seeds make the first valid pressure both the current Max and Min.
        Min = 1.0E+30
        Max = -Min

        FORMOutput.LST_GeneralOutput.Items.Add("")
        ' DispLine(1..3) labels where the extreme was found. iDispLine and jDispLine stay 0 until
        ' a valid pressure is seen, which suppresses the output lines.
        DispLine(1) = " " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Inlet", "", "", "", "", "", "")
        DispLine(2) = " " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Outlet", "", "", "", "", "", "")
        DispLine(3) = " " & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Intermediate Elevation", "", "", "", "", "", "")

        For i = 1 To MaxPipeIndex

            ' Intermediate extremes are considered only for pipes with more than one length
            ' segment; t1 holds the minimum and t2 the maximum.
            If PipeObj(i).NumLengthSegments > 1 Then
                hi = True
                t1 = MaxMinPipePress(i, ComponentData.PipeParamNum.pPMIN, False, False, True)
                t2 = MaxMinPipePress(i, ComponentData.PipeParamNum.pPMAX, False, False, True)
            Else
                hi = False
            End If

            P1 = MaxMinPipePress(i, ComponentData.PipeParamNum.p1, False, False, True)

            ' Pressures at or below the special output flag are unavailable and take no part in
            ' the search.
            If P1 > GetSpecialOutputFlags(0, True) Then
                ' The strict comparison keeps the first pipe in index order when two pressures
                ' tie.
                If P1 > Max Then
                    Max = P1
                    iHeader = PipeObj(i).Number
                    iDispLine = 1
                End If
                If P1 < Min Then
                    Min = P1
                    jHeader = PipeObj(i).Number
                    jDispLine = 1
                End If
            End If

            P2 = MaxMinPipePress(i, ComponentData.PipeParamNum.p2, False, False, True)

            If P2 > GetSpecialOutputFlags(0, True) Then
                If P2 > Max Then
                    Max = P2
                    iHeader = PipeObj(i).Number
                    iDispLine = 2
                End If
                If P2 < Min Then
                    Min = P2
                    jHeader = PipeObj(i).Number
                    jDispLine = 2
                End If
            End If

            If hi = True Then
                ' An intermediate maximum replaces Max only when NearRealNumbers does not judge it
                ' close to the current Max. So a value nearly equal to an inlet or outlet pressure
                ' keeps its inlet or outlet label.
                If Not (NearRealNumbers(Max, t2, 0.99999)) Then
                    If t2 > Max Then
                        Max = t2
                        iHeader = PipeObj(i).Number
                        iDispLine = 3
                    End If
                End If
                If Not (NearRealNumbers(Min, t1, 0.99999)) Then
                    ' The intermediate minimum must also be above the special output flag to
                    ' count.
                    If t1 < Min And t1 > GetSpecialOutputFlags(0, True) Then
                        Min = t1
                        jHeader = PipeObj(i).Number
                        jDispLine = 3
                    End If
                End If
            End If
        Next i

        ' The conversion to preferred unit slot 6 happens after the search, so all comparisons
        ' above use internal units.
        Max = Units_Mod.ConvertPressure(Max, "", ParameterData.PreferredUnits(6), -1.0F)
        Min = Units_Mod.ConvertPressure(Min, "", ParameterData.PreferredUnits(6), -1.0F)
        ' The maximum and minimum are reported only for steady analysis.
        If iDispLine > 0 Then
            If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                ' xxxx takes the value and its unit; yyyy takes the pipe number followed by the
                ' inlet, outlet or intermediate label.
                s = LanguageObj.GetLangString(LangGroupEnum.langgroupOVERALL_VALUES,
                "Maximum Static Pressure is xxxx at Pipe yyyy",
                FormattedNumber(Max, Math.Abs(Max), Math.Abs(Max), OutputData.Digits) & " " & Units_Mod.GetCustomDisplayUnit(6, ParameterData.PreferredUnits(6).Trim),
                ToSTR(iHeader) & DispLine(iDispLine), "", "", "", "")
                FORMOutput.LST_GeneralOutput.Items.Add(s)
            End If
        End If
        If jDispLine > 0 Then
            If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                s = LanguageObj.GetLangString(LangGroupEnum.langgroupOVERALL_VALUES,
                "Minimum Static Pressure is xxxx at Pipe yyyy",
                FormattedNumber(Min, Math.Abs(Min), Math.Abs(Min), OutputData.Digits) & " " & Units_Mod.GetCustomDisplayUnit(6, ParameterData.PreferredUnits(6).Trim),
                ToSTR(jHeader) & DispLine(jDispLine), "", "", "", "")
                FORMOutput.LST_GeneralOutput.Items.Add(s)
            End If
        End If

    End Sub

    '=========================================================================================
    '   Displays General Pipe Temperatures
    '=========================================================================================
    Private Sub DispGenTemp()

        'Place holder for temperature output

    End Sub

    '=========================================================================================
    '   Computes Effective Hazen-Williams C Factor
    '=========================================================================================
    Private Function HazenWilliamsEffective(ByRef PipeIndex As Integer, ByRef HeadLoss As Single, ByRef mdot As Single) As Single

        Dim Pm As Pipe_Cls

        ' Zero mass flow returns 0 before any pipe lookup. The ByRef arguments are read but never
        ' changed.
        If mdot = 0 Then
            HazenWilliamsEffective = 0
            Exit Function
        End If

        Pm = PipeObj(PipeIndex)

        ' This solves the Hazen-Williams form Q = 1.318·C·A·R^0.63·S^0.54 for C. Q = mdot/rho, R =
        ' ID/4, and S is head loss over total plus equivalent length; for example, 10 ft of loss
        ' over 1000 ft gives S = 0.01.
        If HeadLoss > 0.0# Then
            '  Effective C factor based on head loss
            HazenWilliamsEffective = mdot / Pm.rho / (Pm.Area() * 1.318 * (Pm.IDFeet() / 4) ^ 0.63 * (HeadLoss / (Pm.LengthTotalFeet + Pm.PipeTotalEquivLengthFeet)) ^ 0.54)
        Else
            ' With zero or negative head loss, special output flag 4 is returned instead of a
            ' computed C.
            HazenWilliamsEffective = Common_Mod.GetSpecialOutputFlags(4)
        End If

    End Function

End Module
