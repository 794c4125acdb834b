' Derives heat-transfer dimensionless numbers for pipes, flags closed pipes that still carry
' heat-transfer inputs, and builds the general page of the solution output.
' UpdatePipeNonDimNumbersHT reads each open pipe's solved inlet and outlet temperatures and
' pressures. For exterior convection it also reads the contact temperature of a wall layer picked
' from the applied resistances. It stores interior and exterior Reynolds, Prandtl, Nusselt and
' Grashof results on the pipe objects in GlobalDeclarations.PipeObj. DispGeneralData rebuilds the
' FORMOutput tab pages, fills the general list through a fixed sequence of display routines, and
' runs result checks that post messages through GlobalDeclarations.MessageManager. BatchMode,
' BatchExport and FromArchiveData decide which display work and which checks run.
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports EGIS.ShapeFileLib
Imports System.Math
Imports System.Drawing
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraCharts
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraSpreadsheet.Commands.Internal
Imports TidyProjectModule
Imports DevExpress.Utils.Extensions
Imports DevExpress.XtraCharts.Native
Imports C1.Win.C1Preview.Export
Imports System.Linq
Imports System.Web.Configuration


Partial Module SolveMod

    ''' <summary>
    ''' Works pipe by pipe and only on open pipes, those whose PipeClosedBy is an empty string.
    ''' Interior numbers are refreshed for the three convection models and for buried pipes.
    ''' Exterior numbers are refreshed only for the three convection models, and only when
    ''' resistance 6 has ConductivitySourceType 1 and is applied. Nothing is returned; every result
    ''' lands in fields of GlobalDeclarations.PipeObj(I).
    ''' </summary>
    Private Sub UpdatePipeNonDimNumbersHT()
        Dim AddedMass(GlobalDeclarations.MaxPipeIndex) As Double
        ' With no heat transfer in the model the pipe fields are left untouched, so values from an
        ' earlier call stay in place.
        If Not IsHeatTransferModeled() Then Exit Sub
        Dim InletReynoldsNum As Single
        Dim OutletReynoldsNum As Single
        Dim InletPrandtlNum As Single
        Dim OutletPrandtlNum As Single
        Dim InletNusseltNum As Single
        Dim OutletNusseltNum As Single
        Dim InletGrashofNum As Single
        Dim OutletGrashofNum As Single
        Dim InletRayleighNum As Single
        Dim OutletRayleighNum As Single
        Dim I As Integer
        Dim j As Integer
        Dim indx As Integer
        Dim TempDegF As Single
        Dim TempDegFOUT As Single
        Dim AmbTemp As Single
        Dim TempForProps As Single
        Dim AmbVel As Single
        Dim PipeLength As Single
        Dim PipeLengthSect As Single
        Dim AmbientFluidDensity As Single
        Dim AmbientFluidViscosity As Single
        Dim AmbientFluidThermCond As Single
        Dim AmbientFluidCp As Single
        Dim AmbientFluidExpansionCoeff As Single
        Dim FldTemp As Double
        Dim FldPress As Double
        Dim TempDegRDew As Single

        For I = 1 To GlobalDeclarations.MaxPipeIndex
            If GlobalDeclarations.PipeObj(I).PipeClosedBy = vbNullString Then
                With GlobalDeclarations.PipeObj(I)
                    If .HeatTransferModel = HT.Convection Or .HeatTransferModel = HT.Convection_HeatFlux Or .HeatTransferModel = HT.Convection_HeatTrace Or .HeatTransferModel = HT.BuriedPipe Then

                        ' Inlet and outlet are handled with the same steps: the solved pipe
                        ' temperature at that end goes through TemperatureLimit before it reaches
                        ' the property call, together with the static pressure at the same end and
                        ' the pipe flow.
                        FldTemp = .OutputPipeTemperature(PipeEnd.Inlet)
                        FldTemp = TemperatureLimit(FldTemp)
                        FldPress = .OutputPressureStatic(PipeEnd.Inlet)
                        ' CalcInteriorNuPrAndThermCond returns its results through the ByRef
                        ' arguments. Both calls share TempDegRDew, so after the outlet call it
                        ' holds the outlet value.
                        Call CalcInteriorNuPrAndThermCond(I, FldTemp, FldPress, .OutputFlowPipe, InletNusseltNum, InletPrandtlNum, TempDegRDew)
                        FldTemp = .OutputPipeTemperature(PipeEnd.Outlet)
                        FldTemp = TemperatureLimit(FldTemp)
                        FldPress = .OutputPressureStatic(PipeEnd.Outlet)
                        Call CalcInteriorNuPrAndThermCond(I, FldTemp, FldPress, .OutputFlowPipe, OutletNusseltNum, OutletPrandtlNum, TempDegRDew)
                        ' The four interior fields are written only after both calls finish, so
                        ' the inlet and outlet results always come from the same solved state.
                        .Prandtl_Int_Inlet = InletPrandtlNum
                        .Prandtl_Int_Outlet = OutletPrandtlNum
                        .Nusselt_Int_Inlet = InletNusseltNum
                        .Nusselt_Int_Outlet = OutletNusseltNum
                    End If
                End With

                ' BuriedPipe is left out here even though it took the interior branch above, so
                ' buried pipes never get exterior numbers from this routine.
                If (GlobalDeclarations.PipeObj(I).HeatTransferModel = HT.Convection Or GlobalDeclarations.PipeObj(I).HeatTransferModel = HT.Convection_HeatFlux Or GlobalDeclarations.PipeObj(I).HeatTransferModel = HT.Convection_HeatTrace) And GlobalDeclarations.PipeObj(I).HTResistance(6).ConductivitySourceType = 1 Then
                    'find first (and only) resistance applied
                    indx = 0
                    For j = 2 To 5
                        ' Indx ends as the last position in HTResistanceOrder(2 to 5) whose
                        ' resistance is applied, so if several are applied, the latest in that
                        ' order wins. It is reset for each pipe and stays 0 when none of them is
                        ' applied.
                        If GlobalDeclarations.PipeObj(I).HTResistance(GlobalDeclarations.PipeObj(I).HTResistanceOrder(j)).Applied Then
                            indx = GlobalDeclarations.PipeObj(I).HTResistanceOrder(j)
                        End If
                    Next
                    ' Maps the chosen resistance to a wall layer: 2 reads layer 1, 3 reads layer
                    ' 2, 4 reads layer 3 and 5 reads layer 4. For example, if only
                    ' HTResistanceOrder(4) is applied and it holds 3, then indx is 3 and the layer
                    ' 2 contact temperatures at inlet and outlet are used. The temperatures are
                    ' requested in "deg. R" so they share units with AmbientTemperatureDegR below.
                    Select Case indx
                        Case 2
                            GetPipeHTOutputVars(AddedMass, OutputVariableEnum.contactTemperatureWallLayer1AtInlet, "deg. R", I, False, True)
                            TempDegF = AddedMass(I)
                            GetPipeHTOutputVars(AddedMass, OutputVariableEnum.contactTemperatureWallLayer1AtOutlet, "deg. R", I, False, True)
                            TempDegFOUT = AddedMass(I)
                        Case 3
                            GetPipeHTOutputVars(AddedMass, OutputVariableEnum.contactTemperatureWallLayer2AtInlet, "deg. R", I, False, True)
                            TempDegF = AddedMass(I)
                            GetPipeHTOutputVars(AddedMass, OutputVariableEnum.contactTemperatureWallLayer2AtOutlet, "deg. R", I, False, True)
                            TempDegFOUT = AddedMass(I)
                        Case 4
                            GetPipeHTOutputVars(AddedMass, OutputVariableEnum.contactTemperatureWallLayer3AtInlet, "deg. R", I, False, True)
                            TempDegF = AddedMass(I)
                            GetPipeHTOutputVars(AddedMass, OutputVariableEnum.contactTemperatureWallLayer3AtOutlet, "deg. R", I, False, True)
                            TempDegFOUT = AddedMass(I)
                        Case 5
                            GetPipeHTOutputVars(AddedMass, OutputVariableEnum.contactTemperatureWallLayer4AtInlet, "deg. R", I, False, True)
                            TempDegF = AddedMass(I)
                            GetPipeHTOutputVars(AddedMass, OutputVariableEnum.contactTemperatureWallLayer4AtOutlet, "deg. R", I, False, True)
                            TempDegFOUT = AddedMass(I)
                    End Select
                    AmbTemp = GlobalDeclarations.PipeObj(I).AmbientTemperatureDegR
                    ' The indx <> 0 test keeps the exterior step from running when none of
                    ' resistances 2 to 5 is applied, because then no wall temperature was read for
                    ' this pipe.
                    If GlobalDeclarations.PipeObj(I).HTResistance(6).Applied And indx <> 0 Then
                        ' ConvectionCoeff is read as a selector here, not as a coefficient: 0
                        ' picks forced convection, 1 free convection on a horizontal pipe, and 2
                        ' free convection on a vertical pipe.
                        Select Case CInt(GlobalDeclarations.PipeObj(I).HTResistance(6).ConvectionCoeff)
                            Case 0 'Forced Convection
                                ' All three cases get the length scale from Calc_ODAmb. Each case
                                ' runs once with the inlet wall temperature and once with the
                                ' outlet wall temperature, against the same ambient temperature.
                                PipeLength = Calc_ODAmb(GlobalDeclarations.PipeObj(I))
                                'inlet
                                TempForProps = Avg_D(TempDegF, AmbTemp)
                                ' Ambient fluid properties are taken at Avg_D of the wall contact
                                ' temperature and the ambient temperature. They come back through
                                ' the ByRef arguments: density, viscosity, conductivity, Cp and
                                ' expansion coefficient.
                                Call CalcAmbientFluidProps(I, TempForProps, AmbientFluidDensity, AmbientFluidViscosity, AmbientFluidThermCond, AmbientFluidCp, AmbientFluidExpansionCoeff)
                                With GlobalDeclarations.PipeObj(I)
                                    ' The stored ambient velocity is multiplied by Convert_to_FPS
                                    ' of its unit so the Reynolds number is formed in feet per
                                    ' second, matching the foot-based length scale.
                                    AmbVel = .AmbientFluidVelocity * Convert_to_FPS(.AmbientFluidVelocityUnits)
                                End With
                                ' Forced convection uses density, velocity, length and viscosity
                                ' for Reynolds. Grashof is taken from GetSpecialOutputFlags(3,
                                ' False) and is not computed from the temperature difference.
                                InletReynoldsNum = CalcReynoldsNum_Amb(AmbientFluidDensity, AmbVel, PipeLength, AmbientFluidViscosity)
                                InletPrandtlNum = CalcPrandtlNum_Amb(AmbientFluidViscosity, AmbientFluidCp, AmbientFluidThermCond)
                                InletGrashofNum = CSng(GetSpecialOutputFlags(3, False))
                                ' Rayleigh is Grashof times Prandtl; for example, Gr = 1.0E6 and
                                ' Pr = 0.7 give Ra = 7.0E5. In this forced case the Nusselt call
                                ' below is passed 0 for Rayleigh and uses Reynolds and Prandtl
                                ' only.
                                InletRayleighNum = InletGrashofNum * InletPrandtlNum
                                'nusselt number will be used in determining the convection coeff
                                InletNusseltNum = CalcNusseltNum_Amb(pipeExtConvectionEnum.ForcedConvection, InletReynoldsNum, InletPrandtlNum, 0)

                                'outlet
                                TempForProps = Avg_D(TempDegFOUT, AmbTemp)
                                Call CalcAmbientFluidProps(I, TempForProps, AmbientFluidDensity, AmbientFluidViscosity, AmbientFluidThermCond, AmbientFluidCp, AmbientFluidExpansionCoeff)
                                With GlobalDeclarations.PipeObj(I)
                                    AmbVel = .AmbientFluidVelocity * Convert_to_FPS(.AmbientFluidVelocityUnits)
                                End With
                                OutletReynoldsNum = CalcReynoldsNum_Amb(AmbientFluidDensity, AmbVel, PipeLength, AmbientFluidViscosity)
                                OutletPrandtlNum = CalcPrandtlNum_Amb(AmbientFluidViscosity, AmbientFluidCp, AmbientFluidThermCond)
                                OutletGrashofNum = CSng(GetSpecialOutputFlags(3, False))
                                OutletRayleighNum = OutletGrashofNum * OutletPrandtlNum
                                'nusselt number will be used in determining the convection coeff
                                OutletNusseltNum = CalcNusseltNum_Amb(pipeExtConvectionEnum.ForcedConvection, OutletReynoldsNum, OutletPrandtlNum, 0)
                            ' Free convection on a horizontal pipe: Reynolds is taken from
                            ' GetSpecialOutputFlags(3, False). Grashof is computed from the length
                            ' scale, the ambient properties and the wall and ambient temperatures.
                            Case 1
                                PipeLength = Calc_ODAmb(GlobalDeclarations.PipeObj(I))
                                'inlet
                                TempForProps = Avg_D(TempDegF, AmbTemp)
                                Call CalcAmbientFluidProps(I, TempForProps, AmbientFluidDensity, AmbientFluidViscosity, AmbientFluidThermCond, AmbientFluidCp, AmbientFluidExpansionCoeff)
                                InletReynoldsNum = CSng(GetSpecialOutputFlags(3, False))
                                InletPrandtlNum = CalcPrandtlNum_Amb(AmbientFluidViscosity, AmbientFluidCp, AmbientFluidThermCond)
                                'grashof number
                                InletGrashofNum = CalcGrashofNum_Amb(PipeLength, AmbientFluidViscosity, AmbientFluidDensity, AmbientFluidExpansionCoeff, TempDegF, AmbTemp)
                                InletRayleighNum = InletGrashofNum * InletPrandtlNum
                                ' The Nusselt call is passed 0 for Reynolds, so the
                                ' free-convection result rests on Prandtl and Rayleigh alone.
                                InletNusseltNum = CalcNusseltNum_Amb(pipeExtConvectionEnum.FreeConvectionHoriz, 0, InletPrandtlNum, InletRayleighNum)

                                'outlet
                                TempForProps = Avg_D(TempDegFOUT, AmbTemp)
                                Call CalcAmbientFluidProps(I, TempForProps, AmbientFluidDensity, AmbientFluidViscosity, AmbientFluidThermCond, AmbientFluidCp, AmbientFluidExpansionCoeff)
                                OutletReynoldsNum = CSng(GetSpecialOutputFlags(3, False))
                                OutletPrandtlNum = CalcPrandtlNum_Amb(AmbientFluidViscosity, AmbientFluidCp, AmbientFluidThermCond)
                                'grashof number
                                OutletGrashofNum = CalcGrashofNum_Amb(PipeLength, AmbientFluidViscosity, AmbientFluidDensity, AmbientFluidExpansionCoeff, TempDegFOUT, AmbTemp)
                                OutletRayleighNum = OutletGrashofNum * OutletPrandtlNum
                                OutletNusseltNum = CalcNusseltNum_Amb(pipeExtConvectionEnum.FreeConvectionHoriz, 0, OutletPrandtlNum, OutletRayleighNum)
                            ' Free convection on a vertical pipe follows the horizontal steps, but
                            ' Grashof uses the length of one wall section instead of the
                            ' Calc_ODAmb length.
                            Case 2
                                ' The section length is the total length split evenly over the
                                ' wall sections; for example, 100 ft over 4 sections gives 25 ft
                                ' for the Grashof number.
                                PipeLengthSect = GlobalDeclarations.PipeObj(I).LengthTotalFeet / GlobalDeclarations.PipeObj(I).PipeWallHT.NumSections
                                PipeLength = Calc_ODAmb(GlobalDeclarations.PipeObj(I))
                                'inlet
                                TempForProps = Avg_D(TempDegF, AmbTemp)
                                Call CalcAmbientFluidProps(I, TempForProps, AmbientFluidDensity, AmbientFluidViscosity, AmbientFluidThermCond, AmbientFluidCp, AmbientFluidExpansionCoeff)
                                InletReynoldsNum = CSng(GetSpecialOutputFlags(3, False))
                                InletPrandtlNum = CalcPrandtlNum_Amb(AmbientFluidViscosity, AmbientFluidCp, AmbientFluidThermCond)
                                'grashof number
                                InletGrashofNum = CalcGrashofNum_Amb(PipeLengthSect, AmbientFluidViscosity, AmbientFluidDensity, AmbientFluidExpansionCoeff, TempDegF, AmbTemp)
                                InletRayleighNum = InletGrashofNum * InletPrandtlNum
                                ' The FreeConvectionVert selector is the only thing besides the
                                ' length that tells this case apart from the horizontal one.
                                InletNusseltNum = CalcNusseltNum_Amb(pipeExtConvectionEnum.FreeConvectionVert, 0, InletPrandtlNum, InletRayleighNum)

                                'outlet
                                TempForProps = Avg_D(TempDegFOUT, AmbTemp)
                                Call CalcAmbientFluidProps(I, TempForProps, AmbientFluidDensity, AmbientFluidViscosity, AmbientFluidThermCond, AmbientFluidCp, AmbientFluidExpansionCoeff)
                                OutletReynoldsNum = CSng(GetSpecialOutputFlags(3, False))
                                OutletPrandtlNum = CalcPrandtlNum_Amb(AmbientFluidViscosity, AmbientFluidCp, AmbientFluidThermCond)
                                'grashof number
                                OutletGrashofNum = CalcGrashofNum_Amb(PipeLengthSect, AmbientFluidViscosity, AmbientFluidDensity, AmbientFluidExpansionCoeff, TempDegFOUT, AmbTemp)
                                OutletRayleighNum = OutletGrashofNum * OutletPrandtlNum
                                OutletNusseltNum = CalcNusseltNum_Amb(pipeExtConvectionEnum.FreeConvectionVert, 0, OutletPrandtlNum, OutletRayleighNum)

                        End Select
                        ' The exterior numbers are written only when resistance 6 and one of
                        ' resistances 2 to 5 are applied; otherwise the pipe's Ext values are left
                        ' as they were.
                        With GlobalDeclarations.PipeObj(I)
                            ' Rayleigh is worked out in each case but is not stored; only the
                            ' Reynolds, Prandtl, Nusselt and Grashof values are kept on the pipe.
                            .Reynolds_Ext_Inlet = InletReynoldsNum
                            .Reynolds_Ext_Outlet = OutletReynoldsNum
                            .Prandtl_Ext_Inlet = InletPrandtlNum
                            .Prandtl_Ext_Outlet = OutletPrandtlNum
                            .Nusselt_Ext_Inlet = InletNusseltNum
                            .Nusselt_Ext_Outlet = OutletNusseltNum
                            .Grashof_Ext_Inlet = InletGrashofNum
                            .Grashof_Ext_Outlet = OutletGrashofNum
                        End With
                    End If
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Looks only at closed pipes, those with a non-empty PipeClosedBy. The first closed pipe whose
    ''' HeatTransferModel is not 0 posts one message and ends the scan. The message therefore
    ''' appears at most once, however many closed pipes carry heat-transfer inputs.
    ''' </summary>
    Public Sub CheckForDeadPipesWithHeatTransferInputs()
        Dim wmsg As List(Of String)
        ' Without modeled heat transfer the heat-transfer inputs on closed pipes have no effect,
        ' so no message is posted.
        If Not IsHeatTransferModeled() Then Exit Sub
        Dim I As Integer
        For I = 1 To GlobalDeclarations.MaxPipeIndex
            With GlobalDeclarations.PipeObj(I)
                If .PipeClosedBy <> vbNullString Then
                    If .HeatTransferModel <> 0 Then
                        wmsg = New List(Of String)
                        ' The message carries an empty argument list and -1 in place of an object
                        ' index, so it names no specific pipe.
                        GlobalDeclarations.MessageManager.addMessage(MessageMgr.messageTypeEnum.DeadPipesWithHeatTransferInputs, wmsg, -1, False)
                        Exit For
                    End If
                End If
            End With
        Next
    End Sub


    ''' <summary>
    ''' Produces the general output and posts the solution warnings, in a fixed order. UI work runs
    ''' when not in BatchMode, or when BatchExport asks for it in batch. Checks that examine the
    ''' solved network are skipped when FromArchiveData is set. DispGenSolution and the jet pump,
    ''' gravity and transient event parts run in either case, subject to their own conditions.
    ''' </summary>
    Private Sub DispGeneralData(Optional ByVal BatchExport As Boolean = False, Optional ByVal FromArchiveData As Boolean = False)
        ' When ErrorTrap is set, any runtime error jumps to the handler at the end, which leaves
        ' quietly. Everything after the failing step, including later checks and tabs, is then
        ' skipped with no message.
        If ErrorTrap Then On Error GoTo ErrorHandler
        Dim wmsg As List(Of String)
        Dim GeneralTab As AFTTabPage
        Dim WarningsTab As AFTTabPage
        Dim DesignAlertsTab As AFTTabPage
        Dim AppliedStandardsTab As AFTTabPage

        ' Each call rebuilds the page from scratch, so rows, tree nodes and columns left by an
        ' earlier solution are cleared before the trees are set up again.
        If Not BatchMode Or BatchExport Then
            ' The general list is not hidden here: its page comes first, so it is shown as soon
            ' as it is added below, and a list moved into a shown page while hidden stays blank.
            FORMOutput.TREE_Warnings.Visible = False
            FORMOutput.TREE_DesignAlerts.Visible = False
            FORMOutput.LST_GeneralOutput.Items.Clear()
            FORMOutput.TREE_Warnings.ClearNodes()
            FORMOutput.TREE_Warnings.Columns.Clear()
            FORMOutput.TREE_DesignAlerts.ClearNodes()
            FORMOutput.TREE_DesignAlerts.Columns.Clear()
            FORMOutput.SetUpWarningsTree()
            FORMOutput.SetUpDesignAlertsTree()

            With FORMOutput.TAB_GeneralOutput
                ' Clearing the pages before adding new ones keeps repeated calls from stacking
                ' duplicate tabs. The same list and tree controls are re-parented into each new
                ' page.
                .TabPages.Clear()

                ' Pages are added in a fixed order, General, Warnings, Design Alerts and Applied
                ' Standards; the Cost Report page, when present, is appended last further down.
                GeneralTab = New AFTTabPage
                With GeneralTab
                    .Name = "General"
                    .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "General", "", "", "", "", "", "")
                    .Tag = "General"
                    .Controls.Add(FORMOutput.LST_GeneralOutput)
                    .BackColor = SystemColors.Control
                End With
                FORMOutput.LST_GeneralOutput.Dock = DockStyle.Fill
                .TabPages.Add(GeneralTab)

                WarningsTab = New AFTTabPage
                With WarningsTab
                    .Name = "Warnings"
                    .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Warnings", "", "", "", "", "", "")
                    .Tag = "Warnings"
                    .Controls.Add(FORMOutput.TREE_Warnings)
                    .BackColor = SystemColors.Control
                End With
                FORMOutput.TREE_Warnings.Dock = DockStyle.Fill
                .TabPages.Add(WarningsTab)

                DesignAlertsTab = New AFTTabPage
                With DesignAlertsTab
                    .Name = "Design Alerts"
                    .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Design Alerts", "", "", "", "", "", "")
                    .Tag = "Design Alerts"
                    .Controls.Add(FORMOutput.TREE_DesignAlerts)
                    .BackColor = SystemColors.Control
                End With
                FORMOutput.TREE_DesignAlerts.Dock = DockStyle.Fill
                .TabPages.Add(DesignAlertsTab)

                AppliedStandardsTab = New AFTTabPage
                With AppliedStandardsTab
                    .Name = "Applied_Standards"
                    .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Applied Standards", "", "", "", "", "", "")
                    .Tag = "Applied Standards"
                    .Controls.Add(FORMOutput.LST_Standards)
                    .BackColor = SystemColors.Control
                End With
                FORMOutput.LST_Standards.Dock = DockStyle.Fill
                .TabPages.Add(AppliedStandardsTab)

                ' The standards list is made visible while the page is built, because an earlier
                ' call may have hidden it when its list was empty.
                FORMOutput.LST_Standards.Visible = True

            End With

        End If


        If Not BatchMode Or BatchExport Then
            DispAppliedStandards(FORMOutput.LST_Standards)
            ' The Applied Standards page is kept only when DispAppliedStandards put at least one
            ' item in the list; otherwise the page is removed by its Name and the list hidden
            ' again.
            If FORMOutput.LST_Standards.Items.Count = 0 Then
                RemoveTabFromTabStrip(FORMOutput.TAB_GeneralOutput, "Applied_Standards")
                FORMOutput.LST_Standards.Visible = False
            End If
        End If

        ' CheckGSCResults, CheckDisabledBalance and CheckEqLengthRange run before DispGenSolution,
        ' so anything they post exists when the solution summary is shown.
        If Not FromArchiveData Then

            CheckGSCResults()
            CheckDisabledBalance()
            CheckEqLengthRange()

        End If

        ' Called without the BatchMode test, so this step also runs in batch without export;
        ' BatchExport is passed on for it to decide itself.
        DispGenSolution(BatchExport)


        If Not BatchMode Or BatchExport Then

            ' The call order sets the order of the sections in the general list: solution control,
            ' fluid, cavitation model, system, flow, energy, pressure and temperature extremes.
            ' Energy and temperature extremes appear only when heat transfer is modeled.
            GeneralSolutionControlInfo(FORMOutput.LST_GeneralOutput, FlowRelaxLoweredVal, FlowTolLoweredVal)
            GeneralFluidInfo_FathomImpulse(FORMOutput.LST_GeneralOutput)

            DispGenCavModel()

            GeneralSystemInfo(FORMOutput.LST_GeneralOutput)

            DispGenFlow()

            If IsHeatTransferModeled() Then DispGenEnergy()
            DispGenPress()
            If IsHeatTransferModeled() Then DispGenMinMaxTemp()

            If FORMMDI.gscAccess = gscAccessEnum.gscAccessUse Then
                DispGenOptInfo(FORMOutput.LST_GeneralOutput)
            End If
        End If

        ' The optimization summary is shown in report mode when not in batch, or on any batch
        ' export. The optimization warnings depend only on OptimizeLevel reaching FastReportMode.
        If GlobalDeclarations.IsAutomatedSizingUsedAny Then
            If (OptimizationData.OptimizeLevel >= OptOutputMode.ReportMode And Not BatchMode) Or BatchExport Then
                DispGenOptInfo(FORMOutput.LST_GeneralOutput) 'display synopsys without FAST
            End If
            If OptimizationData.OptimizeLevel >= OptOutputMode.FastReportMode Then
                'GenWarning has to be after displaying table
                DispGenOptWarnings(FORMOutput.LST_GeneralOutput)
            End If
        End If

        If Not BatchMode Or BatchExport Then
            DispGenCostInfo(FORMOutput.LST_GeneralOutput)
        End If

        If Not BatchMode Or BatchExport Then DispStockData()

        ' The checks in this block inspect the solved network and post warnings, so they are
        ' skipped when the results come from archived data.
        If Not FromArchiveData Then

            Solver3.CheckTimingParameters()
            'not for solver comparisons
            ChkRelax()
            If ATKFMethodUndefined Then
                ChkImprovedAFTFUpdate()
            End If

            ' CheckPipeReNumber runs for every solution, whereas the pump check below runs only
            ' when the model has at least one pump.
            CheckPipeReNumber()

            If NumberOfComponentTypes(CpntType.Pump) > 0 Then ChkPumpResults()
            ' ChkPumpViscosityCorrections is called even when the model has no pumps.
            Solver3.ChkPumpViscosityCorrections()
        End If
        ' Jet pump output is produced whatever the FromArchiveData and batch settings are, as long
        ' as a jet pump exists.
        If NumberOfComponentTypes(CpntType.JetPump) > 0 Then DispGenJetPump()

        If Not FromArchiveData Then
            ' One special valve state check covers three component types; it runs once if their
            ' combined count is above zero.
            If (NumberOfComponentTypes(CpntType.DualSwingGateValve) + NumberOfComponentTypes(CpntType.ThreeWayValve) + NumberOfComponentTypes(CpntType.ControlValve)) > 0 Then CheckSpecialValveState()

            If NumberOfComponentTypes(CpntType.Sprayer) > 0 Then CheckSprayState()

            ChkJunctionCavitation()

            If NumberOfComponentTypes(CpntType.ControlValve) > 0 Then ChkControlValveRange()

            If IsSettlingSlurryMode() Then CheckDepositionVelocity()

            ChkPipePress()

            CheckChempakPropertyRange()

            ChkTempRange()
            ChkTempRange_REFPROP()
            CheckEnthalpyDataMaxPressure()

            ' Both heat-transfer input checks run here whether or not heat transfer is modeled;
            ' CheckForDeadPipesWithHeatTransferInputs returns early when it is not.
            ChkConvectionCoefficientRanges()
            CheckForDeadPipesWithHeatTransferInputs()

            ChkResistanceCurveFlowRange()

            ' The flow balance is always shown, while the energy balance appears only with modeled
            ' heat transfer.
            DispGenFlowBal()
            If IsHeatTransferModeled() Then DispGenEnergyBal()
            ChkForwardFlow()

            ChkPipeLen()

            CheckTankPipeElev()


            ' The tank drained or overflowing check applies only to the XTS transient analysis
            ' type.
            If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then ChkTankDrainedOrOverflowingXTS()

            ChkNegDepthInFlow()

            CheckVariableDensityUse()

            CheckTemperatureLimits()
            CheckPressureLimits()
        End If

        ' Junction deltas and the tee options are written near the end of the list, so they follow
        ' all earlier sections.
        If Not BatchMode Or BatchExport Then
            DispGenJctDeltas()

            ' The user minimum tee flow split is listed only when it lies from 0 to 0.1 inclusive.
            ' For example, 0.05 is listed, while -1 or 0.2 adds nothing.
            If UserMinFlowSplit >= 0 And UserMinFlowSplit <= 0.1 Then
                With FORMOutput.LST_GeneralOutput
                    AddBlankLineIfNeeded(FORMOutput.LST_GeneralOutput)
                    .Items.Add("User minimum tee flow split = " + ToSTR(UserMinFlowSplit))
                End With
            End If

            ' UseStaticPressureAtDeadTee is compared with -1, the value of True in Visual Basic,
            ' so the line is added only when that option is on.
            If UseStaticPressureAtDeadTee = -1 Then
                With FORMOutput.LST_GeneralOutput
                    AddBlankLineIfNeeded(FORMOutput.LST_GeneralOutput)

                    .Items.Add("Use static pressure at detailed tees with dead branches")
                End With
            End If
        End If

        ' Gravity exactly 0 posts the zero-gravity message. Any other value besides 1.0 posts the
        ' head-rise message, but only when fixed-flow pumps exist. With Gravity = 1.0 neither
        ' message is posted.
        If ComponentData.SystemData.Gravity = 0.0 Then
            wmsg = New List(Of String)
            GlobalDeclarations.MessageManager.addMessage(MessageMgr.messageTypeEnum.MeaninglessInZeroG, wmsg, -1, False)
        ElseIf ComponentData.SystemData.Gravity <> 1.0 And FixedFlowPumpsExist() Then
            wmsg = New List(Of String)
            GlobalDeclarations.MessageManager.addMessage(MessageMgr.messageTypeEnum.HeadRiseRefToSysGLevel, wmsg, -1, False)
        End If

        If Not FromArchiveData Then


            ' Both flags start False and only ever turn True. Each of the two messages is
            ' therefore posted at most once, however many pipes or junctions cross the limit.
            Dim warn1 As Boolean = False
            Dim warn2 As Boolean = False
            Dim I As Integer
            ' Junctions and pipes follow the same rule: a correction value above 1.25 sets warn2
            ' when the correction was applied and warn1 when it was not. For example, a pipe with
            ' value 1.3 and no applied correction sets warn1, and 1.25 itself sets neither.
            For I = 1 To GlobalDeclarations.MaxJctIndex
                If GlobalDeclarations.JctObj(I).LaminarOrNonNewtonianCorrectionWasApplied Then
                    If GlobalDeclarations.JctObj(I).LaminarOrNonNewtonianCorrectionValue > 1.25 Then warn2 = True
                Else
                    If GlobalDeclarations.JctObj(I).LaminarOrNonNewtonianCorrectionValue > 1.25 Then warn1 = True
                End If
            Next
            For I = 1 To GlobalDeclarations.MaxPipeIndex
                If GlobalDeclarations.PipeObj(I).LaminarOrNonNewtonianCorrectionWasApplied Then
                    If GlobalDeclarations.PipeObj(I).LaminarOrNonNewtonianCorrectionValue > 1.25 Then warn2 = True
                Else
                    If GlobalDeclarations.PipeObj(I).LaminarOrNonNewtonianCorrectionValue > 1.25 Then warn1 = True
                End If
            Next
            ' warn1 posts message type 45 and warn2 posts message type 44, both with empty
            ' arguments and no object index.
            If warn1 Then GlobalDeclarations.MessageManager.addMessage(CType(45, MessageMgr.messageTypeEnum), New List(Of String), -1, False)
            If warn2 Then GlobalDeclarations.MessageManager.addMessage(CType(44, MessageMgr.messageTypeEnum), New List(Of String), -1, False)


            If Not SolutionData.FlowBalance Then
                wmsg = New List(Of String)
                GlobalDeclarations.MessageManager.addMessage(MessageMgr.messageTypeEnum.GlobalMassBalanceDisabled, wmsg, -1, False)
            End If

            ' The disabled energy balance is reported only when heat transfer is modeled, since it
            ' has no bearing otherwise.
            If Not SolutionData.EnergyBalance And IsHeatTransferModeled() Then
                wmsg = New List(Of String)
                GlobalDeclarations.MessageManager.addMessage(MessageMgr.messageTypeEnum.GlobalEnergyBalanceDisabled, wmsg, -1, False)
            End If

            ' ChkExtrapolatedTransientData runs for both transient analysis types, XTS and WH, and
            ' is skipped for archived results.
            If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Or FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH Then ChkExtrapolatedTransientData()
        End If

        ' Event messages are shown for transient runs even with archived data, but only when the
        ' UI is being filled.
        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Or FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH Then
            If Not BatchMode Or BatchExport Then DispGenEventMessages()
        End If

        If Not BatchMode Or BatchExport Then

            ' The Cost Report page is created only when CostOrSizingLevel reaches NormalMode. The
            ' grid is filled afterwards, and the page is dropped again if the grid turns out
            ' empty.
            If CostOrSizingLevel() >= StandardOutputMode.NormalMode Then

                With FORMOutput.TAB_GeneralOutput
                    Dim TabPage As New AFTTabPage
                    With TabPage
                        .Name = "Cost_Report"
                        .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Cost Report", "", "", "", "", "", "")
                        .Tag = "Cost Report"
                        .Controls.Add(FORMOutput.GRD_CostReport)
                        .BackColor = SystemColors.Control
                    End With
                    FORMOutput.GRD_CostReport.Dock = System.Windows.Forms.DockStyle.Fill
                    .TabPages.Add(TabPage)
                End With

                ' Which report fills the grid depends on MultiScenDisplay = 1 and
                ' ShowSubTotalsOnly. Multi-scenario display gives a subtotal summary or a full
                ' report; any other MultiScenDisplay value uses the single-scenario report.
                If OutputData.MultiScenDisplay = 1 Then
                    If OutputData.ShowSubTotalsOnly Then 'display sub total only
                        'Cost Report Options Summary or Detailed
                        DispCostReportSummaryMultiScenario()
                    Else
                        DispCostReportMultiScenario()
                    End If
                Else
                    Optimization_Mod.DisplayCostReport(PipeIndexFromRow, JctIndexFromRow)
                End If

                With FORMOutput.GRD_CostReport
                    ' A grid with fewer than two rows or fewer than two columns counts as empty.
                    ' For example, 1 row by 5 columns removes the Cost_Report page and hides the
                    ' grid.
                    If .Rows < 2 Or .Cols < 2 Then
                        RemoveTabFromTabStrip(FORMOutput.TAB_GeneralOutput, "Cost_Report")
                        .Visible = False
                    Else
                        FORMOutput.GRD_CostReport.Visible = True
                    End If
                End With

            End If

            ' Detailed optimization controls are written last, so they end the general list.
            If OutputData.DetailedOptControls = True Then 'if detailed optimization controls were chosen
                DispDetailedOptInfo(FORMOutput.LST_GeneralOutput)
            End If
        End If

        Exit Sub

' Errors trapped through ErrorTrap land here and leave with no message, so the output may be
' partly built.
ErrorHandler:
        Exit Sub

    End Sub

End Module
