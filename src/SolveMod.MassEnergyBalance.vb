' Builds a junction-by-junction mass and energy balance table on the output form, and computes
' loss coefficients for pipes at wye junctions. DispGenMassEnergyBalance picks display units,
' converts boundary flows and reads pipe flows. It then writes one row per connected pipe for each
' junction, an in/out-of-system row where a boundary flow exists, and a TOTAL row, all into the
' SolutionBalance summary grid. With SetupOutput true it creates the tab page and appends rows;
' with it false it overwrites the rows of the existing grid and trims leftovers, so a setup call
' must come before any refresh. WyeLoss returns one pipe's coefficient and may clip the branch
' flows in the caller's array to the minimum split fraction.
Imports RENVEVIA
Imports C1.Win.C1FlexGrid

Partial Module SolveMod

#Region "output"

#End Region

#Region "Calculations"

    ''' <summary>
    ''' Fills the solution balance grid only when OutputData.BalanceDetail is set. SetupOutput
    ''' chooses between building the tab and grid from scratch (rows appended) and refreshing an
    ''' existing grid in place (rows overwritten by index). TimeStep is passed through to every pipe
    ''' and junction output query.
    ''' </summary>
    Friend Sub DispGenMassEnergyBalance(Optional ByRef SetupOutput As Boolean = True, Optional ByRef TimeStep As Integer = -1)
        Dim BalIndex As Integer
        Dim JctIndex, PipeIndex As Integer
        Dim JctRow, ColIndex, ColEnd As Integer
        Dim FlowHere, FlowSum As Double
        Dim PipeNum As Integer
        Dim FlowUnits As String
        Dim EnergyFlowHere, EnergyFlowSum As Double
        Dim EnergyFlowUnits As String
        ' BoundFlow stays zero for non-boundary junctions and for boundaries whose flow units do
        ' not exist; a zero entry later suppresses the in/out-of-system row for that junction.
        Dim BoundFlow(MaxJctIndex) As Double
        Dim PipeFlow(MaxPipeIndex) As Double
        Dim PipeEnergyFlow(MaxPipeIndex) As Double
        Dim JunctionEnthalpy(MaxJctIndex) As Double
        Dim Description As String

        Dim UnknownOutput As String = GetSpecialOutputTextNA()

        Dim balanceSummaryGRID As Output_Form.SummaryGrid
        Dim balanceSummaryTabPage As AFTTabPage

        Dim rowData As String

        If OutputData.BalanceDetail = True Then
            ' ***write general system mass and energy balance.
            If IsPipeOutputParameterUsed(ParameterEnum.FlowRate) = True Then
                ' Flow units follow the pipe table's flow-rate column when it is shown, so the
                ' balance reads in the same units; otherwise the preferred flow units are used.
                FlowUnits = GetOutputUnitsForType(objtypesEnum.objtypePipe, ParameterEnum.FlowRate)
            Else
                FlowUnits = ParameterData.PreferredUnits(UnitParameterEnum.FlowRate)
            End If
            ' Energy units come from the first of the three energy parameters that the pipe output
            ' uses, checked in this order, with the preferred total-energy units as the fallback.
            If IsPipeOutputParameterUsed(ParameterEnum.StrFlowEnergy_) = True Then
                EnergyFlowUnits = GetOutputUnitsForType(objtypesEnum.objtypePipe, ParameterEnum.StrFlowEnergy_)
            ElseIf IsPipeOutputParameterUsed(ParameterEnum.StrFlowEnergy) = True Then
                EnergyFlowUnits = GetOutputUnitsForType(objtypesEnum.objtypePipe, ParameterEnum.StrFlowEnergy)
            ElseIf IsPipeOutputParameterUsed(ParameterEnum.HeadTotalEnergy) = True Then
                EnergyFlowUnits = GetOutputUnitsForType(objtypesEnum.objtypePipe, ParameterEnum.HeadTotalEnergy)
            Else ' default to primary energy system units
                EnergyFlowUnits = ParameterData.PreferredUnits(UnitParameterEnum.HeadTotalEnergy)
            End If
            For JctIndex = 1 To MaxJctIndex
                Select Case JctObj(JctIndex).JctType
                    Case JunctionType.BoundaryJct
                        If UnitsExist(JctObj(JctIndex).JBranch.BoundaryFlowUnits) Then
                            ' The solver boundary flow is in the base flow unit and is scaled into
                            ' FlowUnits; for example, with a conversion factor of 3600, a solver
                            ' value of 0.5 is shown as 1800.
                            BoundFlow(JctIndex) = JctObj(JctIndex).JBranch.BoundaryFlowSolver * GetConversionFactor(UnitParameterEnum.FlowRate, UnitFamily(UnitParameterEnum.FlowRate).BaseUnit, FlowUnits)
                        End If
                    Case Else
                        ' do nothing
                End Select
            Next JctIndex

            ' Fills PipeFlow for the pipes in FlowUnits; the loop below reads it by pipe index.
            GetPipeOutputVars(PipeFlow, ParameterEnum.FlowRate, FlowUnits, 0, False, True, TimeStep, False)
            If SetupOutput = True Then
                ' The tab page is created only during setup; a refresh reuses the grid already
                ' attached to it.
                balanceSummaryTabPage = New AFTTabPage
                With balanceSummaryTabPage
                    .Name = "Solution_Balance_Summary"
                    .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, "Solution Balance Summary", "", "", "", "", "", "")
                    .Tag = FORMOutput.GridTagSummary(Output_Form.SummaryTypeEnum.SolutionBalance)
                    .Controls.Add(FORMOutput.GRDLST_Summary(Output_Form.SummaryTypeEnum.SolutionBalance))
                    .BackColor = SystemColors.Control
                End With
                FORMOutput.TAB_GeneralOutput.TabPages.Add(balanceSummaryTabPage)
            End If
            balanceSummaryGRID = FORMOutput.GRDLST_Summary(Output_Form.SummaryTypeEnum.SolutionBalance)
            ' In refresh mode the row count set during setup is kept, and rows are overwritten by
            ' BalIndex below.
            balanceSummaryGRID.Clear()
            If SetupOutput Then
                balanceSummaryGRID.InitAFTGrid(FORMOutput.Name, True)
                balanceSummaryGRID.Dock = DockStyle.Fill
                balanceSummaryGRID.Tag = "Solution Balance Summary"
                ' Four columns: junction, pipe, mass flow and flow energy; the energy column may
                ' be removed at the end of a setup call.
                balanceSummaryGRID.Cols = 4
                balanceSummaryGRID.Rows = 1
            End If

            balanceSummaryGRID.TextMatrix(0, 0) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Jct", "", "", "", "", "", "")
            SetGridColAlignment(FORMOutput.GRDLST_Summary(Output_Form.SummaryTypeEnum.SolutionBalance), TextAlignEnum.CenterBottom, 0, 1, TextAlignEnum.CenterTop)

            balanceSummaryGRID.TextMatrix(0, 1) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Connected Pipes", "", "", "", "", "", "")
            SetGridColAlignment(FORMOutput.GRDLST_Summary(Output_Form.SummaryTypeEnum.SolutionBalance), TextAlignEnum.CenterBottom, 1, 1, TextAlignEnum.CenterTop)

            balanceSummaryGRID.TextMatrix(0, 2) = LanguageObj.GetLangString(LangGroupEnum.langgroupHEX_INFO, "Mass Flow", "", "", "", "", "", "") & vbNewLine & "(" & FlowUnits & ")"
            SetGridColAlignment(FORMOutput.GRDLST_Summary(Output_Form.SummaryTypeEnum.SolutionBalance), TextAlignEnum.CenterBottom, 2, 1, TextAlignEnum.CenterTop)

            ' On a refresh the grid can have only three columns because setup removed the energy
            ' column, so the energy header is written only when the fourth column still exists.
            If balanceSummaryGRID.Cols >= 4 Then
                balanceSummaryGRID.TextMatrix(0, 3) = LanguageObj.GetLangString(LangGroupEnum.langgroupHEX_INFO, "Flow Energy", "", "", "", "", "", "") & vbNewLine & "(" & EnergyFlowUnits & ")"
                SetGridColAlignment(FORMOutput.GRDLST_Summary(Output_Form.SummaryTypeEnum.SolutionBalance), TextAlignEnum.CenterBottom, 3, 1, TextAlignEnum.CenterTop)
            End If
            ' BalIndex counts the data rows written so far; because row 0 is the header, it is
            ' also the grid row of the last row written.
            BalIndex = 0
            For JctRow = 1 To MaxJctIndex
                ' Junctions are visited in display-row order through JctIndexFromRow, not in index
                ' order.
                JctIndex = JctIndexFromRow(JctRow)
                FlowSum = 0
                EnergyFlowSum = 0

                For PipeNum = 1 To JctObj(JctIndex).NumberOfPipes
                    PipeIndex = GetNthPipeIndex(JctIndex, PipeNum, False)
                    ' A positive PipeNumber marks a pipe entering the junction, whose flow counts
                    ' positive; a leaving pipe with flow 5 contributes -5, so a balanced junction
                    ' sums to zero.
                    If JctObj(JctIndex).PipeNumber(PipeNum) > 0 Then
                        'pipe is flowing INTO JUNCTION
                        FlowHere = PipeFlow(PipeIndex)
                    Else
                        'pipe is flowing AWAY FROM JUNCTION
                        FlowHere = -PipeFlow(PipeIndex)
                    End If
                    FlowSum = FlowSum + FlowHere
                    ' Inlet pipes use StrFlowEnergy, and outlet pipes use StrFlowEnergy_ negated,
                    ' which keeps the same into-junction-positive sign as the mass flow.
                    If JctObj(JctIndex).PipeNumber(PipeNum) > 0 Then
                        GetPipeOutputVars(PipeEnergyFlow, ParameterEnum.StrFlowEnergy, EnergyFlowUnits, PipeIndex, False, True, TimeStep, False)
                        EnergyFlowHere = PipeEnergyFlow(PipeIndex)
                    Else
                        GetPipeOutputVars(PipeEnergyFlow, ParameterEnum.StrFlowEnergy_, EnergyFlowUnits, PipeIndex, False, True, TimeStep, False)
                        EnergyFlowHere = -PipeEnergyFlow(PipeIndex)
                    End If
                    EnergyFlowSum = EnergyFlowSum + EnergyFlowHere
                    Description = ""
                    ' The junction name goes only on the first pipe row, so each junction's label
                    ' appears once at the top of its group.
                    If PipeNum = 1 Then Description = JctObj(JctIndex).NumberAndName(False, 1, False)
                    RowData = Description & vbTab & PipeObj(PipeIndex).NumberAndName(False, 1, True)
                    RowData = RowData & vbTab & FormattedNumber(FlowHere, FlowHere, FlowHere, OutputData.Digits)
                    RowData = RowData & vbTab & FormattedNumber(EnergyFlowHere, EnergyFlowHere, EnergyFlowHere, OutputData.Digits)

                    With FORMOutput.GRDLST_Summary(Output_Form.SummaryTypeEnum.SolutionBalance)
                        BalIndex += 1
                        ' Setup appends with AddItem. A refresh grows Rows if needed, selects the
                        ' whole row and assigns Clip, which spreads the tab-separated fields
                        ' across the columns.
                        If SetupOutput = True Then
                            .AddItem(RowData)
                            Call .InitCellDataStructForRow(.Rows - 1)
                        Else
                            If BalIndex + 1 > .Rows Then
                                .Rows = BalIndex + 1
                            End If
                            ColEnd = .Cols - 1
                            .Row = BalIndex
                            .RowSel = BalIndex
                            .Col = 0
                            .ColSel = ColEnd
                            .Clip = RowData
                        End If
                        ' The first row of each junction gets a control-colored first cell. From
                        ' the second group on, it also gets a top border of width 2 that separates
                        ' junctions; the other rows use the window color.
                        If PipeNum = 1 Then
                            ' store the first row of data for the junction so we can show borders.
                            .Select(BalIndex, 0, BalIndex, 0)
                            .CellBackColor = SystemColors.Control
                            If BalIndex > 1 Then
                                ' show list separator line.
                                .Select(BalIndex, 0, BalIndex, .Cols - 1)
                                .DrawTopBorder(BalIndex, 0, BalIndex, .Cols - 1, 2)
                            End If
                        Else
                            .Select(BalIndex, 0, BalIndex, 0)
                            .CellBackColor = SystemColors.Window
                        End If
                    End With
                Next PipeNum

                'Determine flow sum for Boundary Junction, this should equal the
                'boundary flow rate ( + or -)
                If Math.Abs(BoundFlow(JctIndex)) > 0 Then
                    ' The boundary flow enters the sum as an external stream, so a boundary
                    ' junction's TOTAL is the pipe flows plus this in/out term.
                    FlowHere = BoundFlow(JctIndex)
                    FlowSum = FlowSum + FlowHere
                    If BoundFlow(JctIndex) > 0 Then
                        ' get junction heat added
                        If JctObj(JctIndex).JctType = JunctionType.BoundaryJct Then
                            GetJctOutputVars(JunctionEnthalpy, ParameterEnum.StrFlowEnthalpy, "BTU/s", JctIndex, True, TimeStep, False, ParameterEnum.TemperatureFluid, True)
                        Else
                            GetJctOutputVars(JunctionEnthalpy, ParameterEnum.StrFlowEnthalpy, "BTU/s", JctIndex, True, TimeStep, False, ParameterEnum.TemperatureFluid, True)
                        End If
                    Else
                        GetJctOutputVars(JunctionEnthalpy, ParameterEnum.StrFlowEnthalpy, "BTU/s", JctIndex, True, TimeStep, False, ParameterEnum.TemperatureFluid, True)
                    End If
                    ' Junction flow enthalpy is requested in BTU/s and converted to
                    ' EnergyFlowUnits, then multiplied by the boundary flow. For example, with a
                    ' factor of 1, an enthalpy of 10 and a flow of -2, the row shows -20.
                    EnergyFlowHere = Convert_From_Btu_p_s(EnergyFlowUnits) * JunctionEnthalpy(JctIndex) * BoundFlow(JctIndex)
                    EnergyFlowSum = EnergyFlowSum + EnergyFlowHere
                    RowData = ""
                    ' The first field is left empty so this row carries no junction name, only the
                    ' label in the pipe column.
                    RowData = RowData & vbTab & "In/Out of System"
                    RowData = RowData & vbTab & FormattedNumber(FlowHere, FlowHere, FlowHere, OutputData.Digits)
                    RowData = RowData & vbTab & FormattedNumber(EnergyFlowHere, EnergyFlowHere, EnergyFlowHere, OutputData.Digits)
                    With FORMOutput.GRDLST_Summary(Output_Form.SummaryTypeEnum.SolutionBalance)
                        BalIndex += 1
                        If SetupOutput = True Then
                            .AddItem(RowData)
                            Call .InitCellDataStructForRow(.Rows - 1)
                        Else
                            If BalIndex + 1 > .Rows Then
                                .Rows = BalIndex + 1
                            End If
                            ColEnd = .Cols - 1
                            .Row = BalIndex
                            .RowSel = BalIndex
                            .Col = 0
                            .ColSel = ColEnd
                            .Clip = RowData
                        End If
                        .Select(BalIndex, 0, BalIndex, 0)
                        .CellBackColor = System.Drawing.SystemColors.Window
                    End With
                End If

                ' add row of text for the TOTAL row.
                RowData = ""
                ' The TOTAL row sums the pipe rows plus any boundary row; for example, an inflow
                ' of 3, an outflow of -2 and a boundary of -1 give 0.
                RowData = RowData & vbTab & "TOTAL"
                RowData = RowData & vbTab & FormattedNumber(FlowSum, FlowSum, FlowSum, OutputData.Digits)
                RowData = RowData & vbTab & FormattedNumber(EnergyFlowSum, EnergyFlowSum, EnergyFlowSum, OutputData.Digits)
                With FORMOutput.GRDLST_Summary(Output_Form.SummaryTypeEnum.SolutionBalance)
                    BalIndex += 1
                    If SetupOutput = True Then
                        .AddItem(RowData)
                        Call .InitCellDataStructForRow(.Rows - 1)
                    Else
                        If BalIndex + 1 > .Rows Then
                            .Rows = BalIndex + 1
                        End If
                        ColEnd = .Cols - 1
                        .Row = BalIndex
                        .RowSel = BalIndex
                        .Col = 0
                        .ColSel = ColEnd
                        .Clip = RowData
                    End If

                    .Select(BalIndex, 0, BalIndex, 0)
                    .CellBackColor = System.Drawing.SystemColors.Window
                    ' A thinner border (width 1) is drawn only over the numeric columns, from
                    ' column 2 onward, to set the total apart from the pipe rows.
                    If BalIndex > 1 Then
                        ' show list separator line.
                        .Select(BalIndex, 2, BalIndex, .Cols - 1)
                        .DrawTopBorder(BalIndex, 2, BalIndex, .Cols - 1, 1)
                    End If
                End With
            Next JctRow

            With FORMOutput.GRDLST_Summary(Output_Form.SummaryTypeEnum.SolutionBalance)
                ' drop the energy column when heat transfer is not modeled.
                If SetupOutput = True And Not IsHeatTransferModeled() Then
                    ' The energy column is removed only during setup, so later refresh calls find
                    ' three columns; this is why the header check above tests Cols.
                    .Cols = .Cols - 1
                End If

                ' remove rows left over from a previous display.
                If SetupOutput = False And BalIndex + 1 < .Rows Then
                    ' A refresh that produces fewer rows than the previous display cuts the grid
                    ' back to the header plus BalIndex rows.
                    .Rows = BalIndex + 1
                End If

                ' autofit the columns.
                For ColIndex = 0 To .Cols - 1
                    .AutoSizeCols()
                Next
                ' go back to show the upper left corner cell.
                .Row = -1
                ' Setting Row and Col to -1 clears the current cell, and TopRow and LeftCol scroll
                ' back to the first data cell.
                .Col = -1
                .TopRow = 1
                .LeftCol = 1
            End With
        End If


    End Sub

    ''' <summary>
    ''' Returns the loss coefficient for pipe PipeIndex at junction JctIndex. FlowPipeTee(1) to (3)
    ''' line up with the junction's first to third pipes, and the third is the common leg. Patterns
    ''' 1 to 4, LossType 2, the common leg and unmatched patterns give 0. Angle is ByVal, so halving
    ''' it stays local, but FlowPipeTee(1) and (2) may be rewritten for the caller.
    ''' </summary>
    Private Function WyeLoss(ByRef FlowPipeTee() As Double, ByRef Pattern As Integer, ByRef JctIndex As Integer, ByRef PipeIndex As Integer, ByVal Angle As Single) As Single
        ' for no change in flow with an equal wye (pattern = 5) and high angle (above 12.5 degrees), there is the following relationship:
        ' K = 1.27k(1 - Vp/Vt Cos(theta))
        ' it is apparent that K goes negative and sign for Vp in V^2 is given as negative here.
        ' From Industrial Fluids Systems.  K = Kp * (Vp/Vt)^2 + K't(Vt/Vt)^2
        ' For angles below 22.5, there is a Wadell equation given on page 454 of Pump HB, Igor Karassik 2nd Ed.
        ' Page 423 shows that Angle / 2 should be used for the angle in the formula.  This is the reason for Angle = Angle / 2 below.
        Dim Kp, KPrime As Single
        Dim StrFlowKp, StrFlowKt As Single
        Dim BtmPipeIndex, PipeIndex1, PipeIndex2 As Integer
        Dim DensityRatio, Density As Single
        Const VpMax As Single = 1 ' can not exceed this. Set to 1 and normalize with Vt to equal 1 or exceed 1 which is wrong.
        Dim OTHER, Flow0 As Integer
        Dim DiaFactor, DiaFactor2, StrFlowQp, StrFlowQt As Single
        Dim UserMinFlowSplitTemp As Single
        OTHER = 0 'Leave at 0 to test junction without a connecting branch for loss.

        ' The minimum split fraction is taken from UserMinFlowSplit only when it lies in 0 to 0.1;
        ' any other value falls back to 0.001.
        If UserMinFlowSplit >= 0 And UserMinFlowSplit <= 0.1 Then
            UserMinFlowSplitTemp = UserMinFlowSplit
        Else
            UserMinFlowSplitTemp = 0.001
        End If

        ' LossType 2 returns a zero coefficient without looking at the flows.
        If JctObj(JctIndex).JTeeWye.LossType = 2 Then ' user input, so far no version of this exists. 4-3-2014
            WyeLoss = 0
        Else
            With JctObj(JctIndex)
                ' The first two pipes are the branches and the third is the common leg that each
                ' split ratio is measured against.
                PipeIndex1 = .PipeIndex(1)
                PipeIndex2 = .PipeIndex(2)
                BtmPipeIndex = .PipeIndex(3)
            End With

            Select Case Pattern
                Case 1 To 4 '90 degree tee's
                    WyeLoss = 0 ' this is so it handles lines that don't close.
                Case 5 'branch 5 'equal wye  Note:  ks above is for side toward output 1
                    Angle = Angle / 2 'see note above.
                    Flow0 = BtmPipeIndex ' BtmPipeIndex
                    'set up to handle flow direction in and out of the wye.  Vp must be positive and Vt negative
                    'for eq. to work.
                    Density = PipeObj(Flow0).rho
                    DensityRatio = PipeObj(Flow0).rho / PipeObj(PipeIndex1).rho
                    ' corrected below for check valve as well to account for density of pipes.
                    StrFlowQt = CSng(FlowPipeTee(3) / (PipeObj(Flow0).Area(diaChangeEnum.diaSolverReduced) * Density))
                    ' The split fraction is branch 1's share of the common-leg flow, scaled by the
                    ' density ratio and capped at 1; for example, flows of 3 and -10 with a ratio
                    ' of 1 give 0.3.
                    StrFlowKt = CSng(Math.Abs((FlowPipeTee(1) / FlowPipeTee(3)) * DensityRatio))
                    If StrFlowKt > VpMax Then StrFlowKt = VpMax
                    DiaFactor = PipeObj(PipeIndex1).Area(diaChangeEnum.diaSolverReduced) / PipeObj(Flow0).Area(diaChangeEnum.diaSolverReduced)
                    ' The split is clamped to the range from min to 1-min, and the branch flow is
                    ' rewritten to match. With min 0.001, a split of 0.0005 becomes 0.001, and
                    ' FlowPipeTee(1) becomes its sign times 0.001 times
                    ' |FlowPipeTee(3)/DensityRatio|.
                    If StrFlowKt < UserMinFlowSplitTemp Then
                        StrFlowKt = UserMinFlowSplitTemp
                        FlowPipeTee(1) = Math.Sign(FlowPipeTee(1)) * StrFlowKt * Math.Abs(FlowPipeTee(3) / DensityRatio)
                    ElseIf StrFlowKt > 1 - UserMinFlowSplitTemp Then
                        StrFlowKt = 1 - UserMinFlowSplitTemp
                        FlowPipeTee(1) = Math.Sign(FlowPipeTee(1)) * StrFlowKt * Math.Abs(FlowPipeTee(3) / DensityRatio)
                    End If
                    Density = PipeObj(Flow0).rho
                    DensityRatio = PipeObj(Flow0).rho / PipeObj(PipeIndex2).rho
                    ' Branch 2 goes through the same split, cap and clamp, using its own density
                    ' ratio and area ratio.
                    StrFlowKp = CSng(Math.Abs((FlowPipeTee(2) / FlowPipeTee(3)) * DensityRatio))
                    If StrFlowKp > VpMax Then StrFlowKp = VpMax
                    DiaFactor2 = PipeObj(PipeIndex2).Area(diaChangeEnum.diaSolverReduced) / PipeObj(Flow0).Area(diaChangeEnum.diaSolverReduced)
                    If StrFlowKp < UserMinFlowSplitTemp Then
                        StrFlowKp = UserMinFlowSplitTemp
                        FlowPipeTee(2) = Math.Sign(FlowPipeTee(2)) * StrFlowKp * Math.Abs(FlowPipeTee(3) / DensityRatio)
                    ElseIf StrFlowKp > 1 - UserMinFlowSplitTemp Then
                        StrFlowKp = 1 - UserMinFlowSplitTemp
                        FlowPipeTee(2) = Math.Sign(FlowPipeTee(2)) * StrFlowKp * Math.Abs(FlowPipeTee(3) / DensityRatio)
                    End If
                    ' The common leg carries no coefficient here; only the two branches do.
                    If PipeIndex = BtmPipeIndex Then
                        WyeLoss = 0
                    ElseIf PipeIndex = PipeIndex1 Then
                        ' KPrime combines the KsPrime value at the halved angle with the split
                        ' ratio divided by the branch-to-common area ratio, and then subtracts a
                        ' cosine term of the angle.
                        KPrime = CSng(1 + (1 - TeeWye_Mod.KsPrime(Angle)) * (StrFlowKt / DiaFactor) ^ 2 - 2 * (StrFlowKt / DiaFactor) * Math.Cos(0.01745329277777778 * Angle))
                        Density = PipeObj(PipeIndex).rho
                        StrFlowQp = CSng(FlowPipeTee(1) / (PipeObj(PipeIndex).Area(diaChangeEnum.diaSolverReduced) * Density))
                        If Math.Abs(StrFlowQp) > 0.0000000001 Then
                            ' The coefficient is rebased from common-leg to branch velocity by
                            ' (Qt/Qp)^2; for example, Qt = 2 and Qp = 1 give 4 times KPrime. A
                            ' near-zero branch velocity returns 0 instead of dividing.
                            WyeLoss = CSng(KPrime * (StrFlowQt / StrFlowQp) ^ 2)
                        Else
                            WyeLoss = 0
                        End If
                    ElseIf PipeIndex = PipeIndex2 Then
                        KPrime = CSng(1 + (1 - TeeWye_Mod.KsPrime(Angle)) * (StrFlowKp / DiaFactor2) ^ 2 - 2 * (StrFlowKp / DiaFactor2) * Math.Cos(0.01745329277777778 * Angle))
                        Density = PipeObj(PipeIndex).rho
                        StrFlowQp = CSng(FlowPipeTee(2) / (PipeObj(PipeIndex).Area(diaChangeEnum.diaSolverReduced) * Density))
                        If Math.Abs(StrFlowQp) > 0.0000000001 Then
                            WyeLoss = CSng(KPrime * (StrFlowQt / StrFlowQp) ^ 2)
                        Else
                            WyeLoss = 0
                        End If

                    End If

                Case 6 'branch 6 'Skewed wye

                    Angle = Angle / 2 'see note above.
                    Flow0 = BtmPipeIndex
                    'set up to handle flow direction in and out of the wye.  Vp must be positive and Vt negative
                    'for eq. to work.
                    DensityRatio = PipeObj(Flow0).rho / PipeObj(PipeIndex1).rho
                    ' For the skewed wye the split fractions are clamped the same way as for the
                    ' equal wye, but no area-based velocity is formed.
                    StrFlowKt = CSng(Math.Abs((FlowPipeTee(1) / FlowPipeTee(3)) * DensityRatio))
                    If StrFlowKt > VpMax Then StrFlowKt = VpMax
                    DiaFactor = PipeObj(PipeIndex1).Area(diaChangeEnum.diaSolverReduced) / PipeObj(Flow0).Area(diaChangeEnum.diaSolverReduced)
                    If StrFlowKt < UserMinFlowSplitTemp Then
                        StrFlowKt = UserMinFlowSplitTemp
                        FlowPipeTee(1) = Math.Sign(FlowPipeTee(1)) * StrFlowKt * Math.Abs(FlowPipeTee(3) / DensityRatio)
                    ElseIf StrFlowKt > 1 - UserMinFlowSplitTemp Then
                        StrFlowKt = 1 - UserMinFlowSplitTemp
                        FlowPipeTee(1) = Math.Sign(FlowPipeTee(1)) * StrFlowKt * Math.Abs(FlowPipeTee(3) / DensityRatio)
                    End If
                    DensityRatio = PipeObj(Flow0).rho / PipeObj(PipeIndex2).rho
                    StrFlowKp = CSng(Math.Abs((FlowPipeTee(2) / FlowPipeTee(3)) * DensityRatio))
                    If StrFlowKp > VpMax Then StrFlowKp = VpMax
                    DiaFactor2 = PipeObj(PipeIndex2).Area(diaChangeEnum.diaSolverReduced) / PipeObj(Flow0).Area(diaChangeEnum.diaSolverReduced)
                    If StrFlowKp < UserMinFlowSplitTemp Then
                        StrFlowKp = UserMinFlowSplitTemp
                        FlowPipeTee(2) = Math.Sign(FlowPipeTee(2)) * StrFlowKp * Math.Abs(FlowPipeTee(3) / DensityRatio)
                    ElseIf StrFlowKp > 1 - UserMinFlowSplitTemp Then
                        StrFlowKp = 1 - UserMinFlowSplitTemp
                        FlowPipeTee(2) = Math.Sign(FlowPipeTee(2)) * StrFlowKp * Math.Abs(FlowPipeTee(3) / DensityRatio)
                    End If

                    If PipeIndex = BtmPipeIndex Then
                        WyeLoss = 0
                    Else

                        ' The coefficients are polynomial fits in both split fractions, and the
                        ' coefficient set is chosen by the halved angle: below 20, below 40, or
                        ' above. For example, a 60-degree input halves to 30 and uses the middle
                        ' set.
                        If Angle < 20 Then
                            Kp = CSng(7.3 * StrFlowKt + 0.07 * (StrFlowKt ^ 4 + StrFlowKp ^ 4) - 3.7 * StrFlowKt ^ 2 - 2.64)
                            KPrime = CSng(7.3 * StrFlowKp + 0.07 * (StrFlowKt ^ 4 + StrFlowKp ^ 4) - 3.7 * StrFlowKp ^ 2 - 2.64)
                        ElseIf Angle < 40 Then
                            Kp = CSng(6.6 * StrFlowKt + 0.25 * (StrFlowKt ^ 4 + StrFlowKp ^ 4) - 3 * StrFlowKt ^ 2 - 2.3)
                            KPrime = CSng(6.6 * StrFlowKp + 0.25 * (StrFlowKt ^ 4 + StrFlowKp ^ 4) - 3 * StrFlowKp ^ 2 - 2.3)
                        Else
                            Kp = CSng(5.6 * StrFlowKt + 0.5 * (StrFlowKt ^ 4 + StrFlowKp ^ 4) - 2 * StrFlowKt ^ 2 - 1.8)
                            KPrime = CSng(5.6 * StrFlowKp + 0.5 * (StrFlowKt ^ 4 + StrFlowKp ^ 4) - 2 * StrFlowKp ^ 2 - 1.8)
                        End If
                        If PipeIndex = PipeIndex1 Then
                            If FlowPipeTee(1) <> 0 Then
                                ' Kp is rescaled by the ratio of the common-leg dynamic pressure
                                ' to the branch dynamic pressure; a branch with zero flow returns
                                ' 0 rather than dividing by a zero dynamic pressure.
                                WyeLoss = CSng(Kp * DynPressureInPipe_Fathom(FlowPipeTee(3), BtmPipeIndex) / DynPressureInPipe_Fathom(FlowPipeTee(1), PipeIndex1))
                            Else
                                WyeLoss = 0
                            End If
                        ElseIf PipeIndex = PipeIndex2 Then
                            If FlowPipeTee(2) <> 0 Then
                                WyeLoss = CSng(KPrime * DynPressureInPipe_Fathom(FlowPipeTee(3), BtmPipeIndex) / DynPressureInPipe_Fathom(FlowPipeTee(2), PipeIndex2))
                            Else
                                WyeLoss = 0
                            End If
                        End If
                    End If
                ' Any other pattern leaves the function at its default value of 0.
                Case Else
                    'Invalid pattern specified.
            End Select
        End If

    End Function

#End Region

#Region "Output"

#End Region

End Module
